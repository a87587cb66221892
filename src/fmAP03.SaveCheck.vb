' Saves a table's checkout as an OCHECK bill. It checks the payment split, runs card-terminal and
' external payments, works out change, gets a new check number or reuses an existing one, writes
' order and check rows, and then prints the invoice, bill and to-go slips. SaveOrderCheck runs
' forward through labelled stages, and a failed check jumps to SkipSaveCheck, leaving the result
' False. Stages share form state: cmdCheck.Tag holds an existing check number (empty means a new
' check), msTblName selects special modes such as back-entry, and module fields such as mPayList,
' mvLogRno and msEDCSlipInfo carry payment results from one stage to the next. pvBillFlag
' separates collecting payment from only saving the check.
Option Strict Off
Option Explicit On

Imports ADODB
Imports C1.Win.C1FlexGrid
Partial Public Class fmAP03
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' pvBillFlag True means the bill is being paid now; False only stores the check with an empty
    ''' BillTime and skips payments, invoice and post-bill steps. pbCashCheck and psPayType are
    ''' passed straight to SetCheckPayAmt. Returns True only when every stage of a billing save
    ''' completes.
    ''' </summary>
    Private Function SaveOrderCheck(pvBillFlag As Boolean, Optional pbCashCheck As Boolean = False, Optional psPayType As String = "") As Boolean
        ' Runtime errors go to ErrorHandler, which logs through ErrorProc and resumes at
        ' SkipSaveCheck, so any error returns False with whatever rows were already written left
        ' in place.
        On Error GoTo ErrorHandler
        Dim LOrderCheck As BKInvoice
        Dim LOCHECK As New OCHECK
        Dim LCheckRS As FitsRS
        Dim LPickRS As FitsRS
        Dim vCheckNo As String
        Dim lsInvMsg As String
        Dim vCardNo As String
        Dim LCardType As String

        Dim LStr As String
        Dim LStr2 As String
        Dim tmpStr As String
        Dim tmpStr2 As String
        Dim tmpStr3 As String
        Dim tmpStr4 As String

        Dim LSeqNo As Integer
        Dim LName As Object

        Dim lsPrinterName As String
        Dim lsTGPrinter As String
        Dim lsNextInvNo As String

        Dim lsTstr As String

        Dim llTemp As Long
        Dim ii As Integer

        Dim ldAmount As Decimal

        Dim lsPayExtType As String

        ' Receives the electronic-ticket terminal result: the log row number, slip text and error
        ' message used below.
        Dim loEDCData_EXT As fmEDC.UDT_EDCData_EXT
        Dim lSureMsg As String

        Dim lsEji As String

        lSureMsg = ""
        tmpStr4 = ""
        ' Default result; the only place it becomes True is just before SkipSaveCheck, after every
        ' stage has passed.
        SaveOrderCheck = False

        ' SetCheckPayAmt fills LOCHECK's amounts and PayType from the form. A failure here stops
        ' everything before any terminal, database or printer is touched.
        If SetCheckPayAmt(LOCHECK, pbCashCheck, psPayType) = False Then
            lSureMsg = bmBase._T("請檢查金額設定後重試", "")
            frmMsg.ShowMsg(lSureMsg, "", False)
            GoTo SkipSaveCheck
        End If
        ' For this customer setting, the stored-value table accepts only an empty PayType or "1";
        ' the message tells the user that only cash or credit card is allowed.
        If gvCustApp = "LANRAREL" Then
            If msTblName = bmBase._T("儲值", "") Then
                Select Case LOCHECK.PayType
                    Case ""
                    Case "1"
                    Case Else
                        lSureMsg = msTblName & "只能使用現金或信用卡付款"
                        frmMsg.ShowMsg(lSureMsg, "", False)
                        GoTo SkipSaveCheck
                End Select
            End If
        End If

        ' With table service, the amount check runs now with sequence 0. Without table service it
        ' runs later, after SaveNewOrder has produced the real sequence number.
        If (gsTableService = "Y") And (mvCheckAmtCheck = "Y") Then
            If Not CheckAmtCheck(LOCHECK, 0) Then
                GoTo SkipSaveCheck
            End If
        End If
        ' PrintCheckPayType holds a string of pay-type codes matched by substring: a list "25"
        ' with PayType "5" forces bill printing. The empty-PayType guard is needed because InStr
        ' finds an empty string at position 1.
        If FitsDB.goFC.GetParamValue("PrintCheckPayType", LName) Then
            If (InStr(1, LName, LOCHECK.PayType) > 0) And (LOCHECK.PayType <> "") Then
                chkPrintCheck.Checked = True
                WriteLog(gPOSID & "_強制印帳單付款方式:" & LName & "/結帳付款方式:" & LOCHECK.PayType & "-強制印帳單")
            End If
        End If
        ' Runs after the forced-print rule, so for this customer setting tables whose name starts
        ' with "TG" never print the bill, even when the pay type would force it.
        If gvCustApp = "UCC" Then
            If bmBase.LeftFS(msTblName, 2) = "TG" Then
                chkPrintCheck.Checked = False
            End If
        End If
        lsInvMsg = ""
        vCheckNo = ""
        vCardNo = ""
        LCardType = ""


        ' Back-entry mode: the user picks a past date, shift and number, and payment terminals,
        ' change and normal numbering are bypassed.
        If msTblName = bmBase._T("補帳", "") Then
            If Not frmDate.PickDate("", "") Then
                GoTo SkipSaveCheck
            End If
            LName = frmDate.DatePicked
            ' Takes characters 1-4, 6-7 and 9-10 of the picked date, so a value shaped yyyy/MM/dd
            ' becomes the 8-digit yyyyMMdd key used for numbering.
            tmpStr3 = Mid(LName, 1, 4) & Mid(LName, 6, 2) & Mid(LName, 9, 2)
            ' The date must be strictly earlier than the current operating date; picking today is
            ' rejected as well.
            If bmBase.CVDate(LName) >= bmBase.CVDate(gOPDate) Then
                lSureMsg = bmBase._T("補帳日期錯誤", "")
                frmMsg.ShowMsg(lSureMsg, "", False)
                GoTo SkipSaveCheck
            End If
            tmpStr = ""
            tmpStr2 = ""
            vSQL = "SELECT ShiftID, ShiftName"
            vSQL = vSQL & " FROM SHIFT Order By ShiftID"
            ' Choosing a shift is optional; if the picker is cancelled, LOCHECK keeps its current
            ' ShiftID and ShiftName.
            If frmCombo.PickItem(vSQL, tmpStr, tmpStr2, "", "") Then
                LOCHECK.ShiftID = tmpStr
                LOCHECK.ShiftName = tmpStr2
            End If

            ' Draws the next "CK" sequence for that date key into LSeqNo; tmpStr4 is passed along
            ' as the fourth argument.
            If FitsDB.goFC.GetNextXXNo("CK", tmpStr3, LSeqNo, tmpStr4) = False Then
                lSureMsg = bmBase._T("取號錯誤", "")
                frmMsg.ShowMsg(lSureMsg, "", False)
                GoTo SkipSaveCheck
            End If
            LOCHECK.OPDate = LName
            LOCHECK.CheckDate = LName
            ' The number is the date key from its third character (yyMMdd), then "AB", then the
            ' sequence formatted as "0000"; sequence 7 gives yyMMdd followed by AB0007.
            LOCHECK.CheckNo = Mid(tmpStr3, 3) & "AB" & FormatFS(LSeqNo, "0000")
            chkNoPrintKB.Checked = True
            ' Jumps past payments, change and check-number allocation straight to filling in the
            ' check fields.
            GoTo SkipCheckTemp
        End If
        LOCHECK.CheckDate = bmBK3.gOPDate
        ' The card terminal runs only for a positive card amount on a real billing. An empty
        ' msEDC_TYPE means no terminal. The four listed electronic-ticket types use ProcEDC_EXT,
        ' and every other type uses ProcCardPay.
        If (mdCCardPayAmt > 0) And pvBillFlag Then
            Select Case msEDC_TYPE
                Case ""
                Case "聯信電票", "玉山電票", "土銀電票", "精誠電票"
                    ' EDCPrintSlipAmt is a threshold. With threshold 1000, an 800 card amount
                    ' stores msEDCSlipInfo as slip text plus "|800" for printing at SkipInvoice.
                    ' An amount of 1200, or a threshold of 0, stores nothing.
                    LName = FitsDB.goFC.Param("EDCPrintSlipAmt", "")
                    If (fmEDC.ProcEDC_EXT(msEDC_TYPE, fmEDC.EXT_TxnType.CreditCard, mdCCardPayAmt, loEDCData_EXT)) Then
                        ' Only the first log row number is kept. VCardLog rows from this RNo
                        ' upward are later tied to the check number.
                        If (mvLogRno = 0) Then mvLogRno = ValFS(loEDCData_EXT.VCardLog_RNo)

                        If (ValFS(LName) > 0) And (mdCCardPayAmt <= ValFS(LName)) Then
                            msEDCSlipInfo = loEDCData_EXT.SlipInfo & "|" & mdCCardPayAmt
                        End If
                    Else
                        lSureMsg = "交易失敗. 錯誤訊息" & loEDCData_EXT.ErrorMsg
                        frmMsg.ShowMsg(lSureMsg, "", False)
                        GoTo SkipSaveCheck
                    End If
                Case Else
                    tmpStr3 = ""
                    ' On failure tmpStr3 carries the terminal's error code. If ProcEDCForce is "Y"
                    ' the sale is stopped; otherwise the operator may choose to continue without
                    ' authorisation.
                    If (fmEDC.ProcCardPay(msEDC_TYPE, mdCCardPayAmt, vCardNo, "", tmpStr3) = False) Then
                        WriteLog("ProcCardPay Fail:" & msEDC_TYPE)
                        lSureMsg = bmBase._T("刷卡機連線授權失敗,是否確定要繼續作業?", "") & vbCrLf
                        lSureMsg = lSureMsg & bmBase._T("錯誤代碼", "") & ":" & tmpStr3
                        tmpStr4 = FitsDB.goFC.Param("ProcEDCForce", "")
                        If tmpStr4 = "Y" Then
                            lSureMsg = bmBase._T("刷卡機連線授權失敗,錯誤代碼", "") & ":" & tmpStr3 & vbCrLf
                            lSureMsg = lSureMsg & bmBase._T("交易失敗,請重新操作", "")
                            frmMsg.ShowMsg(lSureMsg, "", False)
                            GoTo SkipSaveCheck
                        Else
                            If frmSure.ShowMsg(lSureMsg, "", True) = False Then
                                GoTo SkipSaveCheck
                            End If
                        End If
                    End If
            End Select
            If gvCustApp = "IXSALOR" Then
                lSureMsg = "信用卡交易成功"
                frmMsg.ShowMsg(lSureMsg, "", False)
            End If

            ' Manual card-number entry is used when it is required and the terminal returned no
            ' number. Invalid input loops back to the prompt until a valid number is entered or
            ' the prompt is cancelled.
            If (gvInputCardNo = "Y") And (vCardNo = "") Then
