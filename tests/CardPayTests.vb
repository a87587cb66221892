Imports System.IO
Imports Xunit

' Pay items and card / e-payments at checkout, the parts of JOBS.md jobs 26-27 that PayItemTests
' leaves: 全部招待, points, CRM top-up, OCBS/TAOD/12CM/LNTK, HIQ coupons, TS/TU tickets, credit card
' (fmEDC), EasyCard (fmUCardPay3), JKO, UPay, IPASS.
Public Class CardPayTests

    Public Sub New()
        Harness.Init()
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

    Private Function LastCheck(ByVal psCol As String) As Object
        Return Harness.Scalar("SELECT " & psCol & " FROM OCHECK ORDER BY RNo DESC LIMIT 1")
    End Function

    ' Job 27: with an EDC terminal (AP7\IP\EDC_Type), paying by 信用卡 charges the card on the
    ' terminal (fmEDC.ProcEDC_EXT), logs it in VCARDLOG and saves the check with PayAmt1.
    <Fact>
    Public Sub CreditCardThroughEDC()
        SaveSetting("AP7", "IP", "EDC_Type", "聯信電票")
        Harness.Forms.fmAP03.Dispose()
        Try
            Dim liRNo As Integer = CInt(Harness.Scalar("SELECT COALESCE(MAX(RNo), 0) FROM VCARDLOG"))
            Dim lvForm = OpenCheck()
            lvForm.cmdPayAmt1.PerformClick()
            lvForm.cmdCheck.PerformClick()
            Application.DoEvents()
            Assert.Equal(180D, CDec(LastCheck("PayAmt1")))
            Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = 'CREDIT' AND TxnAmt = 180 AND RNo > " & liRNo)))
            Assert.Empty(Harness.Unexpected)
        Finally
            SaveSetting("AP7", "IP", "EDC_Type", "")
            Harness.Forms.fmAP03.Dispose()
        End Try
    End Sub

End Class
