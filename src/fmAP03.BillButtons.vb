' Event handlers for the billing controls of the fmAP03 form: saving customer counts to the open
' ORDERH row, setting the service charge, handing the order to fmSplitOrder, rounding the check
' amount down into the discount, adding an IC card deduction line, printing the check, entering
' the invoice business number, and taking amounts for payment types 5 to 8. Numeric state lives in
' each label's Tag, and its Text holds the formatted copy; handlers that change an amount then
' call CalcCheckAmt or CalcTotal to recompute. Each handler logs errors through ErrorProc under
' its own name and resumes at ExitHandler, so the cleanup there runs on every path.
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    Private Sub cmdCustTotal_Click(sender As System.Object, e As System.EventArgs) Handles cmdCustTotal.Click
        On Error GoTo ErrorHandler

        Dim rtnInt As Integer, sTmp As String
        Dim vPid As String
        Dim vTmp As String

        sTmp = ""
        vTmp = ""

        rtnInt = ValFS(cmdCustTotal.Tag)

        If Not GetCustTotal() Then
            'GetCustTotal 有顯示說明
            GoTo ExitHandler
        End If
        ' With no table sequence there is no order to update, so the counts collected by
        ' GetCustTotal are not written.
        If miTblSeq <= 0 Then
            GoTo ExitHandler
        End If

        ' The order key is the table name, a hyphen, then the sequence; table "A1" with sequence 3
        ' gives "A1-3".
        vPid = msTblName & "-" & miTblSeq

        vSQL = "UPDATE ORDERH SET CustTotal = " & ValFS(cmdCustTotal.Tag)
        vSQL = vSQL & " , CustCount01 = " & ValFS(mvCustCount01)
        vSQL = vSQL & " , CustCount02 = " & ValFS(mvCustCount02)
        vSQL = vSQL & " , CustCount03 = " & ValFS(mvCustCount03)
        vSQL = vSQL & " , CustCount04 = " & ValFS(mvCustCount04)
        vSQL = vSQL & " WHERE OrderPID = " & QuotStr(vPid)
        ' Only an order whose OPDate is still null is changed, so a row that already has OPDate
        ' set gives zero affected rows.
        vSQL = vSQL & "   AND OPDate IS NULL"
        FitsDB.goFC.Execute(vSQL, vRecAffected)
        ' Anything other than exactly one affected row, whether none or several, only shows a
        ' message on lblMsg; nothing is undone.
        If vRecAffected <> 1 Then
            sTmp = _T("無法更新客數資料(OrderH)")
            DisplblMsg(lblMsg, sTmp)
        End If

ExitHandler:
        ' Errors are ignored from here so that a failing Focus call cannot jump back into
        ' ErrorHandler and loop.
        On Error Resume Next
        fgTmp.Focus()
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_cmdCustTotal_Click")
        Resume ExitHandler

    End Sub

    Private Sub cmdService_Click(sender As System.Object, e As System.EventArgs) Handles cmdService.Click
        On Error GoTo ErrorHandler

        Dim sTmp As String = ""
        Dim sKeyValue As String = ""

        ' When msServiceNoAdjust is "Y", the keypad is never shown and the service charge stays as
        ' it is.
        If msServiceNoAdjust = "Y" Then
            sTmp = _T("服務費無法調整")
            Call frmMsg.ShowMsg(sTmp)
            Exit Sub
        End If

        'User Control Numeric key
        If Not frmNumKey.ShowInput(sKeyValue) Then
            Exit Sub
        End If

        ' A confirmed but empty entry leaves the service charge untouched.
        If sKeyValue = "" Then
            Exit Sub
        End If

        ' Val reads the leading number of the keypad text, so "150" stores 150 in Tag, and Text
        ' shows it in gAmtFmt.
        lblService.Tag = Val(sKeyValue)
        lblService.Text = Format(lblService.Tag, gAmtFmt)

        ' CalcCheckAmt is called last so the due amount picks up the new Tag value.
        Call CalcCheckAmt()

