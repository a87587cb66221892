' Partial Public Class fmOPQuery handles four jobs on the query form: it builds a shift-by-shift
' takings summary as text, opens the order behind a double-clicked bill row, prints the item
' summary grid as a landscape table, and voids the selected bill. The void path reads the selected
' fg1 row, asks the user to confirm, and then runs the external reversals (tickets, LinePay,
' online payment, member points or stored value). Any of these can stop the void before the local
' CheckVoid runs. After CheckVoid come the invoice voids, a refresh of the grid row, the REDOTXN
' handoff and the DRADAVEX detail upload. Every handler routes errors to its exit label, which
' restores the form.
Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When this equals "Y", cmdDelete_Click requires VoidTK to succeed before it continues the
    ''' void.
    ''' </summary>
    Dim mvVoidTK As Object
    ''' <summary>
    ''' Column indexes into fg1; cmdDelete_Click reads the remark column to detect bills that
    ''' already carry the void marker.
    ''' </summary>
    Private Const FG1_POSID As Integer = 19
    Private Const FG1_Remark As Integer = 20

    ''' <summary>
    ''' Builds a plain-text report in pvRtnMsg with a grand total, one line per shift and a net
    ''' line. Each amount is divided by sumByCheck before it is shown. On error the routine logs
    ''' through ErrorSave, and pvRtnMsg keeps whatever lines were already appended.
    ''' </summary>
    Private Sub StoreViewOD(ByVal pvOPDate As Object, ByRef pvRtnMsg As Object)
        On Error GoTo Err_Proc

        pvRtnMsg = ""

        Dim rsC As FitsRS

        Dim xRate As Object
        Dim sumByCheck As Object

        Dim xTitleMsg As String
        Dim xMsg As Object

        Dim xShiftName As Object
        Dim xShiftID As Object

        Dim xSumCheckAmt As Object

        Dim sumCheckAmt As Object
        Dim sumTmpCash As Object
        Dim sumTmpOther As Object
        Dim sumIncome As Object

        Dim xMsgName As Object
        Dim xMsgValue As Object

        Dim xWhere As String
        Dim lvSQL As String
        Dim sumINOD_LPay As Object
        Dim sumOutDP As Object

        ' For the current business date, checks with a NULL OPDate are counted as well as checks
        ' already stamped with that date. Other dates match exactly. Both branches require a
        ' non-empty BillTime.
        If pvOPDate = gOPDate Then
            xWhere = "  Where ( c.OPDate is NULL "
            xWhere = xWhere & "  OR c.OPDate = " & goFC.QuotDate(pvOPDate) & ")"
            xWhere = xWhere & "  AND c.BillTime <> '' "
        Else
            xWhere = " Where c.OPDate = " & goFC.QuotDate(pvOPDate)
            xWhere = xWhere & "  AND c.BillTime <> '' "
        End If

        xRate = 0

        ' Chooses the divisor applied to every amount. Known app codes use fixed values. Otherwise
        ' it is 100 / mvStoreViewRate, so a rate of 50 gives 2 and a check total of 3000 shows as
        ' 1500. A rate of 0 raises an error, which jumps to Err_Proc.
        Select Case gvCustApp
            Case "MT"
                sumByCheck = 3
            Case "MT50"
                sumByCheck = 2
            Case "MT25"
                sumByCheck = 4
            Case "OD50"
                sumByCheck = 2
            Case Else
                sumByCheck = 100 / mvStoreViewRate
        End Select

        ' An aggregate with no GROUP BY returns a single row, and a NULL sum becomes 0 through Val
        ' on an empty string.
        lvSQL = "SELECT Sum(c.CheckAmt) as SumAmt "
        lvSQL = lvSQL & "  FROM OCHECK c "
        lvSQL = lvSQL & xWhere
        rsC = goFC.Execute(lvSQL)
        If Not rsC.EOF Then
            xRate = Val(rsC("SumAmt") & "") / sumByCheck
        End If
        xTitleMsg = _T("目前收銀總金額:") & Format(xRate, gAmtFmt)
        pvRtnMsg = pvRtnMsg & xTitleMsg & vbCrLf
        xTitleMsg = ""
        pvRtnMsg = pvRtnMsg & xTitleMsg & vbCrLf


        sumTmpOther = 0
        sumOutDP = 0
        sumIncome = 0
        sumINOD_LPay = 0

        xTitleMsg = _T("各班收銀")
        pvRtnMsg = pvRtnMsg & xTitleMsg & vbCrLf
        ' Groups by both shift columns, so a shift with two different names produces two lines,
        ' listed in ShiftID order.
        lvSQL = "Select ShiftID, ShiftName, Sum(CheckAmt) as SumCheckAmt"
        lvSQL = lvSQL & "  From OCHECK c "
        lvSQL = lvSQL & xWhere
        lvSQL = lvSQL & "  GROUP BY ShiftID, ShiftName "
        lvSQL = lvSQL & "  Order BY ShiftID"
        rsC = goFC.Execute(lvSQL)

        sumCheckAmt = 0
        Do While Not rsC.EOF
            xSumCheckAmt = Val(rsC("SumCheckAmt") & "")

            xSumCheckAmt = Format(xSumCheckAmt, gAmtFmt)

            xShiftName = rsC("ShiftName") & ""
            xShiftID = rsC("ShiftID") & ""
            ' Shifts with a blank name are given the current-shift label so the line is not empty.
            If xShiftName = "" Then
                xShiftName = _T("當班收銀")
            End If
            sumTmpCash = 0
            xSumCheckAmt = xSumCheckAmt - sumTmpCash
            ' Each shift total is scaled by the same divisor and added to sumCheckAmt. With a
            ' divisor of 3, a shift total of 3000 adds 1000.
            xSumCheckAmt = xSumCheckAmt / sumByCheck

            sumCheckAmt = sumCheckAmt + xSumCheckAmt

            xSumCheckAmt = Format(xSumCheckAmt, gAmtFmt)

            ' Name and amount are padded to widths 14 and 10 so the colons line up across lines.
            xMsg = FixLenRight(xShiftName, 14) & ":" & FixLenRight(xSumCheckAmt, 10)
            If sumTmpCash <> 0 Then
                xMsg = xMsg & _T("  (支出") & sumTmpCash & ")"
            End If
            pvRtnMsg = pvRtnMsg & xMsg & vbCrLf
            rsC.MoveNext()
        Loop

        xMsg = ""
        pvRtnMsg = pvRtnMsg & xMsg & vbCrLf

        ' sumTmpOther and sumOutDP were set to 0 above, so the net line equals the sum of the
        ' scaled shift amounts.
        sumCheckAmt = sumCheckAmt - sumTmpOther - sumOutDP
        xMsgName = _T("當日營收淨額", "")
        xMsgValue = Format(sumCheckAmt, gAmtFmt)

        xMsg = FixLenRight(xMsgName, 14) & ":" & FixLenRight(xMsgValue, 10)
        pvRtnMsg = pvRtnMsg & xMsg & vbCrLf

Exit_Proc:
        On Error Resume Next

        Exit Sub
Err_Proc:
        ErrorSave("StoreViewOD")
        Resume Exit_Proc
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the order query for the item number in column 3 of the clicked fg1 row and echoes that
    ''' number in lblMsg.
    ''' </summary>
    Private Sub fg1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg1.DoubleClick
        On Error GoTo Err_Proc
        Dim xItemNo As Object
        Dim xCheckNo As Object
        Dim xR As Object

        If fg1.Rows = 1 Then Exit Sub

        xR = fg1.Row
        ' Row 0 is the header, so a grid with only a header or an out-of-range row does nothing.
        If xR < 1 Or xR > fg1.Rows - 1 Then Exit Sub
        xItemNo = fg1(xR, 3)
        xCheckNo = fg1(xR, 0)

        lblMsg.Text = xItemNo
        fmQryOrder.QryOrder(xItemNo)

L_Exit:
        On Error Resume Next
        Exit Sub
Err_Proc:
        ErrorProc("fg1_DoubleClick")
        Resume L_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Prints fgItemSum as a five-column table with a store and date header, a subtotal row and
    ''' closing total paragraphs, then shows the preview modally.
    ''' </summary>
    Private Sub cmdPrintItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrintItem.Click
        On Error GoTo Err_Proc

        Dim vf As frmPrint
        vf = New frmPrint
        vf.ResetPage(10)
        vf.vsp.StartDoc()

        With vf.vsp
            .Orientation = VSPrinter8Lib.OrientationSettings.orLandscape
            .PageBorder = VSPrinter8Lib.PageBorderSettings.pbColTopBottom    '分隔線設定
            .LineSpacing = 120             '行距設定
            .SpaceBefore = 70
            .HdrFontSize = 8
        End With
        vf.fvHeader = _T("單品統計表")

        Dim xBString As String
        Dim xCellString As String
        xBString = ""
        xCellString = ""

        With vf.vsp
            .TableSep = "#;"    '欄位間隔符號
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
            .FontSize = 12
            .FontBold = True
            .CtlText = "店代號:" & gStoreID & vbCrLf
            .CtlText = "營業日期:" & gOPDate & vbCrLf

            .CurrentY = .CurrentY + 500

            ' The column widths total 7900 (800+2300+3000+800+1000). "^" centres a column and ">"
            ' right-aligns it.
            xBString = "^800#2300#^3000#>800#>1000;"

            .TextAlign = VSPrinter8Lib.TextAlignSettings.taJustBottom
            .AddTable(xBString, "", "編號#類別#品名#數量#金額")

            Dim xr As Integer
            Dim xItemCatgID As String
            Dim xItemCatgName As String
            Dim xItemName As String
            Dim xAllQty As Decimal
            Dim xAllAmt As Decimal
            Dim xCellQty As Decimal
            Dim xCellAmt As Decimal

            ' Data rows start at 1 to skip the header. Quantity and amount cells are converted to
            ' Decimal and summed, and a non-numeric cell raises an error that goes to Err_Proc.
            For xr = 1 To fgItemSum.Rows - 1
                xItemCatgID = fgItemSum(xr, 0)
                xItemCatgName = fgItemSum(xr, 1)
                xItemName = fgItemSum(xr, 2)
                xCellQty = fgItemSum(xr, 3)
                xAllQty = xAllQty + xCellQty
                xCellAmt = fgItemSum(xr, 4)
                xAllAmt = xAllAmt + xCellAmt

                xCellString = ""
                xCellString = xCellString & xItemCatgID & "#"
                xCellString = xCellString & xItemCatgName & "#"
                xCellString = xCellString & xItemName & "#"
                xCellString = xCellString & xCellQty & "#"
                xCellString = xCellString & xCellAmt
                .AddTable(xBString, "", xCellString)
            Next

            xCellString = ""
            xCellString = xCellString & _T("小計", "") & "  #"
            xCellString = xCellString & xAllQty & "#"
            xCellString = xCellString & Format(xAllAmt, gAmtFmt)

            ' The first width, 6100, equals 800+2300+3000, so the subtotal label spans the code,
            ' category and name columns, and the totals line up under quantity and amount.
            .AddTable(">6100#>800#>1000;", "", xCellString)

            .Paragraph = ""
            .Paragraph = _T("總數量:", "") & xAllQty
            .Paragraph = _T("總金額:", "") + FormatFS(xAllAmt, gAmtFmt)
        End With 'with vf.vsp

        vf.vsp.EndDoc()
        vf.ShowDialog()

Exit_Proc:
        On Error Resume Next
        ' Runs on both success and error. Resume Next covers the case where vf was never created.
        vf.Dispose()
        Exit Sub
Err_Proc:
        ErrorProc("cmdPrintItem_Click")
        Resume Exit_Proc
        Resume Next
    End Sub

    ''' <summary>
    ''' Voids the bill in the selected fg1 row, reversing external payments and tickets before the
    ''' local void and the invoices after it.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        On Error GoTo Err_Proc
        Dim xR As Integer
        Dim xOPID As String
        Dim xCheckNo As String
        Dim xAmt As Decimal
        Dim xMsg As String = ""
        Dim xInvNo As String
        Dim xInvNoAll As String
        Dim xVoidCheckInv As Object
        Dim xList As List(Of String)
        Dim xRS As FitsRS
        Dim xBNo As String
        Dim xRef1 As String
        Dim xPOSID As String = ""

        xR = fg1.Row
        ' Nothing happens when no data row is selected.
        If xR >= 1 Then
            xOPID = fg1(xR, 0)
            xBNo = fg1(xR, 4)
            xCheckNo = fg1(xR, 3)
            xRef1 = fg1(xR, FG1_Remark)

            Dim xStoreMemCodeNo As String
            Dim xPOSIDCell As Object
            Dim xMemPayment As Decimal

            xPOSIDCell = fg1(xR, FG1_POSID)
            xStoreMemCodeNo = fg1(xR, 14)
            xMemPayment = ValFS(fg1(xR, 11))

            ' A remark that begins with the void marker means the bill is already voided, so the
            ' user is told and the routine exits.
            If LeftFS(xRef1, Len(_T("作廢"))) = _T("作廢") Then
                vMsg = _T("帳單號碼") & ":" & xCheckNo & vbCrLf
                vMsg = vMsg & _T("已經作廢")
                frmMsg.ShowMsg(vMsg)
                GoTo L_Exit
            End If

            ' DRADAVEX gets a stronger warning that the automatic reversal cannot be undone.
            If gvCustApp = "DRADAVEX" Then
                xMsg = vbCrLf & _T("帳單號碼") & ":" & xCheckNo & vbCrLf & vbCrLf
                xMsg = xMsg & _T("即將發動自動沖正與作廢") & vbCrLf & vbCrLf
                xMsg = xMsg & _T("發動後將無法復原") & vbCrLf & vbCrLf
                xMsg = xMsg & _T("請確認號碼與內容後是否要繼續?")
                If frmSure.ShowMsg(xMsg) = False Then GoTo L_Exit
                ' DRADAVEX reverses the bill's items first. If any item is still unreversed, the
                ' void stops before anything else runs.
                If Not HIQbm_VoidCheckItem(xCheckNo) Then
                    xMsg = _T("明細內有尚未沖正完成品項, 請重新發動")
                    frmMsg.ShowMsg(xMsg)
                    GoTo L_Exit
                End If


            Else
                vMsg = _T("帳單號碼") & ":" & xCheckNo & vbCrLf
                vMsg = vMsg & _T("確定要作廢嗎?")
                If frmSure.ShowMsg(vMsg) = False Then GoTo L_Exit
            End If
            ' The form stays disabled with a wait cursor during the external calls. L_Exit
            ' re-enables it on every exit path.
            Me.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            DoEvents()

            ' These app codes must cancel redeemed tickets first, and a failure is shown, logged
            ' and ends the void.
            If gvCustApp = "LY9Y" Or gvCustApp = "LY9T" Or gvCustApp = "LYST" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then
                If APICTKTick_UseCancel(xCheckNo) = False Then
                    xMsg = "核銷票券取消失敗, 無法繼續作廢"
                    frmMsg.ShowMsg(xMsg)
                    WriteAPLog(App.EXEName, _T("帳單作廢"), xMsg)
                    GoTo L_Exit
                End If

            End If

            If mvVoidTK = "Y" Then
                If VoidTK(xCheckNo) = False Then
                    xMsg = "票券取消失敗,無法作廢發票!"
                    frmMsg.ShowMsg(xMsg)
                    GoTo L_Exit
                End If
            End If

            ' The LinePay void runs for apps starting with LY9 or when mvInvVoidLinePay is "Y". A
            ' failure stops the void before CheckVoid.
            If LeftFS(gvCustApp, 3) = "LY9" Or mvInvVoidLinePay = "Y" Then
                If Void_LinePayment(gOPDate, xCheckNo) = False Then
                    xMsg = "LinePay付款作廢失敗,無法作廢帳務!"
                    frmMsg.ShowMsg(xMsg)
                    GoTo L_Exit
                End If
            End If

            ' The online payment void runs for every app, and a failure stops the void.
            If Void_TGV2Payment(gOPDate, xCheckNo) = False Then
                xMsg = "線上付款作廢失敗,無法作廢帳務!"
                frmMsg.ShowMsg(xMsg)
                GoTo L_Exit
            End If

            ' In redo mode the transaction is saved to a temp file first. A save failure is shown
            ' and logged, but the void goes on.
            Select Case UCase(cmdDelete.Tag)
                Case "REDOTXN"
                    If TxnTmpFileSave(gOPDate, xCheckNo) = False Then
                        vMsg = _T("存檔失敗") & ":TxnTmp_" & gPOSID & ".txt"
                        frmMsg.ShowMsg(vMsg)
                        WriteAPLog(App.EXEName, _T("作廢重開"), vMsg)
                    End If
            End Select

            ' For BELLAZO members, the amounts of the bill's point-deduction lines are summed and
            ' reversed at head office. On failure the user chooses whether to continue.
            Select Case gvCustApp
                Case "BELLAZO"
                    Dim xTH_Point As Integer
                    Dim xTH_PointRS As FitsRS
                    xTH_Point = 0
                    If xStoreMemCodeNo <> "" Then
                        vSQL = "Select sum(Amt) as sumAmt From ORDERI "
                        vSQL = vSQL & " WHERE RefCheckNo = " & QuotStr(xCheckNo)
                        vSQL = vSQL & " And ItemName = 'TH點數抵扣' "
                        xTH_PointRS = goFC.Execute(vSQL)
                        If xTH_PointRS.EOF = False Then
                            xTH_Point = ValFS(xTH_PointRS("sumAmt") & "")
                        End If
                    End If
                    WriteLog("BELLAZO: VOID" & xStoreMemCodeNo & "/" & xTH_Point)
                    If xTH_Point <> 0 Then
                        If TKPointVoid(xStoreMemCodeNo, xTH_Point) = False Then
                            xMsg = "總部沖正錯誤, 是否要繼續?"
                            If frmSure.ShowMsg(xMsg) = False Then GoTo L_Exit
                        End If
                    End If


            End Select

            ' For FM members, stored value is reversed first, and the user may continue after a
            ' failure. DeleteSales runs whenever the bill has a member code.
            If gvCustCheckType = "FM" Then
                If xStoreMemCodeNo <> "" Then
                    WriteLog("start voidDwnpay:" & xCheckNo)
                    If VIPDwnPay_VoidByCheck(xCheckNo, gOPDate) = False Then
                        WriteLog("voidDwnpay fail:" & xCheckNo)
                        xMsg = "總部儲值金沖正錯誤, 是否要繼續?"
                        If frmSure.ShowMsg(xMsg) = False Then GoTo L_Exit
                        WriteLog("voidDwnpay fail continue")
                    End If
                    DeleteSales(xStoreMemCodeNo, xCheckNo)
                End If
            End If

            If gvCustCheckType = "TFM" Then
                WriteLog("TFM: VOID" & xStoreMemCodeNo)
                If xStoreMemCodeNo <> "" Then
                    ' Sends the member payment as a negative amount, so a payment of 200 is sent
                    ' as -200. The return value is not checked.
                    xAmt = xMemPayment * -1

                    SendCheckDTF_M(xCheckNo, xStoreMemCodeNo, xAmt)
                End If
            End If

            ' CheckVoid performs the local void. If it returns False the routine exits, but the
            ' external reversals above have already run.
            If CheckVoid(xCheckNo) = False Then
                GoTo L_Exit
            End If

            ' Only invoices with an empty DelMark are collected. xBNo ends up holding the BNo of
            ' the last row read.
            vSQL = "Select InvNo , BNo From INVOICE"
            vSQL = vSQL & " WHERE CheckNo = " & QuotStr(xCheckNo)
            vSQL = vSQL & "  AND DelMark = ''"
            xRS = goFC.Execute(vSQL)

            xList = New List(Of String)
            If Not xRS.EOF Then
                xInvNoAll = ""
                xInvNo = ""
                Do While Not xRS.EOF
                    xList.Add(xRS("InvNo") & "")
                    xInvNoAll = xInvNoAll & xRS("InvNo") & vbCrLf
                    xBNo = xRS("BNo") & ""
                    xRS.MoveNext()
                Loop
                ' With VoidCheckInv set to Y, every open invoice is voided without asking.
                ' Otherwise LYSG and DRADAVEX void without asking, and other apps ask once for the
                ' whole list. A failed invoice void is only logged, and the bill stays voided.
                If goFC.GetParamValue("VoidCheckInv", xVoidCheckInv) Then
                    If UCase(xVoidCheckInv) = "Y" Then
                        For Each xInvNo In xList
                            If InvoiceVoid(xInvNo) = False Then
                                xMsg = "發票作廢錯誤:" & xInvNo
                                WriteLog(xMsg)
                            End If
                        Next
                        GoTo L_CheckNext
                    End If
                End If

                Select Case gvCustApp
                    Case "LYSG", "DRADAVEX"
                        For Each xInvNo In xList
                            If InvoiceVoid(xInvNo) = False Then
                                xMsg = "發票作廢錯誤:" & xInvNo
                                WriteLog(xMsg)
                            End If
                        Next
                    Case Else
                        vMsg = "原發票號碼:" & vbCrLf & xInvNoAll
                        vMsg = vMsg & "是否作廢?"
                        If frmSure.ShowMsg(vMsg) = True Then
                            For Each xInvNo In xList
                                If InvoiceVoid(xInvNo) = False Then
                                    xMsg = "發票作廢錯誤:" & xInvNo
                                    WriteLog(xMsg)
                                End If
                            Next
                        End If
                End Select
            End If
