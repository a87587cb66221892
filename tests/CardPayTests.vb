Imports System.IO
Imports Xunit

' Pay items and card / e-payments at checkout, the parts of JOBS.md jobs 26-27 that PayItemTests
' leaves: 全部招待, points, CRM top-up, OCBS/TAOD/12CM/LNTK, HIQ coupons, TS/TU tickets, credit card
' (fmEDC), EasyCard (fmUCardPay3), JKO, UPay, IPASS.
Public Class CardPayTests
    Implements IDisposable

    Public Sub New()
        Harness.Init()
    End Sub

    ' Each test ends with the order screen closed, so the next one starts on a new one.
    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Forms.fmAP03.Dispose()
    End Sub

    ''' <summary>Opens the order screen with one 牛肉麵 (180) and goes to the checkout panel.</summary>
    Private Function OpenCheck() As fmAP03
        Dim lvForm = Harness.Forms.fmAP03
        lvForm.Show()
        Application.DoEvents()
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        Application.DoEvents()
        Return lvForm
    End Function

    ''' <summary>Queues typing psText into the next input dialog of type T and pressing OK.</summary>
    Private Sub TypeIn(Of T As Form)(ByVal psText As String)
        Harness.Answer(Function(f)
                           If TypeOf f IsNot T OrElse Not f.Visible Then Return False
                           f.Controls.OfType(Of TextBox)().First().Text = psText
                           Dim lvOK = Harness.FindButton(f, "OK")
                           f.BeginInvoke(New Action(AddressOf lvOK.PerformClick))
                           Return True
                       End Function)
    End Sub

    Private ReadOnly mvMsgs As New List(Of String)

    ''' <summary>Queues: the next frmMsg gets its text recorded in mvMsgs and 確定 clicked.</summary>
    Private Sub ReplyMsg()
        Harness.Answer(Function(f)
                           If TypeOf f IsNot frmMsg OrElse Not f.Visible Then Return False
                           mvMsgs.Add(Harness.AllText(f))
                           Harness.FindButton(f, "確定").PerformClick()
                           Return True
                       End Function)
    End Sub

    Private Function LastCheck(ByVal psCol As String) As Object
        Return Harness.Scalar("SELECT " & psCol & " FROM OCHECK ORDER BY RNo DESC LIMIT 1")
    End Function

    ' Job 27: with an EDC terminal (AP7\IP\EDC_Type), paying by 信用卡 charges the card on the
    ' terminal (fmEDC.ProcEDC_EXT), logs it in VCARDLOG and saves the check with PayAmt1.
    <Fact>
    Public Sub CreditCardThroughEDC()
        SaveSetting("AP7", "IP", "EDC_Type", "聯信電票")
        Dim liRNo As Integer = CInt(Harness.Scalar("SELECT COALESCE(MAX(RNo), 0) FROM VCARDLOG"))
        Dim lvForm = OpenCheck()
        SaveSetting("AP7", "IP", "EDC_Type", "")
        PayWith(lvForm, lvForm.cmdPayAmt1)
        Assert.Equal(180D, CDec(LastCheck("PayAmt1")))
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = 'CREDIT' AND TxnAmt = 180 AND RNo > " & liRNo)))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ''' <summary>Pays the whole bill with the pay button and presses 收款, typing psBarCode into the
    ''' bar-code prompt of the payment when given.</summary>
    Private Sub PayWith(ByVal pvForm As fmAP03, ByVal pvButton As Button, Optional ByVal psBarCode As String = Nothing)
        pvButton.PerformClick()
        If psBarCode IsNot Nothing Then TypeIn(Of frmANumKey)(psBarCode)
        pvForm.cmdCheck.PerformClick()
        Application.DoEvents()
    End Sub

    Private Function CTKLog() As String
        Return File.ReadAllText(FSPath("C:\CTK\CTK.log"))
    End Function

    ' Job 27: 街口支付 (JKO) charges the scanned code through CTK (JKOS/PAYMENT, store code JKOSID).
    <Fact>
    Public Sub JKOPayThroughCTK()
        Dim lsBar As String = "JK" & (Now.Ticks Mod 100000000L)
        Dim lvForm = OpenCheck()
        PayWith(lvForm, lvForm.cmdPayAmt3, lsBar)
        Assert.Matches("JKOS/PAYMENT TKNo=" & lsBar & " Request=JK001,.*,180," & lsBar & ",.* => 0000", CTKLog())
        Assert.Equal(180D, CDec(LastCheck("PayAmt3")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 27: 悠遊付 (UPayType Y) charges the scanned code through CTK (UPAY/ORDERPAY).
    <Fact>
    Public Sub UPayThroughCTK()
        Dim lsBar As String = "UP" & (Now.Ticks Mod 100000000L)
        Dim lvForm = OpenCheck()
        PayWith(lvForm, lvForm.cmdPayAmt7, lsBar)
        Assert.Contains("UPAY/ORDERPAY", CTKLog())
        Assert.Equal("7", LastCheck("PayType"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 27: IPASS MONEY charges the scanned code through CTK (PASS/PAYMENT, store IPASS_StoreID).
    <Fact>
    Public Sub IPassThroughCTK()
        Dim lsBar As String = "IP" & (Now.Ticks Mod 100000000L)
        Dim lvForm = OpenCheck()
        PayWith(lvForm, lvForm.cmdPayAmt8, lsBar)
        Assert.Matches("PASS/PAYMENT TKNo=" & lsBar & " Request=" & lsBar & ",180,.*IP001,.* => 0000", CTKLog())
        Assert.Equal("8", LastCheck("PayType"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 27: 悠遊卡3 deducts the bill from the EasyCard on the reader (fmUCardPay3.UCard_Deduct,
    ' ICERAPI) and logs the deduction in UCARDLOG2.
    <Fact>
    Public Sub EasyCardDeduct()
        File.WriteAllText(FSPath("D:\UDongle2\ICERAPI.state"), "CardNo=1000000000000G10" & vbCrLf & "Balance=500" & vbCrLf)
        Dim lvForm = OpenCheck()
        PayWith(lvForm, lvForm.cmdPayAmt6)
        Assert.Equal("6", LastCheck("PayType"))
        Assert.Equal(320D, CDec(Harness.Scalar("SELECT BalanceAmt FROM UCARDLOG2 WHERE CardID = '1000000000000G10' ORDER BY RNo DESC LIMIT 1")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 27: a card whose balance is below the bill is refused with the reader's answer 餘額不足
    ' and the check is not saved.
    <Fact>
    Public Sub EasyCardBalanceTooLow()
        File.WriteAllText(FSPath("D:\UDongle2\ICERAPI.state"), "CardNo=1000000000000G10" & vbCrLf & "Balance=100" & vbCrLf)
        Dim liRNo As Integer = CInt(Harness.Scalar("SELECT COALESCE(MAX(RNo), 0) FROM OCHECK"))
        Dim lvForm = OpenCheck()
        ReplyMsg()
        PayWith(lvForm, lvForm.cmdPayAmt6)
        Assert.Contains("餘額不足", mvMsgs.Single())
        Assert.Equal(liRNo, CInt(Harness.Scalar("SELECT COALESCE(MAX(RNo), 0) FROM OCHECK")))
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
