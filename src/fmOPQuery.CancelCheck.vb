' Handles four buttons on the query form that act on the selected grid row: cancelling an
' unsettled bill, printing an item summary, reprinting a bill and reprinting a pack slip.
' Cancelling runs a fixed chain of checks and external voids, and any failure jumps to the shared
' exit label before local data is touched. It then adjusts the table counters, detaches the orders
' and zeroes the bill inside one transaction. After that it may void linked invoices and write
' void files, then refreshes the grid row. The print handlers read printer names from saved
' settings and pass the row's bill or order number to printing forms.
Imports C1.Win.C1FlexGrid

Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form

    'Fg1 屬性.


    Private Sub cmdCancelCheck_Click(sender As Object, e As EventArgs) Handles cmdCancelCheck.Click
        '取消帳單
        On Error GoTo ErrHand
        Dim vMsg As String
        Dim vOPDate, vCheckNo, vTblName, vRemark, vFgRemark, CheckFlag, vAmt As String
        Dim vTmpMsg As String
        Dim vSeqCount As Integer
        Dim rsK As FitsRS
        Dim rsTINFO As FitsRS
        Dim vFn As String
        Dim CallInvE As Boolean
        Dim vParamValue As Object
        Dim vDataLog As Object
        Dim vInvNo, vInvAmt As String
        ' True only between BeginTrans and CommitTrans. The exit label rolls back while it is
        ' True, so an error during the three bill updates undoes all of them.
        Dim gbUpdZero As Boolean
        Dim I0 As Integer

        vMsg = ""

        vMsg = ""
        With fg1
            ' A Row below 1 means no data row is selected, so the handler leaves without any
            ' prompt.
            If .Row < 1 Then GoTo cmdCancelCheck_Click_Exit
            ' These fixed column positions hold the settlement date, table, bill number, remark,
            ' void flag and amount that the checks below rely on.
            vOPDate = .Item(.Row, 0)
            vTblName = .Item(.Row, 4)
            vCheckNo = .Item(.Row, 3)
            vRemark = .Item(.Row, 11)
            vFgRemark = .Item(.Row, FG1_Remark)
            CheckFlag = .Item(.Row, 10)      'X:作廢
            vAmt = .Item(.Row, 14)
            If CheckFlag = "X" Then     '20150301
                vMsg = _T("本帳單已取消/作廢")
                frmMsg.ShowMsg(vMsg)
                GoTo cmdCancelCheck_Click_Exit
            End If
            vMsg = vOPDate & "/" & vTblName
            lblMsg.Text = vMsg
            ' A non-empty date means day-end has already closed the bill. Only bills with a blank
            ' date continue, which matches the "OPDate is NULL" filters in the updates below.
            If vOPDate <> "" Then
                vMsg = _T("本帳單已日結, 無法取消")
                frmMsg.ShowMsg(vMsg)
                GoTo cmdCancelCheck_Click_Exit
            End If

            ' When the ticket-void option is on, a bill with ticket records is refused here and
            ' the user is sent to the void function instead.
            If mvVoidTK = "Y" Then '20180531
                If ChkTKRecord(vCheckNo) Then
                    vMsg = "本帳單有票券，不可重新收款，請用作廢功能!"
                    frmMsg.ShowMsg(vMsg)
                    GoTo cmdCancelCheck_Click_Exit
                End If
            End If

            vMsg = _T("帳單號碼") & ":" & vCheckNo
            vMsg = vMsg & _T("確定要將帳單取消嗎?(該桌次可重新收款)")
            ' Declining exits with nothing changed. Every step after this point assumes the user
            ' has confirmed.
            If frmSure.ShowMsg(vMsg, , True) = False Then GoTo cmdCancelCheck_Click_Exit

            Dim POSID = .Item(.Row, FG1_POSID)

            ' With electronic invoicing on, the row's POS ID must pass this check. A failure exits
            ' without a message from this handler.
            If gvUseInvE = "Y" Then
                If Not InvE_CheckPOSID(POSID) Then
                    GoTo cmdCancelCheck_Click_Exit
                End If
            End If


            ' Payment voids run before any local change, so a failure leaves the bill as it was.
            ' This first void runs only for customer-app codes starting with LY9 or when its
            ' option is Y. The next void runs for every bill that gets this far.
            If LeftFS(gvCustApp, 3) = "LY9" Or mvInvVoidLinePay = "Y" Then
                If Not Void_LinePayment(gOPDate, vCheckNo) Then
                    vMsg = "LinePay付款作廢失敗,無法取消帳單!"
                    frmMsg.ShowMsg(vMsg)
                    GoTo cmdCancelCheck_Click_Exit
                End If
            End If

            If Not Void_TGV2Payment(gOPDate, vCheckNo) Then
                vMsg = "線上付款作廢失敗,無法取消帳單!"
                frmMsg.ShowMsg(vMsg)
                GoTo cmdCancelCheck_Click_Exit
            End If

            ' Only these five customer-app codes cancel redeemed tickets. A failure is also
            ' written to the application log.
            If gvCustApp = "LY9Y" Or gvCustApp = "LY9T" Or
                gvCustApp = "LYST" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then  '20150316

                If Not APICTKTick_UseCancel(vCheckNo) Then
                    vMsg = "核銷票券取消失敗, 無法繼續作廢"
                    frmMsg.ShowMsg(vMsg)
                    WriteAPLog(App.EXEName, _T("帳單作廢"), vMsg)
                    GoTo cmdCancelCheck_Click_Exit
                End If
            End If

            ' For check type FM with a non-empty amount, the stored-value payment is reversed. If
            ' the reversal fails, the user may choose to continue, and DeleteSales then runs just
            ' as it does after a success.
            If gvCustCheckType = "FM" Then
                If vAmt <> "" Then
                    WriteLog("start voidDwnpay:" & vCheckNo)
                    If Not VIPDwnPay_VoidByCheck(vCheckNo, gOPDate) Then
                        WriteLog("voidDwnpay fail:" & vCheckNo)
                        vMsg = "總部儲值金沖正錯誤, 是否要繼續?"
                        If Not frmSure.ShowMsg(vMsg, , True) Then GoTo cmdCancelCheck_Click_Exit
                        WriteLog("voidDwnpay fail continue")
                    End If
                    DeleteSales(vAmt, vCheckNo)
                End If
            End If

            ' The form stays disabled with a wait cursor until the exit label restores both, which
            ' happens on every path.
            Me.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            DoEvents()

            vTmpMsg = ""
            ' Only bills with a table name free their tables. Each ORDERH row of the bill (several
            ' when tables are combined) gives a table whose SeqCount goes up by one, or is set to
            ' 1 when negative. For example, -1 becomes 1 and 2 becomes 3. These updates run before
            ' the transaction and are not part of it.
            If vTblName <> "" Then
                '單一桌次, 改為取消桌次保留
                vSQL = "Select OrderPID, TblName From ORDERH "
                vSQL = vSQL & " WHERE CheckNo = " & QuotStr(vCheckNo)
                rsK = goFC.Execute(vSQL)
                ' No order rows for the bill number stops the cancel before any table is updated.
                If rsK.EOF Then
                    vMsg = _T("點單資料錯誤")
                    frmMsg.ShowMsg(vMsg)
                    GoTo cmdCancelCheck_Click_Exit
                End If
                While Not rsK.EOF     '20170918 for 複桌
                    vTblName = rsK("TblName") & ""
                    ' Each OrderPID is added after a "/". Orders A then B give "/A/B", which
                    ' ends up in the OCHECK remark.
                    vTmpMsg = vTmpMsg & "/" & rsK("OrderPID")
                    vSQL = "Select * From TBLINFO "
                    vSQL = vSQL & " Where TblName = " & QuotStr(vTblName)

                    rsTINFO = goFC.Execute(vSQL)
                    ' A missing table stops the loop. Tables handled earlier in the loop keep
                    ' their new counts.
                    If rsTINFO.EOF Then
                        vMsg = _T("找不到這個桌號") & ":" & vTblName
                        frmMsg.ShowMsg(vMsg)
                        GoTo cmdCancelCheck_Click_Exit
                    End If

                    vSeqCount = CInt(ValFS(rsTINFO("SeqCount") & ""))
                    If vSeqCount < 0 Then
                        vMsg = _T("取消原桌保留") & ":" & vTblName
                        WriteAPLog(App.EXEName, "CancelCheck", vMsg)

                        vSQL = "UPDATE TBLINFO SET "
                        vSQL = vSQL & " SeqCount =  1 "
                        vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
                        vSQL = vSQL & " Where TblName = " & QuotStr(vTblName)
                        goFC.Execute(vSQL)

                    Else
                        vSQL = "UPDATE TBLINFO SET "
                        vSQL = vSQL & " SeqCount =  (SeqCount + 1) "
                        vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
                        vSQL = vSQL & " Where TblName = " & QuotStr(vTblName)
                        goFC.Execute(vSQL)

                    End If

                    rsK.MoveNext()
                End While
            End If

            ' The three updates below share one transaction. Each is limited to rows whose OPDate
            ' is NULL, so settled rows are left as they are.
            goFC.BeginTrans()
            gbUpdZero = True

            ' Clearing CheckNo and BillTime detaches the orders from the bill so the table can be
            ' billed again. ORDERI's RefCheckNo is cleared for the same reason.
            vSQL = "UPDATE ORDERH SET "
            vSQL = vSQL & " BillTime = '' "     'for 複桌 ----- 20170818
            vSQL = vSQL & " , CheckNo = '' "     '20160229: 取消order_check關聯, 避免誤解 Combine資料
            vSQL = vSQL & " WHERE CheckNo = " & QuotStr(vCheckNo)
            vSQL = vSQL & "   AND OPDate is NULL "
            goFC.Execute(vSQL)

            vSQL = "UPDATE ORDERI SET "
            vSQL = vSQL & " RefCheckNo = '' "
            vSQL = vSQL & " WHERE OPDate is NULL "
            vSQL = vSQL & "   AND RefCheckNo = " & QuotStr(vCheckNo)
            goFC.Execute(vSQL)

            ' The bill row is kept but marked X and zeroed. Its remark becomes the translated
            ' cancel word, a colon, the old remark and the order list. For example, remark R with
            ' orders A and B gives the cancel word followed by ":R/A/B".
            vSQL = "UPDATE OCHECK SET DelMark = 'X' "
            vSQL = vSQL & " , OrderAmt = 0, Service = 0, Discount = 0, Tax = 0 "
            vSQL = vSQL & " , PayType = '', DeductAmt = 0, CheckAmt = 0, CashAmt = 0, CustTotal = 0 "
            vSQL = vSQL & " , CustCount01 = 0, CustCount02 = 0, CustCount03 = 0, CustCount04 = 0 "
            vSQL = vSQL & " , PayAmt1 = 0, PayAmt2 = 0, PayAmt3 = 0, PayAmt4 = 0 "
            vSQL = vSQL & " , Remark = " & QuotStr(_T("取消") & ":" & vRemark & vTmpMsg)
            vSQL = vSQL & " , UserID = " & QuotStr(gUserID)
            vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
            vSQL = vSQL & " WHERE CheckNo = " & QuotStr(vCheckNo)
            vSQL = vSQL & "   AND OPDate is NULL "
            goFC.Execute(vSQL)

            goFC.CommitTrans()
            gbUpdZero = False

            ' Invoices are looked up after the commit. Only rows with an empty DelMark are listed.
            vSQL = "Select InvNo From INVOICE"
            vSQL = vSQL & " WHERE CheckNo = " & QuotStr(vCheckNo)
            vSQL = vSQL & "  AND DelMark = ''"
            rsK = goFC.Execute(vSQL)
            vFn = GetSetting("BK3", "IP", "InvE_Dir", "")
            CallInvE = False
            ' Invoices are voided without asking for customer app LYSG or when parameter
            ' VoidCheckInv is Y in any letter case. Otherwise the user is asked, but only if
            ' invoices exist.
            Select Case gvCustApp
                Case "LYSG"
                    CallInvE = True
            End Select
            If goFC.GetParamValue("VoidCheckInv", vParamValue) = True Then
                If UCase(vParamValue) = "Y" Then       '20170116
                    CallInvE = True
                End If
            End If
            If rsK.EOF <> True Then
                vInvNo = ""

                While rsK.EOF <> True
                    ' Each number is followed by CRLF, so splitting the list later ends with an
                    ' empty element.
                    vInvNo = vInvNo & rsK("InvNo") & vbCrLf
                    rsK.MoveNext()
                End While

                If Not CallInvE Then
                    vMsg = "原發票號碼:" & vbCrLf & vInvNo
                    vMsg = vMsg & "是否要作廢?"
                    If frmSure.ShowMsg(vMsg, , True) = True Then
                        CallInvE = True
                    End If
                End If

                If CallInvE = True Then
                    ' The UPDATE marks the bill's invoices X before any void files are written.
                    vSQL = "UPDATE INVOICE SET DelMark = 'X' "
                    vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
                    vSQL = vSQL & " WHERE CheckNo = " & QuotStr(vCheckNo)
                    goFC.Execute(vSQL, vRecAffected)
                    ' With electronic invoicing on, each invoice gets a file named by its number
                    ' in the Void folder under the InvE_Dir setting. The file holds the business
                    ' date, today's date, the current time and the invoice amount, separated by
                    ' commas.
                    If gvInvE = "Y" Then
                        Dim X0 As Object
                        X0 = Split(vInvNo, vbCrLf)

                        For I0 = 0 To UBound(X0)
                            vInvNo = Trim(X0(I0))
                            ' Only 10-character numbers get a file. Anything else, including the
                            ' trailing empty element, is logged as InvNoERR.
                            If Len(vInvNo) = 10 Then
                                ' The amount comes from a parameterized query, using the first
                                ' value returned.
                                vInvAmt = ValFS(ParamQuery(Nothing, "SELECT InvAmt FROM INVOICE WHERE InvNo = ?", vInvNo)(0))
                                vDataLog = gOPDate & ","
                                vDataLog = vDataLog & FormatFS(Date.Today, "YYYY/MM/DD") & ","
                                vDataLog = vDataLog & FormatFS(Date.Now, "HH:mm:ss") & ","
                                vDataLog = vDataLog & vInvAmt
                                WriteText(vDataLog, AddBackslash(vFn) & "Void\" & vInvNo & ".txt")
                            Else
                                WriteLog("InvNoERR:" & vInvNo)
                            End If
                        Next
                    End If
                End If
            End If
            ' On success the grid row is refreshed, two log entries are written and the form is
            ' hidden. Control then falls through to the exit label with the flag already False, so
            ' nothing is rolled back.
            RefreshFg1Row(vCheckNo)
            vMsg = _T("帳單取消") & ":" & vCheckNo
            WriteAPLog(App.EXEName, "CancelCheck", vMsg)    '20170629
            vMsg = "帳單號碼:" & vCheckNo
            WriteAPLog(App.EXEName, _T("帳單取消"), vMsg)
            vMsg = _T("帳單已取消") & ":" & vCheckNo
            frmMsg.ShowMsg(vMsg)
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            Me.Hide()
        End With

' Every path reaches this label: normal completion falls through, the checks jump here and errors
' resume here.
cmdCancelCheck_Click_Exit:
        On Error Resume Next
        If gbUpdZero = True Then
            goFC.RollbackTrans()
        End If
        Me.Enabled = True
        Me.Cursor = Cursors.Default
        Exit Sub
ErrHand:
        ErrorProc("cmdCancelCheck_Click")
        Resume cmdCancelCheck_Click_Exit
        Resume Next

    End Sub

    Private Sub cmdPrintItem8cm_Click(sender As Object, e As EventArgs) Handles cmdPrintItem8cm.Click
        '列印單品統計
        On Error GoTo ErrHand
        Dim vMsg As String, vTmp As String, vSteps As String
        Dim vLoop As Integer
        Dim vItemID As String, vItemName As String, vItemCnt As String
        Dim vItemCountSum As Decimal, vAmtSum As Decimal
        Dim vPrinter As String
        Dim vICnt As Decimal, vIAmt As Decimal
        Dim vRowStr As String

        vMsg = ""
        vSteps = ""
        ' The slip goes to the printer named in the CPrinter setting.
        vPrinter = GetSetting("AP7", "KP", "CPrinter", "")
        Dim frm As New frmVSPBlank
        ' A missing printer only shows a warning. The document is still built for that device
        ' name.
        If frm.IsPrinterInstalled(vPrinter) = False Then
            vMsg = _T("8cm出單機未設定") & ":" & vPrinter
            frmMsg.ShowMsg(vMsg)
        End If

        frm.vsp.Device = vPrinter
        frm.ResetPage(10)
        frm.vsp.StartDoc()      'v1.9
        With frm.vsp
            .LineSpacing = 120
            .SpaceBefore = 70
            .HdrFontSize = 8
        End With

        frm.fvHeader = _T("單品統計表")
        vRowStr = ""
        vTmp = ""
        With frm.vsp
            .TableSep = "#;"
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
            .FontSize = 12
            .FontBold = True
            .CtlText = "店代號:" & gStoreID & vbCrLf
            .CtlText = "營業日期:" & gOPDate & vbCrLf     '20130918
            .CurrentY = .CurrentY + 500
            ' Three columns of widths 2000, 700 and 900, with "<" aligning left and ">" aligning
            ' right. "#" separates columns as set by TableSep.
            vRowStr = "<2000#>700#>900;"
            '==============Table 1=================
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taJustBottom
            .AddTable(vRowStr, "", "品名#數量#金額")

            ' Rows start at 1, skipping the header row. Column 3 is summed into the quantity total
            ' and column 4 into the amount total, and both are printed unformatted on each row.
            For vLoop = 1 To fgItemSum.Rows - 1
                vItemID = fgItemSum(vLoop, 0)
                vItemCnt = fgItemSum(vLoop, 1)
                vItemName = fgItemSum(vLoop, 2)

                '20141021 +AmtFmt小數點位數
                vIAmt = CDec(fgItemSum(vLoop, 3))      '數量
                vItemCountSum = vItemCountSum + vIAmt
                vICnt = CDec(fgItemSum(vLoop, 4))      '金額
                vAmtSum = vAmtSum + vICnt
                vTmp = ""
                vTmp = vTmp & vItemName & "#"
                vTmp = vTmp & vIAmt & "#"
                vTmp = vTmp & vICnt
                .AddTable(vRowStr, "", vTmp)
            Next
            vTmp = ""
            vTmp = vTmp & _T("小計") & "  #"
            vTmp = vTmp & CStr(vItemCountSum) & "#"
            vTmp = vTmp & Format(vAmtSum, gAmtFmt)
            ' The subtotal row centres its first column. Only its amount uses gAmtFmt, while the
            ' quantity is printed as is.
            .AddTable("^2000#>700#>900;", "", vTmp)
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
            .Paragraph = ""
            .Paragraph = "    " & _T("總數量:") & CStr(vItemCountSum)
            .Paragraph = "    " & _T("總金額:") & FormatFS(vAmtSum, gAmtFmt)

        End With
        ' The document is closed before the form is shown modally.
        frm.vsp.EndDoc()    'v1.9
        frm.ShowDialog()
cmdPrintItem8cm_Click_Exit:
        On Error Resume Next
        Exit Sub
ErrHand:
        ErrorProc("cmdPrintItem8cm_Click")
        Resume cmdPrintItem8cm_Click_Exit
        Resume Next
    End Sub

    Private Sub cmdRePrintCheck_Click(sender As Object, e As EventArgs) Handles cmdRePrintCheck.Click
        '重新列印
        On Error GoTo ErrHand
        Dim vRow As Integer
        Dim vCheckNo As String
        Dim vPrinter As String
        Dim vMsg As String, vM As String

        vMsg = ""
        vM = ""

        With fg1
            vRow = .Row
            ' Without a selected row the handler exits at once.
            If vRow < 1 Then Exit Sub
            vCheckNo = .Item(vRow, 3)
            vM = "帳單號碼:" & vCheckNo
        End With

        ' An empty BillPrinter setting means nothing is printed and no message is shown.
        vPrinter = GetSetting("AP7", "KP", "BillPrinter", "")
        If vPrinter <> "" Then
            frmTM88.PrintCheckS1(vPrinter, vCheckNo)    'v1.9
        End If
cmdRePrintCheck_Click_Exit:
        On Error Resume Next
        Exit Sub

ErrHand:
        ErrorProc("cmdRePrintCheck_Click")
        Resume cmdRePrintCheck_Click_Exit
        Resume Next
    End Sub


#Region "Fg2 然後 cmdRePrintPack_Click"
    Private Sub cmdRePrintPack_Click(sender As Object, e As EventArgs) Handles cmdRePrintPack.Click
        '重印打包單
        On Error GoTo ErrHand
        Dim vRow As Integer
        Dim vMsg As String
        Dim vPDAName As String
        Dim vInfo As String
        Dim vOrderPID As String
        Dim vSQL As String
        Dim vData As String

        vInfo = ""
        vMsg = ""
        ' A pack printer must be set, otherwise the user is told and nothing is printed.
        vPDAName = GetSetting("AP7", "KP", "PackPrinter", "")
        If vPDAName = "" Then
            vMsg = _T("未設定打包單出單機")
            frmMsg.ShowMsg(vMsg)
            GoTo cmdRePrintPack_Click_Exit
        End If
        vData = ""
        With fg2
            vRow = .Row
            ' Without a selected row the handler exits at once.
            If vRow < 1 Then Exit Sub
            vOrderPID = .Item(vRow, 4)

            'read v8/v6
            vSQL = "select OrderTime, OrderUserID "
            vSQL = vSQL & " From ORDERI"
            vSQL = vSQL & " Where OPDate Is Null"
            vSQL = vSQL & "   AND OrderPID = " & QuotStr(vOrderPID)    '點餐單號
            vSQL = vSQL & " Group By OrderTime, OrderUserID "
            vSQL = vSQL & " Order By OrderTime "

            ' Cancelling the picker or returning an empty choice leaves without printing.
            If frmCombo.PickSQL(vSQL, vData, vInfo, "點單時間", "點單人") = False Then GoTo cmdRePrintPack_Click_Exit
            If vData = "" Then GoTo cmdRePrintPack_Click_Exit
            ' Prints the pack slip for this order and the chosen round.
            frmTM88.PrintPack(vOrderPID, vData, vPDAName)
        End With

cmdRePrintPack_Click_Exit:
        On Error Resume Next
        Exit Sub
ErrHand:
        ErrorProc("cmdRePrintPack_Click")
        Resume cmdRePrintPack_Click_Exit
        Resume Next

    End Sub

#End Region


End Class
