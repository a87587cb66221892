Imports Xunit

' Devices and tools. The serial drawer test needs a pseudo-terminal pair:
' socat -d -d pty,raw,echo=0,link=/tmp/ap03-drawer0 pty,raw,echo=0,link=/tmp/ap03-drawer1
Public Class DeviceTests

    Private Const DrawerPort As String = "/tmp/ap03-drawer0"
    Private Const DrawerPeer As String = "/tmp/ap03-drawer1"

    Public Sub New()
        Harness.Init()
    End Sub

    ' Opens the order screen with the drawer settings, answers the password with psPwd (and a
    ' message), clicks the drawer button and returns what came out of the port.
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
            Harness.Key(psPwd)
            If pbMsg Then Harness.Reply(Of frmMsg)("確定")
            lvForm.Show()
            Ready(lvForm)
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

    ' The drawer button asks the user's password and sends the drawer pulse to the port.
    <Fact>
    Public Sub CashDrawerKicks()
        Assert.Equal("1B 70 00 19 FA", HexDump(KickDrawer("1234"), 5))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A wrong password gets the code's message and the drawer stays shut.
    <Fact>
    Public Sub CashDrawerWrongPassword()
        Assert.Equal("", KickDrawer("9999", True))
        Assert.Contains("密碼檢查錯誤", Harness.Texts.Last)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Waits (at most 2 s) until the form is enabled again after the dialogs it showed.
    Private Sub Ready(ByVal pvForm As Form)
        Dim ldEnd = Now.AddSeconds(2)
        Do
            Application.DoEvents()
        Loop Until pvForm.Enabled OrElse Now > ldEnd
    End Sub

    ' Clicks the function menu item psItem (type 功能) of the order screen; returns when what it
    ' opened is left. The answers for its dialogs are queued before.
    Private Sub FunctionItem(ByVal psItem As String)
        Dim lvForm = Harness.Forms.fmAP03
        lvForm.Show()
        Ready(lvForm)
        Harness.ClickButton(lvForm.pnlMenu, "功能")
        Harness.ClickButton(lvForm.pnlMenu, psItem)
        lvForm.Dispose()
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' The EasyCard maintenance, from its function menu item (the reader signed on today unless a
    ' test says otherwise).
    Private Sub UCardMaint()
        If GetSetting("BK35", "UDongle", "SignOn", Chr(0)) = Chr(0) Then SaveSetting("BK35", "UDongle", "SignOn", Format(Now, "yyyy/MM/dd"))
        FunctionItem("悠遊卡設定")
    End Sub

    ' Opens the floor map with the parameter psParam set to Y and clicks its button psButton.
    Private Sub FloorTool(ByVal psParam As String, ByVal psButton As String)
        Dim lvOld As Object = ""
        goFC.GetParamValue(psParam, lvOld)
        goFC.SetParamValue(psParam, "Y")
        Dim lvForm As New fmTblInfo
        goFC.SetParamValue(psParam, lvOld)
        Try
            lvForm.Show()
            Ready(lvForm)
            Harness.ClickButton(lvForm, psButton)
        Finally
            lvForm.Dispose()
        End Try
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 連線 SignOn exchanges the sign-on with the card reader program and keeps the date.
    <Fact>
    Public Sub UCardSignOn()
        SaveSetting("BK35", "UDongle", "SignOn", "")
        Harness.Reply(Of fmUCardPay3)("連線 SignOn") : Harness.Reply(Of frmMsg)("確定") : Harness.Reply(Of fmUCardPay3)("離開")
        UCardMaint()
        Assert.Equal(Format(Now, "yyyy/MM/dd"), GetSetting("BK35", "UDongle", "SignOn", ""))
    End Sub

    ' 查詢票卡記錄 shows the card on the reader.
    <Fact>
    Public Sub UCardQueryCard()
        Harness.Reply(Of fmUCardPay3)("查詢票卡記錄") : Harness.Reply(Of fmUCardPay3)("離開")
        UCardMaint()
        Assert.Equal("1000000000000001", Harness.Forms.fmUCardPay3.txtCardNo.Text)
    End Sub

    ' 退款 puts the amount back on the card and logs it in UCARDLOG2; the form then closes.
    <Fact>
    Public Sub UCardRefund()
        Dim liCount = CInt(Harness.Scalar("select count(*) from UCARDLOG2 where TxnType = '退款'"))
        Harness.Reply(Of fmUCardPay3)("退款") : Harness.Key("100") : Harness.Click(Of frmSure)("是") : Harness.Reply(Of frmMsg)("確定") : Harness.Reply(Of frmMsg)("確定") : Harness.Reply(Of frmMsg)("確定")
        UCardMaint()
        Assert.Contains("退款完成", Harness.Texts.Last)
        Assert.Equal(liCount + 1, CInt(Harness.Scalar("select count(*) from UCARDLOG2 where TxnType = '退款'")))
    End Sub

    ' 補印清機表 reprints the settlement of the day picked (frmDate; xxAPLOG UCARD_CLEAR) on BK3\KP CPrinter.
    <Fact>
    Public Sub UCardSettlementReprinted()
        Dim lsSerial = Harness.NewKey("H")
        goFC.Execute("DELETE FROM xxAPLOG WHERE ProgID = 'UCARD_CLEAR'")
        goFC.Execute("INSERT INTO xxAPLOG (UserID, LoginWS, ProgID, ActionID, LogMsg, Remark) VALUES ('ADMIN', '" & gPOSID & "', 'UCARD_CLEAR', '" &
                     Format(CDate(gOPDate), "yyyy/MM/dd") & "', 'D1||330||2||0||0||0||0||20261215093000||" & lsSerial & "', 'B1')")
        SaveSetting("BK3", "KP", "CPrinter", "G9Check")
        Harness.Reply(Of fmUCardPay3)("補印清機表") : Harness.Reply(Of frmDate)("OK") : Harness.Reply(Of fmUCardPay3)("離開")
        UCardMaint()
        Assert.Contains(lsSerial, Harness.Printed("G9Check_*"))
        Assert.Matches("批次號碼:\s*B1", Harness.Printed("G9Check_*"))
    End Sub

    ' The settings (port, host, TCP port) go into the reader's parameter file.
    <Fact>
    Public Sub UCardSettingsFile()
        Harness.Reply(Of fmUCardPay3)("卡機連接埠")
        Harness.Pick(5)
        Harness.Reply(Of fmUCardPay3)("IP位址") : Harness.Key("127.0.0.1")
        Harness.Reply(Of fmUCardPay3)("TCP連接埠") : Harness.Key("7000")
        Harness.Reply(Of fmUCardPay3)("產生CMAS卡機參數檔") : Harness.Reply(Of frmMsg)("確定") : Harness.Reply(Of fmUCardPay3)("離開")
        UCardMaint()
        Dim lsFile = IO.File.ReadAllText(FSPath("D:\UDongle2\ICERINI.xml"))
        Assert.Contains("<ComPort>3</ComPort>", lsFile)
        Assert.Contains("<CMAS_Port>7000</CMAS_Port>", lsFile)
    End Sub

    ' 出勤打卡 on the floor map starts the time clock, which punches the user logged in.
    <Fact>
    Public Sub BKPunchPunches()
        Dim lsFile = IO.Path.Combine(App.Path, "..", "DAT", "BKPunch" & Format(Now, "yyyyMM") & ".Log")
        Dim liLines = If(IO.File.Exists(lsFile), IO.File.ReadAllLines(lsFile).Length, 0)
        SaveSetting("SYS", "ID", "UserID", "")
        Harness.Reply(Of fmAPLogin)("確定", pvFill:=Sub(f)
                                                    f.txtUserID.Text = "ADMIN"
                                                    f.txtPwd.Text = "1234"
                                                End Sub)
        Assert.True(Harness.Forms.fmAPLogin.ShowLogin(goFC_IDMENU))
        FloorTool("TblShowBKPunch", "出勤打卡")
        Dim ldEnd = Now.AddSeconds(8)
        Do Until (IO.File.Exists(lsFile) AndAlso IO.File.ReadAllLines(lsFile).Length > liLines) OrElse Now > ldEnd
            Threading.Thread.Sleep(100)
        Loop
        Assert.Contains(",ADMIN,", IO.File.ReadAllLines(lsFile).Last)
    End Sub

    ' 出單查詢 lists today's kitchen-print error file.
    <Fact>
    Public Sub KPQueryShowsErrors()
        Dim lsErr = FSPath(gBK35EXEPATH & "\KP_ERR_" & gvNoByDate & ".TXT")
        Dim lsText As String = ""
        IO.File.WriteAllText(lsErr, "KP1 離線")
        Harness.Answer(Function(f)
                           If Not f.Visible OrElse TypeOf f IsNot fmKPQuery Then Return False
                           lsText = CType(f, fmKPQuery).txtErr.Text
                           CType(f, fmKPQuery).cmdExit.PerformClick()
                           Return True
                       End Function)
        Try
            FloorTool("UseKPortSrv", "出單查詢")
        Finally
            IO.File.Delete(lsErr)
        End Try
        Assert.Equal("KP1 離線", lsText)
    End Sub

    ' 會員系統 opens the member web page; with no browser here the start fails, is logged and
    ' nothing breaks.
    <Fact>
    Public Sub MemberSystemPage()
        FunctionItem("會員系統")
        Assert.Contains("StartDoc: http://127.0.0.1:3233", IO.File.ReadAllText(IO.Path.Combine(LogDir(), "AP03_" & Format(Now, "yyyyMMdd") & ".log")))
    End Sub

    ' The HR connections of bmDRADAVEX (OLEDB to a fixed SQL Server address) read the Switch
    ' database of the settings: the affiliated company picked is its VAT number.
    <Fact>
    Public Sub SwitchCompanyPick()
        Harness.Pick(1)
        Assert.Equal("12345675", DRADAVEX_getCompanyID("E"))
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