INPUT_CARDNO:
                If (frmANumKey.ShowInput2(vCardNo, bmBase._T("請輸入信用卡號", ""), "") = False) Then
                    GoTo SkipSaveCheck
                End If
                llTemp = 0
                ' Keeps only the text before "=", so swiped input "1234=5678" becomes "1234". An
                ' "=" at position 1 is not stripped, because llTemp must be greater than 1.
                llTemp = InStr(1, vCardNo, "=")
                If (llTemp > 1) Then
                    vCardNo = bmBase.LeftFS(vCardNo, llTemp - 1)
                End If

                If vCardNo.Length > FGTMP_Price1Cap Then
                    lSureMsg = bmBase._T("最多輸入19碼", "")
                    frmMsg.ShowMsg(lSureMsg, "", False)
                    GoTo INPUT_CARDNO
                ElseIf vCardNo.Length < 1 Then
                    lSureMsg = bmBase._T("必須輸入信用卡號", "")
                    frmMsg.ShowMsg(lSureMsg, "", False)
                    GoTo INPUT_CARDNO
                End If
            End If

            ' The card type is chosen from the CardType codes in xxCODE. If the table has no
            ' codes, the user is warned and the sale continues with an empty LCardType.
            If (gvInputCardType = "Y") Then
                vSQL = "Select Code From xxCODE "
                vSQL = vSQL & " WHERE CodeType = 'CardType' Order BY Code "
                LPickRS = FitsDB.goFC.Execute(vSQL, 0)
                If LPickRS.EOF Then
                    lSureMsg = bmBase._T("卡別代碼未建檔", "")
                    frmMsg.ShowMsg(lSureMsg, "", False)
                Else
                    If frmCombo.PickRST(LPickRS, LCardType, "", "", "") = False Then
                        GoTo SkipSaveCheck
                    End If
                End If
            End If
        End If

        ' Each pay-list entry that is not yet paid and has a nonzero amount is charged through
        ' ProcExtPayment. Paid is set right after success, so if a later step aborts and the user
        ' retries, entries already collected are not charged again.
        If (LOCHECK.PayType <> "") And pvBillFlag Then
           
            For ii = 0 To mPayList.Count - 1
                If (mPayList(ii).Paid) Then
                    '已收付過的款項
                ElseIf (mPayList(ii).PayAmt = 0) Then
                    '付款金額為 0 不收
                Else
                    If ProcExtPayment(mPayList(ii).PayDscp, mPayList(ii).PayAmt) = False Then
                        GoTo SkipSaveCheck
                    End If
                    mPayList(ii).Paid = True
                    ' For these two customer settings, after one of the listed card payments the
                    ' operator also picks a card type, as in the terminal stage.
                    If ((gvCustApp = "SOLMETIA") Or (gvCustApp = "DORRALIO")) And (gvInputCardType = "Y") Then
                        Select Case mPayList(ii).PayDscp
                            Case "陽信信用卡", "彰化信用卡", "預付信用卡"
                                vSQL = "Select Code From xxCODE "
                                vSQL = vSQL & " WHERE CodeType = 'CardType' Order BY Code "
                                LPickRS = FitsDB.goFC.Execute(vSQL, 0)
                                If LPickRS.EOF Then
                                    lSureMsg = bmBase._T("卡別代碼未建檔", "")
                                    frmMsg.ShowMsg(lSureMsg, "", False)
                                Else
                                    If frmCombo.PickRST(LPickRS, LCardType, "", "", "") = False Then
                                        GoTo SkipSaveCheck
                                    End If
                                End If
                        End Select
                    End If
                End If
            Next

            ' When the extended payment is on and one is selected in lblPayExt, the whole check
            ' amount is charged through it.
            If msUsePayExt = "Y" Then
                If (lblPayExt.Text <> "") Then
                    ' Cleared before the call so that a value left over from an earlier check
                    ' cannot change this check's PayType.
                    msNCCECardType = ""
                    If ProcExtPayment(lblPayExt.Text, LOCHECK.CheckAmt) = False Then
                        GoTo SkipSaveCheck
                    End If
                    If (gvCustApp = "MILK") And (msNCCECardType <> "") Then
                        Select Case lblPayExt.Text
                            Case "悠遊卡E", "一卡通E", "愛金卡E"
                                ' For this customer setting and the three listed card labels,
                                ' ChangeNCCECardType maps the card type returned by the payment to
                                ' a pay-type code, which replaces LOCHECK.PayType.
                                If ChangeNCCECardType(msNCCECardType, lblPayExt.Text, lsPayExtType) Then
                                    LOCHECK.PayType = lsPayExtType
                                End If
                        End Select
                    End If
                End If
            End If
        End If