ExitHandler:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_cmdService_Click")
        Resume ExitHandler

    End Sub


    Private Sub cmdSplitOrder_Click(sender As System.Object, e As System.EventArgs) Handles cmdSplitOrder.Click
        On Error GoTo ErrorHandler

        Dim vPid As String
        Dim sTmp As String = ""

        Dim myForm As fmSplitOrder

        ' Sequences below 1 mean no order exists for this table, so there is nothing to split.
        If miTblSeq < 1 Then
            Exit Sub
        End If

        vPid = msTblName & "-" & miTblSeq

        myForm = New fmSplitOrder
        myForm.ShowForm(vPid)
        ' Once ShowForm returns, the table's status is cleared and this form is hidden.
        fmTblInfo.ClearTblStatus(msTblName)

        Me.Hide()

ExitHandler:
        On Error Resume Next
        myForm = Nothing
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_cmdSplitOrder")
        Resume ExitHandler

    End Sub

    Private Sub lblCheckAmt_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCheckAmt.DoubleClick
        On Error GoTo ErrorHandler

        Dim vNewAmt As Decimal, vNewDiscAmt As Decimal, vCheckAmt As Decimal
        Dim sTmp As String = ""
        Dim sMsg As String = ""
        Dim rsTmp As String

        ' A missing NoAdjustTail parameter counts as empty, which allows rounding; the value is
        ' upper-cased, so "y" also blocks it.
        If FitsDB.goFC.GetParamValue("NoAdjustTail", rsTmp) = False Then
            rsTmp = ""
        Else
            rsTmp = UCase(rsTmp)
        End If
        If rsTmp = "Y" Then Exit Sub


        sMsg = _T("是否將金額自動去尾數?")
        If frmSure.ShowMsg(sMsg) = False Then Exit Sub

        vCheckAmt = CDec(lblCheckAmt.Tag)
        ' Amounts below 10 are skipped because rounding them down to the tens would leave 0.
        If (vCheckAmt < 10) Then
            Exit Sub
        End If

        ' Int drops the units digit and any fraction: 1237 / 10 = 123.7, Int gives 123, times 10
        ' gives 1230.
        vNewAmt = Int(vCheckAmt / 10) * 10
        lblCheckAmt.Text = FormatFS(vNewAmt, gAmtFmt)

        ' Cash that equalled the old check amount follows the rounding; this must be compared
        ' before lblCheckAmt.Tag is overwritten.
        If lblCashAmt.Tag = lblCheckAmt.Tag Then
            lblCashAmt.Tag = vNewAmt
            lblCashAmt.Text = lblCheckAmt.Text
        End If

        lblCheckAmt.Tag = vNewAmt

        vNewDiscAmt = CDec(lblDiscount.Tag)
        ' The removed tail moves into the discount, so the total is unchanged: discount 20 with
        ' check 1237 rounded to 1230 becomes 27.
        vNewDiscAmt = vNewDiscAmt + vCheckAmt - vNewAmt
        cmdDiscount.Tag = _T("折扣")
        lblDiscount.Tag = vNewDiscAmt
        lblDiscount.Text = FormatFS(vNewDiscAmt, gAmtFmt)

        CalcCheckAmt()

