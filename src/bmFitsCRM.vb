''' <summary>
''' Reads and writes member records, stored-value balances, sales lines and payments in a PostgreSQL
''' member database reached through ODBC, and reads bills from the local database through goFC.
''' Nearly every public function calls ConnectVIPHost, which replaces moCntVIP with a fresh
''' connection, runs its SQL, and then closes and clears moCntVIP at label L0 whether or not it
''' succeeded. WritePayment opens nothing and closes nothing, so it works only while a caller such
''' as DoUploadCRM_Data holds the connection open. Runtime errors jump to L1, are reported to
''' ErrorProc, and resume at L0, so the result stays False.
''' </summary>
Module bmFitsCRM
    ''' <summary>
    ''' Shared connection to the member database. ConnectVIPHost replaces it, and each public
    ''' function sets it to Nothing on its way out, so it is open only for the span of one call.
    ''' </summary>
    Private moCntVIP As FitsConnection
    Private mbOK As Boolean = False
    ''' <summary>
    ''' The host is read from the VIPHost parameter once and kept for later calls. While the
    ''' parameter is unset it stays empty, so it is read again on the next call.
    ''' </summary>
    Private msVIPHost As String = ""
	''' <summary>
	''' 連線到VIP Server
	''' </summary>
	Function ConnectVIPHost() As Boolean
		Dim s As String
		On Error GoTo L1
		ConnectVIPHost = False '預設為失敗

		' Once a non-empty host has been cached, later changes to the VIPHost parameter are not
		' read again by this module.
		If msVIPHost = "" Then
			msVIPHost = goFC.Param("VIPHost")
		End If

		If msVIPHost = "" Then
			s = _T("未設定VIP系統的IP位址(VIPHost)")
			frmMsg.ShowMsg(s)
			Exit Function
		End If

		' Any connection left from an earlier call is closed before moCntVIP is replaced, so the
		' old one is not left open. DoEvents lets pending window messages run before reconnecting.
		If moCntVIP IsNot Nothing Then  '先斷線
			moCntVIP.Close()
			moCntVIP = Nothing
			DoEvents()
		End If

		'FITSCRM對應前端的FITSPOS, postgres
		'-- FITSPOS對應後端資料表命名(全部大寫): Cust/DwnPay/PayMent/Invp/Invoice/orderH/orderI/Ocheck/
		'-- fitspos的帳單號碼 對應到crm的 checkno    (vip 欄位checkno)
		Dim sCnt As String
		sCnt = "DRIVER={PostgreSQL Unicode};DATABASE=FITSCRM;SERVER=" & msVIPHost & ";PORT=5432;UID=YOUR_USER;PWD=YOUR_PASSWORD;"
		moCntVIP = New FitsConnection(sCnt) 'use external connection object
		' A failed open is logged with the host and shown to the user, and the function returns
		' False.
		If moCntVIP.IsOpen = False Then
			s = _T("無法連線到VIP系統!!")
			WriteLog(s & "" & msVIPHost)
			Call frmMsg.ShowMsg(s)
			Exit Function
		End If
		'連線成功
		ConnectVIPHost = True

		' Error path: ErrorProc reports the failure, and control resumes here with the result
		' still False.
		L0:
		On Error Resume Next
		Exit Function
		L1:
		ErrorProc("bmFitsCRM_ConnectHost")
		Resume L0
	End Function

	''' <summary>
	''' 查詢VIP，若查到符合條件的其中一筆，則回傳會員編號psCustNo
	''' </summary>
	Public Function VIPQuery(ByRef psCustNo As String, Optional ByRef psCustName As String = "") As Boolean
		' psCustNo comes in as free search text and goes out as the chosen member number, and
		' psCustName receives the member's name. Both are written only when the whole lookup
		' succeeds.
		Dim rs As FitsRS
		Dim s As String
		Dim sCustName As String
		Dim sCustNo As String  '此查詢可能會查到多筆, 值只是查到的第一筆
		Dim sPayType As String
		Dim dBalAmtA As Decimal
		Dim dBalAmtB As Decimal
		Dim dBalAmtDO As Decimal
		On Error GoTo L1
		VIPQuery = False '預設為失敗
		If ConnectVIPHost() = False Then
			Exit Function
		End If

		' The search text is matched as a substring against name, phone, mobile and member number.
		' A short input such as "12" can therefore match many members, and the user picks one in
		' the next step.
		vSQL = "Select CustNo, CustName, Tel, Mobile, BirthDate "
		vSQL += " From Cust"
		vSQL += " Where CustName Like " & QuotStr("%" & psCustNo & "%")
		vSQL += "   or Tel Like " & QuotStr("%" & psCustNo & "%")
		vSQL += "   or Mobile Like " & QuotStr("%" & psCustNo & "%")
		vSQL += "   or CustNo Like " & QuotStr("%" & psCustNo & "%")
		vSQL += " Order By CustNo "
		rs = moCntVIP.Execute(vSQL)
		If rs.EOF = True Then
			s = _T("沒有找到符合條件的資料") & "(" & psCustNo & ")"
			Call frmMsg.ShowMsg(s)
			GoTo L0
		End If

		' If the user cancels the pick list, the function returns False without showing a message.
		If frmSelect.PickRST(rs, _T("編號|會員名稱|電話|手機|生日"), _T("請選擇會員資料.."), False, 0) = False Then
			GoTo L0
		End If

		sCustNo = frmSelect.PickCode

		' The chosen row is read again by exact member number to fetch its name.
		vSQL = "Select * from Cust "
		vSQL += " Where CustNo = " & QuotStr(sCustNo)
		rs = moCntVIP.Execute(vSQL)

		If rs.EOF = True Then
			s = _T("無此會員編號:" & sCustNo)
			Call frmMsg.ShowMsg(s)
			GoTo L0
		End If

		sCustName = rs("CustName") & ""

		' Group by returns one row per pay type. The invoiced total and the gift total are taken
		' as they are, and every other pay type is added into the not-invoiced total. Example:
		' rows 已開發票 500, 贈送 100, and two other types of 300 and 200 give A=500, DO=100, B=500.
		vSQL = "Select paytype, sum(amt) as sumamt from Dwnpay"
		vSQL += " Where CustNo = " & QuotStr(sCustNo)
		vSQL += " group by paytype "
		rs = moCntVIP.Execute(vSQL)
		Do While rs.EOF = False
			sPayType = rs("paytype") & ""
			If sPayType = "已開發票" Then
				dBalAmtA = Val(rs("sumamt") & "")
			ElseIf sPayType = "贈送" Then
				dBalAmtDO = Val(rs("sumamt") & "")
			Else
				dBalAmtB = dBalAmtB + Val(rs("sumamt") & "")
			End If
			rs.MoveNext()
		Loop

		s = "會員編號:" & sCustNo & vbCrLf
		s += "會員姓名:" & sCustName & vbCrLf
		s += "已開發票餘額:" & FormatFS(dBalAmtA, gAmtFmt) & vbCrLf
		s += "未開發票餘額:" & FormatFS(dBalAmtB, gAmtFmt) & vbCrLf
		s += "贈送餘額:" & FormatFS(dBalAmtDO, gAmtFmt) & vbCrLf
		Call frmMsg.ShowMsg(s)

		psCustName = sCustName
		psCustNo = sCustNo

		VIPQuery = True '查詢成功
' Every path after a successful connect ends here, including not-found, cancelled and error paths,
' and the connection is closed.
L0:
		On Error Resume Next
		moCntVIP.Close() '關閉予OL03連線
		moCntVIP = Nothing
		Exit Function
L1:
		ErrorProc("bmFitsCRM_VIPQuery")
		Resume L0
	End Function

	''' <summary>
	''' 查詢特定會員的抵扣金額餘額
	''' </summary>
	''' <param name="psCustNo">會員編號, 不能為空值</param>
	''' <param name="psCustName">回傳參數,會員名稱</param>
	Public Function VIPQuery_Deduct(psCustNo As String, Optional ByRef psCustName As String = "") As Boolean
		' Only confirms that the member exists and returns the name through psCustName; no balance
		' is read. psCustNo must be an exact member number, not search text.
		Dim rs As FitsRS
		Dim s As String
		Dim sCustName As String
		On Error GoTo L1
		VIPQuery_Deduct = False '預設為失敗
		If ConnectVIPHost() = False Then
			Exit Function
		End If

		vSQL = "Select * from Cust "
		vSQL += " Where CustNo = " & QuotStr(psCustNo)
		rs = moCntVIP.Execute(vSQL)

		If rs.EOF = True Then
			s = _T("無此會員編號:" & psCustNo)
			Call frmMsg.ShowMsg(s)
			GoTo L0
		End If

		sCustName = rs("CustName") & ""
		psCustName = sCustName
		VIPQuery_Deduct = True '查詢成功

		L0:
		On Error Resume Next
		moCntVIP.Close() '關閉予OL03連線
		moCntVIP = Nothing
		Exit Function
		L1:
		ErrorProc("bmFitsCRM_VIPQuery_Deduct")
		Resume L0
	End Function

	''' <summary>
	''' 在付完錢時OCheck還未搬到OCheckh 暫放置Rcheck 以方便計算有消費紀錄之會員編號 並更新Dwnpay檔內之帳單號碼 
	''' psChecNo : CheckNo
	''' </summary>
	Public Function DoUploadCRM_Data(psCustNo As String, psCheckNo As String) As Boolean
		' Publishes one paid bill for member psCustNo to the member database in a fixed order.
		' First it re-keys today's Dwnpay rows from table name to bill number, then replaces the
		' bill's sales lines, then writes one payment row per tender, and finally inserts or
		' updates the Rcheck summary.
		Dim rs As FitsRS
		Dim oRCheck As RCheck
		Dim sTblName As String
		Dim sInvNo As String
		Dim dCheckAmt As Decimal
		Dim dCashAmt As Decimal
		Dim dPayAmt1 As Decimal
		Dim dPayAmt2 As Decimal
		Dim dPayAmt3 As Decimal
		Dim dPayAmt4 As Decimal

		Dim dCustTotal As Decimal
		Dim sBillTime As String

		Dim sPayType As String
		Dim sPayType1 As String
		Dim sPayType2 As String
		Dim sPayType3 As String
		Dim sPayType4 As String

		Dim sOtherPayTypeDscp As String

		Dim rsTmp As FitsRS
		Dim oVOrderI As New VIP_ORDERI  '會員消費明細資料
		On Error GoTo L1
		sTblName = ""
		sInvNo = ""
		DoUploadCRM_Data = False '預設為失敗
		If ConnectVIPHost() = False Then
			Exit Function
		End If

		'取得桌名
		vSQL = "select tblname from orderh"
		vSQL += " Where checkno = " & QuotStr(psCheckNo)
		rsTmp = goFC.ExecuteSet(vSQL)
		If rsTmp.EOF = False Then
			sTblName = rsTmp("tblname") & ""
		End If

		'取得發票號碼
		vSQL = "select InvNo from Invoice"
		vSQL += " Where checkno = " & QuotStr(psCheckNo)
		rsTmp = goFC.ExecuteSet(vSQL)
		If rsTmp.EOF = False Then
			sInvNo = rsTmp("InvNo") & ""
		End If

		'更新vip資料庫dwnpay檔的帳單號碼項
		vSQL = "update DwnPay set checkNo = " & QuotStr(psCheckNo)
		vSQL += " ,invno = " & QuotStr(sInvNo)
		vSQL += " Where checkNo = " & QuotStr(sTblName)
		vSQL += " And opdate = " & QuotDate(gOPDate)
		moCntVIP.Execute(vSQL)
		DoEvents()
		Pause(0.2)

		'刪除VIP資料庫OrderI檔案中同日期,帳號,帳單之資料
		vSQL = "delete from orderi"
		vSQL += " Where CustNo = " & QuotStr(psCustNo)
		vSQL += " And CheckNo = " & QuotStr(psCheckNo)
		vSQL += " And opdate = " & QuotDate(gOPDate)
		moCntVIP.Execute(vSQL)

		'將結帳資料寫入VIP資料庫OrderI檔 前端已先將actType過濾在單尾再寫入帳單輸入檔
		vSQL = "Select * from orderi"
		vSQL += " Where refCheckNo = " & QuotStr(psCheckNo)  '前端已將單頭及單身之帳單號碼置換
		vSQL += " And opdate is null "                      '尚未寫入之記錄
		rs = goFC.ExecuteSet(vSQL)

		' One VIP_ORDERI object is reused for every row, and each field is overwritten before
		' AddNew. A failed insert is only logged, so the remaining lines still upload.
		Do While rs.EOF = False
			oVOrderI.OPDate = gOPDate
			oVOrderI.TypeNo = rs("TypeNo") & ""
			oVOrderI.ListNo = CLng(rs("ListNo") & "")
			oVOrderI.ItemName = rs("ItemName") & ""
			oVOrderI.ItemType = rs("ItemType") & ""
			oVOrderI.Price = rs("Price") & ""
			oVOrderI.Qty = rs("qty") & ""
			oVOrderI.Amt = rs("Amt") & ""
			oVOrderI.PriceType = rs("PriceType") & ""
			oVOrderI.PriceCap = rs("PriceCap") & ""
			oVOrderI.POSID = rs("POSID") & ""
			oVOrderI.DelMark = rs("DelMark") & ""
			oVOrderI.Remark = rs("Remark") & ""
			oVOrderI.StoreID = rs("StoreID") & ""
			oVOrderI.OrderUserID = rs("OrderUserID") & ""
			oVOrderI.ItemCode = rs("ItemCode") & ""
			oVOrderI.CheckNo = rs("RefCheckNo") & "" 'OrderI原帳單號
			oVOrderI.ServType = rs("ServType") & ""
			oVOrderI.CustNo = psCustNo
			If oVOrderI.AddNew(moCntVIP) = False Then
				WriteLog("新增vip明細失敗!帳單:" & psCheckNo & "/Item:" & oVOrderI.ItemName & "/會員:" & psCustNo)
			End If
			rs.MoveNext()
		Loop

		'將付錢後的主檔資料轉到OLCA之Rcheck資料檔中
		dCashAmt = 0
		dCheckAmt = 0
		dPayAmt1 = 0
		dPayAmt2 = 0
		dPayAmt3 = 0
		dPayAmt4 = 0
		vSQL = "select paytype, cashamt, checkamt, payamt1, payamt2, payamt3, payamt4, billtime, custtotal from ocheck"
		vSQL += " Where VIPNo = " & QuotStr(psCustNo)
		vSQL += " And CheckNo = " & QuotStr(psCheckNo)
		rs = goFC.ExecuteSet(vSQL)
		If rs.EOF = False Then
			sPayType = rs("PayType") & ""
			dCashAmt = rs("CashAmt") & ""
			dCheckAmt = rs("CheckAmt") & ""
			dPayAmt1 = rs("PayAmt1") & ""
			dPayAmt2 = rs("PayAmt2") & ""
			dPayAmt3 = rs("PayAmt3") & ""
			dPayAmt4 = rs("PayAmt4") & ""
			sBillTime = rs("BillTime") & ""
			dCustTotal = rs("CustTotal") & ""
		End If
		'若是刷卡進入非固定幣別時,將付款明細列印於付款明細中
		If bmBK3.getMainPayType(sPayType1, sPayType2, sPayType3, sPayType4) = False Then
			sPayType1 = ""
			sPayType2 = ""
			sPayType3 = ""
			sPayType4 = ""
		End If

		'依付錢的種類寫入vip付款檔中
		'現金
		If dCashAmt > 0 Then
			Call WritePayment(psCustNo, "", dCashAmt, "現金", psCheckNo)
		End If
		'第1主要付錢
		If dPayAmt1 > 0 Then
			Call WritePayment(psCustNo, "1", dPayAmt1, sPayType1, psCheckNo)
		End If
		'第2主要付錢
		If dPayAmt2 > 0 Then
			Call WritePayment(psCustNo, "2", dPayAmt2, sPayType2, psCheckNo)
		End If
		'第3主要付錢
		If dPayAmt3 > 0 Then
			Call WritePayment(psCustNo, "3", dPayAmt3, sPayType3, psCheckNo)
		End If
		'第4主要付錢
		If dPayAmt4 > 0 Then
			Call WritePayment(psCustNo, "4", dPayAmt4, sPayType4, psCheckNo)
		End If
		'其他付款:最後一次付的其他付錢 (只可能有一次) 
		' 要排除在所有主要付錢及找錢(負數不計入),之後的剩餘才可能是非固定幣別的付錢金額(正數)
		If ValFS(CStr(dCheckAmt - dCashAmt - dPayAmt1 - dPayAmt2 - dPayAmt3 - dPayAmt4)) > 0 Then  '最後一次付的其他付錢 (只可能有一次)
			'此科目之意義同dpay
			If goFC.GetCodeDscp("PayType", sPayType, sOtherPayTypeDscp) = False Then
				sOtherPayTypeDscp = ""
			End If
			Call WritePayment(psCustNo, sPayType, dCheckAmt - dCashAmt - dPayAmt1 - dPayAmt2 - dPayAmt3 - dPayAmt4, sOtherPayTypeDscp, psCheckNo)
		End If

		' Rcheck keeps one summary per member, table and day. A new row is inserted when none
		' exists. Otherwise the existing row gets this bill's time, number and amount, while
		' CustTotal, StoreID and UserID keep their first values.
		oRCheck = New RCheck
		vSQL = "select * from Rcheck"
		vSQL += " Where CustNo = " & QuotStr(psCustNo)
		vSQL += " And TblName = " & QuotStr(sTblName)
		vSQL += " And opdate = " & QuotDate(gOPDate)
		rs = moCntVIP.ExecuteSet(vSQL)
		If rs.EOF = True Then
			oRCheck.CheckNo = psCheckNo
			oRCheck.Custno = psCustNo
			oRCheck.OPDate = gOPDate
			oRCheck.BillTime = sBillTime
			oRCheck.TblName = sTblName
			oRCheck.CheckAmt = dCheckAmt
			oRCheck.CustTotal = dCustTotal
			oRCheck.StoreID = bmBK3.gStoreID
			oRCheck.UserID = gUserID
			If oRCheck.AddNew(moCntVIP) = False Then
				WriteLog("新增Rcheck失敗!帳單:" & psCheckNo & "/桌名:" & sTblName & "/會員:" & psCustNo)
			End If
		Else
			vSQL = "update rcheck set billtime = " & QuotStr(sBillTime)
			vSQL += " , checkno = " & QuotStr(psCheckNo)
			vSQL += " , checkamt = " & dCheckAmt
			vSQL += " where custno = " & QuotStr(psCustNo)
			vSQL += " and tblname = " & QuotStr(sTblName)
			vSQL += " and opdate = " & QuotDate(gOPDate)
			moCntVIP.Execute(vSQL)
		End If

		DoUploadCRM_Data = True '查詢成功

		L0:
		On Error Resume Next
		moCntVIP.Close() '關閉予OL03連線
		moCntVIP = Nothing
		Exit Function
		L1:
		ErrorProc("bmFitsCRM_UpdDwnPayCheckNo")
		Resume L0
	End Function

	''' <summary>
	''' 刪除銷售資料
	''' </summary>
	''' <remarks>缺少補齊刪除工作, 因為 DoUploadCRM_Data 會刪除 orderi, 但不會刪 orderh </remarks>
	Public Function DeleteSales(psCustNo As String, psCheckNo As String, Optional psOpdate As String = "") As Boolean
		' Removes only the member's uploaded sales lines for one bill, leaving Dwnpay, Payment and
		' Rcheck rows untouched. An empty psOpdate falls back to the current business date
		' gOPDate.
		On Error GoTo L1
		DeleteSales = False '預設為失敗
		If ConnectVIPHost() = False Then
			Exit Function
		End If

		vSQL = "delete from orderi"
		vSQL += " Where CustNo = " & QuotStr(psCustNo)
		vSQL += " And CheckNo = " & QuotStr(psCheckNo)
		If psOpdate <> "" Then
			vSQL += " And opdate = " & QuotDate(psOpdate)
		Else
			vSQL += " And opdate = " & QuotDate(gOPDate)
		End If

		moCntVIP.Execute(vSQL)
		DeleteSales = True '刪除成功

		L0:
		On Error Resume Next
		moCntVIP.Close() '關閉予OL03連線
		moCntVIP = Nothing
		Exit Function
		L1:
		ErrorProc("bmFitsCRM_DeleteSales")
		Resume L0
	End Function

	''' <summary>
	''' 查詢VIP-特定VIP帳號之目前佘額(加總所有Dwnpay-不分開立發票及未開立發票)
	''' </summary>
	Public Function VIPQueryBalanceAmt(psCustNo As String, ByRef pdBalAmtA As Decimal, ByRef pbBalAmtB As Decimal, ByRef pbBalAmtDO As Decimal) As Boolean
		' Uses the same pay-type split as VIPQuery: invoiced, gift, and all other pay types summed
		' together. The ByRef outputs are assigned only after the loop completes, so after an
		' error they keep the caller's values.
		Dim dBalAmtA As Decimal
		Dim dBalAmtB As Decimal
		Dim dBalAmtDO As Decimal
		Dim rs As FitsRS
		Dim sPayType As String
		On Error GoTo L1
		VIPQueryBalanceAmt = False '預設為失敗
		If ConnectVIPHost() = False Then
			Exit Function
		End If

		dBalAmtA = 0
		dBalAmtB = 0
		dBalAmtDO = 0

		vSQL = "Select paytype, sum(amt) as sumamt from Dwnpay"
		vSQL += " Where CustNo = " & QuotStr(psCustNo)
		vSQL += " group by paytype "
		rs = moCntVIP.Execute(vSQL)
		Do While rs.EOF = False
			sPayType = rs("paytype") & ""
			If sPayType = "已開發票" Then
				' Assigned rather than added, because group by yields at most one row for this pay
				' type.
				dBalAmtA = Val(rs("sumamt") & "")
			ElseIf sPayType = "贈送" Then
				dBalAmtDO = Val(rs("sumamt") & "")
			Else
				dBalAmtB = dBalAmtB + Val(rs("sumamt") & "")
			End If
			rs.MoveNext()
		Loop

		pdBalAmtA = dBalAmtA
		pbBalAmtB = dBalAmtB
		pbBalAmtDO = dBalAmtDO
		VIPQueryBalanceAmt = True '查詢成功

		L0:
		On Error Resume Next
		moCntVIP.Close() '關閉予OL03連線
		moCntVIP = Nothing
		Exit Function
		L1:
		ErrorProc("bmFitsCRM_VIPQueryBalanceAmt")
		Resume L0
	End Function

	''' <summary>
	''' VIPQueryForCheck
	''' </summary>
	Public Function VIPQueryForCheck(psCustNo As String, ByRef psVIPName As String, ByRef pdAddAmt As Decimal,
									 ByRef pdDeductAmt As Decimal, ByRef pdBalAmt As Decimal, ByRef pdBalAmtInv As Decimal,
									 ByRef pdBalAmtNoInv As Decimal) As Boolean
		' Outputs are filled step by step, so an error partway through can leave earlier outputs
		' already set. psVIPName is left unchanged when the member is not found.
		Dim rs As FitsRS
		Dim sPayType As String
		On Error GoTo L1
		VIPQueryForCheck = False '預設為失敗
		If ConnectVIPHost() = False Then
			Exit Function
		End If

		vSQL = "Select * from Cust "
		vSQL += " Where CustNo = " & QuotStr(psCustNo)
		rs = moCntVIP.Execute(vSQL)
		If rs.EOF = False Then
			psVIPName = rs("CustName") & ""
		End If

		' Top-ups (amt >= 0) and deductions (amt < 0) are summed separately, and the deduction sum
		' is negated into a positive figure. Example: rows of 1000, 500 and -300 give add 1500,
		' deduct 300 and balance 1200. Voided rows have amt 0 and add nothing.
		vSQL = "Select sum(amt) as sumamt from Dwnpay"
		vSQL += " Where CustNo = " & QuotStr(psCustNo)
		vSQL += " and amt >= 0 "
		rs = moCntVIP.Execute(vSQL)
		If rs.EOF = False Then
			pdAddAmt = ValFS(rs("sumamt") & "")
		End If

		vSQL = "Select sum(amt) as sumamt from Dwnpay"
		vSQL += " Where CustNo = " & QuotStr(psCustNo)
		vSQL += " and amt < 0 "
		rs = moCntVIP.Execute(vSQL)
		If rs.EOF = False Then
			pdDeductAmt = ValFS(rs("sumamt") & "") * -1
		End If

		pdBalAmt = pdAddAmt - pdDeductAmt

		Dim dAmtA As Decimal
		Dim dAmtB As Decimal
		dAmtA = 0
		dAmtB = 0
		' Unlike VIPQuery and VIPQueryBalanceAmt, gift rows here fall into the not-invoiced total.
		' As a result, pdBalAmtInv plus pdBalAmtNoInv equals the full signed sum, the same as
		' pdBalAmt.
		vSQL = "Select paytype, sum(amt) as sumamt from Dwnpay"
		vSQL += " Where CustNo = " & QuotStr(psCustNo)
		vSQL += " group by paytype "
		rs = moCntVIP.Execute(vSQL)
		Do While rs.EOF = False
			sPayType = rs("paytype") & ""
			If sPayType = "已開發票" Then
				dAmtA = Val(rs("sumamt") & "")
			Else
				dAmtB = dAmtB + Val(rs("sumamt") & "")
			End If
			rs.MoveNext()
		Loop

		pdBalAmtInv = dAmtA
		pdBalAmtNoInv = dAmtB
		VIPQueryForCheck = True '查詢成功

		L0:
		On Error Resume Next
		moCntVIP.Close() '關閉予OL03連線
		moCntVIP = Nothing
		Exit Function
		L1:
		ErrorProc("bmFitsCRM_VIPQueryForCheck")
		Resume L0
	End Function

	''' <summary>
	''' 加購金額
	''' </summary>
	Public Function VIPAddAmt(psCustNo As String, psPayType As String, pdAmt As Decimal, Optional psCheckNo As String = "") As Boolean
		' Adds one Dwnpay row for an existing member, using the amount as given; the sign of pdAmt
		' is not checked. psCheckNo may be left empty for a top-up made outside a bill.
		Dim rs As FitsRS
		Dim s As String
		Dim oDwnpay As Dwnpay
		On Error GoTo L1
		VIPAddAmt = False '預設為失敗
		oDwnpay = New Dwnpay
		If ConnectVIPHost() = False Then
			Exit Function
		End If

		vSQL = "Select * from Cust "
		vSQL += " Where CustNo = " & QuotStr(psCustNo)
		rs = moCntVIP.Execute(vSQL)
		If rs.EOF = True Then
			s = "無此會員編號:" & psCustNo
			frmMsg.ShowMsg(s)
			GoTo L0
		End If

		oDwnpay.Custno = psCustNo
		oDwnpay.OPDate = gOPDate
		oDwnpay.Paytype = psPayType
		oDwnpay.UserID = gUserID
		oDwnpay.Amt = pdAmt
		oDwnpay.CheckNo = psCheckNo
		oDwnpay.Remark = "加購"
		If oDwnpay.AddNew(moCntVIP) = False Then
			s = "會員加購失敗,請重新操作"
			frmMsg.ShowMsg(s)
			Exit Function
		End If

		VIPAddAmt = True

		L0:
		On Error Resume Next
		moCntVIP.Close() '關閉予OL03連線
		moCntVIP = Nothing
		Exit Function
		L1:
		ErrorProc("bmFitsCRM_VIPAddAmt")
		Resume L0
	End Function

	''' <summary>
	''' 抵扣金額
	''' </summary>
	''' <param name="psCustNo">會員編號</param>
	''' <param name="psPayType">付款類型</param>
	''' <param name="pdDeductAmt">抵扣金額</param>
	''' <param name="psOrderDid">CheckNo-version</param>
	Public Function VIPDeductAmt(psCustNo As String, psPayType As String, pdDeductAmt As Decimal, psOrderDid As String) As Boolean
		' Records a deduction as a negative Dwnpay row. pdDeductAmt is passed as a positive amount
		' and negated here, so 150 becomes -150. Neither the member's existence nor the balance is
		' checked.
		Dim i As Integer
		Dim s As String
		Dim dAmt As Decimal
		Dim sPayType As String
		Dim sOrderDid As String
		Dim sCustNo As String
		Dim sCheckNo As String
		Dim oDwnpay As Dwnpay
		On Error GoTo L1
		oDwnpay = New Dwnpay
		dAmt = pdDeductAmt * -1
		sPayType = psPayType
		sOrderDid = psOrderDid
		sCustNo = psCustNo

		VIPDeductAmt = False '預設為失敗
		If ConnectVIPHost() = False Then
			Exit Function
		End If

		' psOrderDid is read as bill number, dash, version, and only the part before the first
		' dash is kept: "A123-2" gives i=5 and "A123". Without a dash, i is 0 and Mid receives
		' length -1, which raises an error that goes to L1 and returns False.
		i = InStr(sOrderDid, "-")
		sCheckNo = Mid(sOrderDid, 1, i - 1)

		oDwnpay.CheckNo = sCheckNo
		oDwnpay.Custno = sCustNo
		oDwnpay.OPDate = gOPDate
		oDwnpay.Amt = dAmt
		oDwnpay.Paytype = sPayType
		oDwnpay.UserID = gUserID
		oDwnpay.Remark = "抵扣"
		If oDwnpay.AddNew(moCntVIP) = False Then
			s = "會員抵扣失敗"
			WriteLog(gPOSID & "_OrderPid" & sOrderDid & s)
			Call frmMsg.ShowMsg(s)
			Exit Function
		End If
		VIPDeductAmt = True