SkipPayExt:
        ' With cash taken and change calculation on, CalcCashChange may stop the save and may add
        ' change text to lsInvMsg. Otherwise the cash drawer is opened when mvCashDrawerOpen is
        ' "Y".
        If pvBillFlag Then
            If LOCHECK.CashAmt <> 0 Then
                If (msNoCalcChange <> "Y") Then
                    If CalcCashChange(LOCHECK.CashAmt, lsInvMsg) = False Then
                        GoTo SkipSaveCheck
                    End If
                Else
                    If (mvCashDrawerOpen = "Y") Then
                        KickCashDrawer()
                    End If
                End If
            Else
                If (mvCashDrawerOpen = "Y") Then
                    KickCashDrawer()
                End If
            End If
        End If
SkipCalcCashAmt:
        ' An empty cmdCheck.Tag means a new check, so getNextCheckNo supplies both the number and
        ' LSeqNo. Otherwise the stored check must still be unpaid (empty BillTime), and its RNo,
        ' ServID and shift are reloaded so the later Update keeps them.
        If cmdCheck.Tag = "" Then
            If getNextCheckNo(LOCHECK.CheckNo, LSeqNo) = False Then
                GoTo SkipSaveCheck
            End If
        Else
            LOCHECK.CheckNo = cmdCheck.Tag
            vSQL = "SELECT * From OCHECK"
            vSQL = vSQL & " WHERE CheckNo = " & QuotStr(LOCHECK.CheckNo, False)
            vSQL = vSQL & "   AND BillTime = ''"
            LCheckRS = FitsDB.goFC.Execute(vSQL, 0)
            If LCheckRS.EOF Then
                lsTstr = bmBase._T("本單已收款!!", "")
                lsTstr = lsTstr & LOCHECK.CheckNo
                frmMsg.ShowMsg(lsTstr, "", False)
                GoTo SkipSaveCheck
            Else
                LOCHECK.RNo = Val(LCheckRS("RNo") & "")
                LOCHECK.ServID = LCheckRS("ServID") & ""
                LOCHECK.ShiftID = LCheckRS("ShiftID") & ""
                LOCHECK.ShiftName = LCheckRS("ShiftName") & ""
            End If
        End If
