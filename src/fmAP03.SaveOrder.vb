' Saves the order being entered on this form: it checks it, builds the ORDERH header from form
' state, then writes one ORDERI row per unsaved line of the fgTmp grid, all inside one database
' transaction. When table service is on, a zero sequence number means a new table visit, so a new
' table sequence is taken and a new header is added. A nonzero sequence means an open header
' already exists, so it only gets its customer counts and amount refreshed. After the commit it
' updates pre-order (PO_H) statuses and prints the order slip, kitchen lists and pack slip as the
' settings say. Any failure while the transaction is open ends in one cleanup block, which rolls
' back and un-marks the grid rows.
Option Strict Off
Option Explicit On

Imports FitsCommonLib

Partial Public Class fmAP03
	Inherits System.Windows.Forms.Form
	
	Private Function SaveNewOrder(ByVal psOrderDate As String, _
						   ByVal piSeqNo As Integer, _
						   Optional ByVal psCheckNo As String = "", _
						   Optional ByVal psBillTime As String = "") As Boolean

		Dim lvRow As Integer
		Dim lvCount As Integer
		Dim lvRs As FitsRS
		Dim lvCommited As Boolean
		Dim lvTotQty As Integer
		Dim Ecount As Integer
		Dim lvLines As String
		Dim aMsg As String = ""
		Dim aQRCode As String = ""
		Dim lvOrderH As New ORDERH
		Dim lvOrderI As New ORDERI
		Dim lvItemDelay As Boolean
		Dim lvpoNo As String
		Dim lvpoNo2 As String
		' Grid rows marked as saved during this call, so that a rollback can set their RNo back to
		' 0 and they are saved again on the next try.
		Dim lvSavedRows As New System.Collections.Generic.List(Of Integer)
		' True only when this call took a new table sequence, so that a rollback can clear
		' miTblSeq.
		Dim lvSeqTaken As Boolean = False


		On Error GoTo AddErr2

		SaveNewOrder = False
		' A piSeqNo of 0 means no table sequence exists yet; lvRow is later reused as the grid row
		' index.
		lvRow = piSeqNo

		lvItemDelay = False
		' lvItemDelay goes to CheckNewOrder, and its value afterwards decides, for an existing
		' header, whether the items are still saved.
		If Not CheckNewOrder(lvItemDelay) Then
			aMsg = _T("CheckNeworder False.")
			Call WriteLog(aMsg)
			GoTo UpdateOrderTime
		End If

		WriteLog(gPOSID & "_" & "SaveNewOrder_OrderAmt:" & Me.lblOrderAmt.Tag)

		With lvOrderH
			.OrderDate = psOrderDate
			.CheckNo = psCheckNo
			' A send time already held by the form takes precedence over the psBillTime argument.
			If msOrderHSendTime = "" Then
				lvOrderH.BillTime = psBillTime
			Else
				lvOrderH.BillTime = msOrderHSendTime
			End If
			.AreaNo = Val(msAreaNo)
			.TblNo = Val(msTblNo)
			.TblName = msTblName
			.OrderAmt = CDec(lblOrderAmt.Tag)
			.CustTotal = CInt(cmdCustTotal.Tag)
			' Remark precedence: the card number, then lblTitle.Tag if set, then lblVipNo.Text
			' again for the two table names listed below.
			If lblVipNo.Text <> "" Then
				.Remark = "CN:" & Me.lblVipNo.Text
			End If
			If Me.lblTitle.Tag <> "" Then
				.Remark = CStr(Me.lblTitle.Tag)
			End If
			Select Case .TblName
				Case _T("外送+"), _T("來電+")
					.Remark = lblVipNo.Text  '時間 外卡號搬到備註顯示
			End Select

			.ServID = ""

			.CustCount01 = mvCustCount01
			.CustCount02 = mvCustCount02
			.CustCount03 = mvCustCount03
			.CustCount04 = mvCustCount04

			.StoreID = gStoreID
			' A non-empty cmdKPDelay.Tag replaces the global store ID for this order and, through
			' lvOrderI.StoreID, for its items.
			If Me.cmdKPDelay.Tag <> "" Then
				.StoreID = CStr(cmdKPDelay.Tag)
			End If
			.UserID = gUserID
			.POSID = gPOSID

			Dim lvNewHD As Boolean

			lvNewHD = False

			'*** Get New TblSeq if "TableService" = "Y"
			If gsTableService = "Y" Then
				' A new visit takes its sequence from GetTblSeq; the OrderPID becomes table name
				' plus sequence, e.g. "A5-3".
				If lvRow = 0 Then
					'*** Get New Table Sequence.
					If GetTblSeq(gvNoByDate, msAreaNo, msTblNo, msTblName, lvRow) = False Then
						aMsg = gPOSID & "_" & _T("取號錯誤") & ":" & msAreaNo & "/" & msTblNo & "/" & msTblName
						Call WriteLog(aMsg)
						Call WriteAPLog(App.EXEName, "SaveNewOrder", aMsg)
						Call frmMsg.ShowMsg(aMsg)
						GoTo AddErr
					End If
					miTblSeq = lvRow
					lvSeqTaken = True
					.OrderPID = msTblName & "-" & CStr(miTblSeq)
					.TblSeq = miTblSeq
					lvNewHD = True
					If msPrintOrderOpenCode = "Y" Then '942201_20180531
						' Example: TblNo 5, gOPDate ending "17", AreaNo 3 gives "5173"; with
						' TblSeq 4 the value is 5173 * (4 + 2) = 31038, stored in ServID.
						aQRCode = .TblNo & RightFS(gOPDate, 2) & .AreaNo
						aQRCode = (Val(aQRCode) * (Val(CObj(.TblSeq)) + 2))
						.ServID = aQRCode
					End If

					'*** Update NextTblSeq
					vSQL = "UPDATE TBLINFO SET SeqCount = SeqCount + 1"
					vSQL = vSQL & " WHERE TblName = " & QuotStr(msTblName)
					' Rows with a negative SeqCount are not updated, so Ecount stays 0 and the
					' save aborts.
					vSQL = vSQL & " And SeqCount >= 0 "
					FitsDB.goFC.Execute(vSQL, Ecount)
					' This update runs before BeginTrans, so the rollback in the cleanup block
					' does not undo it.
					If Ecount <> 1 Then
						aMsg = _T("更新桌次輪序失敗")
						DisplblMsg(lblMsg, aMsg)
						Call WriteAPLog(App.EXEName, "SaveNewOrder", aMsg)
						GoTo AddErr
					End If
				Else
					' Existing visit: refresh counts and amount on the header that is still open
					' (OPDate NULL) instead of adding a new one.
					.OrderPID = msTblName & "-" & lvRow

					.TblSeq = lvRow

					vSQL = "UPDATE ORDERH SET CustTotal = " & ValFS(cmdCustTotal.Tag)
					vSQL = vSQL & " , CustCount01 = " & ValFS(mvCustCount01)
					vSQL = vSQL & " , CustCount02 = " & ValFS(mvCustCount02)
					vSQL = vSQL & " , CustCount03 = " & ValFS(mvCustCount03)
					vSQL = vSQL & " , CustCount04 = " & ValFS(mvCustCount04)
					vSQL = vSQL & " , OrderAmt = " & .OrderAmt
					vSQL = vSQL & " , UpdDate = " & gGetDate

					vSQL = vSQL & " WHERE OrderPID = " & QuotStr(.OrderPID)
					vSQL = vSQL & "   AND OPDate IS NULL"
					FitsDB.goFC.Execute(vSQL, Ecount)
					WriteLog("Update OrderH.OrderAmt:" & .OrderAmt)

					' A missed match is only logged and shown; the save carries on.
					If Ecount <> 1 Then
						WriteLog("SQL:" & vSQL)
						aMsg = _T("無法將客數寫入")
						DisplblMsg(lblMsg, aMsg)

					End If

					' Without item delay, the header refresh is the whole save: it returns True
					' with no items written and no printing.
					If Not lvItemDelay Then
						SaveNewOrder = True
						GoTo UpdateOrderTime
					End If
				End If
			Else
				' Without table service, piSeqNo is used as the sequence as it stands and a new
				' header is always added.
				.OrderPID = msTblName & "-" & lvRow
				.TblSeq = lvRow
				lvNewHD = True
			End If