L0:
		On Error Resume Next
		moCntVIP.Close() '關閉予OL03連線
		moCntVIP = Nothing
		Exit Function
L1:
		ErrorProc("bmFitsCRM_VIPDeductAmt")
		Resume L0
	End Function

	''' <summary>
	''' VIPDwnPay_Void
	''' </summary>
	Public Function VIPDwnPay_Void(psCustNo As String, Optional psCheckNo As String = "", Optional psOpdate As String = "", Optional pdAmt As Decimal = 0, Optional psPayType As String = "") As Boolean
		' Voids Dwnpay rows by setting Amt to 0 instead of deleting them, and keeps the old amount
		' in Remark. Because balances are sums of Amt, a voided row drops out of every balance
		' query here.
		Dim rs As FitsRS
		Dim s As String
		Dim sDate As String
		Dim dAmt As Decimal
		Dim iRno As Integer
		On Error GoTo L1
		VIPDwnPay_Void = False '預設為失敗
		If ConnectVIPHost() = False Then
			Exit Function
		End If

		' Each optional filter is added only when it is given. A pdAmt of 0 means no amount
		' filter, so with only psCustNo every Dwnpay row of the member is voided.
		vSQL = "Select * from Dwnpay "
		vSQL += " Where CustNo = " & QuotStr(psCustNo)
		If psCheckNo <> "" Then
			vSQL += " and Checkno = " & QuotStr(psCheckNo)
		End If
		If psOpdate <> "" Then
			vSQL += " and Opdate = " & QuotDate(psOpdate)
		End If
		If pdAmt <> 0 Then
			vSQL += " and Amt = " & pdAmt
		End If
		If psPayType <> "" Then
			vSQL += " and PayType = " & QuotStr(psPayType)
		End If

		rs = moCntVIP.Execute(vSQL)

		Do While rs.EOF = False
			dAmt = rs("Amt") & ""
			iRno = rs("Rno") & ""
			'dbo.ODwnPay的備註欄只有200字
			s = "作廢:原金額" & dAmt & "|備註:" & rs("Remark")
			If Len(s) > 100 Then
				vMsg = _T("備份欄位過長") & "!!"
				s = Left(s, 100)
				WriteLog("DwnPay作廢備份欄位過長已縮小為40碼" & psCheckNo)
			End If

			' Each matching row is updated on its own by RNo while the selected rows are still
			' being read.
			sDate = moCntVIP.GetDateString
			vSQL = "UPDATE Dwnpay SET Amt = 0"
			vSQL += " , Remark = " & QuotStr(s)
			vSQL += " , Upduserid = " & QuotStr(gUserID)
			vSQL += " , UpdDate = " & sDate
			vSQL += " WHERE RNo = " & iRno
			moCntVIP.Execute(vSQL)

			WriteLog(gPOSID & "_DwnPay作廢-會員:" & psCustNo & "/帳單:" & psCheckNo)
			rs.MoveNext()
		Loop

		VIPDwnPay_Void = True

		L0:
		On Error Resume Next
		moCntVIP.Close() '關閉予OL03連線
		moCntVIP = Nothing
		Exit Function
		L1:
		ErrorProc("bmFitsCRM_VIPDwnPay_Void")
		Resume L0
	End Function

	''' <summary>
	''' VIPDwnPay_VoidByCheck
	''' </summary>
	Public Function VIPDwnPay_VoidByCheck(psCheckNo As String, psOpdate As String) As Boolean
		' Voids rows the same way as VIPDwnPay_Void, but for every member's rows of one bill and
		' date, so both arguments are required. Each row's own CustNo is logged.
		Dim rs As FitsRS
		Dim s As String
		Dim sDate As String
		Dim dAmt As Decimal
		Dim dRno As Decimal
		Dim sCustNo As String
		On Error GoTo L1
		VIPDwnPay_VoidByCheck = False '預設為失敗
		If ConnectVIPHost() = False Then
			Exit Function
		End If

		vSQL = "Select * from Dwnpay "
		vSQL += " Where Checkno = " & QuotStr(psCheckNo)
		vSQL += " and Opdate = " & QuotDate(psOpdate)

		rs = moCntVIP.Execute(vSQL)

		Do While rs.EOF = False
			dAmt = rs("Amt") & ""
			dRno = rs("Rno") & ""
			sCustNo = rs("CustNo") & ""
			'dbo.ODwnPay的備註欄只有200字
			s = "作廢:原金額" & dAmt & "|備註:" & rs("Remark")
			If Len(s) > 100 Then
				vMsg = _T("備份欄位過長") & "!!"
				s = Left(s, 100)
				WriteLog("DwnPay作廢備份欄位過長已縮小為100碼" & psCheckNo)
			End If

			sDate = moCntVIP.GetDateString
			vSQL = "UPDATE Dwnpay SET Amt = 0"
			vSQL += " , Remark = " & QuotStr(s)
			vSQL += " , Upduserid = " & QuotStr(gUserID)
			vSQL += " , UpdDate = " & sDate
			vSQL += " WHERE RNo = " & dRno
			moCntVIP.Execute(vSQL)

			WriteLog(gPOSID & "_DwnPay作廢-會員:" & sCustNo & "/帳單:" & psCheckNo & "/Rno:" & dRno)
			rs.MoveNext()
		Loop

		VIPDwnPay_VoidByCheck = True

		L0:
		On Error Resume Next
		moCntVIP.Close() '關閉予OL03連線
		moCntVIP = Nothing
		Exit Function
		L1:
		ErrorProc("bmFitsCRM_VIPDwnPay_VoidByCheck")
		Resume L0
	End Function

	''' <summary>
	''' WritePayment
	''' </summary>
	Public Function WritePayment(psCustNo As String, psPayType As String, pdAmt As Decimal, psPayDscp As String, psCheckNo As String) As Boolean
		' Uses moCntVIP without connecting or closing, so it must be called while a caller holds
		' the connection open, as DoUploadCRM_Data does. No OPDate is set on the payment row. It
		' returns True only when AddNew succeeds, and a failure is logged with the bill and
		' member.
		Dim s As String
		Dim oPayment As PAYMENT
		On Error GoTo L1
		WritePayment = False '預設為失敗
		oPayment = New PAYMENT
		oPayment.Custno = psCustNo
		oPayment.Paytype = psPayType
		oPayment.UserID = gUserID
		oPayment.PayAmt = pdAmt
		oPayment.CheckNo = psCheckNo
		oPayment.Remark = psPayDscp
		If oPayment.AddNew(moCntVIP) = False Then
			s = "帳單編號:" & psCheckNo & "/會員:" & psCustNo & " 寫入付款檔失敗"
			WriteLog(s)
		Else
			WritePayment = True
		End If

		L0:
		On Error Resume Next
		Exit Function
		L1:
		ErrorProc("bmFitsCRM_WritePayment")
		Resume L0
	End Function

End Module