SkipCheckTemp:
        ' BillTime is what marks a check as paid. An empty value is exactly what the reuse query
        ' above looks for, so an unpaid save can be billed later.
        If pvBillFlag Then
            LOCHECK.BillTime = Format(Now, "HH:mm")
        Else
            LOCHECK.BillTime = ""
        End If
        lblMsg.Text = bmBase._T("單號", "") & ":" & LOCHECK.CheckNo '帳單號碼顯示
        LOCHECK.VIPNO = lblVipNo.Text 'vipcard
        LOCHECK.CustNo = lblInvBNo.Text
        ' A card number, entered or returned by the terminal, replaces the buyer number as CustNo.
        If (vCardNo <> "") Then
            LOCHECK.CustNo = vCardNo
        End If

        LOCHECK.CustTotal = cmdCustTotal.Tag
        LOCHECK.CustCount01 = mvCustCount01
        LOCHECK.CustCount02 = mvCustCount02
        LOCHECK.CustCount03 = mvCustCount03
        LOCHECK.CustCount04 = mvCustCount04
        LOCHECK.Remark = cmdDiscount.Tag
        LOCHECK.UserID = bmBase.gUserID

        LOCHECK.POSID = bmBK3.gPOSID
        LOCHECK.StoreID = bmBK3.gStoreID
        ' With table service, the existing orders are linked to the check number. When billing,
        ' the table's SeqCount goes down by one and its room and misc fees are reset.
        If (bmBK3.gsTableService = "Y") Then
            If UpdateOrderCheckNo(LOCHECK.CheckNo, LOCHECK.BillTime) = False Then
                bmADODB.WriteAPLog(App.EXEName, "SaveOrderCheck", "UpdateOrderCheckNo Error", Nothing)
                GoTo SkipSaveCheck
            End If
            If pvBillFlag Then
                vSQL = "UPDATE TBLINFO SET "
                vSQL = vSQL & " SeqCount =  (SeqCount - 1) , RoomPriceS = 0 , MiscFeeS = 0 "
                vSQL = vSQL & " , UpdDate = " & FitsDB.goFC.GetDateString
                vSQL = vSQL & " Where TblName = " & bmBase.QuotStr(msTblName, False)
                FitsDB.goFC.Execute(vSQL, 0)
                ' The open OrderH row is named table-sequence, for example table "A1" with
                ' sequence 2 gives "A1-2"; only rows with no OPDate get the final guest count.
                tmpStr3 = msTblName & "-" & miTblSeq
                If (tmpStr3 <> "") Then
                    vSQL = "UPDATE OrderH SET CustTotal = " & cmdCustTotal.Tag
                    vSQL = vSQL & " Where OrderPid = " & bmBase.QuotStr(tmpStr3, False)
                    vSQL = vSQL & " and OPDate is Null "
                    FitsDB.goFC.Execute(vSQL, 0)
                End If
            End If
        Else
            ' Without table service, the order is written as a new order under the LSeqNo from
            ' getNextCheckNo. A failed amount check afterwards only warns: the check is still
            ' saved, and the operator is told to void it and redo the sale.
            If SaveNewOrder(LOCHECK.CheckDate, LSeqNo, LOCHECK.CheckNo, LOCHECK.BillTime) = False Then
                lSureMsg = bmBase._T("點單資料錯誤", "")
                frmMsg.ShowMsg(lSureMsg, "", False)
                bmADODB.WriteAPLog(App.EXEName, "SaveOrderCheck", "SaveNewOrder Error", Nothing)
                GoTo SkipSaveCheck
            End If
            If (mvCheckAmtCheck = "Y") Then
                If CheckAmtCheck(LOCHECK, LSeqNo) = False Then
                    bmBase.WriteLog(bmBK3.gPOSID & "_帳單號:" & LOCHECK.CheckNo & _
                                    "/OrderPid:" & msTblName & "-" & LSeqNo & _
                                    " CheckAmtCheck檢查錯誤")
                    lSureMsg = "帳單號碼:" & LOCHECK.CheckNo & vbCrLf
                    lSureMsg = lSureMsg & "交易資料異常,請作廢帳單後重新交易!"
                    frmMsg.ShowMsg(lSureMsg, "", False)
                End If
            End If
        End If
        ' For this customer setting, pnlPayItem.Tag (logged as a card number) is stored as ServID
        ' on the open orders of this check.
        If gvCustApp = "DRADAVEX" Then
            If (pnlPayItem.Tag <> "") Then
                vSQL = "Update OrderH set ServID = " & QuotStr(pnlPayItem.Tag, False)
                vSQL = vSQL & " Where OPDate Is NULL "
                vSQL = vSQL & "   AND CheckNo = " & QuotStr(LOCHECK.CheckNo, False)
                FitsDB.goFC.Execute(vSQL, 0)
                bmBase.WriteLog("SVC CardNo:" & pnlPayItem.Tag)
            End If