ExitHandler:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_lblCheckAmt_DoubleClick")
        Resume ExitHandler

    End Sub

    Private Sub cmdExtPay_Click(sender As System.Object, e As System.EventArgs) Handles cmdExtPay.Click
        On Error GoTo ErrorHandler

        Dim sTmp As String = ""
        Dim sICCardNo As String = ""
        Dim vLogID As Integer
        Dim sSQL As String, rs As FitsRS
        Dim vCardAmt As Decimal

        Dim vOI As OrderItem
        Dim vDamt As Decimal

        ' When the table name is the back-entry name, the IC card is rejected before any card call
        ' is made.
        If msTblName = _T("補帳") Then
            sTmp = _T("補帳作業不能使用IC卡收款")
            Call frmMsg.ShowMsg(sTmp)
            Exit Sub
        End If

        ' The button stays hidden while the card is processed, so it can't be pressed again;
        ' ExitHandler shows it again on every path.
        cmdExtPay.Visible = False


        'no order item for ic card; only allow order amt = 0 case
        sICCardNo = ""
        vLogID = 0
        ' A grid holding only one row means no order items, so the card is called with amount 0
        ' and the handler leaves without adding a deduction line.
        If fgTmp.Rows = 1 Then
            If Not DoICCard("", msTblName, 0, 0, sICCardNo, vLogID) Then
                GoTo ExitHandler
            End If
            GoTo ExitHandler

        Else
            ' The order amount from lblOrderAmt.Tag is passed in "DAmt" mode; on failure, the
            ' table and amount are logged and shown.
            vDamt = ValFS(lblOrderAmt.Tag)
            If Not DoICCard("DAmt", msTblName, vDamt, 0, sICCardNo, vLogID, vCardAmt) Then

                sTmp = _T("IC卡作業失敗") & ":" & msTblName & "/" & vDamt

                WriteLog(sTmp)
                Call frmMsg.ShowMsg(sTmp)
                GoTo ExitHandler
            End If

            ' A nonzero amount returned by the card replaces the order amount; with an order of
            ' 500 and a card amount of 300, 300 is deducted.
            If vCardAmt <> 0 Then vDamt = vCardAmt
        End If

        msICCardNo = sICCardNo
        ' Only the first log ID is kept, so a later card run never replaces mvLogRno once it is
        ' set.
        If mvLogRno = 0 Then mvLogRno = vLogID

        vOI = New OrderItem
        vOI.ItemCode = ""
        vOI.CtrlFlag = ""
        vOI.KPType = ""
        vOI.ItemType = "NS"
        vOI.ItemName = _T("IC抵扣")
        vOI.TypeNo = 0

        vOI.Remark = ""
        vOI.ItemNote = msICCardNo

        vOI.Price1 = 0.01D
        vOI.Price2 = 0.01D
        vOI.Price3 = 0.01D
        vOI.Price1Cap = ""
        vOI.Price2Cap = ""
        vOI.Price3Cap = ""

        ' The line price is negated so that it lowers the total: a deduction of 300 gives Price
        ' and Amt of -300.
        vOI.Price = vDamt * -1
        vOI.PriceCap = ""
        vOI.PriceType = "1"
        vOI.Qty = 1
        vOI.Amt = vOI.Price

        ' If a menu item with the same name exists, its TypeNo and ItemCode are copied; otherwise
        ' they stay 0 and empty.
        sSQL = "Select * From MenuItem Where ItemName = " & QuotStr(_T("IC抵扣"))
        rs = FitsDB.goFC.Execute(sSQL)
        If Not rs.EOF Then
            vOI.TypeNo = CInt(rs("TypeNO") & "")
            vOI.ItemCode = rs("ItemCode") & ""
        End If

        ' The new line is appended, selected as the last grid row, and totals are recomputed
        ' before the cash check button is clicked.
        AddFgTmp(vOI)
        fgTmp.Row = fgTmp.Rows - 1
        CalcTotal()

        WriteLog(sTmp)

        ' PerformClick runs cmdCashCheck's Click handler, continuing with the adjusted total.
        cmdCashCheck.PerformClick()

ExitHandler:
        On Error Resume Next
        cmdExtPay.Visible = True
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_cmdExtPay_Click")
        Resume ExitHandler

    End Sub

    Private Sub cmdPrintCheck_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrintCheck.Click
        On Error GoTo ErrorHandler

        Dim sTmp As String = ""
        Dim sLogMst As String = ""

        ' In invoice void mode the check can't be printed first, so the handler jumps straight to
        ' the cleanup.
        If mbInvVoidMode Then
            sTmp = _T("發票重開模式無法先印帳單")
            Call frmMsg.ShowMsg(sTmp)
            GoTo ExitHandler
        End If

        ' chkPrintCheck is checked before SaveOrderCheck runs; ExitHandler may uncheck it again
        ' afterwards.
        chkPrintCheck.Checked = True
        cmdPrintCheck.Visible = False

        sLogMst = gPOSID & "_"
        sLogMst = sLogMst & "PrintCheck_"
        sLogMst = sLogMst & "SaveorderCheck..."
        WriteLog(sLogMst)

        ' The QR code is printed only when SaveOrderCheck returns False and msPrintCheckSCLink is
        ' "Y"; the printer name is read from the AP7/KP/BillPrinter setting, with an empty
        ' default.
        If Not SaveOrderCheck(False, False) Then
            Dim sPrinterName As String = ""
            Dim sTblName As String = ""

            If msPrintCheckSCLink = "Y" Then
                sPrinterName = GetSetting("AP7", "KP", "BillPrinter", "")
                sTblName = cmdTbl.Text
                Call frmTM88.SCLink_PrintQRCode(sPrinterName, sTblName)
            End If
        End If

