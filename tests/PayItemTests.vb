Imports System.IO
Imports Xunit

' Pay items, card and e-payments, member balance and IC card at checkout.
Public Class PayItemTests

    ' fgTmp column of the line note (fmAP03 FGTMP_ItemNote)
    Private Const ITEMNOTE As Integer = 10

    Public Sub New()
        Harness.Init()
        ' The checkout reads fmPOControl.PayType; making that form reports grid errors of its own
        ' (part D), which are not this group's: they are made here once and set aside.
        If Not mbPOControl Then
            Dim lvPO = Harness.Forms.fmPOControl
            Harness.Unexpected.RemoveAll(Function(s) s.Contains("fgList_AfterRowColChange"))
            mbPOControl = True
        End If
    End Sub

    Private Shared mbPOControl As Boolean = False

    Private Function LastRow(ByVal pvForm As fmAP03, ByVal piCol As Integer) As String
        Return pvForm.fgTmp(pvForm.fgTmp.Rows - 1, piCol) & ""
    End Function

    ' A ticket pay item (CtrlFlag TK) redeems the typed ticket through CTK (ProcItem_TK),
    ' adds the ticket line and logs it in VCARDLOG.
    <Fact>
    Public Sub TicketItemRedeemsThroughCTK()
        Dim lsTK As String = Harness.NewKey("G5")
        Harness.CTKTicket(lsTK, "P003,100,sold,禮券")
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key(lsTK)
        Harness.ClickButton(lvForm.pnlPayItem, "票券")
        Assert.Equal("票券", LastRow(lvForm, 1))
        Assert.Equal(lsTK, LastRow(lvForm, ITEMNOTE))
        Assert.Equal(-100D, CDec(ValFS(LastRow(lvForm, 4))))
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '票券核銷' AND CardNo = '" & lsTK & "'")))
        ' A ticket priced 1 or more keeps its price; it is not read as a rate on the selected line.
        goFC.Execute("UPDATE MENUITEM SET Price1 = 100 WHERE ItemCode = 'P003'")
        Try
            lsTK = Harness.NewKey("G5")
            Harness.CTKTicket(lsTK, "P003,100,sold,禮券")
            lvForm.fgTmp.Row = 1
            Harness.Key(lsTK)
            Harness.ClickButton(lvForm.pnlPayItem, "票券")
            Assert.Equal(100D, CDec(ValFS(LastRow(lvForm, 4))))
        Finally
            goFC.Execute("UPDATE MENUITEM SET Price1 = -100 WHERE ItemCode = 'P003'")
        End Try
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' LINE Pay as tender 2: 收款 charges it through CTK (ProcExtPayment, LPAY/PAYMENT) and
    ' the check is saved with the amount in PayAmt2.
    <Fact>
    Public Sub LinePayChargedThroughCTK()
        Dim lsBar As String = Harness.NewKey("LP")
        Dim lvForm = Harness.Checkout("牛肉麵")
        lvForm.cmdPayAmt2.PerformClick()
        Harness.Key(lsBar)
        lvForm.cmdCheck.PerformClick()
        Application.DoEvents()
        Assert.Contains("LPAY/PAYMENT TKNo=" & lsBar, Harness.CTKState("CTK.log"))
        Assert.Equal(180D, CDec(Harness.LastCheck("PayAmt2")))
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' A LINE Pay payment whose result is unknown (CTK 1099) is looked up (LPAY QRYTXN) and, when
    ' the payment is found, the check is saved; one that was never taken is refused and saves nothing.
    <Fact>
    Public Sub LinePayPendingQueried()
        Dim lsBar As String = Harness.NewKey("LP"), lsLost As String = Harness.NewKey("LL")
        File.AppendAllText(FSPath("C:\CTK\CTK.wallets"), lsBar & "=,,pending" & vbCrLf & lsLost & "=,,lost" & vbCrLf)
        Dim liRNo As Integer = CInt(Harness.Scalar("SELECT COALESCE(MAX(RNo), 0) FROM OCHECK"))
        Dim lvForm = Harness.Checkout("牛肉麵")
        lvForm.cmdPayAmt2.PerformClick()
        Harness.Key(lsLost)
        Harness.Reply(Of frmSure)("是", "payment not found")
        lvForm.cmdCheck.PerformClick()
        Application.DoEvents()
        Assert.Equal(0, CInt(Harness.Scalar("SELECT COUNT(*) FROM OCHECK WHERE RNo > " & liRNo)))
        Harness.Key(lsBar)
        lvForm.cmdCheck.PerformClick()
        Application.DoEvents()
        Assert.Matches("LPAY/QRYTXN .* => 0000", Harness.CTKState("CTK.log"))
        Assert.Equal(180D, CDec(Harness.LastCheck("PayAmt2")))
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' A member deduction item (CtrlFlag VD) opens fmDeductVIP on the member's FITSCRM
    ' balance; the amount typed is written to DWNPAY and added as a negative line.
    <Fact>
    Public Sub MemberDeductionFromCRM()
        Dim lvCRM = Harness.CRMMember("G5VIP", "會員G5")
        lvCRM.Execute("INSERT INTO DWNPAY (CustNo, PayType, Amt, Remark) VALUES ('G5VIP', '儲值', 500, '儲值')")
        Dim lvForm = Harness.Checkout("牛肉麵")
        lvForm.lblVipNo.Text = "G5VIP"
        Harness.Reply(Of fmDeductVIP)("會員扣點-開發票")
        Harness.Key("150")
        Harness.Reply(Of fmDeductVIP)("確定抵扣")
        Harness.Click(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlPayItem, "會員抵扣")
        Assert.Equal(-150D, CDec(ValFS(LastRow(lvForm, 4))))
        Assert.Equal(350D, CDec(lvCRM.Execute("SELECT SUM(Amt) FROM DWNPAY WHERE CustNo = 'G5VIP'")(0)))
        Assert.Empty(Harness.Unexpected)
        lvCRM.Close()
        lvForm.Dispose()
    End Sub

    ' With an IC card system (BatchKey), IC抵扣 takes the order amount from the card on the
    ' reader through BKICCard (registry BK3\ICCard) and adds the deduction line.
    <Fact>
    Public Sub ICCardDeduction()
        File.WriteAllText(Path.Combine(App.Path, "BKICCard.state"), "CardNo=IC000000G5" & vbCrLf & "Balance=100" & vbCrLf)
        gsBatchKey = "G5"
        Try
            Dim lvForm = Harness.Checkout("牛肉麵")
            Harness.Key("80")
            Harness.Click(Of frmMsg)("確定")
            lvForm.cmdExtPay.PerformClick()
            Assert.Equal(-100D, CDec(Harness.Scalar("SELECT Amt FROM ORDERI WHERE ItemName = 'IC抵扣' ORDER BY RNo DESC LIMIT 1")))
            Assert.Equal("IC000000G5", GetSetting("BK3", "ICCard", "CardNo", ""))
            Assert.Empty(Harness.Unexpected)
            lvForm.Dispose()
        Finally
            gsBatchKey = ""
        End Try
    End Sub

    ' With a stored-value card system (SVCTYPE), 儲值抵扣 deducts the typed amount on the card
    ' machine (DoSVCPay -> ProcSVC, files in SVC_DIR), logs it in VCARDLOG (81) and adds the line.
    <Fact>
    Public Sub StoredValueDeduction()
        File.WriteAllText(FSPath("C:\SVC\SVC.cards"), "SV000G5=1000,0" & vbCrLf)
        Harness.CTKMember("SV000G5", "會員SV", 0)
        Dim liRNo As Integer = CInt(Harness.Scalar("SELECT COALESCE(MAX(RNo), 0) FROM VCARDLOG"))
        Dim lvForm = Harness.Checkout("牛肉麵")
        AP03.bmSVC.gvSVCTYPE = "Y"
        bmVIP.SVC_DIR = "C:\SVC"
        Try
            Process.Start("mono", """" & FSPath("C:\SVC\SVC.exe") & """ 20")
            Harness.Key("100")
            Harness.ClickButton(lvForm.pnlPayItem, "儲值抵扣")
            Assert.Equal(-100D, CDec(ValFS(LastRow(lvForm, 4))))
            Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '81' AND CardNo = 'SV000G5' AND TxnPoint = 900 AND RNo > " & liRNo)))
            Assert.Empty(Harness.Unexpected)
        Finally
            AP03.bmSVC.gvSVCTYPE = ""
            bmVIP.SVC_DIR = ""
            lvForm.Dispose()
        End Try
    End Sub

End Class