' Loop point for the staff prompts below: each case repeats until its picker returns a non-empty
' value.
DRADAVEX_PAY_TYPE:

            Select Case LOCHECK.PayType
                Case "B"
                    lSureMsg = bmBase._T("付款方式為: 跨部門招待, 請選擇部門代碼與人員代碼", "")
                    frmMsg.ShowMsg(lSureMsg, "", False)
                    LOCHECK.ServID = DRADAVEX_getOCheckServID(LOCHECK.PayType)
                    If LOCHECK.ServID = "" Then
                        lSureMsg = bmBase._T("部門或是人員未選擇完全, 請重新選擇", "")
                        frmMsg.ShowMsg(lSureMsg, "", False)
                        GoTo DRADAVEX_PAY_TYPE
                    End If
                    ' Pay type B also sets a fixed buyer number in lblInvBNo, which is passed on
                    ' to invoice printing.
                    lblInvBNo.Text = "16301376"
                Case "E"
                    lSureMsg = bmBase._T("付款方式為: 關係人企業, 請先選擇公司統編, 然後再選擇部門代碼與人員代碼", "")
                    frmMsg.ShowMsg(lSureMsg, "", False)
                    ' Pay type E picks the company number first. If the department or staff choice
                    ' is then left incomplete, the company is cleared and both are chosen again.
                    lblInvBNo.Text = DRADAVEX_getCompanyID(LOCHECK.PayType)
                    If lblInvBNo.Text = "" Then
                        lSureMsg = bmBase._T("公司統編未選擇, 請重新選擇", "")
                        frmMsg.ShowMsg(lSureMsg, "", False)
                        GoTo DRADAVEX_PAY_TYPE
                    End If
                    LOCHECK.ServID = DRADAVEX_getOCheckServID(LOCHECK.PayType)
                    If LOCHECK.ServID = "" Then
                        lSureMsg = bmBase._T("部門或是人員未選擇完全, 系統將會從統編開始重新選擇", "")
                        frmMsg.ShowMsg(lSureMsg, "", False)
                        lblInvBNo.Text = ""
                        GoTo DRADAVEX_PAY_TYPE
                    End If
                Case "F"
                    lSureMsg = bmBase._T("付款方式為: 交際費/交際費全折, 請選擇部門代碼與人員代碼", "")
                    frmMsg.ShowMsg(lSureMsg, "", False)
                    LOCHECK.ServID = DRADAVEX_getOCheckServID(LOCHECK.PayType)
                    If LOCHECK.ServID = "" Then
                        lSureMsg = bmBase._T("部門或是人員未選擇完全, 請重新選擇", "")
                        frmMsg.ShowMsg(lSureMsg, "", False)
                        GoTo DRADAVEX_PAY_TYPE
                    End If
                    ' Pay types F and C clear invoice printing, so the invoice stage below is
                    ' skipped for them.
                    chkPrintInv.Checked = False    ' 交際費不開發票
                Case "C"
                    lSureMsg = bmBase._T("付款方式為: 內部公關/展銷公關, 請選擇部門代碼與人員代碼", "")
                    frmMsg.ShowMsg(lSureMsg, "", False)
                    LOCHECK.ServID = DRADAVEX_getOCheckServID(LOCHECK.PayType)
                    If LOCHECK.ServID = "" Then
                        lSureMsg = bmBase._T("部門或是人員未選擇完全, 請重新選擇", "")
                        frmMsg.ShowMsg(lSureMsg, "", False)
                        GoTo DRADAVEX_PAY_TYPE
                    End If
                    chkPrintInv.Checked = False
            End Select
        End If
        ' A back-entry bill moves its still-open OrderH and OrderI rows to the picked date and
        ' marks the header with the back-entry remark.
        If (pvBillFlag And (msTblName = bmBase._T("補帳", ""))) Then
            vSQL = "UPDATE ORDERH SET "
            vSQL = vSQL & " Remark = " & bmBase.QuotStr(bmBase._T("補帳", ""), False)
            vSQL = vSQL & " , OPDate = " & FitsDB.goFC.QuotDate(LOCHECK.CheckDate)
            vSQL = vSQL & " , OrderDate = " & FitsDB.goFC.QuotDate(LOCHECK.CheckDate)
            vSQL = vSQL & " Where OPDate Is NULL "
            vSQL = vSQL & "   AND CheckNo = " & bmBase.QuotStr(LOCHECK.CheckNo, False)
            FitsDB.goFC.Execute(vSQL, 0)
            vSQL = "UPDATE ORDERI SET "
            vSQL = vSQL & " OPDate = " & FitsDB.goFC.QuotDate(LOCHECK.CheckDate)
            vSQL = vSQL & " , OrderDate = " & FitsDB.goFC.QuotDate(LOCHECK.CheckDate)
            vSQL = vSQL & " Where OPDate Is NULL "
            vSQL = vSQL & "   AND RefCheckNo = " & bmBase.QuotStr(LOCHECK.CheckNo, False)
            FitsDB.goFC.Execute(vSQL, 0)
        End If
        ' VCardLog rows from today, from the first terminal log row onward, whose RefCheckNo still
        ' equals gPOSID now get the real check number. UCardLog2 below is handled the same way.
        If (mvLogRno > 0) Then
            vSQL = "Update VCardLog set RefCheckNo = " & bmBase.QuotStr(LOCHECK.CheckNo, False)
            vSQL = vSQL & " Where txnDate = " & FitsDB.goFC.QuotDate(gOPDate)
            vSQL = vSQL & "   and RNo >= " & mvLogRno
            vSQL = vSQL & "   and RefCheckNo = " & bmBase.QuotStr(gPOSID, False)
            FitsDB.goFC.Execute(vSQL, 0)
        End If
        If (miUCardPay3_LogRNo > 0) Then
            vSQL = "Update UCardLog2 set RefNo = " & bmBase.QuotStr(LOCHECK.CheckNo, False)
            vSQL = vSQL & " Where OPDate = " & FitsDB.goFC.QuotDate(gOPDate)
            vSQL = vSQL & "   and RNo >= " & miUCardPay3_LogRNo
            vSQL = vSQL & "   and RefNo = " & bmBase.QuotStr(gPOSID, False)
            FitsDB.goFC.Execute(vSQL, 0)
        End If
        ' The same cmdCheck.Tag test as at number allocation chooses between inserting a new
        ' OCHECK row and updating the reused one.
        If cmdCheck.Tag = "" Then
            If LOCHECK.AddNew(FitsDB.goFC) = False Then
                lSureMsg = bmBase._T("新增帳單失敗", "")
                frmMsg.ShowMsg(lSureMsg, "", False)
                GoTo SkipSaveCheck
            End If
        Else
            If LOCHECK.Update(FitsDB.goFC) = False Then
                lSureMsg = bmBase._T("帳單更新失敗", "")
                frmMsg.ShowMsg(lSureMsg, "", False)
                GoTo SkipSaveCheck
            End If
        End If

        WriteLog(gPOSID & "_Check_Write:" & LOCHECK.CheckNo & _
                        "/orderamt:" & LOCHECK.OrderAmt & _
                        "/Tax:" & LOCHECK.Tax & _
                        "/Discount:" & LOCHECK.Discount)

        ' When NoInvCardType is "y" or "Y", the saved check's ServID is overwritten with the
        ' chosen card type, which is empty if none was picked.
        If FitsDB.goFC.GetParamValue("NoInvCardType", LStr) = False Then
            LStr = ""
        Else
            LStr = UCase(LStr)
        End If
        If LStr = "Y" Then
            vSQL = "UPdate OCHECK set ServID = " & bmBase.QuotStr(LCardType, False)
            vSQL = vSQL & "  Where CheckNo = " & bmBase.QuotStr(LOCHECK.CheckNo, False)
            FitsDB.goFC.Execute(vSQL, 0)
        End If
        ' With table service, the tag keeps the check number, so a later call updates this check
        ' instead of creating another one.
        If gsTableService = "Y" Then
            cmdCheck.Tag = LOCHECK.CheckNo
        End If
        ' An unpaid save skips the invoice, then still reaches bill printing and the message
        ' display before leaving at SkipCheckResult.
        If pvBillFlag = False Then
            GoTo SkipInvoice
        End If
        If gvCustApp = "DRADAVEX" Then
            bmDRADAVEX.HIQbm_UpdateVcardLog(LOCHECK.CheckNo)
        End If
        ' For this external payment, and when UPayType is "Y", the log rows matching cmdPayExt.Tag
        ' are tied to the check, and the tag is cleared so it is not reused.
        If lblPayExt.Text = "悠遊付" Then
            If (FitsDB.goFC.GetParamValue("UPayType", LStr2) = False) Then
                LStr2 = "N"
            Else
                LStr2 = UCase(LStr2)
            End If
            If LStr2 = "Y" Then
                bmDRADAVEX.HIQbm_VcardLogUpdateCheckNo(LOCHECK.CheckNo, cmdPayExt.Tag)
                cmdPayExt.Tag = ""
            End If
        End If

        ' If invoice printing is unchecked, that fact is logged only when invoices are configured
        ' on; this customer setting also shows a message.
        If (chkPrintInv.Checked = False) Then
            If (mvPrintInvoice = "Y") Then
                lSureMsg = bmBase._T("未勾選列印發票", "")
                WriteLog(lSureMsg)
                If (gvCustApp = "XCLA") Then
                    lSureMsg = bmBase._T("本張帳單無發票號碼可列印", "")
                    frmMsg.ShowMsg(lSureMsg, "", False)
                End If
            End If
            GoTo SkipInvoice
        End If
        ' This one table name never issues an invoice; the check itself is already saved.
        Select Case msTblName
            Case "墨攻銷售"
                lSureMsg = bmBase._T("墨攻銷售桌強制不開發票", "")
                WriteLog(lSureMsg)
            Case Else
                ' ProcInvoice path. An empty NextInvNo setting afterwards means the invoice
                ' numbers are used up. ChangeNextInvNo tries to switch; if that fails, invoicing
                ' is turned off for the session. InvPost.exe is started either way, and the user
                ' is asked to wait.
                If mbInvE_AP7 Then
                    ProcInvoice(LOCHECK, lsInvMsg, lblInvBNo.Text, vCardNo, LCardType, "", "", "")

                    lsNextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
                    If lsNextInvNo = "" Then
                        If Not ChangeNextInvNo() Then
                            mvPrintInvoice = "N"
                            chkPrintInv.Enabled = False
                        End If
                        Call bmBase.StartProg("InvPost.exe", "", 0)
                        lSureMsg = "發票號碼用完了, 系統取號中, 請等待20秒後再進行作業"
                        frmMsg.ShowMsg(lSureMsg, FGTMP_Price2Cap, True)
                    Else
                        CheckInvNOBENext()
                    End If
                    lblNextInvNo.Text = GetSetting("BK3", "IP", "NextInvNo", "")
                Else
                    ' BKInvoice path. The carrier type is blanked when there is no carrier code. A
                    ' manual invoice amount comes from fmInvE when gvInvE is "Y", and otherwise
                    ' from fmInvSet.
                    LOrderCheck = New BKInvoice
                    LOrderCheck.CheckNo = LOCHECK.CheckNo
                    LOrderCheck.BNo = lblInvBNo.Text
                    LOrderCheck.CardNo = vCardNo
                    LOrderCheck.VIPNo = lblVipNo.Text
                    LOrderCheck.ProcMsg = lsInvMsg
                    LOrderCheck.INVE_CarrierCode = Trim(fmInvE.txtCarrierCode.Text)
                    LOrderCheck.INVE_CarrierType = fmInvE.mvCarrierType
                    If LOrderCheck.INVE_CarrierCode = "" Then
                        LOrderCheck.INVE_CarrierType = ""
                    End If
                    LOrderCheck.INVE_LoveCode = fmInvE.txtLoveCode.Text
                    If (gvInvE = "Y") Then
                        If Trim(fmInvE.txtInvAmt.Text) <> "" Then
                            LOrderCheck.INVE_SetInvAmt = fmInvE.txtInvAmt.Text
                            lSureMsg = bmBase._T("有設定發票金額:" & LOrderCheck.INVE_SetInvAmt, "")
                            WriteLog(lSureMsg)
                        End If
                    Else
                        If Trim(fmInvSet.txtInvAmt.Text) <> "" Then
                            LOrderCheck.INVE_SetInvAmt = fmInvSet.txtInvAmt.Text
                            lSureMsg = bmBase._T("有設定發票金額:" & LOrderCheck.INVE_SetInvAmt, "")
                            WriteLog(lSureMsg)
                        End If
                    End If
                    SaveSetting("ID_KIT", "ADOCntStr", "AP7", gCntStr)
                    SaveSetting("SYS", "ID", "UserID", bmBase.gUserID)
                    If LOrderCheck.PrintInv() = False Then
                        lSureMsg = bmBase._T("發票列印錯誤:", "") & LOrderCheck.ErrorMsg
                        WriteLog(lSureMsg)
                        bmADODB.WriteAPLog("AP03", "SaveOrderCheck", lSureMsg, Nothing)
                        frmMsg.ShowMsg(lSureMsg, "", False)
                    Else
                        ' For paper invoices, CheckINVRollEnd returns the number of sheets left in
                        ' llTemp, which is reused from the card-number step, and an alert appears
                        ' while that number is below FGTMP_ItemNote. For e-invoices, the same
                        ' exhausted-number handling as above applies, and InvPost.exe also starts
                        ' when CheckInvNOBENext returns True.
                        Select Case bmBK3.gvInvE
                            Case ""
                                If (CheckINVRollEnd(llTemp)) Then
                                    lblInvAlert.Text = ""
                                    lblInvAlert.Visible = False
                                Else
                                    If (llTemp < FGTMP_ItemNote) Then
                                        lSureMsg = "發票紙卷還剩" & llTemp & "張"
                                        lblInvAlert.Text = lSureMsg
                                        lblInvAlert.Visible = True
                                    Else
                                        lblInvAlert.Text = ""
                                        lblInvAlert.Visible = False
                                    End If
                                End If
                            Case "Y"
                                lsNextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
                                If lsNextInvNo = "" Then
                                    If Not ChangeNextInvNo() Then
                                        mvPrintInvoice = "N"
                                        chkPrintInv.Enabled = False
                                    End If
                                    Call bmBase.StartProg("InvPost.exe", "", 0)
                                    lSureMsg = "發票號碼用完了, 系統取號中, 請等待20秒後再進行作業"
                                    frmMsg.ShowMsg(lSureMsg, FGTMP_Price2Cap, True)
                                Else
                                    If CheckInvNOBENext() Then
                                        Call bmBase.StartProg("InvPost.exe", "", 0)
                                    End If
                                End If
                        End Select
                    End If
                    lblNextInvNo.Text = GetSetting("BK3", "IP", "NextInvNo", "")
                End If
        End Select