ExitHandler:
        On Error Resume Next
        cmdPrintCheck.Visible = True
        ' With mvPrintCheckOFF set to "Y", the print-check box does not stay checked after this
        ' click.
        If mvPrintCheckOFF = "Y" Then chkPrintCheck.Checked = False
        Me.Enabled = True
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_cmdPrintCheck_Click")
        Resume ExitHandler

    End Sub

    Private Sub lblCheckAmt_Click(sender As System.Object, e As System.EventArgs) Handles lblCheckAmt.Click

    End Sub

    Private Sub cmdInvBNo_Click(sender As System.Object, e As System.EventArgs) Handles cmdInvBNo.Click
        On Error GoTo ErrorHandler

        Dim sTmp As String = ""
        Dim sKeyValue As String = ""

        'User Control Numeric key
        If Not frmNumKey.ShowInput(sKeyValue) Then
            GoTo ExitHandler
        End If

        If sKeyValue = "" Then
            '清除統編
            lblInvBNo.Text = sKeyValue
            GoTo ExitHandler
        End If

        ' The length check runs first, then the regex rejects non-digits; "1234567A" passes the
        ' length test but fails the pattern.
        If sKeyValue.Length <> 8 Then
            sTmp = _T("必需輸入8碼數字")
            frmMsg.ShowMsg(sTmp)
            GoTo ExitHandler
        End If
        If Not System.Text.RegularExpressions.Regex.IsMatch(sKeyValue, "^[0-9]{8}$") Then
            sTmp = _T("必需輸入8碼數字")
            frmMsg.ShowMsg(sTmp)

            GoTo ExitHandler
        End If

        ' All zeros are refused before CheckBNo is ever called.
        If sKeyValue = "00000000" Then
            sTmp = _T("統編號檢查錯誤:" & sKeyValue)
            frmMsg.ShowMsg(sTmp)
            GoTo ExitHandler
        End If


        ' A number that fails CheckBNo is refused outright for the DRADAVEX setting; otherwise the
        ' user may confirm and keep it anyway.
        If Not CheckBNo(sKeyValue) Then
            sTmp = _T("統編號檢查錯誤:" & sKeyValue) & vbCrLf
            If gvCustApp = "DRADAVEX" Then
                '點餐只能用統編發票，所以必需符合統編規則。
                frmMsg.ShowMsg(sTmp)
                GoTo ExitHandler
            End If

            sTmp = sTmp & _T("統編可能為非營利機構，是否確認紀錄?")
            If Not frmSure.ShowMsg(sTmp) Then
                GoTo ExitHandler
            End If
        End If

        '輸入並儲存統編
        lblInvBNo.Text = sKeyValue

        Dim sMsg As String = ""
        Dim sMsg2 As String = ""
        Dim sMsg3 As String = ""

        ' The business number is echoed on the customer display, and the layout depends on
        ' gvCDType.
        Select Case gvCDType

            Case "SCREEN"
                sMsg = _T("合計") & ":" & lblCheckAmt.Text
                sMsg2 = _T("統一編號: ") & lblInvBNo.Text
                ' For ALRERIA, the first two lines are blanked and the number goes on the third
                ' line.
                If gvCustApp = "ALRERIA" Then
                    sMsg = ""
                    sMsg2 = ""
                    sMsg3 = _T("統一編號: ") & lblInvBNo.Text
                End If
                Call fmCustDisp.ShowMsg(sMsg, sMsg2, sMsg3)

            Case "SCREEN2"
                sMsg = _T("合計") & ":" & lblCheckAmt.Text
                sMsg2 = _T("統一編號: ") & lblInvBNo.Text
                Call fmCustDisp.ShowMsg(sMsg, sMsg2, sMsg3)

            Case "SCREENFS"
                sMsg = _T("合計") & ":" & lblCheckAmt.Text
                sMsg2 = _T("統一編號: ") & lblInvBNo.Text
                Call fmCustDisp.ShowMsg(sMsg, sMsg2, sMsg3)

            ' LED8N displays are left unchanged.
            Case "LED8N"

            ' Other display types get the number on the second line through DispCD, with the first
            ' line empty.
            Case Else
                sMsg2 = IDMsg("B/No") & ": " & lblInvBNo.Text
                Call DispCD(gvCDType, gvCDPort, sMsg, sMsg2, sMsg3)

        End Select

