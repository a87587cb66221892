Imports Xunit

' The after-sale screen fmOPQuery (counter service, opened as the order screen's 查詢 does).
' Each test writes its own day's rows (check numbers G7...) and removes them.
Public Class AfterSaleTests
    Implements IDisposable

    ''' <summary>
    ''' Check number shared by every row the constructor writes; its "G7" prefix is what RemoveDay
    ''' matches with like 'G7%', so a row keyed outside that prefix would outlive the test.
    ''' </summary>
    Private Const CHK As String = "G7CHK01"
    ''' <summary>
    ''' Order key that links the ORDERH row to its ORDERI lines; it carries the same G7 prefix for
    ''' the same cleanup.
    ''' </summary>
    Private Const PID As String = "G7T-1"
    ''' <summary>
    ''' Kept so Dispose can release the screen; it stays Nothing in a test that never calls Open.
    ''' </summary>
    Private mvForm As fmOPQuery

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test: clear Unexpected
    ''' so each test's closing Assert.Empty sees only its own, remove leftovers of an earlier run,
    ''' then write one check of 300 paid in cash, its order, one item line of 2 x 150 = 300, an
    ''' invoice and a card log row, all dated gOPDate.
    ''' </summary>
    Public Sub New()
        Harness.Init()
        Harness.Unexpected.Clear()
        RemoveDay()
        ' The date goes into the SQL without added quotes, unlike the string values beside it, so
        ' QuotDate's result is used as a finished literal.
        Dim lsD As String = goFC.QuotDate(gOPDate)
        goFC.Execute("insert into OCHECK (CheckNo, CheckDate, BillTime, CustTotal, OrderAmt, CheckAmt, CashAmt, POSID, UserID)" &
             " values ('" & CHK & "', " & lsD & ", '12:00', 2, 300, 300, 300, '" & gPOSID & "', 'ADMIN')")
        goFC.Execute("insert into ORDERH (OrderPID, TblName, AreaNo, TblNo, CustTotal, OrderAmt, CheckNo, BillTime, OrderDate)" &
             " values ('" & PID & "', 'G7', 1, 99, 2, 300, '" & CHK & "', '12:00', " & lsD & ")")
        goFC.Execute("insert into ORDERI (OrderPID, TblName, TypeNo, ItemName, Qty, Price, Amt, RefCheckNo, OrderTime, OrderUserID)" &
             " values ('" & PID & "', 'G7', 1, 'G7麵', 2, 150, 300, '" & CHK & "', '11:50', 'ADMIN')")
        ' GG00000701 is the invoice number that the invoice tests select in fgInv and that their
        ' prompts are matched against.
        goFC.Execute("insert into INVOICE (InvNo, InvDate, CheckNo, InvAmt, POSID) values ('GG00000701', " & lsD & ", '" & CHK & "', 300, '" & gPOSID & "')")
        ' The only card log row for the check; Paid and the refund and reversal tests overwrite
        ' its TxnType, CardNo and Remark to make the case they need.
        goFC.Execute("insert into VCARDLOG (RefCheckNo, TxnType, CardNo, TxnAmt, TxnDate, POSID, Remark)" &
             " values ('" & CHK & "', 'PAYMENT', 'TK701', 300, " & lsD & ", '" & gPOSID & "', 'LPAY-701')")
    End Sub

    ''' <summary>
    ''' Runs after each test, including failed ones, so the form is closed and the G7 rows are gone
    ''' before the next test's constructor.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
        If mvForm IsNot Nothing Then mvForm.Dispose()
        RemoveDay()
    End Sub

    ''' <summary>
    ''' Deletes by prefix rather than by exact key, so rows a test adds with other G7 keys (the tea
    ''' line in ReprintsGoToTheirPrinters) go too; TBLINFO and xxCODE rows are removed in their own
    ''' tests' Finally blocks.
    ''' </summary>
    Private Sub RemoveDay()
        goFC.Execute("delete from OCHECK where CheckNo like 'G7%'")
        goFC.Execute("delete from ORDERH where OrderPID like 'G7%'")
        goFC.Execute("delete from ORDERI where OrderPID like 'G7%'")
        goFC.Execute("delete from INVOICE where CheckNo like 'G7%'")
        goFC.Execute("delete from VCARDLOG where RefCheckNo like 'G7%'")
    End Sub

    ''' <summary>
    ''' Storing the form in mvForm lets Dispose close it even when an assertion throws halfway.
    ''' </summary>
    Private Function Open() As fmOPQuery
        mvForm = Harness.QueryScreen()
        Return mvForm
    End Function

    ' A payment the CTK stand-in approved, its transaction ID written to the check's card log row.
    Private Shared Function Paid(ByVal psAPID As String, ByVal psTxnType As String) As String
        Paid = Harness.CTKPaid(psAPID, CHK)
        goFC.Execute("update VCARDLOG set CardNo = '" & Paid & "', TxnType = '" & psTxnType & "' where RefCheckNo = '" & CHK & "'")
    End Function

    ' The day's checks, orders, items, invoices and card log, and an order's lines.
    <Fact>
    Public Sub BrowseTheDay()
        ' Walks every tab of the screen in order; Unexpected must stay empty throughout.
        Dim lvForm = Open()
        ' The last argument of SelectRow differs per grid: 3 for fg1, 4 for fg2, 2 for fgItemSum
        ' and fgInv, 1 for fgVCardLog.
        Harness.SelectRow(lvForm.fg1, CHK, 3)
        lvForm.tabPage.SelectedIndex = 0
        Assert.Contains("目前收銀總金額", lvForm.txtMsg.Text)
        lvForm.tabPage.SelectedIndex = 2
        Harness.SelectRow(lvForm.fg2, PID, 4)
        Dim lsLines As String = ""
        ' The handler is registered before the click that opens the order window; it returns False
        ' for other forms, collects each line as name "x" quantity from SubItems 1 and 2 (the item
        ' gives "G7麵x2 "), then closes the window with cmdExit.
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
        Harness.SelectRow(lvForm.fgItemSum, "G7麵", 2)
        lvForm.tabPage.SelectedIndex = 4
        Harness.SelectRow(lvForm.fgInv, "GG00000701", 2)
        lvForm.tabPage.SelectedIndex = 5
        Harness.SelectRow(lvForm.fgVCardLog, CHK, 1)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' The check, the order slip, the kitchen and drink lists (each its station's lines) and
    ' the packing list again.
    <Fact>
    Public Sub ReprintsGoToTheirPrinters()
        ' The noodle line belongs to station A and the added tea line to station B, so the drink
        ' list must carry the tea and the kitchen list must not.
        goFC.Execute("update ORDERI set RefKPType = 'A' where OrderPID = '" & PID & "'")
        goFC.Execute("insert into ORDERI (OrderPID, TblName, TypeNo, ItemName, Qty, RefKPType, RefCheckNo, OrderTime) values ('" & PID & "', 'G7', 2, 'G7茶', 1, 'B', '" & CHK & "', '11:50')")
        ' Every printer key gets a G7 name so that ClearPrinted and Printed patterns match only
        ' this test's output.
        Dim lvKeys = {"BillPrinter", "OrderPrinter", "OK_Printer", "OB_Printer", "PackPrinter"}
        For Each lsKey In lvKeys
            Harness.ClearPrinted("G7" & lsKey & "*")
            Harness.Setting("AP7", "KP", lsKey, "G7" & lsKey)
        Next
        Dim lvForm = Open()
        Harness.SelectRow(lvForm.fg1, CHK, 3)
        lvForm.cmdRePrintCheck.PerformClick()
        lvForm.tabPage.SelectedIndex = 2
        Harness.SelectRow(lvForm.fg2, PID, 4)
        For Each lvButton In {lvForm.cmdRePrintOrder, lvForm.cmdRePrintKList, lvForm.cmdRePrintBList, lvForm.cmdRePrintPack}
            ' One frmCombo answer is queued before each of the four reprint buttons, as each click
            ' gets its own.
            Harness.Click(Of frmCombo)("OK")
            lvButton.PerformClick()
        Next
        For Each lsKey In lvKeys
            ' The drink printer is expected to hold the tea line; the other four hold the noodle
            ' line.
            Assert.Contains(If(lsKey = "OB_Printer", "G7茶", "G7麵"), Harness.Printed("G7" & lsKey & "*"))
        Next
        Assert.DoesNotContain("G7茶", Harness.Printed("G7OK_Printer*"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' An invoice reprint of another print type goes to BKPrintInv.exe with the invoice number;
    ' the detail list prints for T70E2.
    <Fact>
    Public Sub InvoiceReprintThroughBKPrintInv()
        ' gvInvE is global, so it is saved here and put back in Finally for the tests that follow.
        Dim lsOldInvE = gvInvE
        ' A print type other than T70E2 sends the reprint to BKPrintInv; the setting is switched
        ' to T70E2 before the detail list is printed.
        Harness.Setting("BK3", "IP", "InvPrintType", "G7TYPE")
        Harness.ClearPrinted("BKPrintInv_GG00000701*")
        Harness.ClearPrinted("INV_INV_GG00000701_LIST*")
        Try
            gvInvE = "Y"
            Dim lvForm = Open()
            lvForm.tabPage.SelectedIndex = 4
            Harness.SelectRow(lvForm.fgInv, "GG00000701", 2)
            lvForm.cmdRePrintInv.PerformClick()
            Assert.Contains("GG00000701", Harness.Printed("BKPrintInv_GG00000701*"))
            Harness.Setting("BK3", "IP", "InvPrintType", "T70E2")
            lvForm.cmdPrintInvEList.PerformClick()
            ' 300 is the invoice amount written by the constructor.
            Assert.Contains("總計 300", Harness.Printed("INV_INV_GG00000701_LIST*"))
        Finally
            gvInvE = lsOldInvE
        End Try
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' The day's collection report (收款表) counts and sums the day's paid checks.
    <Fact>
    Public Sub DayReportMatchesTheChecks()
        ' The expected count and sum come from the database over the whole day (BillTime
        ' non-empty), so checks other than CHK that exist that day are counted as well.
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
        ' Pattern: "共" count "筆", spaces, "作廢" with any count, then the sum formatted with gAmtFmt
        ' at the end of a line; \r?\n accepts either line ending.
        Assert.Matches("共" & liCount & "筆 +作廢\d+筆 .* " & FormatFS(ldSum, gAmtFmt) & "\r?\n", lsReport)
        Assert.Contains("結帳總額", lsReport)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' The item summary printed on A4 and on the 8 cm printer lists the day's items.
    <Fact>
    Public Sub ItemSummaryPrints()
        ' CPrinter is given a G7 name before either print button is clicked.
        Harness.Setting("AP7", "KP", "CPrinter", "G7SLIP")
        Dim lsDocs As String = ""
        Dim lvForm = Open()
        lvForm.tabPage.SelectedIndex = 3
        For Each lvButton In {lvForm.cmdPrintItem, lvForm.cmdPrintItem8cm}
            ' A handler is queued per button for either print window; AxVSPrinter.LastFile is
            ' shared across all controls, so it names the document just finished, and "|"
            ' separates the two documents for the Split below.
            Harness.Answer(Function(f)
                               If (TypeOf f IsNot frmPrint AndAlso TypeOf f IsNot frmVSPBlank) OrElse Not f.Visible Then Return False
                               lsDocs &= IO.File.ReadAllText(AxVSPrinter8Lib.AxVSPrinter.LastFile) & "|"
                               Harness.FindButton(f, "關閉").PerformClick()
                               Return True
                           End Function)
            lvButton.PerformClick()
        Next
        Dim lvDocs = lsDocs.Split("|"c)
        ' Item name, quantity 2 with or without ".00", and 300, separated by runs of spaces, in
        ' both the A4 and the 8 cm document.
        Assert.Matches("G7麵 +2(\.00)? +300", lvDocs(0))
        Assert.Matches("G7麵 +2(\.00)? +300", lvDocs(1))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 帳單作廢 voids the check and, when asked, its invoice; a second void is refused.
    <Fact>
    Public Sub VoidCheckAndItsInvoice()
        Dim lvForm = Open()
        Harness.SelectRow(lvForm.fg1, CHK, 3)
        ' Two answers in call order: "是" to the void prompt, then "是" to the prompt naming the
        ' invoice, which voids the invoice as well.
        Harness.Reply(Of frmSure)("是", "確定要作廢嗎?")
        Harness.Reply(Of frmSure)("是", "GG00000701")
        lvForm.cmdDelete.PerformClick()
        Assert.Equal("X", Harness.Scalar("select DelMark from OCHECK where CheckNo = '" & CHK & "'"))
        Assert.Equal("X", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
        ' The second click on the voided check must end in the "已經作廢" message.
        Harness.Reply(Of frmMsg)("確定", "已經作廢")
        lvForm.cmdDelete.PerformClick()
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 作廢重開 from the order screen's 查詢 voids the check and loads its lines into the register.
    <Fact>
    Public Sub RedoReloadsTheLines()
        ' The order screen is the real entry point here; 查詢 on it opens the query screen.
        Dim lvOrder = Harness.Forms.fmAP03
        Try
            lvOrder.Show()
            Application.DoEvents()
            Harness.Answer(Function(f)
                               If TypeOf f IsNot fmOPQuery OrElse Not f.Visible Then Return False
                               Dim lvQuery = CType(f, fmOPQuery)
                               ' BeginInvoke runs the row pick and the 作廢重開 click after the
                               ' handler has returned, once the query screen is up.
                               lvQuery.BeginInvoke(Sub()
                                                       Harness.SelectRow(lvQuery.fg1, CHK, 3)
                                                       lvQuery.cmdReDoTxn.PerformClick()
                                                   End Sub)
                               Return True
                           End Function)
            Harness.Reply(Of frmSure)("是", "確定要作廢嗎?")
            ' "否" keeps the invoice, hence the empty DelMark asserted on INVOICE below.
            Harness.Reply(Of frmSure)("否", "GG00000701")
            Harness.ClickButton(lvOrder, "查詢")
            Assert.Equal("X", Harness.Scalar("select DelMark from OCHECK where CheckNo = '" & CHK & "'"))
            Assert.Equal("", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
            ' Row 1 of fgTmp must hold the reloaded line: name in column 1, quantity 2 in column
            ' 3.
            Assert.Equal("G7麵", lvOrder.fgTmp(1, 1) & "")
            Assert.Equal(2, CInt(lvOrder.fgTmp(1, 3)))
            Assert.True(lvOrder.Enabled)
        Finally
            ' Disposed in Finally so a failed assertion does not leave the order screen open.
            lvOrder.Dispose()
        End Try
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Table service: 取消帳單 reopens the check's orders for payment and zeroes the check; the
    ' e-invoice void file carries the invoice's amount.
    <Fact>
    Public Sub CancelCheckReopensTheOrder()
        ' Both globals are saved and restored in Finally; lsVoid is the void file expected under
        ' the InvE_Dir set below.
        Dim lsOld = gsTableService, lsOldInvE = gvInvE, lsVoid = FSPath("C:\InvE_G7\Void\GG00000701.txt")
        ' Table row for area 1, table 99, matching the constructor's ORDERH row; removed in
        ' Finally.
        goFC.Execute("insert into TBLINFO (AreaNo, TblNo, TblName, SeqCount) values (1, 99, 'G7', 0)")
        Harness.Setting("BK3", "IP", "InvE_Dir", "C:\InvE_G7")
        ' An old void file is removed first so the assertion reads only this run's file.
        If IO.File.Exists(lsVoid) Then IO.File.Delete(lsVoid)
        Try
            gsTableService = "Y"
            gvInvE = "Y"
            Dim lvForm = Open()
            Harness.SelectRow(lvForm.fg1, CHK, 3)
            Harness.Reply(Of frmSure)("是", "確定要將帳單取消嗎")
            Harness.Reply(Of frmSure)("是", "GG00000701")
            Harness.Reply(Of frmMsg)("確定", "帳單已取消")
            lvForm.cmdCancelCheck.PerformClick()
        Finally
            gsTableService = lsOld
            gvInvE = lsOldInvE
            goFC.Execute("delete from TBLINFO where TblName = 'G7'")
        End Try
        ' The void file's last field must be the invoice amount, 300.
        Assert.EndsWith(",300", IO.File.ReadAllText(lsVoid).Trim())
        Assert.Equal("X", Harness.Scalar("select DelMark from OCHECK where CheckNo = '" & CHK & "'"))
        Assert.Equal(0D, CDec(Harness.Scalar("select CheckAmt from OCHECK where CheckNo = '" & CHK & "'")))
        ' Both the order header and its lines lose the check number, so the order can be paid
        ' again.
        Assert.Equal("", Harness.Scalar("select CheckNo from ORDERH where OrderPID = '" & PID & "'"))
        Assert.Equal("", Harness.Scalar("select RefCheckNo from ORDERI where OrderPID = '" & PID & "'"))
        Assert.Equal("X", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 發票作廢 voids the invoice; 設定作廢記號 sets and clears the mark.
    <Fact>
    Public Sub InvoiceVoidAndMark()
        Dim lvForm = Open()
        lvForm.tabPage.SelectedIndex = 4
        Harness.SelectRow(lvForm.fgInv, "GG00000701", 2)
        ' cmdInvDelMark toggles: the first click sets X, the second clears it.
        lvForm.cmdInvDelMark.PerformClick()
        Assert.Equal("X", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
        lvForm.cmdInvDelMark.PerformClick()
        Assert.Equal("", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
        ' cmdUpdate asks before voiding; the second click on the voided invoice must end in
        ' "本發票已作廢".
        Harness.Reply(Of frmSure)("是", "請確定是否要作廢此筆交易?")
        lvForm.cmdUpdate.PerformClick()
        Assert.Equal("X", Harness.Scalar("select DelMark from INVOICE where CheckNo = '" & CHK & "'"))
        Harness.Reply(Of frmMsg)("確定", "本發票已作廢")
        lvForm.cmdUpdate.PerformClick()
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 修改付款方式 moves the check's amount to the picked pay type.
    <Fact>
    Public Sub ChangePayType()
        ' A member number is set so the test can check that the refreshed grid row keeps it.
        goFC.Execute("update OCHECK set VIPNo = 'M701' where CheckNo = '" & CHK & "'")
        Dim lvForm = Open()
        Harness.SelectRow(lvForm.fg1, CHK, 3)
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmPayType OrElse Not f.Visible Then Return False
                           Dim lvPay = CType(f, fmPayType)
                           ' FindString("1 ") picks the entry starting "1 ", which the
                           ' confirmation then shows as "1 信用卡"; OK is clicked via BeginInvoke
                           ' after the handler returns.
                           lvPay.lstPayType.SelectedIndex = lvPay.lstPayType.FindString("1 ")
                           lvPay.BeginInvoke(Sub() lvPay.cmdOK.PerformClick())
                           Return True
                       End Function)
        Harness.Reply(Of frmSure)("是", "付款方式改為:1 信用卡")
        lvForm.cmdUpdPayType.PerformClick()
        ' Expected after the change: PayType 1, cash 0.00 and the whole 300.00 moved to PayAmt1.
        Assert.Equal("1/0.00/300.00", Harness.Scalar("select PayType || '/' || CashAmt || '/' || PayAmt1 from OCHECK where CheckNo = '" & CHK & "'"))
        Assert.Contains("修改付款方式OK", lvForm.lblMsg.Text)
        Assert.Equal("1", lvForm.fg1(lvForm.fg1.Row, 13) & "")
        ' The refreshed row keeps the member in the member column (fg1_VipNo = 14).
        Assert.Equal("M701", lvForm.fg1(lvForm.fg1.Row, 14) & "")
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 外送回款 turns the picked delivery checks into cash.
    <Fact>
    Public Sub DeliveryPaymentBecomesCash()
        ' A delivery pay type W7 is added and the check set to it with no cash; the code row is
        ' removed in Finally.
        goFC.Execute("insert into xxCODE (CodeType, Code, Dscp) values ('PayType', 'W7', '外送G7')")
        goFC.Execute("update OCHECK set PayType = 'W7', CashAmt = 0 where CheckNo = '" & CHK & "'")
        Try
            Dim lvForm = Open()
            Harness.Reply(Of frmSelect)("OK", "請選擇已回收單號")
            lvForm.cmdCDPay.PerformClick()
        Finally
            goFC.Execute("delete from xxCODE where CodeType = 'PayType' and Code = 'W7'")
        End Try
        ' After the collection the pay type is empty and the 300 sits in CashAmt.
        Assert.Equal("/300.00", Harness.Scalar("select PayType || '/' || CashAmt from OCHECK where CheckNo = '" & CHK & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' LinePay退款 refunds the LINE Pay payment through CTK; a second refund gets CTK's refusal.
    <Fact>
    Public Sub RefundLinePay()
        ' The payment ID must leave CTK.payments after the refund.
        Dim lsTxnID = Paid("LPAY", "PAYMENT")
        Dim lvForm = Open()
        lvForm.tabPage.SelectedIndex = 5
        Harness.SelectRow(lvForm.fgVCardLog, CHK, 1)
        lvForm.cmdVoidLinePay.PerformClick()
        Assert.DoesNotContain(lsTxnID, Harness.CTKState("CTK.payments"))
        Harness.SelectRow(lvForm.fgVCardLog, CHK, 1)
        ' The second refund on the same row must end in CTK's "payment not found".
        Harness.Reply(Of frmMsg)("確定", "payment not found")
        lvForm.cmdVoidLinePay.PerformClick()
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 悠遊付退款 refunds the payment through CTK and marks the log row voided.
    <Fact>
    Public Sub RefundUPay()
        ' UPayType Y is set before the payment and screen are made.
        Harness.Param("UPayType", "Y")
        Dim lsTxnID = Paid("UPAY", "悠遊付付款")
        Dim lvForm = Open()
        lvForm.tabPage.SelectedIndex = 5
        Harness.SelectRow(lvForm.fgVCardLog, CHK, 1)
        Harness.Reply(Of frmSure)("是", "確定要發動悠遊付退款?")
        lvForm.cmdVoidUPay.PerformClick()
        Assert.DoesNotContain(lsTxnID, Harness.CTKState("CTK.payments"))
        ' A voided row keeps its type with "_作廢" appended.
        Assert.Equal("悠遊付付款_作廢", Harness.Scalar("select TxnType from VCARDLOG where RefCheckNo = '" & CHK & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' TAOD members: 會員沖正 of a coupon used at checkout gives it back (REFUNDGIFT), so that it
    ' can be used again, and marks the row.
    <Fact>
    Public Sub RefundTAODCoupon()
        Harness.Param("TKAPID", "TAOD")
        Dim lsTK = Harness.NewKey("TC")
        ' The ticket starts as used; after the reversal it must read sold, which the test takes as
        ' usable again.
        Harness.CTKTicket(lsTK, "P003,100,used,TAOD券")
        ' Remark holds "TAOD:" followed by the ticket key.
        goFC.Execute("update VCARDLOG set TxnType = '優惠券抵用', CardNo = 'TA701', Remark = 'TAOD:" & lsTK & "' where RefCheckNo = '" & CHK & "'")
        Dim lvForm = Open()
        lvForm.tabPage.SelectedIndex = 5
        Harness.SelectRow(lvForm.fgVCardLog, CHK, 1)
        Harness.Reply(Of frmSure)("是", "確定要發動沖正?")
        lvForm.cmdVoidTAOD.PerformClick()
        ' The reversal mark is read from the POSID column of the log row.
        Assert.Equal("已沖正", Harness.Scalar("select POSID from VCARDLOG where RefCheckNo = '" & CHK & "'"))
        Assert.Contains(lsTK & "=P003,100,sold,", Harness.CTKState("CTK.tickets"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' TAOD members: 會員沖正 cancels the point accrual (CancelTransaction) once.
    <Fact>
    Public Sub ReverseMemberPoints()
        Harness.Param("TKAPID", "TAOD")
        ' A point accrual row whose Remark starts with TAOD.
        goFC.Execute("update VCARDLOG set TxnType = '消費累點', CardNo = 'TX701', Remark = 'TAOD,55,V701' where RefCheckNo = '" & CHK & "'")
        Dim lvForm = Open()
        lvForm.tabPage.SelectedIndex = 5
        Harness.SelectRow(lvForm.fgVCardLog, CHK, 1)
        Harness.Reply(Of frmSure)("是", "確定要發動沖正?")
        lvForm.cmdVoidTAOD.PerformClick()
        Assert.Equal("已沖正", Harness.Scalar("select POSID from VCARDLOG where RefCheckNo = '" & CHK & "'"))
        ' A second reversal of the same row must end in "該筆資料已沖正".
        Harness.SelectRow(lvForm.fgVCardLog, CHK, 1)
        Harness.Reply(Of frmMsg)("確定", "該筆資料已沖正")
        lvForm.cmdVoidTAOD.PerformClick()
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