SkipInvoice:
        ' The terminal slip saved during card payment is printed on the invoice printer port, if
        ' one is set.
        If (msEDCSlipInfo <> "") Then
            lsEji = GetSetting("BK3", "IP", "InvPrintPort", "")
            If (lsEji <> "") Then
                frmTM88.PrintEDCSlip(lsEji, msEDCSlipInfo)
            End If
        End If

        ' The bill prints only when both the checkbox and the BillPrinter setting are present.
        ' This also runs for unpaid saves, and with mvPrintCheckCopy set to "Y" a second identical
        ' copy is printed.
        lsPrinterName = GetSetting("AP7", "KP", "BillPrinter", "")
        If (chkPrintCheck.Checked = False) Then
            lsPrinterName = ""
        End If
        Select Case lsPrinterName
            Case ""
            Case Else
                frmTM88.PrintCheckS1(lsPrinterName, LOCHECK.CheckNo, False, lsInvMsg, "")
                If (mvPrintCheckCopy = "Y") Then
                    frmTM88.PrintCheckS1(lsPrinterName, LOCHECK.CheckNo, False, lsInvMsg, "")
                End If
        End Select
        ' Back-entry writes an audit log entry and reminds the user to run the DD-file
        ' re-conversion from account inquiry.
        If msTblName = bmBase._T("補帳", "") Then
            lSureMsg = bmBase._T("帳單號", "") & ":" & LOCHECK.CheckNo
            lSureMsg = lSureMsg & " " & bmBase._T("日期", "") & ":" & LOCHECK.CheckDate
            bmADODB.WriteAPLog("AP03", bmBase._T("補帳", ""), lSureMsg, Nothing)
            lSureMsg = bmBase._T("補帳完成後,請到[帳務查詢]作業中執行[重轉DD檔]", "")
            frmMsg.ShowMsg(lSureMsg, "", False)
        End If
        ' In invoice-void mode, lsInvMsg is replaced by the refund text, even when InvVoidCheck
        ' fails; in that case it shows whatever ldAmount holds.
        If mbInvVoidMode Then
            If InvVoidCheck(LOCHECK.CheckNo, LOCHECK.CheckAmt, ldAmount) = False Then
                lSureMsg = bmBase._T("InvVoidCheck Error", "")
                bmADODB.WriteAPLog("AP03", bmBase._T("發票重開", ""), lSureMsg, Nothing)
            End If
            lsInvMsg = bmBase._T("退款:", "") & ldAmount
        End If

        ' Change or refund text is appended to the check number on lblMsg and shown in a popup.
        ' The ShowMsgLF variant is used for this customer setting or when msChangeMsgLF is "Y".
        If lsInvMsg <> "" Then
            lSureMsg = lblMsg.Text & " " & lsInvMsg
            lblMsg.Text = lSureMsg
            If gvCustApp = "TALBEMEX" Then
                frmMsg.ShowMsgLF(lsInvMsg, 5, False)
            Else
                If (msChangeMsgLF = "Y") Then
                    frmMsg.ShowMsgLF(lsInvMsg, 5, False)
                Else
                    lSureMsg = bmBase._T("單號", "") & ":" & LOCHECK.CheckNo & vbCrLf & vbCrLf
                    lSureMsg = lSureMsg & lsInvMsg
                    frmMsg.ShowMsg(lSureMsg, 5, False)
                End If
            End If
        End If