ExitHandler:
        On Error Resume Next
        fgTmp.Focus()
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_cmdInvBNo_Click")
        Resume ExitHandler

    End Sub

    Private Sub cmdPayAmt5_Click(sender As System.Object, e As System.EventArgs) Handles cmdPayAmt5.Click
        On Error GoTo ErrorHandler

        Dim sTmp As String = ""

        Dim sKeyValue As String = ""
        Dim vDueAmt, vCashAmt As Decimal


        ' The Tags are converted to Decimal implicitly; the due and cash amounts are read before
        ' any label is cleared.
        vDueAmt = lblCheckAmt.Tag
        vCashAmt = lblCashAmt.Tag

        ' Entering payment 5 clears payment amounts 1 to 4.
        lblPayAmt1.Tag = 0
        lblPayAmt2.Tag = 0
        lblPayAmt3.Tag = 0
        lblPayAmt4.Tag = 0
        lblPayAmt1.Text = ""
        lblPayAmt2.Text = ""
        lblPayAmt3.Text = ""
        lblPayAmt4.Text = ""

        ' When cash covers exactly the due amount and this button is not the cash type, the whole
        ' cash amount moves here without a keypad: due 800 and cash 800 give payment 5 of 800 and
        ' cash of 0.
        If (vCashAmt = vDueAmt And cmdPayAmt5.Tag <> "CASH") Then
            lblCashAmt.Text = ""
            lblCashAmt.Tag = 0
            sKeyValue = CStr(vCashAmt)
        Else
            'User Control Numeric key
            Dim vTmp As String
            ' Otherwise the keypad suggests the remainder (due 800, cash 300 offers "500"), or
            ' nothing when cash already exceeds the due amount.
            If vCashAmt > vDueAmt Then
                vTmp = ""
            Else
                vTmp = CStr(vDueAmt - vCashAmt)
            End If
            If Not frmNumKey.ShowInput(sKeyValue, , vTmp) Then
                Exit Sub
            End If
            If sKeyValue = "" Then Exit Sub
        End If

        lblPayAmt5.Tag = Val(sKeyValue)
        lblPayAmt5.Text = Format(lblPayAmt5.Tag, gAmtFmt)


        If mvPrintInvoice = "Y" Then
            ' InStr finds "5" anywhere in mvNoInvPayType; an amount matching the full check then
            ' turns the invoice off, while a partial amount leaves the checkbox as it is.
            If InStr(1, mvNoInvPayType, "5") > 0 Then
                If lblCheckAmt.Tag = Val(sKeyValue) Then
                    chkPrintInv.Checked = False
                End If
            Else
                ' A payment type not in that list always forces invoice printing on.
                If chkPrintInv.Checked = False Then
                    chkPrintInv.Checked = True
                End If
            End If
        End If


        ' A button tagged "CASH" records its amount in mvCashTypeAmt, which the next check
        ' compares against the due amount.
        If cmdPayAmt5.Tag = "CASH" Then
            mvCashTypeAmt = lblPayAmt5.Tag
        End If


        ' A cash-type amount above the due amount sets the cash label to a negative value: due 800
        ' and 1000 entered give -200.
        If mvCashTypeAmt > vDueAmt Then
            vCashAmt = vDueAmt - mvCashTypeAmt
            lblCashAmt.Tag = vCashAmt
            lblCashAmt.Text = vCashAmt
        End If

        WriteLog(gPOSID & "_cmdPayAmt5 Click")

