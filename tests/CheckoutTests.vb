Imports Xunit

' Checkout on the order screen fmAP03 (counter service): JOBS.md part C, jobs 22-25 and 30-32.
Public Class CheckoutTests
    Implements IDisposable

    Private ReadOnly mvMsgs As New List(Of String)
    Private ReadOnly mvSaved As New List(Of String())
    Private ReadOnly mvUndo As New List(Of String)
    Private mbDone As Boolean = False

    Public Sub New()
        Harness.Init()
        Harness.Unexpected.Clear()
        Harness.Forms.fmAP03 = Nothing    'a fresh order screen: its constructor reads the settings
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mbDone = True   'answers this test queued and no dialog took are now dropped
        Dim ldEnd = Now.AddMilliseconds(300)
        Do While Now < ldEnd
            Application.DoEvents()
        Loop
        For Each lsSQL In mvUndo
            goFC.Execute(lsSQL)
        Next
        For Each lvKey In mvSaved
            If lvKey(3) Is Nothing Then DeleteSetting(lvKey(0), lvKey(1), lvKey(2)) Else SaveSetting(lvKey(0), lvKey(1), lvKey(2), lvKey(3))
        Next
        Harness.Forms.fmAP03 = Nothing
    End Sub

    ' Sets a registry value for this test; Dispose puts the old one back.
    Private Sub Setting(ByVal psApp As String, ByVal psSection As String, ByVal psKey As String, ByVal psValue As String)
        Dim lsOld As String = GetSetting(psApp, psSection, psKey, Chr(0))
        mvSaved.Insert(0, {psApp, psSection, psKey, If(lsOld = Chr(0), Nothing, lsOld)})
        SaveSetting(psApp, psSection, psKey, psValue)
    End Sub

    ' Sets an xxPARAM value for this test; Dispose puts the old one back.
    Private Sub Param(ByVal psID As String, ByVal psValue As String)
        Dim lvOld = Harness.Scalar("SELECT ParamValue FROM xxPARAM WHERE ParamID = '" & psID & "'")
        mvUndo.Insert(0, If(lvOld Is Nothing, "DELETE FROM xxPARAM WHERE ParamID = '" & psID & "'",
                            "UPDATE xxPARAM SET ParamValue = '" & lvOld & "' WHERE ParamID = '" & psID & "'"))
        goFC.Execute("INSERT INTO xxPARAM (ParamID, ParamValue) VALUES ('" & psID & "', '" & psValue & "') ON CONFLICT (ParamID) DO UPDATE SET ParamValue = EXCLUDED.ParamValue")
    End Sub

    ' Queues: the next form of type T gets its text recorded in mvMsgs and its button clicked.
    Private Sub Reply(Of T As Form)(ByVal psButton As String)
        Harness.Answer(Function(f)
                           If mbDone Then Return True
                           If TypeOf f IsNot T OrElse Not f.Visible Then Return False
                           mvMsgs.Add(Harness.AllText(f))
                           Dim lvButton = Harness.FindButton(f, psButton)
                           f.BeginInvoke(Sub() lvButton.PerformClick())   'after this tick: the click may open the next dialog
                           Return True
                       End Function)
    End Sub

    ' Queues: the next frmNumKey gets psValue typed and OK.
    Private Sub Type(ByVal psValue As String)
        Harness.Answer(Function(f)
                           If mbDone Then Return True
                           If TypeOf f IsNot frmNumKey OrElse Not f.Visible Then Return False
                           mvMsgs.Add(Harness.AllText(f))
                           CType(f, frmNumKey).txtInput.Text = psValue
                           CType(f, frmNumKey).cmdOK.PerformClick()
                           Return True
                       End Function)
    End Sub

    Private Function Order(ParamArray psItems() As String) As fmAP03
        Dim lvForm = Harness.Forms.fmAP03
        lvForm.Show()
        Application.DoEvents()
        For Each lsItem In psItems
            Harness.ClickButton(lvForm.pnlMenu, lsItem)
        Next
        Return lvForm
    End Function

    Private Function LastCheck(ByVal psCols As String) As String
        Return Harness.Scalar("SELECT concat_ws('|', " & psCols & ") FROM OCHECK ORDER BY RNo DESC LIMIT 1") & ""
    End Function

    Private Function PrintedText(ByVal psCheckNo As String) As String
        For Each lsFile In IO.Directory.GetFiles(gPrintDir).OrderByDescending(Function(s) IO.File.GetLastWriteTime(s))
            Dim lsText = IO.File.ReadAllText(lsFile)
            If lsText.Contains(psCheckNo) Then Return lsText
        Next
        Return ""
    End Function

    ' Job 22: 結帳 opens the checkout panel with the amounts; 續點 goes back to ordering.
    <Fact>
    Public Sub ShowCheckAndBackToOrder()
        Dim lvForm = Order("牛肉麵", "排骨飯")
        lvForm.cmdShowCheck.PerformClick()
        Assert.True(lvForm.pnlCheck.Visible)
        Assert.Equal("330", lvForm.lblCheckAmt.Text)
        Assert.Equal("330", lvForm.lblCashAmt.Text)
        lvForm.cmdOrder.PerformClick()
        Assert.False(lvForm.pnlCheck.Visible)
        Assert.True(lvForm.pnlMenu.Visible)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 22: with CheckMode 2 the bill is confirmed in fmCheck (tax ID, pay type, amount) and paid at once.
    <Fact>
    Public Sub CheckMode2ConfirmsInFmCheck()
        Param("CheckMode", "2")
        Dim lvForm = Order("牛肉麵")
        Reply(Of frmSure)("否")
        Reply(Of frmSure)("是")
        Type("12345675")
        Reply(Of frmMsg)("確定")
        Reply(Of frmCombo)("OK")
        Reply(Of fmCheck)("確認")
        Reply(Of frmSure)("是")
        Type("")
        Reply(Of frmMsg)("確定")
        lvForm.cmdShowCheck.PerformClick()
        Assert.Contains("12345675", mvMsgs(5))
        Assert.Contains("現金", mvMsgs(5))
        Assert.Contains("180", mvMsgs(5))
        Dim lsCheckNo = LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|180.00|180.00", LastCheck("CheckNo, CheckAmt, CashAmt"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 23: 快速收款 saves the bill in one step, cash with change.
    <Fact>
    Public Sub FastCashCheckout()
        Dim lvForm = Order("雞腿飯")
        Type("500")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCashCheck.PerformClick()
        Dim lsCheckNo = LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|160.00|160.00", LastCheck("CheckNo, CheckAmt, CashAmt"))
        Assert.Equal("單號:" & lsCheckNo & vbCrLf & vbCrLf & "現收:500, 找零:340 ", mvMsgs(1))
        Assert.Equal(0, lvForm.fgTmp.Rows - 1)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 24: cash 130 and voucher (pay type 4) 200 on a bill of 330; the cash takes 200, change 70.
    <Fact>
    Public Sub SplitTenders()
        Dim lvForm = Order("牛肉麵", "排骨飯")
        lvForm.cmdShowCheck.PerformClick()
        Type("130")
        lvForm.cmdCashAmt.PerformClick()
        Type("200")
        lvForm.cmdPayAmt4.PerformClick()
        Assert.Equal("200", lvForm.lblPayAmt4.Text)
        Type("200")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|330.00|130.00|200.00", LastCheck("CheckNo, CheckAmt, CashAmt, PayAmt4"))
        Assert.Equal("單號:" & lsCheckNo & vbCrLf & vbCrLf & "現收:200, 找零:70 ", mvMsgs(3))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 24: cash above the amount due gets the code's message and is not taken.
    <Fact>
    Public Sub CashOverAmountRefused()
        Dim lvForm = Order("炒青菜")
        lvForm.cmdShowCheck.PerformClick()
        Type("999")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCashAmt.PerformClick()
        Assert.Equal("超過結帳金額 ", mvMsgs(1))
        Assert.Equal("80", lvForm.lblCashAmt.Text)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 24: an area with a pay type (xxCODE AreaPayType) moves the amount from cash to that pay type.
    <Fact>
    Public Sub AreaPayTypeMovesAmount()
        goFC.Execute("INSERT INTO xxCODE (CodeType, Code, Dscp) VALUES ('AreaPayType', '4', '1')")
        mvUndo.Add("DELETE FROM xxCODE WHERE CodeType = 'AreaPayType'")
        Dim lvForm = Order("牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        Assert.Equal("180", lvForm.lblPayAmt4.Text)
        Assert.Equal("", lvForm.lblCashAmt.Text)
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("180.00|0.00|180.00", LastCheck("CheckAmt, CashAmt, PayAmt4"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Sets the paper-invoice printer (BK3\IP) before the order screen is made.
    Private Sub InvoiceSettings()
        Setting("BK3", "IP", "PrintInvoice", "Y")
        Setting("BK3", "IP", "InvPrintType", "RP420")
        Setting("BK3", "IP", "InvPrintPort", "LPT8")
        Setting("BK3", "IP", "NextInvNo", "ZZ00000001")
        Setting("BK3", "IP", "MaxInvNo", "ZZ00000050")
        mvUndo.Add("DELETE FROM INVOICE WHERE InvNo LIKE 'ZZ%'")
        For Each lsFile In IO.Directory.GetFiles(gPrintDir, "INV_LPT8_ZZ*")
            IO.File.Delete(lsFile)
        Next
    End Sub

    ' Jobs 30 and 25: 統編 takes a tax ID; 收款 issues the invoice with it and moves the next number on.
    <Fact>
    Public Sub TaxIdGoesOnTheInvoice()
        InvoiceSettings()
        Dim lvForm = Order("排骨飯")
        Assert.True(lvForm.chkPrintInv.Checked)
        lvForm.cmdShowCheck.PerformClick()
        Type("12345675")
        lvForm.cmdInvBNo.PerformClick()
        Assert.Equal("12345675", lvForm.lblInvBNo.Text)
        Type("")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|12345675|150.00", Harness.Scalar("SELECT concat_ws('|', CheckNo, BNo, InvAmt) FROM INVOICE WHERE InvNo = 'ZZ00000001'"))
        Assert.Equal("ZZ00000002", GetSetting("BK3", "IP", "NextInvNo", ""))
        Dim lsInv = IO.File.ReadAllText(IO.Directory.GetFiles(gPrintDir, "INV_LPT8_ZZ00000001_*").Single)
        Assert.Contains("買方 12345675", lsInv)
        Assert.Contains("總計 150", lsInv)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 30: a tax ID that is not 8 digits gets the code's message and is not kept.
    <Fact>
    Public Sub ShortTaxIdRefused()
        InvoiceSettings()
        Dim lvForm = Order("排骨飯")
        lvForm.cmdShowCheck.PerformClick()
        Type("1234")
        Reply(Of frmMsg)("確定")
        lvForm.cmdInvBNo.PerformClick()
        Assert.Equal("必需輸入8碼數字 ", mvMsgs(1))
        Assert.Equal("", lvForm.lblInvBNo.Text)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 25: 收款 in cash with 200 for 180: OCHECK paid, the order stamped, the change shown, the bill printed.
    <Fact>
    Public Sub CashPaymentSavesCheckAndPrintsBill()
        Setting("AP7", "KP", "BillPrinter", "TM88")
        Setting("AP7", "WS", "DrawerType", "TM88")
        Setting("AP7", "WS", "DrawerPort", "LPT9")
        Dim lvForm = Order("牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        Type("200")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|180.00|0.00|0.00|0.00|180.00|180.00", LastCheck("CheckNo, OrderAmt, Service, Discount, Tax, CheckAmt, CashAmt"))
        Assert.Equal(1L, Harness.Scalar("SELECT count(*) FROM ORDERH WHERE CheckNo = '" & lsCheckNo & "' AND OrderAmt = 180 AND BillTime <> ''"))
        Assert.Equal("單號:" & lsCheckNo & vbCrLf & vbCrLf & "現收:200, 找零:20 ", mvMsgs(1))
        Dim lsBill = PrintedText(lsCheckNo)
        Assert.Contains("牛肉麵(大)                   1       180", lsBill)
        Assert.Contains("現收:200, 找零:20", lsBill)
        Assert.NotEmpty(IO.Directory.GetFiles(gPrintDir, "DRAWER_LPT9_*"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 25: cash short of the amount due gets the code's message and saves nothing.
    <Fact>
    Public Sub ShortCashIsRefused()
        Dim lvForm = Order("排骨飯")
        lvForm.cmdShowCheck.PerformClick()
        Dim lsLast = LastCheck("CheckNo")
        Type("30")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("現收金額:30, 少於現金應收額 ", mvMsgs(1))
        Assert.Equal(lsLast, LastCheck("CheckNo"))
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