ProcItem:
			If chkPrintLabel.Checked Then
				PrintLabel(lvRow)
			End If
			'=========Save Orders
			FitsDB.goFC.BeginTrans()
			' lvCommited is True while the transaction is open; the cleanup block rolls back only
			' in that state.
			lvCommited = True

			If lvNewHD Then
				.AddNew(FitsDB.goFC)
			End If

		End With

		With lvOrderI
			.RefCheckNo = lvOrderH.CheckNo
			.OrderPID = lvOrderH.OrderPID
			.TblName = lvOrderH.TblName
			.OrderDate = lvOrderH.OrderDate
			' The item sequence is copied here because lvRow is overwritten by the grid loop
			' below.
			.TblSeq = lvRow
			.POSID = gPOSID
			.OrderUserID = gUserID
			.StoreID = lvOrderH.StoreID
			' Every item in this save shares one HH:mm:ss time, which later goes with the OrderPID
			' to the print routines.
			.OrderTime = Date.Now.ToString("HH:mm:ss")

		End With

		Dim lvPackPrinter As String
		Dim lvQRCodeMPO As Boolean = False
		lvLines = ""
		' Row 0 is the header row; only rows whose RNo is 0 (not yet saved) are written.
		For lvRow = 1 To fgTmp.Rows - 1
			lvCount = ValFS(fgTmp(lvRow, FGTMP_RNo))

			If lvCount = 0 Then

				lvLines = fgTmp(lvRow, Fgtmp_CtrlFlag)
				If lvLines = "MQR" Then
					lvQRCodeMPO = True
				End If
				With lvOrderI

					.ListNo = ValFS(fgTmp(lvRow, 0))
					.TypeNo = Val(fgTmp(lvRow, 8)) '客序
					.ListNo = Val(fgTmp(lvRow, 0))
					.ItemName = fgTmp(lvRow, 1)
					.ItemType = fgTmp(lvRow, 7)
					.Price = fgTmp(lvRow, 5)
					.Qty = fgTmp(lvRow, 3)
					.Amt = fgTmp(lvRow, 4)

					.PriceType = fgTmp(lvRow, 6)
					.PriceCap = fgTmp(lvRow, 2)

					' Counts only rows with a non-negative amount; the count later decides whether
					' printing is skipped.
					If .Amt >= 0 Then
						lvTotQty = lvTotQty + 1
					End If

					.RefKPType = fgTmp(lvRow, 9)
					Dim lvKP1 As Integer
					lvKP1 = InStr(1, .RefKPType, "/")
					Dim lvRefKPType2 As String = ""
					' A kitchen type such as "K1/3" is split: this row prints to "K1", and a
					' second row goes to "K3" (first character plus the part after the slash).
					If lvKP1 > 0 Then
						lvRefKPType2 = Mid(.RefKPType, 1, 1) & Mid(.RefKPType, lvKP1 + 1)
						.RefKPType = Mid(.RefKPType, 1, lvKP1 - 1)
					End If
					If chkNoPrintKB.Checked Then
						.KPort = _T("補單")
					Else
						' With area routing, the port includes the area, e.g. area 2 and type "1"
						' give "P21".
						If mvKPbyArea = "Y" Then
							.KPort = "P" & CStr(lvOrderH.AreaNo) & .RefKPType
						Else
							.KPort = "P" & .RefKPType
						End If
					End If
					' A table name starting with 補帳 overrides any port chosen above.
					Select Case LeftFS(lvOrderH.TblName, 2)
						Case _T("補帳")
							.KPort = _T("補帳")
					End Select
					.Remark = fgTmp(lvRow, FGTMP_ItemNote)  '記錄加菜時間
					.DelMark = fgTmp(lvRow, FGTMP_DelMark)
					.ServType = ""

					' For 稍後 items the remark becomes the menu remark and the control flag joined
					' by "::".
					Select Case LeftFS(.ItemName, 2)
						Case _T("稍後")
							.Remark = fgTmp(lvRow, FGTMP_MenuRemark) & "::" & fgTmp(lvRow, Fgtmp_CtrlFlag)
						Case _T("外帶")
							.ServType = _T("外帶")
					End Select
					.ItemCode = fgTmp(lvRow, Fgtmp_ItemCode)
					' Takeout is decided by the remark prefix first, then area number 90 or above,
					' then the table-name prefix. For DRADAVEX, a non-empty grid value overrides all of
					' these.
					If LeftFS(.Remark, 2) = _T("外帶") Then
						.ServType = _T("外帶")
					Else
						If Val(lvOrderH.AreaNo) >= 90 Then
							.ServType = _T("外帶")
						Else
							Select Case LeftFS(lvOrderH.TblName, 2)
								Case _T("外帶"), _T("外送")
									.ServType = _T("外帶")
							End Select
						End If
					End If

					If gvCustApp = "DRADAVEX" Then
						If fgTmp(lvRow, FGTMP_ServType) <> "" Then
							.ServType = fgTmp(lvRow, FGTMP_ServType)
						End If
					End If

					' A failed item insert aborts the whole save, rolling back the header and the
					' earlier items.
					If .AddNew(FitsDB.goFC) = False Then
						GoTo AddErr
					End If

					' The extra row for the second kitchen has TypeNo 999, zero price and amount,
					' and no item code; if it fails, this is only logged.
					If lvRefKPType2 <> "" And .KPort <> "補單" Then
						.TypeNo = 999
						.Price = 0
						.Amt = 0
						.ItemName = .ItemName & ".."
						.KPort = "P" & lvRefKPType2
						.RefKPType = lvRefKPType2
						.ItemCode = ""
						If .AddNew(FitsDB.goFC) = False Then
							aMsg = _T("新增多部門出單明細失敗.")
							WriteLog(aMsg)
						End If
					End If

					' The final service type is written back to the grid row.
					fgTmp(lvRow, FGTMP_ServType) = .ServType

					' With table service the row gets its RNo (or -1 when none came back) and is
					' greyed out, so the next save skips it.
					If gsTableService = "Y" Then
						If ValFS(.RNo) > 0 Then
							fgTmp(lvRow, FGTMP_RNo) = .RNo
						Else
							fgTmp(lvRow, FGTMP_RNo) = -1
						End If
						fgTmp.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpBackColor, lvRow, 0, lvRow, fgTmp.Cols - 1) = Color.LightGray
						lvSavedRows.Add(lvRow)
					End If

					If Mid(.ItemName, 1, 4) = _T("訂單提貨") Or Mid(.ItemName, 1, 3) = _T("訂金單") Or Mid(.ItemName, 1, 4) = _T("訂單提領") Then
						' The pre-order number is read from the remark starting at its fourth
						' character.
						lvpoNo = Mid(.Remark, 4)
						If lvpoNo <> "" Then
							vSQL = "Select UpdUserID From PO_H Where OrderNo = " & QuotStr(lvpoNo)
							lvRs = FitsDB.goFC.Execute(vSQL)
							If Not lvRs.EOF Then
								Dim lvUpdUserID As String
								lvUpdUserID = lvRs("UpdUserID") & ">" & psCheckNo
								' The previous user is chained with ">" and the check number, cut
								' to 40 characters.
								lvUpdUserID = Mid(lvUpdUserID, 1, 40)
								vSQL = "Update PO_H set status = " & QuotStr(_T("已取貨"))
								vSQL = vSQL & " , ShipDate = " & FitsDB.goFC.QuotDate(gOPDate)
								vSQL = vSQL & " , UpdUserID = " & QuotStr(lvUpdUserID)
								vSQL = vSQL & " , UpdDate = " & gGetDate
								vSQL = vSQL & " Where OrderNo = " & QuotStr(lvpoNo)
								FitsDB.goFC.Execute(vSQL)
								Call WriteAPLog(App.EXEName, _T("訂單提貨"), _T("訂單號:") & lvpoNo)
								Call WriteText(_T("訂貨取貨"), App.Path & "\..\DAT\PT" & lvpoNo & "_" & gStoreID & ".TXT")
								Call WriteLog(_T("訂單提貨, 訂單號:") & lvpoNo)
							Else
								Call WriteAPLog(App.EXEName, _T("訂單提貨"), _T("訂單號:") & lvpoNo & _T("無法對應"))
								Call WriteLog(_T("訂單提貨, 訂單號:") & lvpoNo & _T("無法對應"))
							End If
							lvRs.Close()
						End If
					End If

					If Mid(.ItemName, 1, 4) = _T("訂單訂金") Or Mid(.ItemName, 1, 4) = _T("預付訂金") Then
						lvpoNo2 = Mid(.Remark, 4)
						If lvpoNo2 <> "" Then
							' For certain gvCustApp values the deposit goes to a separate routine
							' instead of the update below.
							If gvCustApp = "IXLATO" Or gvCustApp = "MYSC" Then
								Call UPDPO_Status_IXLATO(lvpoNo2, .Amt, psCheckNo)
							Else
								vSQL = "Select UpdUserID From PO_H Where OrderNo = " & QuotStr(lvpoNo2)
								lvRs = FitsDB.goFC.Execute(vSQL)
								If Not lvRs.EOF Then
									Dim lvUpdUserID As String
									' Deposits chain with "<" where pickups use ">", so the two
									' can be told apart in UpdUserID.
									lvUpdUserID = lvRs("UpdUserID") & "<" & psCheckNo
									lvUpdUserID = Mid(lvUpdUserID, 1, 40)
									vSQL = "Update PO_H set status = '已付訂' "
									If gvCustApp = "SP" Then
										vSQL = vSQL & " , InvMark = " & QuotStr(psCheckNo)
									End If
									vSQL = vSQL & " , UpdUserID = " & QuotStr(lvUpdUserID)
									vSQL = vSQL & " , UpdDate = " & gGetDate
									vSQL = vSQL & " Where OrderNo = " & QuotStr(lvpoNo2)
									FitsDB.goFC.Execute(vSQL)
									Call WriteAPLog("BKPOS02", _T("訂單訂金"), _T("訂單號") & ":" & lvpoNo2) '20120417
									Call WriteLog(_T("訂單訂金, 訂單號:") & lvpoNo2)
									' Writes the order file for the pre-order just marked as paid.
									GenPOFile(App.Path & "\..\DAT", lvpoNo2)
								Else
									Call WriteAPLog("BKPOS02", _T("訂單訂金"), _T("訂單號") & ":" & lvpoNo2 & _T("無法對應")) '20120417
									Call WriteLog(_T("訂單訂金, 訂單號:") & lvpoNo2 & _T("無法對應"))
								End If
								lvRs.Close()
							End If
						End If
					End If

				End With
			End If
		Next lvRow

		' From here on lvCommited is False, so later failures no longer roll anything back.
		FitsDB.goFC.CommitTrans()
		lvCommited = False

		' ListNo comes from the last row written; below 1 it is taken to mean no new item, and
		' printing is skipped.
		If lvOrderI.ListNo < 1 Then
			aMsg = "SaveNeworder: No New Item."
			Call WriteLog(aMsg)
			SaveNewOrder = True
			GoTo UpdateOrderTime
		End If

		With Me
			' Records the grid's last data row index in its Tag.
			fgTmp.Tag = fgTmp.Rows - 1
		End With

		' Pre-orders held by the form are marked picked up after the commit, outside the
		' transaction.
		If mvPO_PICK <> "" Then
			vSQL = "Update PO_H set status = " & QuotStr("已取貨", False)
			vSQL = vSQL & " , ShipDate = " & FitsDB.goFC.QuotDate(gOPDate)
			vSQL = vSQL & " , UpdUserID = " & QuotStr(gUserID)
			vSQL = vSQL & " , UpdDate = " & gGetDate
			vSQL = vSQL & " Where OrderNo = " & QuotStr(mvPO_PICK, False)
			FitsDB.goFC.Execute(vSQL)
		End If

		If mvMPO_No <> "" Then
			vSQL = "Update PO_H set status = " & QuotStr("已取貨", False) '1060107
			vSQL = vSQL & " , UpdUserID = " & QuotStr(gUserID)
			vSQL = vSQL & " , UpdDate = " & gGetDate
			vSQL = vSQL & " Where OrderNo = " & QuotStr(mvMPO_No)
			FitsDB.goFC.Execute(vSQL)
			Call WriteAPLog(App.EXEName, _T("MPO訂單帶入"), _T("訂單號:") & mvMPO_No)
		End If

		' When that option is on and no row had a non-negative amount, it returns True and skips
		' all printing.
		If msPrintOrderNoNeg = "Y" Then
			If lvTotQty = 0 Then
				SaveNewOrder = True
				GoTo AddErr
			End If
		End If
		Dim lvPrinter As String
		lvPrinter = GetSetting("AP7", "KP", "OrderPrinter", "")
		' The QR slip uses the configured printer even when order-slip printing is turned off
		' below.
		If lvQRCodeMPO Then
			Call frmTM88.EscMPO_QRCode_MQR(lvPrinter, lvOrderH.TblName, lvOrderH.ServID, lvOrderH.Remark, lvOrderH.OrderPID)
		End If
		' An empty printer name skips the order slip and its copy.
		If Not chkPrintOrder.Checked Then
			lvPrinter = ""
		End If

		If mvPrintOrderIN = "Y" AndAlso mvTblGroup <> _T("內用") Then
			lvPrinter = ""
		End If

		Select Case lvPrinter
			Case ""
			Case Else
				' Area routing maps the table's TblType through xxcode 'AreaPrinter' rows; with no
				' match, the configured printer is kept.
				If mvPrintOrderByArea = "Y" Then
					Dim aTblType As String = ""
					vSQL = "Select *  From TblInfo "
					vSQL = vSQL & " Where TblName = " & QuotStr(lvOrderH.TblName)
					lvRs = FitsDB.goFC.Execute(vSQL)
					If Not lvRs.EOF Then
						aTblType = lvRs("TblType") & ""
					End If
					lvRs.Close()
					vSQL = "select code , Dscp  , Remark from xxcode "
					vSQL = vSQL & " where codetype = 'AreaPrinter' "
					vSQL = vSQL & "   And Code = " & QuotStr(aTblType)
					lvRs = FitsDB.goFC.Execute(vSQL)
					If Not lvRs.EOF Then
						lvPrinter = lvRs("Dscp") & ""
					End If
					lvRs.Close()
					' "X" skips the area slip but still reaches the copy step.
					If lvPrinter = "X" Then
						GoTo Next1
					End If
					Call frmTM88.PrintOrderS1(lvOrderH.OrderPID, lvOrderI.OrderTime, lvPrinter, "", "", Nothing)
				Else
					Call frmTM88.PrintOrderS1(lvOrderH.OrderPID, lvOrderI.OrderTime, lvPrinter, "", "", Nothing)
				End If