L_CheckNext:

            ' Reloads the grid row so the remark shows the bill's new state.
            RefreshFg1Row(xCheckNo)

            ' In redo mode the tag moves from the button to the form, and the form is re-enabled
            ' and hidden. The DRADAVEX upload below still runs afterwards.
            If cmdDelete.Tag = "REDOTXN" Then
                cmdDelete.Tag = ""
                Me.Tag = "REDOTXN"
                Me.Enabled = True
                Me.Cursor = Cursors.Default
                Me.Hide()
            End If

            ' Uploads the cancellation for DRADAVEX member bills and allows one retry. The void
            ' flag is cleared with UNSET only after an upload succeeds. Declining the retry only
            ' logs, and a second failure logs and warns.
            If gvCustApp = "DRADAVEX" And xStoreMemCodeNo <> "" Then
                If HIQbm_VoidUploadDetail(xCheckNo, xStoreMemCodeNo) = False Then
                    xMsg = "上傳交易取消失敗, 請問是否要重傳?"
                    If frmSure.ShowMsg(xMsg) = False Then
                        WriteAPLog(App.EXEName, _T("交易明細取消上傳失敗, 取消重傳"), xCheckNo)
                    Else
                        If HIQbm_VoidUploadDetail(xCheckNo, xStoreMemCodeNo) = False Then
                            WriteAPLog(App.EXEName, _T("交易明細取消上傳失敗, 二次失敗"), xCheckNo)
                            xMsg = "上傳交易取消失敗, 帳務將會作廢" & vbCrLf & vbCrLf
                            xMsg = xMsg & "請與資訊單位聯繫, 後台作廢APP本筆帳務資料"
                            frmMsg.ShowMsg(xMsg)
                        Else
                            HIQbm_VoidFlagCheck(xCheckNo, "UNSET")
                        End If
                    End If
                Else
                    HIQbm_VoidFlagCheck(xCheckNo, "UNSET")
                End If
            End If

        End If
' Shared exit for every path, including errors. It restores the enabled state and the cursor even
' when the form was hidden.
L_Exit:
        On Error Resume Next
        Me.Enabled = True
        Me.Cursor = Cursors.Default
        Exit Sub
Err_Proc:
        ErrorProc("cmdDelete_Click")
        Resume L_Exit
        Resume Next
    End Sub
End Class