ExitHandler:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_cmdPayAmt5_Click")
        Resume ExitHandler

    End Sub

    Private Sub cmdPayAmt6_Click(sender As System.Object, e As System.EventArgs) Handles cmdPayAmt6.Click
        On Error GoTo ErrorHandler

        Dim sTmp As String = ""

        Dim sKeyValue As String = ""
        Dim vDueAmt, vCashAmt As Decimal

        vDueAmt = lblCheckAmt.Tag
        vCashAmt = lblCashAmt.Tag
        lblPayAmt1.Tag = 0
        lblPayAmt2.Tag = 0
        lblPayAmt3.Tag = 0
        lblPayAmt4.Tag = 0
        lblPayAmt1.Text = ""
        lblPayAmt2.Text = ""
        lblPayAmt3.Text = ""
        lblPayAmt4.Text = ""

        ' Same transfer rule as payment 5: equal cash moves here unless this button is tagged
        ' "CASH".
        If (vCashAmt = vDueAmt And cmdPayAmt6.Tag <> "CASH") Then
            lblCashAmt.Text = ""
            lblCashAmt.Tag = 0
            sKeyValue = CStr(vCashAmt)
        Else
            'User Control Numeric key
            Dim vTmp As String
            ' The keypad default is the uncovered remainder, or empty when cash already exceeds
            ' the due amount.
            If vCashAmt > vDueAmt Then
                vTmp = ""
            Else
                vTmp = CStr(vDueAmt - vCashAmt)
            End If
            If Not frmNumKey.ShowInput(sKeyValue, , vTmp) Then
                Exit Sub
            End If
            If sKeyValue = "" Then Exit Sub
        End If

        lblPayAmt6.Tag = Val(sKeyValue)
        lblPayAmt6.Text = Format(lblPayAmt6.Tag, gAmtFmt)

        If mvPrintInvoice = "Y" Then
            ' The invoice rule checks for digit "6" in mvNoInvPayType.
            If InStr(1, mvNoInvPayType, "6") > 0 Then
                If lblCheckAmt.Tag = Val(sKeyValue) Then
                    chkPrintInv.Checked = False
                End If
            Else
                If chkPrintInv.Checked = False Then
                    chkPrintInv.Checked = True
                End If
            End If
        End If

        If cmdPayAmt6.Tag = "CASH" Then
            mvCashTypeAmt = lblPayAmt6.Tag
        End If

        ' A cash-type total above the due amount makes lblCashAmt negative, as with payment 5.
        If mvCashTypeAmt > vDueAmt Then
            vCashAmt = vDueAmt - mvCashTypeAmt
            lblCashAmt.Tag = vCashAmt
            lblCashAmt.Text = vCashAmt
        End If

        WriteLog(gPOSID & "_cmdPayAmt6 Click")

ExitHandler:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_cmdPayAmt6_Click")
        Resume ExitHandler

    End Sub

    Private Sub cmdPayAmt7_Click(sender As System.Object, e As System.EventArgs) Handles cmdPayAmt7.Click
        On Error GoTo ErrorHandler

        Dim sTmp As String = ""

        Dim sKeyValue As String = ""
        Dim vDueAmt, vCashAmt As Decimal

        vDueAmt = lblCheckAmt.Tag
        vCashAmt = lblCashAmt.Tag
        lblPayAmt1.Tag = 0
        lblPayAmt2.Tag = 0
        lblPayAmt3.Tag = 0
        lblPayAmt4.Tag = 0
        lblPayAmt1.Text = ""
        lblPayAmt2.Text = ""
        lblPayAmt3.Text = ""
        lblPayAmt4.Text = ""

        ' Cash equal to the due amount moves here without the keypad unless this button is tagged
        ' "CASH".
        If (vCashAmt = vDueAmt And cmdPayAmt7.Tag <> "CASH") Then
            lblCashAmt.Text = ""
            lblCashAmt.Tag = 0
            sKeyValue = CStr(vCashAmt)
        Else
            'User Control Numeric key
            Dim vTmp As String
            If vCashAmt > vDueAmt Then
                vTmp = ""
            Else
                vTmp = CStr(vDueAmt - vCashAmt)
            End If
            If Not frmNumKey.ShowInput(sKeyValue, , vTmp) Then
                Exit Sub
            End If

            If sKeyValue = "" Then Exit Sub

        End If

        lblPayAmt7.Tag = Val(sKeyValue)
        lblPayAmt7.Text = Format(lblPayAmt7.Tag, gAmtFmt)

        If mvPrintInvoice = "Y" Then
            ' The invoice rule checks for digit "7" in mvNoInvPayType.
            If InStr(1, mvNoInvPayType, "7") > 0 Then
                If lblCheckAmt.Tag = Val(sKeyValue) Then
                    chkPrintInv.Checked = False
                End If
            Else
                If chkPrintInv.Checked = False Then
                    chkPrintInv.Checked = True
                End If
            End If
        End If

        If cmdPayAmt7.Tag = "CASH" Then
            mvCashTypeAmt = lblPayAmt7.Tag
        End If

        ' When mvCashTypeAmt exceeds the due amount, the cash label gets the negative difference.
        If mvCashTypeAmt > vDueAmt Then
            vCashAmt = vDueAmt - mvCashTypeAmt
            lblCashAmt.Tag = vCashAmt
            lblCashAmt.Text = vCashAmt
        End If

        WriteLog(gPOSID & "_cmdPayAmt7 Click")

