Imports Xunit

' The after-sale screen fmOPQuery (counter service, opened as the order screen's 查詢 does):
' JOBS.md part E. Each test writes its own day's rows (check numbers G7...) and removes them.
Public Class AfterSaleTests
    Implements IDisposable

    Private Const CHK As String = "G7CHK01"
    Private Const PID As String = "G7T-1"
    Private mvForm As fmOPQuery

    Public Sub New()
        Harness.Init()
        Harness.Unexpected.Clear()
        RemoveDay()
        Dim lsD As String = goFC.QuotDate(gOPDate)
        Exec("insert into OCHECK (CheckNo, CheckDate, BillTime, CustTotal, OrderAmt, CheckAmt, CashAmt, POSID, UserID)" &
             " values ('" & CHK & "', " & lsD & ", '12:00', 2, 300, 300, 300, '" & gPOSID & "', 'ADMIN')")
        Exec("insert into ORDERH (OrderPID, TblName, AreaNo, TblNo, CustTotal, OrderAmt, CheckNo, BillTime, OrderDate)" &
             " values ('" & PID & "', 'G7', 1, 99, 2, 300, '" & CHK & "', '12:00', " & lsD & ")")
        Exec("insert into ORDERI (OrderPID, TblName, TypeNo, ItemName, Qty, Price, Amt, RefCheckNo, OrderTime, OrderUserID)" &
             " values ('" & PID & "', 'G7', 1, 'G7麵', 2, 150, 300, '" & CHK & "', '11:50', 'ADMIN')")
        Exec("insert into INVOICE (InvNo, InvDate, CheckNo, InvAmt, POSID) values ('GG00000701', " & lsD & ", '" & CHK & "', 300, '" & gPOSID & "')")
        Exec("insert into VCARDLOG (RefCheckNo, TxnType, CardNo, TxnAmt, TxnDate, POSID, Remark)" &
             " values ('" & CHK & "', 'PAYMENT', 'TK701', 300, " & lsD & ", '" & gPOSID & "', 'LPAY-701')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mvForm IsNot Nothing Then mvForm.Dispose()
        RemoveDay()
    End Sub

    Private Sub RemoveDay()
        Exec("delete from OCHECK where CheckNo like 'G7%'")
        Exec("delete from ORDERH where OrderPID like 'G7%'")
        Exec("delete from ORDERI where OrderPID like 'G7%'")
        Exec("delete from INVOICE where CheckNo like 'G7%'")
        Exec("delete from VCARDLOG where RefCheckNo like 'G7%'")
    End Sub

    Private Shared Sub Exec(ByVal psSQL As String)
        goFC.Execute(psSQL)
    End Sub

    ' Opens the screen as the order screen's 查詢 does (New fmOPQuery, ShowForm), leaves the modal
    ' ShowForm through 離開 and shows the same form again to click on.
    Private Function Open() As fmOPQuery
        Dim lsFlag As String = ""
        mvForm = New fmOPQuery
        Harness.Click(Of fmOPQuery)("離開")
        mvForm.ShowForm(lsFlag)
        mvForm.Show()
        Application.DoEvents()
        Return mvForm
    End Function

    ' Selects the row holding psText in column piCol of the grid.
    Private Shared Sub SelectRow(ByVal pvGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal psText As String, ByVal piCol As Integer)
        Dim liRow As Integer = pvGrid.FindRow(psText, 1, piCol)
        Assert.True(liRow > 0, "no row " & psText)
        pvGrid.Row = liRow
    End Sub

    ' Sets a registry setting for the test and gives back the value it had.
    Private Shared Function SetReg(ByVal psApp As String, ByVal psSection As String, ByVal psKey As String, ByVal psValue As String) As String
        SetReg = GetSetting(psApp, psSection, psKey, "")
        SaveSetting(psApp, psSection, psKey, psValue)
    End Function

    ' The text of the newest file of the print folder whose name starts with psPrefix ("" if none),
    ' waiting up to 5 s for a program started apart.
    Private Shared Function Printed(ByVal psPrefix As String) As String
        Dim lvWatch = Stopwatch.StartNew()
        Do
            Dim lvFiles = IO.Directory.GetFiles(bmMain.gPrintDir, psPrefix & "*").OrderBy(Function(f) IO.File.GetLastWriteTime(f)).ToList()
            If lvFiles.Count > 0 Then Return IO.File.ReadAllText(lvFiles.Last())
            Threading.Thread.Sleep(100)
        Loop While lvWatch.ElapsedMilliseconds < 5000
        Return ""
    End Function

    Private Shared Sub ClearPrinted(ByVal psPrefix As String)
        For Each lsFile In IO.Directory.GetFiles(bmMain.gPrintDir, psPrefix & "*")
            IO.File.Delete(lsFile)
        Next
    End Sub

    ' Answers the next dialog of type T whose text holds psText with the button psButton.
    Private Shared Sub Reply(Of T As Form)(ByVal psText As String, ByVal psButton As String)
        Harness.Answer(Function(f)
                           If TypeOf f IsNot T OrElse Not f.Visible OrElse Not Harness.AllText(f).Contains(psText) Then Return False
                           Harness.FindButton(f, psButton).PerformClick()
                           Return True
                       End Function)
    End Sub

    ' A payment the CTK stand-in approved, its transaction ID written to the check's card log row.
    Private Shared Function Paid(ByVal psAPID As String, ByVal psTxnType As String) As String
        Dim lvCTK As New bmCTK.UDT_CTK With {.TKAPID = psAPID, .TxnType = "PAYMENT", .TxnAmt = 300, .CheckNo = CHK}
        Assert.True(bmCTK.ProcCTK(lvCTK))
        Exec("update VCARDLOG set CardNo = '" & lvCTK.CTK_TxnID & "', TxnType = '" & psTxnType & "' where RefCheckNo = '" & CHK & "'")
        Return lvCTK.CTK_TxnID
    End Function

    Private Shared Function CTKPayments() As String
        Dim lsFile = IO.Path.Combine(bmMain.gDriveRoot, "C", "CTK", "CTK.payments")
        Return If(IO.File.Exists(lsFile), IO.File.ReadAllText(lsFile), "")
    End Function

    ' Sets a parameter for the test and gives back the value it had.
    Private Shared Function SetParam(ByVal psID As String, ByVal psValue As String) As String
        SetParam = goFC.Param(psID, "")
        Exec("update xxPARAM set ParamValue = '" & psValue & "' where ParamID = '" & psID & "'")
        If CInt(Harness.Scalar("select count(*) from xxPARAM where ParamID = '" & psID & "'")) = 0 Then Exec("insert into xxPARAM (ParamID, ParamValue) values ('" & psID & "', '" & psValue & "')")
    End Function

    ' Job 36: the day's checks, orders, items, invoices and card log, and an order's lines.
    <Fact>
    Public Sub BrowseTheDay()
        Dim lvForm = Open()
        SelectRow(lvForm.fg1, CHK, 3)
        lvForm.tabPage.SelectedIndex = 0
        Assert.Contains("目前收銀總金額", lvForm.txtMsg.Text)
        lvForm.tabPage.SelectedIndex = 2
        SelectRow(lvForm.fg2, PID, 4)
        Dim lsLines As String = ""
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmQryOrder OrElse Not f.Visible Then Return False
                           For Each lvItem As ListViewItem In CType(f, fmQryOrder).lvList.Items
                               lsLines &= lvItem.SubItems(1).Text & "x" & lvItem.SubItems(2).Text & " "
                           Next
                           CType(f, fmQryOrder).cmdExit.PerformClick()
                           Return True
                       End Function)
        lvForm.cmdQryOrder.PerformClick()
        Assert.Contains("G7麵x2", lsLines)
        lvForm.tabPage.SelectedIndex = 3
        SelectRow(lvForm.fgItemSum, "G7麵", 2)
        lvForm.tabPage.SelectedIndex = 4
        SelectRow(lvForm.fgInv, "GG00000701", 2)
        lvForm.tabPage.SelectedIndex = 5
        SelectRow(lvForm.fgVCardLog, CHK, 1)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 37: the check, the order slip, the kitchen and drink lists and the packing list again.
    <Fact>
    Public Sub ReprintsGoToTheirPrinters()
        Dim lvKeys = {"BillPrinter", "OrderPrinter", "OK_Printer", "OB_Printer", "PackPrinter"}
        Dim lvOld As New List(Of String)
        For Each lsKey In lvKeys
            ClearPrinted("G7" & lsKey)
            lvOld.Add(SetReg("AP7", "KP", lsKey, "G7" & lsKey))
        Next
        Try
            Dim lvForm = Open()
            SelectRow(lvForm.fg1, CHK, 3)
            lvForm.cmdRePrintCheck.PerformClick()
            lvForm.tabPage.SelectedIndex = 2
            SelectRow(lvForm.fg2, PID, 4)
            For Each lvButton In {lvForm.cmdRePrintOrder, lvForm.cmdRePrintKList, lvForm.cmdRePrintBList, lvForm.cmdRePrintPack}
                Harness.Click(Of frmCombo)("OK")
                lvButton.PerformClick()
            Next
            For Each lsKey In lvKeys
                Assert.Contains("G7麵", Printed("G7" & lsKey))
            Next
        Finally
            For i = 0 To lvKeys.Length - 1
                SaveSetting("AP7", "KP", lvKeys(i), lvOld(i))
            Next
        End Try
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 37: an invoice reprint of another print type goes to BKPrintInv.exe with the invoice number;
    ' the detail list prints for T70E2.
    <Fact>
    Public Sub InvoiceReprintThroughBKPrintInv()
        Dim lsOldInvE = gvInvE
        Dim lsOld = SetReg("BK3", "IP", "InvPrintType", "G7TYPE")
        ClearPrinted("BKPrintInv_GG00000701")
        ClearPrinted("INV_INV_GG00000701_LIST")
        Try
            gvInvE = "Y"
            Dim lvForm = Open()
            lvForm.tabPage.SelectedIndex = 4
            SelectRow(lvForm.fgInv, "GG00000701", 2)
            lvForm.cmdRePrintInv.PerformClick()
            Assert.Contains("GG00000701", Printed("BKPrintInv_GG00000701"))
            SaveSetting("BK3", "IP", "InvPrintType", "T70E2")
            lvForm.cmdPrintInvEList.PerformClick()
            Assert.Contains("總計 300", Printed("INV_INV_GG00000701_LIST"))
        Finally
            gvInvE = lsOldInvE
            SaveSetting("BK3", "IP", "InvPrintType", lsOld)
        End Try
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 38: the day's collection report (收款表) counts and sums the day's paid checks.
    <Fact>
    Public Sub DayReportMatchesTheChecks()
        Dim lsDay As String = " from OCHECK where (OPDate is null or OPDate = " & goFC.QuotDate(gOPDate) & ") and BillTime <> ''"
        Dim liCount As Integer = CInt(Harness.Scalar("select count(*)" & lsDay))
        Dim ldSum As Decimal = CDec(Harness.Scalar("select sum(CheckAmt)" & lsDay))
        Dim lvForm = Open()
        Dim lsReport As String = ""
        Harness.Answer(Function(f)
                           If TypeOf f IsNot frmPrint OrElse Not f.Visible Then Return False
                           lsReport = CType(f, frmPrint).txtDoc.Text
                           CType(f, frmPrint).cmdClose.PerformClick()
                           Return True
                       End Function)
        lvForm.cmdPrint.PerformClick()
        Assert.Matches("共" & liCount & "筆 +作廢\d+筆 .* " & FormatFS(ldSum, gAmtFmt) & "\r?\n", lsReport)
        Assert.Contains("結帳總額", lsReport)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 38: the item summary printed on A4 and on the 8 cm printer lists the day's items.
    <Fact>
    Public Sub ItemSummaryPrints()
        Dim lsOld = SetReg("AP7", "KP", "CPrinter", "G7SLIP")
        Dim lsDocs As String = ""
        Try
            Dim lvForm = Open()
            lvForm.tabPage.SelectedIndex = 3
            For Each lvButton In {lvForm.cmdPrintItem, lvForm.cmdPrintItem8cm}
                Harness.Answer(Function(f)
                                   If (TypeOf f IsNot frmPrint AndAlso TypeOf f IsNot frmVSPBlank) OrElse Not f.Visible Then Return False
                                   lsDocs &= IO.File.ReadAllText(AxVSPrinter8Lib.AxVSPrinter.LastFile) & "|"
                                   Harness.FindButton(f, "關閉").PerformClick()
                                   Return True
                               End Function)
                lvButton.PerformClick()
            Next
        Finally
            SaveSetting("AP7", "KP", "CPrinter", lsOld)
        End Try
        Dim lvDocs = lsDocs.Split("|"c)
        Assert.Matches("G7麵 +2(\.00)? +300", lvDocs(0))
        Assert.Matches("G7麵 +2(\.00)? +300", lvDocs(1))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 39: 帳單作廢 voids the check and, when asked, its invoice; a second void is refused.
    <Fact>
    Public Sub VoidCheckAndItsInvoice()
        Dim lvForm = Open()
        SelectRow(lvForm.fg1, CHK, 3)
        Reply(Of frmSure)("確定要作廢嗎?", "是")
        Reply(Of frmSure)("GG00000701", "是")
        lvForm.cmdDelete.PerformClick()
        Assert.Equal("X", Harness.Scalar("select DelMark from OCHECK where CheckNo = '" & CHK & "'"))
        Assert.Equal("X", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
        Reply(Of frmMsg)("已經作廢", "確定")
        lvForm.cmdDelete.PerformClick()
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 39: 作廢重開 from the order screen's 查詢 voids the check and loads its lines into the register.
    <Fact>
    Public Sub RedoReloadsTheLines()
        Dim lvOrder = Harness.Forms.fmAP03
        Try
            lvOrder.Show()
            Application.DoEvents()
            Harness.Answer(Function(f)
                               If TypeOf f IsNot fmOPQuery OrElse Not f.Visible Then Return False
                               Dim lvQuery = CType(f, fmOPQuery)
                               lvQuery.BeginInvoke(Sub()
                                                       SelectRow(lvQuery.fg1, CHK, 3)
                                                       lvQuery.cmdReDoTxn.PerformClick()
                                                   End Sub)
                               Return True
                           End Function)
            Reply(Of frmSure)("確定要作廢嗎?", "是")
            Reply(Of frmSure)("GG00000701", "否")
            Harness.ClickButton(lvOrder, "查詢")
            Assert.Equal("X", Harness.Scalar("select DelMark from OCHECK where CheckNo = '" & CHK & "'"))
            Assert.Equal("", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
            Assert.Equal("G7麵", lvOrder.fgTmp(1, 1) & "")
            Assert.Equal(2, CInt(lvOrder.fgTmp(1, 3)))
            Assert.True(lvOrder.Enabled)
        Finally
            lvOrder.Dispose()
        End Try
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 39 (table service): 取消帳單 reopens the check's orders for payment and zeroes the check.
    <Fact>
    Public Sub CancelCheckReopensTheOrder()
        Dim lsOld = gsTableService
        Exec("insert into TBLINFO (AreaNo, TblNo, TblName, SeqCount) values (1, 99, 'G7', 0)")
        Try
            gsTableService = "Y"
            Dim lvForm = Open()
            SelectRow(lvForm.fg1, CHK, 3)
            Reply(Of frmSure)("確定要將帳單取消嗎", "是")
            Reply(Of frmSure)("GG00000701", "是")
            Reply(Of frmMsg)("帳單已取消", "確定")
            lvForm.cmdCancelCheck.PerformClick()
        Finally
            gsTableService = lsOld
            Exec("delete from TBLINFO where TblName = 'G7'")
        End Try
        Assert.Equal("X", Harness.Scalar("select DelMark from OCHECK where CheckNo = '" & CHK & "'"))
        Assert.Equal(0D, CDec(Harness.Scalar("select CheckAmt from OCHECK where CheckNo = '" & CHK & "'")))
        Assert.Equal("", Harness.Scalar("select CheckNo from ORDERH where OrderPID = '" & PID & "'"))
        Assert.Equal("", Harness.Scalar("select RefCheckNo from ORDERI where OrderPID = '" & PID & "'"))
        Assert.Equal("X", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 39: 發票作廢 voids the invoice; 設定作廢記號 sets and clears the mark.
    <Fact>
    Public Sub InvoiceVoidAndMark()
        Dim lvForm = Open()
        lvForm.tabPage.SelectedIndex = 4
        SelectRow(lvForm.fgInv, "GG00000701", 2)
        lvForm.cmdInvDelMark.PerformClick()
        Assert.Equal("X", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
        lvForm.cmdInvDelMark.PerformClick()
        Assert.Equal("", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
        Reply(Of frmSure)("請確定是否要作廢此筆交易?", "是")
        lvForm.cmdUpdate.PerformClick()
        Assert.Equal("X", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
        Reply(Of frmMsg)("本發票已作廢", "確定")
        lvForm.cmdUpdate.PerformClick()
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 40: 修改付款方式 moves the check's amount to the picked pay type.
    <Fact>
    Public Sub ChangePayType()
        Dim lvForm = Open()
        SelectRow(lvForm.fg1, CHK, 3)
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmPayType OrElse Not f.Visible Then Return False
                           Dim lvPay = CType(f, fmPayType)
                           lvPay.lstPayType.SelectedIndex = lvPay.lstPayType.FindString("1 ")
                           lvPay.BeginInvoke(Sub() lvPay.cmdOK.PerformClick())
                           Return True
                       End Function)
        Reply(Of frmSure)("付款方式改為:1 信用卡", "是")
        lvForm.cmdUpdPayType.PerformClick()
        Assert.Equal("1/0.00/300.00", Harness.Scalar("select PayType || '/' || CashAmt || '/' || PayAmt1 from OCHECK where CheckNo = '" & CHK & "'"))
        Assert.Contains("修改付款方式OK", lvForm.lblMsg.Text)
        Assert.Equal("1", lvForm.fg1(lvForm.fg1.Row, 13) & "")
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 40: 外送回款 turns the picked delivery checks into cash.
    <Fact>
    Public Sub DeliveryPaymentBecomesCash()
        Exec("insert into xxCODE (CodeType, Code, Dscp) values ('PayType', 'W7', '外送G7')")
        Exec("update OCHECK set PayType = 'W7', CashAmt = 0 where CheckNo = '" & CHK & "'")
        Try
            Dim lvForm = Open()
            Reply(Of frmSelect)("請選擇已回收單號", "OK")
            lvForm.cmdCDPay.PerformClick()
        Finally
            Exec("delete from xxCODE where CodeType = 'PayType' and Code = 'W7'")
        End Try
        Assert.Equal("/300.00", Harness.Scalar("select PayType || '/' || CashAmt from OCHECK where CheckNo = '" & CHK & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 41: LinePay退款 refunds the LINE Pay payment through CTK; a second refund gets CTK's refusal.
    <Fact>
    Public Sub RefundLinePay()
        Dim lsTxnID = Paid("LPAY", "PAYMENT")
        Dim lvForm = Open()
        lvForm.tabPage.SelectedIndex = 5
        SelectRow(lvForm.fgVCardLog, CHK, 1)
        lvForm.cmdVoidLinePay.PerformClick()
        Assert.DoesNotContain(lsTxnID, CTKPayments())
        SelectRow(lvForm.fgVCardLog, CHK, 1)
        Reply(Of frmMsg)("payment not found", "確定")
        lvForm.cmdVoidLinePay.PerformClick()
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 41: 悠遊付退款 refunds the payment through CTK and marks the log row voided.
    <Fact>
    Public Sub RefundUPay()
        Dim lsOld = SetParam("UPayType", "Y")
        Try
            Dim lsTxnID = Paid("UPAY", "悠遊付付款")
            Dim lvForm = Open()
            lvForm.tabPage.SelectedIndex = 5
            SelectRow(lvForm.fgVCardLog, CHK, 1)
            Reply(Of frmSure)("確定要發動悠遊付退款?", "是")
            lvForm.cmdVoidUPay.PerformClick()
            Assert.DoesNotContain(lsTxnID, CTKPayments())
        Finally
            SetParam("UPayType", lsOld)
        End Try
        Assert.Equal("悠遊付付款_作廢", Harness.Scalar("select TxnType from VCARDLOG where RefCheckNo = '" & CHK & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 41 (TAOD members): 會員沖正 cancels the point accrual (CancelTransaction) once.
    <Fact>
    Public Sub ReverseMemberPoints()
        Dim lsOld = SetParam("TKAPID", "TAOD")
        Exec("update VCARDLOG set TxnType = '消費累點', CardNo = 'TX701', Remark = 'TAOD,55,V701' where RefCheckNo = '" & CHK & "'")
        Try
            Dim lvForm = Open()
            lvForm.tabPage.SelectedIndex = 5
            SelectRow(lvForm.fgVCardLog, CHK, 1)
            Reply(Of frmSure)("確定要發動沖正?", "是")
            lvForm.cmdVoidTAOD.PerformClick()
            Assert.Equal("已沖正", Harness.Scalar("select POSID from VCARDLOG where RefCheckNo = '" & CHK & "'"))
            SelectRow(lvForm.fgVCardLog, CHK, 1)
            Reply(Of frmMsg)("該筆資料已沖正", "確定")
            lvForm.cmdVoidTAOD.PerformClick()
        Finally
            SetParam("TKAPID", lsOld)
        End Try
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
