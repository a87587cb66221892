' Event handlers for an order-query form covering invoice void and unvoid, reprinting invoices and
' item lists, and changing a check's payment type. The invoice handlers read the selected fgInv
' row by fixed column positions. Once the database step succeeds, they reload just that row by
' appending a WHERE RNo clause to mvSQLINV. The void handler runs the ticket, online-payment and
' member reversals before voiding the invoice. A failure in any of those steps stops the invoice
' void.
Imports ADODB
Imports C1.Win.C1FlexGrid

Partial Public Class fmOPQuery
	Inherits System.Windows.Forms.Form
	
	Dim mvCheckNo As String = ""
	''' <summary>
	''' Base query for reloading a single invoice row. Handlers append " WHERE RNo = n" to it, so it
	''' must not end with its own WHERE or ORDER BY clause.
	''' </summary>
	Public mvSQLINV As String = ""
	
	''' <summary>
	''' InitializeComponent runs first so the designer grids and buttons exist before initForm runs.
	''' </summary>
	Public Sub New()
		InitializeComponent()
		initForm()
	End Sub
	
	Private Sub cmdInvDelMark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInvDelMark.Click
		On Error GoTo ErrHandle
		
		Dim vMyMsg As String = ""
		Dim vMsg As String = ""
		
		Dim InvPrintType As String = GetSetting("BK3", "IP", "InvPrintType", "")
		
		Dim vRno As Integer
		Dim mvRow As Object
		Dim rsTmp As FitsRS
		Dim OPDate As String
		Dim CheckNo, InvNo, vLine, InvCheckNo As String
		Dim InvAmt, TaxCode As String
		Dim vPOSID As Object
		
		mvRow = fgInv.Row
		If mvRow < 1 Then Exit Sub
		' Column 0 holds RNo, the key used to reload this row after a change.
		vRno = fgInv.Item(fgInv.Row, 0)
		
		InvNo = fgInv.Item(fgInv.Row, 1)
		CheckNo = fgInv.Item(fgInv.Row, 2)
		
		OPDate = fgInv.Item(fgInv.Row, 8)
		' A blank invoice business date falls back to the current business date gOPDate.
		If OPDate = "" Then OPDate = gOPDate
		
		InvCheckNo = fgInv.Item(fgInv.Row, 4)
		InvAmt = fgInv.Item(fgInv.Row, 11)
		TaxCode = fgInv.Item(fgInv.Row, 16)
		vLine = fgInv.Item(fgInv.Row, 3)
		vPOSID = fgInv.Item(fgInv.Row, 14)
		' Acts as a toggle. An empty column 1 means the invoice is not yet marked as void, so it
		' is marked. Otherwise the mark is removed. Each outcome is written to the AP log.
		If InvNo = "" Then
			If InvoiceVoid(CheckNo, False) = True Then
				'發票作廢處理
				'QryINV - SQL
				vSQL = mvSQLINV
				vSQL = vSQL & "  WHERE RNo = " & vRno
				Call FGLoadRow(fgInv, vSQL, 0)
				WriteAPLog(App.EXEName, _T("發票作廢", ""), _T("發票號碼:", "") & CheckNo, Nothing)
			Else
				WriteAPLog(App.EXEName, _T("發票作廢失敗", ""), _T("發票號碼:", "") & CheckNo, Nothing)
			End If
		Else
			If InvoiceUnVoid(CheckNo, False) = True Then
				'QryINV - SQL
				vSQL = mvSQLINV
				vSQL = vSQL & "  WHERE RNo = " & vRno
				Call FGLoadRow(fgInv, vSQL, 0)
				WriteAPLog(App.EXEName, _T("發票作廢取消", ""), _T("發票號碼:", "") & CheckNo, Nothing)
			Else
				WriteAPLog(App.EXEName, _T("發票作廢取消失敗", ""), _T("發票號碼:", "") & CheckNo, Nothing)
			End If
			
		End If
		
ExitHandle: 
		On Error Resume Next
		Exit Sub
ErrHandle: 
		ErrorProc("cmdInvDelMark_Click")
		Resume ExitHandle
		Resume Next
	End Sub
	
	Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
		On Error GoTo ErrHandle
		
		Dim vVoidInvoice As Boolean
		Dim vMyMsg As String = ""
		Dim vMsg As String = ""
		Dim CheckNo, InvNo, VolTransNo, CustNo, ServNo, SaleNo, TaxCode, VIPNo, vLine As String
		Dim InvPrintType As String = GetSetting("BK3", "IP", "InvPrintType", "")
		
		Dim vRno As Integer
		Dim mvRow As Object
		Dim rsTmp As FitsRS
		Dim OPDate, CardType, InvDate, InvTime, PrevInvNo, InvTotal, InvAmt, TaxAmt, InvCheckNo As String
		Dim CardNo As Object
		Dim vPOSID As Object
		
		mvRow = fgInv.Row
		' Uses GoTo instead of Exit Sub so ExitHandle still clears the button Tag.
		If mvRow < 1 Then GoTo ExitHandle
		vRno = fgInv.Item(fgInv.Row, 0)
		
		OPDate = fgInv.Item(fgInv.Row, 8)    '發票的營業日
		If OPDate = "" Then OPDate = gOPDate
		
		InvNo = fgInv.Item(fgInv.Row, 1)     '發票號
		CheckNo = fgInv.Item(fgInv.Row, 2)
		vLine = fgInv.Item(fgInv.Row, 3)
		InvCheckNo = fgInv.Item(fgInv.Row, 4)
		
		VolTransNo = fgInv.Item(fgInv.Row, 10)
		InvAmt = fgInv.Item(fgInv.Row, 11)
		TaxCode = fgInv.Item(fgInv.Row, 16)
		CardNo = fgInv.Item(fgInv.Row, 6)
		' A non-empty column 1 means the invoice is already void, so nothing more is done.
		If InvNo <> "" Then
			vMsg = _T("本發票已作廢", "")
			frmMsg.ShowMsg(vMsg, "", False)
			GoTo ExitHandle
		End If
		
		vPOSID = fgInv.Item(fgInv.Row, 14)
		If gvUseInvE = "Y" Then
			If InvE_CheckPOSID(vPOSID) = False Then GoTo ExitHandle
			' E-invoices can only be voided here when the first six characters of the transaction
			' number match the business date in YYMMDD form. A different prefix means the business
			' date was changed after issue.
			If LeftFS(InvCheckNo, 6) <> FormatFS(OPDate, "YYMMDD") Then
				vMsg = _T("本發票已修改過營業日, 無法由POS作廢!", "")
				frmMsg.ShowMsg(vMsg, "", False)
				GoTo ExitHandle
			End If
		End If
		
		If CheckNo = "XX" Then
			vMsg = _T("本發票已刪除", "")
			frmMsg.ShowMsg(vMsg, "", False)
		ElseIf InvCheckNo = "" Or CheckNo = "XX" Then
			vMsg = _T("帳單號碼錯誤", "")
			frmMsg.ShowMsg(vMsg, "", False)
		Else
			vMsg = _T("發票號碼:", "") & CheckNo & vbCrLf
			vMsg = vMsg & _T("交易編號:", "") & InvCheckNo & vbCrLf
			vMsg = vMsg & _T("請確定是否要作廢此筆交易?", "")
			
			' When the button Tag holds REDOTXN, the confirmation text changes and a temporary
			' transaction file is saved first. A failed save is only reported and logged, and the
			' void still goes ahead.
			If cmdUpdate.Tag = "REDOTXN" Then
				vMsg = _T("發票號碼:", "") & CheckNo & vbCrLf
				vMsg = vMsg & _T("帳單號碼:", "") & InvCheckNo & vbCrLf
				vMsg = vMsg & _T("是否要作廢此筆發票號碼?", "")
			End If
			
			If frmSure.ShowMsg(vMsg, "", True) = False Then GoTo ExitHandle
			
			If cmdUpdate.Tag = "REDOTXN" Then
				If TxnTmpFileSave(OPDate, InvCheckNo) = False Then
					vMsg = _T("產生TxnTmp_", "") & gPOSID & ".txt" & _T("失敗", "")
					frmMsg.ShowMsg(vMsg, "", False)
					WriteAPLog(App.EXEName, _T("作廢重開", ""), vMsg, Nothing)
				End If
			End If
			' The form is locked and DoEvents repaints it before the slow external calls.
			' ExitHandle undoes this on every path.
			Me.Enabled = False
			Cursor = System.Windows.Forms.Cursors.WaitCursor
			DoEvents()
			
			'呼叫核銷票券取消, 若失敗則取消作廢
			If gvCustApp = "LY9Y" Or gvCustApp = "LY9T" Or gvCustApp = "LYST" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then
				If APICTKTick_UseCancel(InvCheckNo) = False Then
					vMsg = "核銷票券取消失敗, 無法繼續作廢發票"
					frmMsg.ShowMsg(vMsg, "", False)
					WriteAPLog(App.EXEName, _T("作廢重開", ""), vMsg, Nothing)
					GoTo ExitHandle
				End If
			End If
			
			'發票作廢時，先執行票券的復原
			If mvVoidTK = "Y" Then
				If VoidTK(InvCheckNo) = False Then
					vMsg = "票券取消失敗,無法作廢發票!"
					frmMsg.ShowMsg(vMsg, "", False)
					GoTo ExitHandle
				End If
			End If
			
			' The online payment void must succeed before the LinePay void is tried. LinePay runs
			' for any customer code starting with LY9, or when mvInvVoidLinePay is Y.
			If Void_TGV2Payment(OPDate, InvCheckNo) = False Then
				vMsg = "線上付款作廢失敗,無法作廢發票!"
				frmMsg.ShowMsg(vMsg, "", False)
				GoTo ExitHandle
			Else
				If LeftFS(gvCustApp, 3) = "LY9" Or mvInvVoidLinePay = "Y" Then
					If Void_LinePayment(OPDate, InvCheckNo) = False Then
						vMsg = "LinePay付款作廢失敗,無法作廢發票!"
						frmMsg.ShowMsg(vMsg, "", False)
						GoTo ExitHandle
					End If
				End If
			End If
			
			' Looks up the check and sends its amount negated for the member. For example, a
			' CheckAmt of 350 is sent as -350. Nothing is sent when the check has no VIPNo.
			If gvCustCheckType = "TFM" Then
				'扣回發票金額
				vSQL = "Select * From OCHECK "
				vSQL = vSQL & " WHERE CheckNo = " & QuotStr(InvCheckNo, False)
				rsTmp = goFC.Execute(vSQL, 0)
				If rsTmp.EOF = False Then
					Dim mvAmt, mvAmt2 As Decimal
					mvAmt = ValFS(rsTmp("CheckAmt") & "")
					
					VIPNo = rsTmp("VIPNo") & ""
					If VIPNo <> "" Then
						mvAmt2 = mvAmt * -1
						SendCheckDTF_M(InvCheckNo, VIPNo, mvAmt2)
					End If
				End If
			End If
			
			' A failed stored-value reversal lets the user choose whether to continue. DeleteSales
			' is still called for the member afterwards.
			If gvCustCheckType = "FM" Then
				vSQL = "Select * From OCHECK "
				vSQL = vSQL & " WHERE CheckNo = " & QuotStr(InvCheckNo, False)
				rsTmp = goFC.Execute(vSQL, 0)
				If rsTmp.EOF = False Then
					VIPNo = rsTmp("VIPNo") & ""
				End If
				If VIPNo <> "" Then
					'總部儲值金沖正
					If VIPDwnPay_VoidByCheck(InvCheckNo, gOPDate) = False Then
						vMsg = "總部儲值金沖正錯誤, 是否要繼續?"
						If frmSure.ShowMsg(vMsg, "", True) = False Then GoTo ExitHandle
					End If
					
					'呼叫總部API作業
					DeleteSales(VIPNo, InvCheckNo, "")
					
				End If
			End If
			
			' The REDOTXN Tag sets the second InvoiceVoid argument. This is the only point where
			' the invoice itself is voided, after all reversals above have passed.
			If cmdUpdate.Tag = "REDOTXN" Then
				vVoidInvoice = False                        '重開時不作廢發票
			Else
				vVoidInvoice = True
			End If
			
			If InvoiceVoid(CheckNo, vVoidInvoice) = True Then
				'QryINV - SQL
				vSQL = mvSQLINV
				vSQL = vSQL & "  WHERE RNo = " & vRno
				Call FGLoadRow(fgInv, vSQL, 0)
				
				WriteAPLog(App.EXEName, _T("發票作廢", ""), _T("發票號碼:", "") & CheckNo, Nothing)
				
			Else
				'*** 作廢發票失敗
				WriteAPLog(App.EXEName, _T("發票作廢失敗", ""), _T("發票號碼:", "") & CheckNo, Nothing)
			End If
		End If
		
' Every path, including errors resumed from ErrHandle, ends here, so the Tag, form enable state
' and cursor are always reset.
ExitHandle: 
		On Error Resume Next
		cmdUpdate.Tag = ""
		Me.Enabled = True
		Cursor = System.Windows.Forms.Cursors.Default
		Exit Sub
		
ErrHandle: 
		ErrorProc("cmdUpdate_Click")
		Resume ExitHandle
		Resume Next
	End Sub
	
	Public Function InvE_CheckPOSID(ByVal pvPOSID As Object) As Boolean
		On Error GoTo ErrHandle
		
		Dim vMyMsg, vMsg As String
		
		InvE_CheckPOSID = False
		
		' Returns True only when the row's POS ID equals gPOSID. On a mismatch or an error, it
		' stays False.
		If pvPOSID <> gPOSID Then
			vMsg = _T("電子發票必需在同一台POS機上作異動處理", "")
			frmMsg.ShowMsg(vMsg, "", False)
		Else
			InvE_CheckPOSID = True
		End If
		
ExitHandle: 
		On Error Resume Next
		Exit Function
ErrHandle: 
		ErrorProc("InvE_CheckPOSID")
		Resume ExitHandle
		Resume Next
	End Function
	
	Private Sub cmdPrintInvEList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintInvEList.Click
		On Error GoTo ErrHandle
		
		Dim NewProc As String
		Dim vMsg, vMyMsg As String
		Dim CheckNO As String = ""
		Dim InvNo As String = ""
		Dim CheckType As String
		Dim vCheckNo As String
		Dim vRow As Integer
		
		vRow = fgInv.Row
		If vRow < 1 Then Exit Sub
		
		vCheckNo = CStr(fgInv.Item(fgInv.Row, 2))
		
		Dim InvoiceInfo As New InvPrinter
		Dim InvLines As New List(Of String)
		
		' getInvData fills the printer object and the invoice lines from the check number in
		' column 2.
		getInvData(vCheckNo, InvoiceInfo, InvLines)
		
		' Only the T70E2 type is handled. Invoices with a carrier or love code go to
		' PrintInvCarrier, and all others go to PrintInvEList2.
		Select Case InvoiceInfo.InvPrintType
			Case "T70E2"
				If InvoiceInfo.CarrierCode <> "" Or InvoiceInfo.LoveCode <> "" Then
					InvoiceInfo.PrintInvCarrier(InvLines, "")
				Else
					Call InvoiceInfo.PrintInvEList2(InvLines, "", "")
				End If
			Case Else
				vMsg = _T("AP7發票模組不支援:", "") & InvoiceInfo.InvPrintType
				frmMsg.ShowMsg(vMsg, "", False)
				Exit Sub
		End Select
		
ExitHandle: 
		On Error Resume Next
		Exit Sub
ErrHandle: 
		ErrorProc("cmdPrintInvEList_Click")
		Resume ExitHandle
		Resume Next
	End Sub
	
	Private Sub cmdRePrintInv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRePrintInv.Click
		On Error GoTo ErrHandle
		
		'補印發票前，先檢查補印程式是否存在？
		Dim NewProc As String
		Dim vMsg, vMyMsg As String
		Dim CheckNO As String = ""
		Dim InvNo As String = ""
		Dim CheckType As String
		Dim vCheckNo As String
		Dim vRow As Integer
		
		vRow = fgInv.Row
		If vRow < 1 Then Exit Sub
		
		vCheckNo = CStr(fgInv.Item(fgInv.Row, 2))
		
		Dim InvoiceInfo As New InvPrinter
		Dim InvLines As New List(Of String)
		
		getInvData(vCheckNo, InvoiceInfo, InvLines)
		
		Dim CarrierCode As String = InvoiceInfo.CarrierCode
		Dim LoveCode As String = InvoiceInfo.LoveCode
		
		' This check comes before the type switch, so an invoice with a carrier or love code gets
		' only its detail list reprinted, whatever its print type.
		If CarrierCode <> "" Or LoveCode <> "" Then
			vMsg = vCheckNo & " 使用載具，僅補印明細"
			frmMsg.ShowMsg(vMsg, "", False)
			InvoiceInfo.PrintInvCarrier(InvLines, "")
			Exit Sub
		End If
		
		Select Case InvoiceInfo.InvPrintType
			Case ""
				vMsg = _T("發票型別未設定", "")
				frmMsg.ShowMsg(vMsg, "", False)
				Exit Sub
			Case "T70E2"
				InvoiceInfo.PrintInv_T70E2(InvLines, True, "")
			Case Else
				' Types other than empty and T70E2 are passed to BKPrintInv.exe in the application
				' folder, with the check number as its argument.
				NewProc = App.Path & "\BKPrintInv.exe"
				If FileExists(NewProc) = False Then
					vMsg = _T("發票補印程序不存在:", "") & NewProc
					frmMsg.ShowMsg(vMsg, "", False)
					Exit Sub
				End If
				StartProg("BKPrintInv.exe", vCheckNo, 0)
		End Select
		
ExitHandle: 
		On Error Resume Next
		Exit Sub
ErrHandle: 
		ErrorProc("cmdRePrintInv_Click")
		Resume ExitHandle
		Resume Next
	End Sub
	
	Private Sub cmdCDPay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCDPay.Click
		On Error GoTo ErrHandle
		
		Dim vPayType As Object
		Dim CheckNo As String
		Dim vData As Object
		Dim rsTmp As FitsRS
		Dim iRow As Integer
		
		' The pay type to clear comes from the button Tag. The list shows only checks from the
		' current business date, ordered by shift, server and check number.
		vPayType = cmdCDPay.Tag
		vSQL = "Select CheckNo, BillTime, CustNO, CheckAmt, ServID "
		vSQL = vSQL & " FROM OCHECK Where CheckDate = " & goFC.QuotDate(gOPDate)
		vSQL = vSQL & "   AND PayType = " & QuotStr(vPayType, False)
		vSQL = vSQL & " Order By ShiftID, ServID, CheckNo"
		
		rsTmp = goFC.Execute(vSQL, 0)
		
		' Headers for the pick list. The blank header belongs to the CustNO column.
		vData = _T("帳單號|時間||金額|服務員", "")
		If frmSelect.PickList(vSQL, vData, _T("請選擇已回收單號", ""), False) = False Then Exit Sub
		
		' Each selected check is moved entirely to cash. For example, a check of 500 with PayAmt1
		' of 500 becomes CashAmt 500 with PayAmt1 to PayAmt4 at 0 and an empty PayType.
		For Each iRow In frmSelect.SelectedRows
			CheckNo = frmSelect.Item(iRow, 0)
			vSQL = "UPDATE OCHECK SET PayType = '' "
			vSQL = vSQL & " , CashAmt = CheckAmt "
			vSQL = vSQL & " , PayAmt1 = 0 "
			vSQL = vSQL & " , PayAmt2 = 0 "
			vSQL = vSQL & " , PayAmt3 = 0 "
			vSQL = vSQL & " , PayAmt4 = 0 "
			vSQL = vSQL & " , UpdDate = " & gGetDate
			vSQL = vSQL & " WHERE CheckNo = " & QuotStr(CheckNo, False)
			' Also matching on CheckDate means checks with the same number on other days are left
			' unchanged.
			vSQL = vSQL & "   AND CheckDate = " & goFC.QuotDate(gOPDate)
			goFC.Execute(vSQL, 0)
		Next
		
		' The check list is redisplayed after all updates.
		DispOCheck()
		
ExitHandle: 
		On Error Resume Next
		Exit Sub
		
ErrHandle: 
		ErrorProc("fmOPQuery_cmdCDPay_Click")
		Resume ExitHandle
		Resume Next
	End Sub
	
	Private Sub cmdUpdPayType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdPayType.Click
		On Error GoTo ErrHandle
		
		Dim mvMsg As String
		Dim CheckNo As String
		Dim CheckAmt As Decimal
		Dim VolTransNo As String
		Dim mvRow As Integer
		
		mvRow = fg1.Row
		If mvRow < 1 Then Exit Sub
		
		' Column 10 set to X marks a voided check, and voided checks cannot have their payment
		' changed.
		VolTransNo = fg1.Item(mvRow, 10)
		If VolTransNo = "X" Then
			mvMsg = _T("帳單已作廢", "")
			frmMsg.ShowMsg(mvMsg, "", False)
			Exit Sub
		End If
		
		CheckAmt = ValFS(fg1.Item(mvRow, 11))
		CheckNo = fg1.Item(mvRow, 3)
		mvMsg = _T("帳單號碼:", "") & CheckNo
		
		' When fmPayType.ShowForm returns False, nothing is refreshed or logged.
		If fmPayType.ShowForm(CheckNo, CheckAmt) = False Then Exit Sub
		
		' Only the edited row is refreshed, and then the change is logged and shown in lblMsg.
		Call RefreshFg1Row(CheckNo)
		
		mvMsg = _T("修改付款方式OK", "") & " " & _T("帳單號碼:", "") & CheckNo
		Call WriteLog(mvMsg)
		Call DisplblMsg(lblMsg, mvMsg, 0)
		
ExitHandle: 
		On Error Resume Next
		Exit Sub
		
ErrHandle: 
		ErrorProc("cmdUpdPayType_Click")
		Resume ExitHandle
		Resume Next
	End Sub
End Class