ExitHandler:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_cmdPayAmt7_Click")
        Resume ExitHandler

    End Sub

    Private Sub cmdPayAmt8_Click(sender As System.Object, e As System.EventArgs) Handles cmdPayAmt8.Click
        On Error GoTo ErrorHandler

        Dim sTmp As String = ""

        Dim sKeyValue As String = ""

        Dim vDueAmt, vCashAmt As Decimal


        vDueAmt = lblCheckAmt.Tag
        vCashAmt = lblCashAmt.Tag

        lblPayAmt1.Tag = 0
        lblPayAmt2.Tag = 0
        lblPayAmt3.Tag = 0
        lblPayAmt4.Tag = 0
        lblPayAmt1.Text = ""
        lblPayAmt2.Text = ""
        lblPayAmt3.Text = ""
        lblPayAmt4.Text = ""

        ' Payment 8 follows the same transfer rule, clearing cash when it moves the full amount
        ' here.
        If (vCashAmt = vDueAmt And cmdPayAmt8.Tag <> "CASH") Then
            lblCashAmt.Text = ""
            lblCashAmt.Tag = 0
            sKeyValue = CStr(vCashAmt)
        Else
            'User Control Numeric key
            Dim vTmp As String
            If vCashAmt > vDueAmt Then
                vTmp = ""
            Else
                vTmp = CStr(vDueAmt - vCashAmt)
            End If
            If Not frmNumKey.ShowInput(sKeyValue, , vTmp) Then
                Exit Sub
            End If
            If sKeyValue = "" Then Exit Sub
        End If

        lblPayAmt8.Tag = Val(sKeyValue)
        lblPayAmt8.Text = Format(lblPayAmt8.Tag, gAmtFmt)

        If mvPrintInvoice = "Y" Then
            ' The invoice rule checks for digit "8" in mvNoInvPayType.
            If InStr(1, mvNoInvPayType, "8") > 0 Then
                If lblCheckAmt.Tag = Val(sKeyValue) Then
                    chkPrintInv.Checked = False
                End If
            Else
                If chkPrintInv.Checked = False Then
                    chkPrintInv.Checked = True
                End If
            End If
        End If

        If cmdPayAmt8.Tag = "CASH" Then
            mvCashTypeAmt = lblPayAmt8.Tag
        End If

        ' As with the other pay types, a cash-type amount above the due amount leaves a negative
        ' cash amount.
        If mvCashTypeAmt > vDueAmt Then
            vCashAmt = vDueAmt - mvCashTypeAmt
            lblCashAmt.Tag = vCashAmt
            lblCashAmt.Text = vCashAmt
        End If

        WriteLog(gPOSID & "_cmdPayAmt8 Click")

ExitHandler:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_cmdPayAmt8_Click")
        Resume ExitHandler

    End Sub

End Class
