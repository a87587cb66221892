' Issues an invoice for a settled check. It takes the next number from the BK3/IP registry
' settings and works out the invoiced amount: the check total, minus payment types that get no
' invoice, adjusted by IA discount items, or an amount the operator typed. It stores an INVOICE
' record, fills moInvPrn with header, footer and payment text, and reads the check's open ORDERI
' rows. In electronic mode (gvInvE = "Y") it writes the e-invoice data and a text file, advances
' NextInvNo, LastInvNo and invLast.txt, prints, and starts InvPost.exe when numbers run out or
' CheckInvNOBENext asks for it; on a write failure it deletes the stored rows. In paper mode it
' advances the number as soon as the record is saved, and for multi-page output it stores one
' record per extra page.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Util

Partial Public Class fmAP03
	Inherits System.Windows.Forms.Form
	
	Private Function ProcInvoice(ByVal puOCheck As OCHECK, Optional ByVal pvChangeMsg As String = "", Optional ByVal pvCustBNo As String = "", Optional ByVal pvCardNo As String = "", Optional ByVal pvCardType As String = "", Optional ByVal pvTotalDscp As String = "", Optional ByVal pvBuyer As String = "", Optional ByVal pvHGONo As String = "") As Boolean
		'依帳單處理發票作業
		Dim vBottomLine1 As String
		Dim vBottomLine2 As String
		Dim vPayTypeDscp As String
		Dim vCashRemark As String
		Dim vVIPInfo As String
		Dim vDupDate As Object
		
		' Any runtime error jumps to ErrHand, which logs DspStr; DspStr is reset at each major
		' step so the log shows how far the method got.
		On Error GoTo ErrHand
		
		Dim Param1, Param2 As Decimal
		Dim iInvAmt As Decimal
		Dim vInvDate As Date
		Dim j As Integer
		Dim vPageCount As Integer
		Dim vItems As List(Of String)
		Dim rs As FitsRS
		Dim Str As String
		Dim DspStr As String = ""
		
		ProcInvoice = False
		
		Dim Msg As String
		Dim oINVOICE As New INVOICE
		Dim vUCardAmt As Decimal
		Dim vOKFlag, vWriteInvLastOK As Boolean
		Dim vHGONo As String
		Dim vInvNPrintAmt2, zInvAmt As Decimal
		Dim vInvoiceNo As String = ""
		
		vOKFlag = False
		vWriteInvLastOK = False
		vSQL = ""
		vHGONo = pvHGONo
		
		Dim vOrgInvNo, vTmp As String
		Dim vNoInvAmt As Decimal
		Dim vNoInvPayType, vPrintDetail, zDscp As String
		Dim vRowCount As Long
		Dim zServType As Object
		Dim zSCharge As Decimal
		Dim vInvTotalDscp, vSQL2 As String
		Dim vTotalDscp As String = pvTotalDscp
		
		Dim vLastInvNo, vNextInvNo, vItem As String
		Dim vNextNo As Long
		Dim vNoPrintCarrier As String
		Dim m As Integer
		
		' An empty NextInvNo stops the method before anything is written; the message differs for
		' electronic mode.
		vInvoiceNo = GetSetting("BK3", "IP", "NextInvNo", "")
		
		If vInvoiceNo = "" Then
			
			If gvInvE = "Y" Then
				Str = "發票號碼已用完, 需取下一批號碼使用!!"
			Else
				Str = "沒有設定下一張發票號碼!!"
			End If
			
			Call frmMsg.ShowMsg(Str, "", False)
			GoTo ExitProc
			
		End If
		
		DspStr = "gvInvE=" & gvInvE
		
		If gvInvE = "Y" Then     '需要產生電子發票
			
			' In electronic mode a number already issued blocks the invoice; CheckNextNoDup
			' returns True and fills vDupDate with that earlier issue date.
			If CheckNextNoDup(vInvoiceNo, vDupDate) = True Then
				Str = "下一張發票號碼重覆!! 無法開立發票!!"
				Str = Str & vbCrLf & "號碼:" & vInvoiceNo & ", 開立日期:" & vDupDate
				Call frmMsg.ShowMsg(Str, "", False)
				Call WriteLog("ChecknextNoDup:" & vInvoiceNo)
				GoTo ExitProc
			End If
			
		End If
		
		
		vInvDate = CVDate(gOPDate)
		
		DspStr = "dOPDate=" & vInvDate
		
		' For type "3" the 5% tax is backed out of the tax-inclusive total: CheckAmt 1050 gives
		' Param2 = Round(1050 / 1.05) = 1000 net and Param1 = 50 tax. Other types take the tax
		' stored on the check. Param1 later becomes moInvPrn.TaxAdd.
		Select Case moInvPrn.InvType
			
			Case "3"
				'營業稅
				Param2 = System.Math.Round(System.Convert.ToDouble(puOCheck.CheckAmt) / 1.05, 0)
				Param1 = (puOCheck.CheckAmt) - Param2
				zServType = puOCheck.Service
				Param1 = Param1
			Case Else
				zServType = 0
				Param1 = puOCheck.Tax
		End Select
		
		vNoInvPayType = ""
		' NoInvPayType is a string of pay-type codes whose amounts are left out of the invoice; if
		' the parameter is missing, nothing is excluded.
		If Not GetParamValue("NoInvPayType", vNoInvPayType, Nothing) Then
			vNoInvPayType = ""
		End If
		
		vNoInvAmt = 0
		
		' If the check's PayType appears in the list, the whole check is excluded. Otherwise each
		' positive PayAmt1..4 is excluded when its digit appears: with list "24", PayAmt2 = 300
		' and PayAmt4 = 100 give vNoInvAmt = 400. InStr matches substrings, so a multi-character
		' PayType also matches inside a longer code.
		If vNoInvPayType <> "" Then
			If puOCheck.PayType <> "" And InStr(1, vNoInvPayType, puOCheck.PayType) > 0 Then
				vNoInvAmt = puOCheck.CheckAmt
			Else
				If puOCheck.PayAmt1 > 0 Then
					If InStr(1, vNoInvPayType, "1") > 0 Then
						vNoInvAmt = vNoInvAmt + puOCheck.PayAmt1
					End If
				End If
				If puOCheck.PayAmt2 > 0 Then
					If InStr(1, vNoInvPayType, "2") > 0 Then
						vNoInvAmt = vNoInvAmt + puOCheck.PayAmt2
					End If
				End If
				If puOCheck.PayAmt3 > 0 Then
					If InStr(1, vNoInvPayType, "3") > 0 Then
						vNoInvAmt = vNoInvAmt + puOCheck.PayAmt3
					End If
				End If
				If puOCheck.PayAmt4 > 0 Then
					If InStr(1, vNoInvPayType, "4") > 0 Then
						vNoInvAmt = vNoInvAmt + puOCheck.PayAmt4
					End If
				End If
			End If
		End If
		
		DspStr = "vNoInvAmt=" & vNoInvAmt
		
		Str = gPOSID & "_ProcInvoice:" & vInvoiceNo
		Call WriteLog(Str)
		
		oINVOICE.InvNo = vInvoiceNo
		oINVOICE.CheckNo = puOCheck.CheckNo
		oINVOICE.InvDate = gOPDate
		oINVOICE.InvMonth = FormatFS(vInvDate, "YYYYMM")
		oINVOICE.StoreID = gStoreID
		oINVOICE.UserID = "N:" & gUserID
		oINVOICE.POSID = gPOSID
		oINVOICE.BNo = lblInvBNo.Text
		oINVOICE.SCharge = puOCheck.Service
		
		' This is the starting amount; the IA adjustment, the clamp at zero and any
		' operator-entered amount below can still change it.
		oINVOICE.InvAmt = puOCheck.CheckAmt - vNoInvAmt
		oINVOICE.InvType = moInvPrn.InvType
		
		vUCardAmt = 0
		vInvNPrintAmt2 = 0
		
		' Sums the Amt of this check's IA rows that are still open (OPDate NULL). The negated sum,
		' vUCardAmt, is added to the invoice amount: a sum of -200 gives vUCardAmt = 200 and
		' raises InvAmt by 200.
		vSQL = "SELECT Sum(Amt) as SumAmt "
		vSQL = vSQL & " From ORDERI"
		vSQL = vSQL & " WHERE RefCheckNo =  " & QuotStr(oINVOICE.CheckNo, False)
		vSQL = vSQL & "   AND OPDate is NULL "
		vSQL = vSQL & "   AND ( ItemType = 'IA' ) "
		rs = FitsDB.goFC.Execute(vSQL, 0)
		
		If ValFS(rs("SumAmt") & "") <> 0 Then
			
			vUCardAmt = ValFS(rs("SumAmt") & "") * -1
			'檢查發票金額是否-優惠金額後稅額
			
			oINVOICE.InvAmt = oINVOICE.InvAmt + vUCardAmt
			
			' Same query, but leaving out items whose name contains 消費券. vUCardAmt -
			' vInvNPrintAmt2 is therefore the 消費券 portion, which is printed on the footer.
			vSQL = "SELECT Sum(Amt) as SumAmt "
			vSQL = vSQL & " From ORDERI"
			vSQL = vSQL & " WHERE RefCheckNo =  " & QuotStr(oINVOICE.CheckNo, False)
			vSQL = vSQL & "   AND OPDate is NULL "
			vSQL = vSQL & "   AND ( ItemType = 'IA' ) "
			vSQL = vSQL & "   AND itemname not like '%消費券%' "
			rs = FitsDB.goFC.Execute(vSQL, 0)
			If ValFS(rs("SumAmt") & "") <> 0 Then
				vInvNPrintAmt2 = ValFS(rs("SumAmt") & "") * -1
			Else
				vInvNPrintAmt2 = 0
			End If
			
			' With chkIA_AdjustTax = "Y", the tax Param1 is taken off the invoice amount, but only
			' when the non-券 IA amount is at least as large as that tax.
			If GetSetting("BK3", "IP", "chkIA_AdjustTax", "") = "Y" Then
				
				If vInvNPrintAmt2 >= ValFS(Param1) Then
					oINVOICE.InvAmt = oINVOICE.InvAmt - ValFS(Param1)
				End If
				
			End If
			
		Else
			
			vUCardAmt = 0
			oINVOICE.InvAmt = oINVOICE.InvAmt
			
		End If
		
		' A negative amount is logged and forced to 0, so it is never stored.
		If oINVOICE.InvAmt < 0 Then
			Str = "強制修改發票金額為0:" & oINVOICE.InvAmt
			Call WriteLog(Str)
			oINVOICE.InvAmt = 0
		End If
		
		' An empty PayType means cash and "X" means mixed payment. Any other code uses its
		' description, unless cash was also paid, in which case it is treated as mixed.
		' vCashRemark = "Y" selects the itemised footer further down.
		Select Case puOCheck.PayType
			Case ""
				oINVOICE.Remark = "現收"
				vPayTypeDscp = "現金"
			Case "X" '複式付款
				oINVOICE.Remark = "複式付款"
				vCashRemark = "Y"
				
			Case Else
				FitsDB.goFC.GetCodeDscp("PayType", puOCheck.PayType, vPayTypeDscp)
				If ValFS(puOCheck.CashAmt) > 0 Then
					oINVOICE.Remark = "複式付款"
					vCashRemark = "Y"
				Else
					oINVOICE.Remark = vPayTypeDscp
				End If
		End Select
		
		oINVOICE.CardType = pvCardType
		' A card number replaces the remark with "C/N:" plus the full number; the print and
		' text-file steps below test this prefix to show only the last four digits. The card type
		' is derived from the number when none was passed in.
		If pvCardNo <> "" Then
			oINVOICE.Remark = "C/N:" & pvCardNo
			If pvCardType = "" Then
				oINVOICE.CardType = GetCreditCardType(pvCardNo)
			End If
		End If
		
		iInvAmt = 0
		
		' An amount typed on the e-invoice form (fmInvE) or the paper form (fmInvSet) overrides
		' every computed amount and is logged. iInvAmt is also passed to saveInvE.
		If gvInvE <> "" Then
			If fmInvE.txtInvAmt.Text <> "" Then
				iInvAmt = ValFS(fmInvE.txtInvAmt.Text)
				oINVOICE.InvAmt = iInvAmt
				
				Str = "帳單金額:" & puOCheck.CheckAmt & ", 設定發票金額:" & oINVOICE.InvAmt
				Call WriteLog(Str)
				Call WriteAPLog(App.EXEName, "發票列印", Str, Nothing)
				
			End If
			
		Else
			If fmInvSet.txtInvAmt.Text <> "" Then
				iInvAmt = ValFS(fmInvSet.txtInvAmt.Text)
				oINVOICE.InvAmt = iInvAmt
				
				Str = "帳單金額:" & puOCheck.CheckAmt & ", 設定發票金額:" & oINVOICE.InvAmt
				Call WriteLog(Str)
				Call WriteAPLog(App.EXEName, "發票列印", Str, Nothing)
				
			End If
			
		End If
		
		' Only with mvInvNoPrintAmt0 = "Y": a zero or negative amount ends the method before any
		' record is stored.
		If mvInvNoPrintAmt0 = "Y" Then    '若帳單金額與續頁之帳單金額為零,則不要印發票
			
			If oINVOICE.InvAmt <= 0 Then
				Str = "交易金額為" & oINVOICE.InvAmt & ", 不印發票."
				Call WriteAPLog(App.EXEName, "發票列印", Str, Nothing)
				GoTo ExitProc
			End If
			
		End If
		
		' From here on an INVOICE row exists, so the electronic failure paths below delete it
		' again by number.
		If oINVOICE.AddNew(FitsDB.goFC) = False Then
			Str = "發票檔無法存入, 發票號碼: " & oINVOICE.InvNo
			Call frmMsg.ShowMsg(Str, "", False)
			GoTo ExitProc
		End If
		
		DspStr = "uINVOICE.AddNew OK"
		vOKFlag = True
		
		If gvInvE = "" Then  '非電子發票作業
			' Paper numbers are a two-letter prefix plus an 8-digit serial: "AB00001234" becomes
			' 1235 and then "AB00001235". Paper mode saves the next number now; electronic mode
			' advances only after the text file is written.
			vInvoiceNo = Mid(oINVOICE.InvNo, 3)
			vInvoiceNo = CLng(vInvoiceNo) + 1
			vInvoiceNo = LeftFS(oINVOICE.InvNo, 2) & FixLenRightWith0(vInvoiceNo, 8)
			SaveSetting("BK3", "IP", "NextInvNo", vInvoiceNo)
		End If
		
		Str = "發票檔存入,列印發票中..."
		Call DisplblMsg(lblMsg, Str, 0)
		
		' The mixed-payment footer lists cash and each positive PayAmt with its description, using
		' 付款n when the code lookup fails, and ends with the 消費券 portion if it is positive.
		If vCashRemark = "Y" Then '複式付款
			If ValFS(puOCheck.CashAmt) > 0 Then vBottomLine1 = "現金" & puOCheck.CashAmt & " "
			If ValFS(puOCheck.PayAmt1) > 0 Then
				If Not FitsDB.goFC.GetCodeDscp("PayType", "1", vPayTypeDscp) Then
					vPayTypeDscp = "付款1"
				End If
				vBottomLine1 = vBottomLine1 & vPayTypeDscp & puOCheck.PayAmt1 & " "
			End If
			If ValFS(puOCheck.PayAmt2) > 0 Then
				If Not FitsDB.goFC.GetCodeDscp("PayType", "2", vPayTypeDscp) Then
					vPayTypeDscp = "付款2"
				End If
				vBottomLine1 = vBottomLine1 & vPayTypeDscp & puOCheck.PayAmt2 & " "
			End If
			If ValFS(puOCheck.PayAmt3) > 0 Then
				If Not FitsDB.goFC.GetCodeDscp("PayType", "3", vPayTypeDscp) Then
					vPayTypeDscp = "付款3"
				End If
				vBottomLine1 = vBottomLine1 & vPayTypeDscp & puOCheck.PayAmt3 & " "
			End If
			If ValFS(puOCheck.PayAmt4) > 0 Then
				If Not FitsDB.goFC.GetCodeDscp("PayType", "4", vPayTypeDscp) Then
					vPayTypeDscp = "付款4"
				End If
				vBottomLine1 = vBottomLine1 & vPayTypeDscp & puOCheck.PayAmt4 & " "
			End If
			If vUCardAmt - vInvNPrintAmt2 > 0 Then
				vBottomLine1 = vBottomLine1 & "消費券" & vUCardAmt - vInvNPrintAmt2 & ""
			End If
		Else
			' For a single payment method the footer is that description followed by the check
			' amount, plus the 消費券 portion when positive.
			If ValFS(puOCheck.CheckAmt) <> 0 Then vBottomLine1 = vPayTypeDscp & "" & puOCheck.CheckAmt Else vBottomLine1 = ""
			If vUCardAmt - vInvNPrintAmt2 > 0 Then vBottomLine1 = vBottomLine1 & " 消費券" & vUCardAmt - vInvNPrintAmt2 & ""
		End If
		
		DspStr = "vBottomLine1=" & vBottomLine1
		
		If gvCustCheckType = "6" And puOCheck.VIPNO <> "" Then
			If vUCardAmt <> 0 Then
				vBottomLine1 = "消費券" & vUCardAmt & " 會員:" & puOCheck.VIPNO
			Else
				vBottomLine1 = "會員:" & puOCheck.VIPNO
			End If
		Else
			vBottomLine2 = pvChangeMsg
		End If
		
		If puOCheck.VIPNO <> "" Then
			vVIPInfo = "VIP:" & puOCheck.VIPNO
		End If
		moInvPrn.VIPInfo = vVIPInfo
		moInvPrn.HGONo = vHGONo
		
		moInvPrn.InvNO = oINVOICE.InvNo
		DspStr = "moInvPrn.InvNo=" & moInvPrn.InvNO
		moInvPrn.InvDate = gOPDate
		moInvPrn.StoreID = oINVOICE.StoreID
		moInvPrn.UserID = oINVOICE.UserID
		moInvPrn.POSID = oINVOICE.POSID
		moInvPrn.BNo = oINVOICE.BNo
		moInvPrn.CheckNo = oINVOICE.CheckNo
		moInvPrn.TblName = msTblName
		moInvPrn.SCharge = oINVOICE.SCharge
		moInvPrn.InvAmt = oINVOICE.InvAmt
		moInvPrn.Discount = puOCheck.Discount
		moInvPrn.TaxAdd = Param1
		moInvPrn.OrderAmt = puOCheck.OrderAmt
		moInvPrn.Cash = 0
		moInvPrn.Change = 0
		moInvPrn.BottomLine1 = vBottomLine1
		moInvPrn.BottomLine2 = vBottomLine2
		moInvPrn.Remark = ""
		' Masks the card number: "C/N:1234567812345678" prints as "C/N:XXXX-XXXX-XXXX-5678", while
		' a bare "C/N:" prints unchanged.
		If LeftFS(oINVOICE.Remark, 4) = "C/N:" Then
			If Len(oINVOICE.Remark) > 4 Then
				moInvPrn.Remark = "C/N:XXXX-XXXX-XXXX-" & RightFS(oINVOICE.Remark, 4)
			Else
				moInvPrn.Remark = oINVOICE.Remark
			End If
		End If
		DspStr = "moInvPrn.Remark=" & moInvPrn.Remark
		moInvPrn.InvE_UCardLine_1 = ""
		moInvPrn.InvE_UCardLine_2 = ""
		moInvPrn.InvE_UCardLine_3 = ""
		moInvPrn.InvE_UCardLine_4 = ""
		moInvPrn.InvE_UCardLine_5 = ""
		'增加台新信用卡訊息 2016/11/17
		If miUCardPay3_LogRNo > 0 Then
			moInvPrn.Remark = fmUCardPay3.INV_UCARDMSG_1
			moInvPrn.BottomLine1 = fmUCardPay3.INV_UCARDMSG_2
			moInvPrn.BottomLine2 = fmUCardPay3.INV_UCARDMSG_3
			moInvPrn.InvE_UCardLine_1 = fmUCardPay3.INVE_UCARDMSG_1
			moInvPrn.InvE_UCardLine_2 = fmUCardPay3.INVE_UCARDMSG_2
			moInvPrn.InvE_UCardLine_3 = fmUCardPay3.INVE_UCARDMSG_3
			moInvPrn.InvE_UCardLine_4 = fmUCardPay3.INVE_UCARDMSG_4
			moInvPrn.InvE_UCardLine_5 = fmUCardPay3.INVE_UCARDMSG_5
		End If
		
		' A table name ending in 入, 費 or 收 serves as the total description; otherwise the
		' txtInvTotalDscp setting is used.
		Select Case RightFS(msTblName, 1)
			Case "入", "費", "收"
				vInvTotalDscp = msTblName
			Case Else
				vInvTotalDscp = ""
		End Select
		
		
		If vInvTotalDscp = "" Then
			vInvTotalDscp = Trim(GetSetting("BK3", "IP", "txtInvTotalDscp", ""))
		End If
		
		vPrintDetail = GetSetting("BK3", "IP", "PrintDetail", "")
		
		' Carrier and donation (love) codes come from fmInvE; an empty carrier code also clears
		' the carrier type.
		If gvInvE <> "" Then
			moInvPrn.CarrierCode = Trim(fmInvE.txtCarrierCode.Text)
			moInvPrn.CarrierType = fmInvE.mvCarrierType
			moInvPrn.LoveCode = fmInvE.txtLoveCode.Text
			If moInvPrn.CarrierCode = "" Then
				moInvPrn.CarrierType = ""
			End If
		End If
		
		' The footers are read back from moInvPrn so that card-terminal overrides reach the paper
		' path, which assigns them again.
		vBottomLine1 = moInvPrn.BottomLine1
		vBottomLine2 = moInvPrn.BottomLine2
		
		
		vItems = New List(Of String)
		
		' With gvPrintCheckSort = "Y", identical items are grouped and their Qty and Amt summed;
		' otherwise raw rows come back in order-time order. With gvInvNoPrintS2 = "Y", zero-price
		' rows are dropped except types '', S1 and SN.
		If gvPrintCheckSort = "Y" Then
			vSQL = "SELECT i.OrderPID, i.TblName, i.TblSeq, i.TypeNo "
			vSQL = vSQL & "   , i.ItemName, i.RefKPType "
			vSQL = vSQL & "   , i.ItemType, i.PriceType, i.PriceCap, i.ServType, i.Price "
			vSQL = vSQL & "   , Sum(i.Qty) as Qty, Sum(i.Amt) as Amt "
			vSQL = vSQL & " FROM ORDERI i "
			vSQL = vSQL & " WHERE i.RefCheckNo = " & QuotStr(oINVOICE.CheckNo, False)
			vSQL = vSQL & "   AND i.OPDate is NULL "
			If gvInvNoPrintS2 = "Y" Then
				vSQL = vSQL & "   AND ( i.Price <> 0 or i.ItemType = '' or i.ItemType = 'S1' or i.ItemType = 'SN' ) "
			End If
			vSQL = vSQL & " GROUP BY i.OrderPID, i.TblName, i.TblSeq "
			vSQL = vSQL & "   , i.TypeNo, i.ItemName, i.RefKPType"
			vSQL = vSQL & "   , i.ItemType, i.PriceType, i.PriceCap, i.ServType, i.Price "
			vSQL = vSQL & " ORDER BY i.OrderPID, i.TblName, i.TblSeq, i.TypeNo, i.ItemName, i.ItemType  "
		Else
			'20050804 for 產生發票檔並列印--電子發票
			vSQL = "SELECT * "
			vSQL = vSQL & " From ORDERI i "
			vSQL = vSQL & " WHERE RefCheckNo =  " & QuotStr(oINVOICE.CheckNo, False)
			vSQL = vSQL & "   AND OPDate is NULL "
			If gvInvNoPrintS2 = "Y" Then
				vSQL = vSQL & "   AND ( i.Price <> 0 or i.ItemType = '' or i.ItemType = 'S1' or i.ItemType = 'SN' ) "
			End If
			vSQL = vSQL & " order by OrderPID, OrderTime, ListNo"
		End If
		
		rs = FitsDB.goFC.Execute(vSQL, 0)
		DspStr = "vSQL=" & vSQL
		
		If gvInvE = "Y" Then
			
			' Outside the IDE, invLast.txt in the e-invoice folder must name this same number; on
			' a mismatch the stored INVOICE row is deleted and the method stops.
			If CheckIDE() = True Then
			ElseIf GetInvLast(AddBackslash(mvInvE_Dir, "\") & "invLast.txt") <> moInvPrn.InvNO Then
				Str = "InvLast備份檔下一張發票號碼與設定不符,本交易無法開立發票"
				Call frmMsg.ShowMsg(Str, "", False)
				Call WriteLog("ProcInvoice:" & Str)
				vSQL = "delete from invoice where invno = " & QuotStr(moInvPrn.InvNO, False)
				FitsDB.goFC.Execute(vSQL, 0)
				GoTo ExitProc
			End If
			
			' saveInvE writes the e-invoice data from rs and fills vItems with the lines printed
			' later. On failure the invoice and inve rows for vInvoiceNo are deleted.
			If saveInvE(moInvPrn, puOCheck, rs, vItems, iInvAmt) = False Then
				Str = "電子發票寫入資料庫有問題,本交易無法開立發票"
				Call frmMsg.ShowMsg(Str, "", False)
				Call WriteLog("ProcInvoice:" & Str)
				vSQL = "delete from invoice where invno = " & QuotStr(vInvoiceNo, False)
				
				FitsDB.goFC.Execute(vSQL, 0)
				
				vSQL = "delete from inve where invno = " & QuotStr(vInvoiceNo, False)
				
				FitsDB.goFC.Execute(vSQL, 0)
				
			Else
				
				If CheckIDE() Then
					For Each vItem In vItems
						Console.WriteLine("Items:" & vItem)
					Next
				End If
				
				' Builds the comma-separated header for the text file. The tax field is InvAmt -
				' InvPreTaxAmt when NTAmt equals the whole amount; otherwise NTAmt is also
				' subtracted: 1050 - 1000 - 0 = 50.
				vTmp = ""
				vTmp = oINVOICE.InvDate
				vTmp = vTmp & "," & FormatFS(Now(), "HH:mm:SS")
				vTmp = vTmp & "," & oINVOICE.CheckNo
				vTmp = vTmp & "," & oINVOICE.BNo
				vTmp = vTmp & "," & moInvPrn.CarrierCode
				vTmp = vTmp & "," & moInvPrn.LoveCode
				vTmp = vTmp & "," & moInvPrn.RandomCode
				vTmp = vTmp & "," & moInvPrn.InvPreTaxAmt
				
				If moInvPrn.NTAmt = oINVOICE.InvAmt Then
					vTmp = vTmp & "," & (oINVOICE.InvAmt - moInvPrn.InvPreTaxAmt)
				Else
					vTmp = vTmp & "," & (oINVOICE.InvAmt - moInvPrn.InvPreTaxAmt - moInvPrn.NTAmt)
				End If
				vTmp = vTmp & "," & (oINVOICE.InvAmt)
				vTmp = vTmp & "," & moInvPrn.PayType
				vTmp = vTmp & "," & moInvPrn.CarrierType
				vTmp = vTmp & "," & vInvTotalDscp
				vTmp = vTmp & "," & moInvPrn.NTAmt
				
				If LeftFS(oINVOICE.Remark, 4) = "C/N:" And Len(oINVOICE.Remark) > 4 Then
					vTmp = vTmp & ",卡號末四碼:" & RightFS(oINVOICE.Remark, 4)
				End If
				
				' The file goes into the ADD subfolder, named after the invoice number; if the
				' write fails, both database rows are deleted.
				If WriteInvE(vTmp, vItems, AddBackslash(mvInvE_Dir, "\") & "ADD\" & moInvPrn.InvNO & ".txt") = False Then    '增加add資料夾 2012/10/05
					Str = "發票文字檔寫入錯誤"
					Call frmMsg.ShowMsg(Str, "", False)
					Call WriteLog("ProcInvoice:" & Str)
					vSQL = "delete from invoice where invno = " & QuotStr(vInvoiceNo, False)
					FitsDB.goFC.Execute(vSQL, 0)
					vSQL = "delete from inve where invno = " & QuotStr(vInvoiceNo, False)
					FitsDB.goFC.Execute(vSQL, 0)
					GoTo ExitProc
				End If
				
				DspStr = "WriteInvE.OK"
				
				' When the number just used equals MaxInvNo the roll is used up: the POS flag is
				' set to InvOut, NextInvNo is cleared and the title turns red. Otherwise the next
				' number is derived as in paper mode.
				vLastInvNo = moInvPrn.InvNO
				SaveSetting("BK3", "IP", "LastInvNo", vLastInvNo)
				Msg = GetSetting("BK3", "IP", "MaxInvNo", "")
				
				If vLastInvNo = Msg Then
					
					SaveSetting("BK3", "IP", "POS", "InvOut")
					vNextInvNo = ""
					SaveSetting("BK3", "IP", "NextInvNo", "")
					
					lblTitle.BackColor = System.Drawing.Color.Red
					lblTitle.Tag = "InvOut"
				Else
					Msg = Mid(oINVOICE.InvNo, 3)
					vNextNo = CLng(Msg) + 1
					vNextInvNo = LeftFS(oINVOICE.InvNo, 2) & FixLenRightWith0(vNextNo, 8)
					SaveSetting("BK3", "IP", "NextInvNo", vNextInvNo)
				End If
				vWriteInvLastOK = True
				' Rewriting invLast.txt with the next and last numbers keeps it matching the
				' registry, which the check at the start of the next invoice requires.
				WriteInvLast(vNextInvNo, vLastInvNo, AddBackslash(mvInvE_Dir, "\") & "invLast.txt", "")
				DspStr = "WriteInvLast OK"
				
				DspStr = "Start PrintInv"
				'check載具號碼
				If moInvPrn.CarrierCode <> "" Or moInvPrn.LoveCode <> "" Then
					vNoPrintCarrier = FitsDB.goFC.Param("NoPrintInvECarrier", "")
					Select Case gvCustApp
						Case "LANRAREL"
							If vPrintDetail = "Y" Then
								moInvPrn.PrintInvCarrier(vItems, "")
							End If
						Case "RENRAZO"
						Case "ALRERIA"
							If vPrintDetail = "Y" Then
								moInvPrn.PrintInvCarrier(vItems, "")
							End If
						Case Else
							Str = "是否要印載具交易明細?"
							If vNoPrintCarrier = "Y" Then
							ElseIf frmSure.ShowMsg(Str, "", True) = True Then
								moInvPrn.PrintInvCarrier(vItems, "")
							End If
					End Select
				Else
					' After printing the invoice, a detail list follows when PrintDetail = "Y", or
					' for a card remark (unless msInvE_NoList2 = "Y"), or for a LINEPAY remark, or
					' for DRADAVEX when NTAmt > 0.
					moInvPrn.PrintInv_T70E2(vItems, False, "")
					
					If vPrintDetail = "Y" Then
					ElseIf LeftFS(moInvPrn.Remark, 3) = "C/N" Then
						If msInvE_NoList2 <> "Y" Then
							vPrintDetail = "Y"
						End If
					ElseIf UCase(oINVOICE.Remark) = "LINEPAY" Then
						vPrintDetail = "Y"
					End If
					
					Select Case gvCustApp
						Case "DRADAVEX"
							If moInvPrn.NTAmt > 0 Then
								vPrintDetail = "Y"
							End If
					End Select
					
					If vPrintDetail = "Y" Then
						moInvPrn.PrintInvEList2(vItems, "", "")
					End If
					
				End If
				
				DspStr = "After PrintInv"
				' With no next number left, ChangeNextInvNo is tried, and its failure sets
				' mvPrintInvoice to "N". InvPost.exe is then started and the operator is asked to
				' wait. Otherwise InvPost.exe starts only when CheckInvNOBENext returns True.
				If vNextInvNo = "" Then
					DspStr = "ChangeNextInvNo.."
					If ChangeNextInvNo() = False Then
						mvPrintInvoice = "N"
					End If
					
					
					Call StartProg("InvPost.exe", "", 0)
					
					Str = "發票號碼用完了, 系統取號中, 請等待20秒後再進行作業"
					Call frmMsg.ShowMsg(Str, FGTMP_Price2Cap, True)
					
				Else
					DspStr = "CheckInvNOBENext.."
					If CheckInvNOBENext() = True Then
						Call StartProg("InvPost.exe", "", 0)
					End If
					
				End If
				lblNextInvNo.Text = GetSetting("BK3", "IP", "NextInvNo", "")
				
			End If
			
		Else
			' Paper path: the footers are set again so the printer object sees the final text
			' before PageCount is read.
			vSQL2 = vSQL
			
			moInvPrn.BottomLine1 = vBottomLine1
			moInvPrn.BottomLine2 = vBottomLine2
			
			' A multi-page invoice needs the stored record's RNo so the first record can be zeroed
			' after the extra pages are saved.
			vPageCount = moInvPrn.PageCount
			If vPageCount > 1 Then
				vRowCount = oINVOICE.RNo
				If vRowCount < 1 Then
					Str = "發票資料錯誤:(RNo)無法作續頁處理"
					Call WriteAPLog(App.EXEName, "ProcInvoice", Str, Nothing)
					GoTo ExitProc
				End If
				vOrgInvNo = oINVOICE.InvNo
				
				zSCharge = oINVOICE.SCharge
				zInvAmt = oINVOICE.InvAmt
				zDscp = oINVOICE.Remark
				
				vInvoiceNo = GetSetting("BK3", "IP", "NextInvNo", "")
				' Each extra page stores another record under the next number; only the last page
				' carries the service charge, amount and remark, and earlier pages are marked
				' 過次頁:j. Three pages starting at AB00000100 give 100 (zeroed later), 101 (過次頁:2)
				' and 102 (full amount).
				For j = 2 To vPageCount
					
					Select Case RightFS(vInvoiceNo, 3)
						' At serials ending 000, 250, 500 or 750, a pending UpdInvNo is consumed
						' and cleared. It replaces the number only when its length equals
						' FGTMP_ItemNote.
						Case "000", "250", "500", "750"
							Msg = GetSetting("BK3", "IP", "UpdInvNo", "")
							SaveSetting("BK3", "IP", "UpdInvNo", "")
							If Msg.Length = FGTMP_ItemNote Then
								vInvoiceNo = Msg
								SaveSetting("BK3", "IP", "NextInvNo", vInvoiceNo)
							End If
					End Select
					
					oINVOICE.InvNo = vInvoiceNo
					
					oINVOICE.SCharge = 0
					If j = vPageCount Then
						oINVOICE.SCharge = zSCharge
						oINVOICE.InvAmt = zInvAmt
						oINVOICE.Remark = zDscp
					Else
						oINVOICE.SCharge = 0
						oINVOICE.InvAmt = 0
						oINVOICE.Remark = "過次頁:" & j
					End If
					
					If oINVOICE.AddNew(FitsDB.goFC) = False Then
						Str = "續頁發票檔無法存入" & oINVOICE.InvNo & oINVOICE.Remark
						Call WriteAPLog(App.EXEName, "ProcInvoice", Str, Nothing)
						GoTo ExitProc
					End If
					Msg = Mid(oINVOICE.InvNo, 3)
					m = CInt(Msg) + 1
					
					' Format pads the incremented serial back to 8 digits after the two-letter
					' prefix, and the result is saved at once for the next page or invoice.
					vInvoiceNo = LeftFS(oINVOICE.InvNo, 2) & Format(m, "00000000")
					SaveSetting("BK3", "IP", "NextInvNo", vInvoiceNo)
					
				Next
				
				
				'原發票金額清為0
				vSQL = "Update Invoice Set SCharge = 0, InvAmt = 0 , Remark = '過次頁' "
				' The first record is matched by both RNo and its original number, so only that
				' row is zeroed and the total appears once, on the last page.
				vSQL = vSQL & " Where RNo = " & vRowCount
				vSQL = vSQL & "   And InvNo = " & QuotStr(vOrgInvNo, False)
				
				FitsDB.goFC.Execute(vSQL, 0)
				
			End If
			ProcInvoice = True
		End If
		
ExitProc:
		' Every early stop lands here, leaving the return value False unless it was set True
		' beforehand.
		On Error Resume Next
		Exit Function
		
ErrHand:
		' The logged message carries DspStr, the last step reached before the error.
		Call ErrorProc(gPOSID & "_ProcInvoice:" & DspStr)
		GoTo ExitProc
		Resume Next

	End Function
End Class
