Imports Xunit

' Devices and tools: JOBS.md part F. The serial drawer test needs a pseudo-terminal pair:
' socat -d -d pty,raw,echo=0,link=/tmp/g8dr0 pty,raw,echo=0,link=/tmp/g8dr1
Public Class DeviceTests

    Private Const DrawerPort As String = "/tmp/g8dr0"
    Private Const DrawerPeer As String = "/tmp/g8dr1"

    Public Sub New()
        Harness.Init()
    End Sub

    ' Opens the order screen with the drawer settings, answers the password with psPwd (and a
    ' message, kept in msMsg), clicks the drawer button and returns what came out of the port.
    Private Function KickDrawer(ByVal psPwd As String, Optional ByVal pbMsg As Boolean = False) As String
        Dim lhPeer As IntPtr, lsBuf As String = "", lsUserPwd As String = gUserPwd
        SaveSetting("AP7", "WS", "DrawerType", "1")
        SaveSetting("AP7", "WS", "DrawerPort", DrawerPort)
        Dim lvForm As New fmAP03
        DeleteSetting("AP7", "WS", "DrawerPort")
        DeleteSetting("AP7", "WS", "DrawerType")
        Assert.True(PortOpen(DrawerPeer, lhPeer, 9600, 0, 500, 8))
        Try
            gvCashDrawerPassword = "USER"
            gUserPwd = Harness.Scalar("select Pwd from xxUSER where UserID='ADMIN'") & ""
            Harness.Answer(Function(f)
                               If TypeOf f IsNot frmANumKey OrElse Not f.Visible Then Return False
                               CType(f, frmANumKey).txtInput.Text = psPwd
                               CType(f, frmANumKey).cmdOK.PerformClick()
                               Return True
                           End Function)
            If pbMsg Then Harness.Answer(Function(f) f.Visible AndAlso TypeOf f Is frmMsg AndAlso Click(f, "確定"))
            lvForm.Show()
            Application.DoEvents()
            lvForm.cmdCashDrawer.PerformClick()
            PortRead(lhPeer, lsBuf, 5, 500)
        Finally
            gvCashDrawerPassword = ""
            gUserPwd = lsUserPwd
            PortClose(lhPeer)
            lvForm.Dispose()
        End Try
        Return lsBuf
    End Function

    Private msMsg As String = ""

    ' Answers a dialog: keeps its text in msMsg and clicks the button.
    Private Function Click(ByVal pvForm As Form, ByVal psText As String) As Boolean
        msMsg = Harness.AllText(pvForm)
        Harness.FindButton(pvForm, psText).PerformClick()
        Return True
    End Function

    ' Clicks the button from the message loop, not inside the answering timer: for a button
    ' whose work opens more dialogs.
    Private Function Later(ByVal pvForm As Form, ByVal psText As String) As Boolean
        pvForm.BeginInvoke(New Action(AddressOf Harness.FindButton(pvForm, psText).PerformClick))
        Return True
    End Function

    ' Job 42: the drawer button asks the user's password and sends the drawer pulse to the port.
    <Fact>
    Public Sub CashDrawerKicks()
        Assert.Equal("1B 70 00 19 FA", HexDump(KickDrawer("1234"), 5))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A wrong password gets the code's message and the drawer stays shut.
    <Fact>
    Public Sub CashDrawerWrongPassword()
        Assert.Equal("", KickDrawer("9999", True))
        Assert.Contains("密碼檢查錯誤", msMsg)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Opens the EasyCard maintenance from the function menu item 悠遊卡設定 of the order screen,
    ' clicks psButton there, answers the form's messages (kept in msMsg) and leaves.
    Private Sub UCardMaint(ByVal psButton As String)
        Dim lvForm = Harness.Forms.fmAP03
        lvForm.Show()
        Application.DoEvents()
        Harness.ClickButton(lvForm.pnlMenu, "功能")
        Harness.Answer(Function(f) f.Visible AndAlso TypeOf f Is fmUCardPay3 AndAlso Later(f, psButton))
        Harness.Answer(Function(f) f.Visible AndAlso TypeOf f Is frmMsg AndAlso Click(f, "確定"))
        Harness.Answer(Function(f) f.Visible AndAlso TypeOf f Is fmUCardPay3 AndAlso Later(f, "離開"))
        Harness.ClickButton(lvForm.pnlMenu, "悠遊卡設定")
    End Sub

    ' Job 43: 連線 SignOn exchanges the sign-on with the card reader program and keeps the date.
    <Fact>
    Public Sub UCardSignOn()
        SaveSetting("BK35", "UDongle", "SignOn", "")
        UCardMaint("連線 SignOn")
        Assert.Equal(Format(Now, "yyyy/MM/dd"), GetSetting("BK35", "UDongle", "SignOn", ""))
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