SkipCheckResult:
        ' Saves without billing leave here before the result is set, so the function returns False
        ' for them.
        If pvBillFlag = False Then
            GoTo SkipSaveCheck
        End If
        lsTGPrinter = GetSetting("AP7", "KP", "ToGoPrinter", "")
        If lsTGPrinter <> "" Then
            Call frmTM88.PrintToGo(lsTGPrinter, LOCHECK.CheckNo)
        End If

        ' Post-bill steps follow: the to-go slip, external follow-up processing, and a promotion
        ' ticket when msPromoTK is set.
        CheckExtProcess(LOCHECK)
        If (msPromoTK <> "") Then
            PrintPromoTK(LOCHECK)
        End If

        ' The clear-table prompt is skipped for tables whose two-character name prefix is one of
        ' the listed service kinds. If the guests have not left, the table row is kept occupied
        ' with SeqCount -1. The SeqCount = 0 filter matches the row after the decrement made
        ' during billing.
        If (bmBK3.gsTableService = "Y") And (mvConfirmClearTbl = "Y") Then
            Select Case Mid(msTblName, 1, 2)
                Case bmBase._T("收支", ""), bmBase._T("收訂", "")
                Case bmBase._T("補發", ""), bmBase._T("訂金", ""), bmBase._T("補單", ""), bmBase._T("餐券", ""), bmBase._T("外送", ""), bmBase._T("外帶", "")
                Case Else
                    lSureMsg = bmBase._T("客人是否已離場?", "")
                    If frmSure.ShowMsg(lSureMsg, "", True) = False Then
                        vSQL = " Update TblINFO SET SeqCount = -1 "
                        ' For INLINE sending the remark holds the check number; otherwise it holds
                        ' the entry time, plus the guest count when that count is positive. Check
                        ' data is sent INLINE only once the guests have left.
                        If (mvSendCheckD = "INLINE") Then
                            vSQL = vSQL & " , Remark = " & bmBase.QuotStr(LOCHECK.CheckNo, False)
                        ElseIf (cmdCustTotal.Tag > 0) Then
                            vSQL = vSQL & " , Remark = " & bmBase.QuotStr(bmBase._T("入場", "") & mvTblEnterTime & " " & cmdCustTotal.Tag & bmBase._T("人", ""), False)
                        Else
                            vSQL = vSQL & " , Remark = " & bmBase.QuotStr(bmBase._T("入場", "") & mvTblEnterTime, False)
                        End If
                        vSQL = vSQL & " Where AreaNo = " & msAreaNo
                        vSQL = vSQL & " And TblNo = " & msTblNo
                        vSQL = vSQL & " And SeqCount = 0  "
                        FitsDB.goFC.Execute(vSQL, 0)
                    Else
                        If mvSendCheckD = "INLINE" Then
                            SendCheckINLINE(LOCHECK.CheckNo, LOCHECK.VIPNO, LOCHECK.CheckAmt)
                        End If
                    End If
            End Select
        End If
SkipPayCommand:
        ' For paper invoices, when the next number ends in 250, 500, 750 or 000 (for example a
        ' number ending 12250), it is passed to fmInvCheck.SetNextInvNo.
        If chkPrintInv.Checked Then
            If gvInvE = "" Then
                lsNextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
                Select Case bmBase.RightFS(lsNextInvNo, 3)
                    Case "250", "500", "750", "000"
                        fmInvCheck.SetNextInvNo(lsNextInvNo)
                End Select
            End If
        End If
        SaveOrderCheck = True
SkipSaveCheck:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ' The error is logged with the POS id prefix, and execution resumes at SkipSaveCheck, so
        ' the function returns False.
        ErrorProc(gPOSID & "_SaveOrderCheck")
        Resume SkipSaveCheck
        Resume Next
    End Function
End Class
