Imports Xunit

' Checkout on the order screen fmAP03 (counter service).
Public Class CheckoutTests
    Implements IDisposable

    Public Sub New()
        Harness.Init()
        Harness.Forms.fmAP03 = Nothing    'a fresh order screen: its constructor reads the settings
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
        Harness.Forms.fmAP03 = Nothing
    End Sub

    ' 結帳 opens the checkout panel with the amounts; 續點 goes back to ordering.
    <Fact>
    Public Sub ShowCheckAndBackToOrder()
        Dim lvForm = Harness.Checkout("牛肉麵", "排骨飯")
        Assert.True(lvForm.pnlCheck.Visible)
        Assert.Equal("330", lvForm.lblCheckAmt.Text)
        Assert.Equal("330", lvForm.lblCashAmt.Text)
        lvForm.cmdOrder.PerformClick()
        Assert.False(lvForm.pnlCheck.Visible)
        Assert.True(lvForm.pnlMenu.Visible)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' With CheckMode 2 the bill is confirmed in fmCheck (tax ID, pay type, amount) and paid at once.
    <Fact>
    Public Sub CheckMode2ConfirmsInFmCheck()
        Harness.Param("CheckMode", "2")
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        Harness.Reply(Of frmSure)("否")
        Harness.Reply(Of frmSure)("是")
        Harness.Key("12345675")
        Harness.Reply(Of frmMsg)("確定")
        Harness.Reply(Of frmCombo)("OK")
        Harness.Reply(Of fmCheck)("確認")
        Harness.Reply(Of frmSure)("是")
        Harness.Key("")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdShowCheck.PerformClick()
        Assert.Contains("12345675", Harness.Texts(4))
        Assert.Contains("現金", Harness.Texts(4))
        Assert.Contains("180", Harness.Texts(4))
        Dim lsCheckNo = Harness.LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|180.00|180.00", Harness.LastCheck("CheckNo, CheckAmt, CashAmt"))
        ' The discount taken with nothing picked (取消折扣) leaves no discount, and the bill is paid.
        lvForm = Harness.OrderScreen("排骨飯")
        Harness.Reply(Of frmSure)("是")
        Harness.Reply(Of fmDiscountType)("取消折扣")
        Harness.Reply(Of frmSure)("否")
        Harness.Reply(Of frmMsg)("確定")
        Harness.Reply(Of frmCombo)("OK")
        Harness.Reply(Of fmCheck)("確認")
        Harness.Reply(Of frmSure)("是")
        Harness.Key("")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdShowCheck.PerformClick()
        Assert.NotEqual(lsCheckNo, Harness.LastCheck("CheckNo"))
        Assert.Equal("150.00|150.00", Harness.LastCheck("CheckAmt, CashAmt"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 快速收款 saves the bill in one step, cash with change.
    <Fact>
    Public Sub FastCashCheckout()
        Dim lvForm = Harness.OrderScreen("雞腿飯")
        Harness.Key("500")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCashCheck.PerformClick()
        Dim lsCheckNo = Harness.LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|160.00|160.00", Harness.LastCheck("CheckNo, CheckAmt, CashAmt"))
        Assert.Equal("單號:" & lsCheckNo & vbCrLf & vbCrLf & "現收:500, 找零:340 ", Harness.Texts(0))
        Assert.Equal(0, lvForm.fgTmp.Rows - 1)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Cash 130 and voucher (pay type 4) 200 on a bill of 330; the cash takes 200, change 70.
    <Fact>
    Public Sub SplitTenders()
        Dim lvForm = Harness.Checkout("牛肉麵", "排骨飯")
        Harness.Key("130")
        lvForm.cmdCashAmt.PerformClick()
        Harness.Key("200")
        lvForm.cmdPayAmt4.PerformClick()
        Assert.Equal("200", lvForm.lblPayAmt4.Text)
        Harness.Key("200")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = Harness.LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|330.00|130.00|200.00", Harness.LastCheck("CheckNo, CheckAmt, CashAmt, PayAmt4"))
        Assert.Equal("單號:" & lsCheckNo & vbCrLf & vbCrLf & "現收:200, 找零:70 ", Harness.Texts(0))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A bill paid by card 130 and voucher 200 (PayType X) prints each tender by name.
    <Fact>
    Public Sub SplitTenderBill()
        Harness.Setting("AP7", "KP", "BillPrinter", "G2Bill")
        Dim lvForm = Harness.Checkout("牛肉麵", "排骨飯")
        Harness.SplitTender(lvForm.cmdPayAmt4, lvForm.cmdPayAmt1)
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = Harness.LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|X|130.00|200.00", Harness.LastCheck("CheckNo, PayType, PayAmt1, PayAmt4"))
        Dim lsBill = Harness.Printed("G2Bill_*", lsCheckNo)
        Assert.Matches("信用卡 +130", lsBill)
        Assert.Matches("禮券 +200", lsBill)
        Assert.DoesNotContain("X", lsBill)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Cash above the amount due gets the code's message and is not taken.
    <Fact>
    Public Sub CashOverAmountRefused()
        Dim lvForm = Harness.Checkout("炒青菜")
        Harness.Key("999")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCashAmt.PerformClick()
        Assert.Equal("超過結帳金額 ", Harness.Texts(0))
        Assert.Equal("80", lvForm.lblCashAmt.Text)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' An area with a pay type (xxCODE AreaPayType) moves the amount from cash to that pay type.
    <Fact>
    Public Sub AreaPayTypeMovesAmount()
        goFC.Execute("INSERT INTO xxCODE (CodeType, Code, Dscp) VALUES ('AreaPayType', '4', '1')")
        Harness.Undo("DELETE FROM xxCODE WHERE CodeType = 'AreaPayType'")
        Dim lvForm = Harness.Checkout("牛肉麵")
        Assert.Equal("180", lvForm.lblPayAmt4.Text)
        Assert.Equal("", lvForm.lblCashAmt.Text)
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("180.00|0.00|180.00", Harness.LastCheck("CheckAmt, CashAmt, PayAmt4"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Sets the paper-invoice printer (BK3\IP) before the order screen is made.
    Private Sub InvoiceSettings()
        Harness.Setting("BK3", "IP", "PrintInvoice", "Y")
        Harness.Setting("BK3", "IP", "InvPrintType", "RP420")
        Harness.Setting("BK3", "IP", "InvPrintPort", "LPT8")
        Harness.Setting("BK3", "IP", "NextInvNo", "ZZ00000001")
        Harness.Setting("BK3", "IP", "MaxInvNo", "ZZ00000050")
        Harness.Undo("DELETE FROM INVOICE WHERE InvNo LIKE 'ZZ%'")
        Harness.ClearPrinted("INV_LPT8_ZZ*")
    End Sub

    ' 統編 takes a tax ID; 收款 issues the invoice with it and moves the next number on.
    <Fact>
    Public Sub TaxIdGoesOnTheInvoice()
        InvoiceSettings()
        Dim lvForm = Harness.OrderScreen("排骨飯")
        Assert.True(lvForm.chkPrintInv.Checked)
        lvForm.cmdShowCheck.PerformClick()
        Harness.Key("12345675")
        lvForm.cmdInvBNo.PerformClick()
        Assert.Equal("12345675", lvForm.lblInvBNo.Text)
        Harness.Key("")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = Harness.LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|12345675|150.00", Harness.Scalar("SELECT concat_ws('|', CheckNo, BNo, InvAmt) FROM INVOICE WHERE InvNo = 'ZZ00000001'"))
        Assert.Equal("ZZ00000002", GetSetting("BK3", "IP", "NextInvNo", ""))
        Dim lsInv = IO.File.ReadAllText(IO.Directory.GetFiles(gPrintDir, "INV_LPT8_ZZ00000001_*").Single)
        Assert.Contains("買方 12345675", lsInv)
        Assert.Contains("總計 150", lsInv)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A tax ID that is not 8 digits gets the code's message and is not kept.
    <Fact>
    Public Sub ShortTaxIdRefused()
        InvoiceSettings()
        Dim lvForm = Harness.Checkout("排骨飯")
        Harness.Key("1234")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdInvBNo.PerformClick()
        Assert.Equal("必需輸入8碼數字 ", Harness.Texts(0))
        Assert.Equal("", lvForm.lblInvBNo.Text)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 收款 in cash with 200 for 180: OCHECK paid, the order stamped, the change shown, the bill printed.
    <Fact>
    Public Sub CashPaymentSavesCheckAndPrintsBill()
        Harness.Setting("AP7", "KP", "BillPrinter", "TM88")
        Harness.Setting("AP7", "WS", "DrawerType", "TM88")
        Harness.Setting("AP7", "WS", "DrawerPort", "LPT9")
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key("200")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = Harness.LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|180.00|0.00|0.00|0.00|180.00|180.00", Harness.LastCheck("CheckNo, OrderAmt, Service, Discount, Tax, CheckAmt, CashAmt"))
        Assert.Equal(1L, Harness.Scalar("SELECT count(*) FROM ORDERH WHERE CheckNo = '" & lsCheckNo & "' AND OrderAmt = 180 AND BillTime <> ''"))
        Assert.Equal("單號:" & lsCheckNo & vbCrLf & vbCrLf & "現收:200, 找零:20 ", Harness.Texts(0))
        Dim lsBill = Harness.Printed("*", lsCheckNo)
        Assert.Contains("牛肉麵(大)                   1       180", lsBill)
        Assert.Contains("現收:200, 找零:20", lsBill)
        Assert.NotEmpty(IO.Directory.GetFiles(gPrintDir, "DRAWER_LPT9_*"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Cash short of the amount due gets the code's message and saves nothing.
    <Fact>
    Public Sub ShortCashIsRefused()
        Dim lvForm = Harness.Checkout("排骨飯")
        Dim lsLast = Harness.LastCheck("CheckNo")
        Harness.Key("30")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("現收金額:30, 少於現金應收額 ", Harness.Texts(0))
        Assert.Equal(lsLast, Harness.LastCheck("CheckNo"))
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