Next1:
				' The copy goes to PrintOrderCopyTo when that printer is installed; otherwise it
				' goes to lvPrinter as it stands.
				If mvPrintOrderCopy = "Y" Then
					Dim aPrinter As String = ""
					If GetParamValue("PrintOrderCopyTo", aPrinter) Then
						If IsPrinterInstalled(aPrinter) Then
							lvPrinter = aPrinter
						Else
							vMsg = "CopyTo印表機設定錯誤"
							Call WriteLog(vMsg)
						End If
					End If
					'02 印出單據.
					Call frmTM88.PrintOrderS1(lvOrderH.OrderPID, lvOrderI.OrderTime, lvPrinter, "", "", Nothing)

				End If
		End Select

		'04 依設定決定要印記錄單或TEST單.
		If chkNoPrintKB.Checked Or LeftFS(lvOrderH.TblName, 2) = _T("補帳") Then
		Else
			Dim lvPrinter2 As String
			Dim lvParam As String

			' Kitchen lists are skipped when printing is turned off or the table name starts with
			' 補帳.
			lvPrinter = GetSetting("AP7", "KP", "OK_Printer", "")
			Select Case lvPrinter
				Case ""
				Case Else
					' A list such as "P1,P2" or "P1/P2" prints once per name; a separator at
					' position 1 does not count, so the whole string is used.
					If InStr(lvPrinter, ",", CompareMethod.Text) > 1 Then
						Dim lvSplit() As String
						lvSplit = Split(lvPrinter, ",")
						For i As Integer = 0 To UBound(lvSplit)
							lvPrinter = lvSplit(i)
							Call frmTM88.Print_KList(lvOrderH.OrderPID, lvOrderI.OrderTime, lvPrinter, False, "")
						Next
					ElseIf InStr(lvPrinter, "/", CompareMethod.Text) > 1 Then
						Dim lvSplit() As String
						lvSplit = Split(lvPrinter, "/")
						For i As Integer = 0 To UBound(lvSplit)
							lvPrinter = lvSplit(i)
							Call frmTM88.Print_KList(lvOrderH.OrderPID, lvOrderI.OrderTime, lvPrinter, False, "")
						Next
					Else
						Call frmTM88.Print_KList(lvOrderH.OrderPID, lvOrderI.OrderTime, lvPrinter, False, "")
					End If
			End Select
			' Same splitting for the second printer list, called with True instead of False.
			lvPrinter2 = GetSetting("AP7", "KP", "OB_Printer", "")
			Select Case lvPrinter2
				Case ""
				Case Else
					If InStr(lvPrinter2, ",", CompareMethod.Text) > 1 Then
						Dim lvSplit() As String
						lvSplit = Split(lvPrinter2, ",")
						For i As Integer = 0 To UBound(lvSplit)
							lvPrinter2 = lvSplit(i)
							Call frmTM88.Print_KList(lvOrderH.OrderPID, lvOrderI.OrderTime, lvPrinter2, True, "")
						Next
					ElseIf InStr(lvPrinter2, "/", CompareMethod.Text) > 1 Then
						Dim lvSplit() As String
						lvSplit = Split(lvPrinter2, "/")
						For i As Integer = 0 To UBound(lvSplit)
							lvPrinter2 = lvSplit(i)
							Call frmTM88.Print_KList(lvOrderH.OrderPID, lvOrderI.OrderTime, lvPrinter2, True, "")
						Next
					Else
						Call frmTM88.Print_KList(lvOrderH.OrderPID, lvOrderI.OrderTime, lvPrinter2, True, "")
					End If


			End Select
			' With gvPrintPackALL, the pack slip gets an empty filter instead of this batch's
			' OrderTime.
			If gvPrintPackALL = "Y" Then
				lvParam = ""
			Else
				lvParam = lvOrderI.OrderTime
			End If
			'05 列印包裝單(add 91/01/31)
			lvPackPrinter = GetSetting("AP7", "KP", "PackPrinter", "")
			Select Case lvPackPrinter
				Case ""
					GoTo Next2
				Case Else
					Call frmTM88.PrintPack(lvOrderH.OrderPID, lvParam, lvPackPrinter)

					'20111205
					If mvPrintPackCopy = "Y" Then
						' The second pack slip prints only when the pack-copy option is on.
						Call frmTM88.PrintPack(lvOrderH.OrderPID, lvParam, lvPackPrinter)
					End If

			End Select

Next2:
		End If

		SaveNewOrder = True


AddErr:
UpdateOrderTime:
		On Error Resume Next

		' A rollback also resets the saved rows' RNo and clears a newly taken sequence; the
		' counter update in TBLINFO is not reversed.
		If lvCommited Then
			FitsDB.goFC.RollbackTrans()
			For Each lvSavedRow As Integer In lvSavedRows
				fgTmp(lvSavedRow, FGTMP_RNo) = 0
			Next
			' The new header went with the rollback, so a retry takes a new table sequence.
			If lvSeqTaken Then miTblSeq = 0
		End If

		Exit Function

AddErr2:
		' Runtime errors are logged and then go to the cleanup block, so an open transaction is
		' rolled back and False is returned.
		ErrorProc(gPOSID & "_" & "SaveNewOrder")
		GoTo AddErr
		Resume Next
		Exit Function
	End Function
End Class
