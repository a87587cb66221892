Imports System.Reflection
Imports Xunit

' Session and floor: JOBS.md section 2 part A, jobs 1-7 (exit, log-in, menu, timers, tables, split).
Public Class FloorTests

    Public Sub New()
        Harness.Init()
    End Sub

    ' Raises a control's or a timer's own event (a label's Click, a timer's Tick).
    Private Shared Sub Raise(ByVal pvTarget As Object, ByVal psOnEvent As String)
        pvTarget.GetType().GetMethod(psOnEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pvTarget, New Object() {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ' Types a user and password into the log-in dialog and confirms.
    Private Shared Sub AnswerLogin(ByVal psUser As String, ByVal psPwd As String)
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmAPLogin OrElse Not f.Visible Then Return False
                           CType(f, fmAPLogin).txtUserID.Text = psUser
                           CType(f, fmAPLogin).txtPwd.Text = psPwd
                           CType(f, fmAPLogin).cmdOK.PerformClick()
                           Return True
                       End Function)
    End Sub

    ' Job 1: log out on the order screen logs in again (fmAPLogin) and shows the new user.
    <Fact>
    Public Sub LogOutLogsInAgain()
        Dim lvForm = Harness.Forms.fmAP03
        lvForm.Show()
        Application.DoEvents()
        lvForm.lblUserID.Text = ""
        AnswerLogin("ADMIN", "1234")
        lvForm.cmdLogOut.PerformClick()
        Assert.Equal("ADMIN", lvForm.lblUserID.Text)
        Assert.Equal("ADMIN", gGrpID)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 1: with StartPOS = Y the program label opens the menu (fmAPMenu); 點單作業 returns.
    <Fact>
    Public Sub ProgramLabelOpensMenu()
        Dim lvForm = Harness.Forms.fmAP03
        lvForm.Show()
        Application.DoEvents()
        Dim lsOld = gsStartPOS
        gsStartPOS = "Y"
        Try
            Harness.Click(Of fmAPMenu)("點單作業")
            Raise(lvForm.lblProgID, "OnClick")
            Assert.True(lvForm.Visible)
            Assert.Empty(Harness.Unexpected)
        Finally
            gsStartPOS = lsOld
        End Try
    End Sub

    ' Job 1: ADMIN clicks the user label and reads the day's log.
    <Fact>
    Public Sub UserLabelShowsLog()
        Dim lvForm = Harness.Forms.fmAP03
        lvForm.Show()
        Application.DoEvents()
        WriteLog("FloorTests log line")
        Dim lsText = ""
        Harness.Answer(Function(f)
                           If TypeOf f IsNot frmMsg OrElse Not f.Visible Then Return False
                           lsText = Harness.AllText(f)
                           CType(f, frmMsg).cmdOK.PerformClick()
                           Return True
                       End Function)
        Raise(lvForm.lblUserID, "OnClick")
        Assert.Contains("FloorTests log line", lsText)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 3 (table service): a table on the floor map opens the order screen for it; exit there
    ' only hides the order screen and frees the table.
    <Fact>
    Public Sub TableButtonOpensOrder()
        gsTableService = "Y"
        Dim lvMap = Harness.Forms.fmTblInfo
        Try
            Harness.Forms.fmAP03.Dispose()
            lvMap.Show()
            Application.DoEvents()
            Dim lsTable = ""
            Harness.Answer(Function(f)
                               If TypeOf f IsNot fmAP03 OrElse Not f.Visible OrElse Not f.Enabled Then Return False
                               lsTable = CType(f, fmAP03).cmdTbl.Text
                               CType(f, fmAP03).cmdExit.PerformClick()
                               Return True
                           End Function)
            Harness.ClickButton(lvMap.tabPage, "A3")
            Assert.Equal("A3", lsTable)
            lsTable = ""
            Harness.Answer(Function(f)
                               If TypeOf f IsNot fmAP03 OrElse Not f.Visible OrElse Not f.Enabled Then Return False
                               lsTable = CType(f, fmAP03).cmdTbl.Text
                               CType(f, fmAP03).cmdExit.PerformClick()
                               Return True
                           End Function)
            Harness.ClickButton(lvMap.tabPage, "A3")
            Assert.Equal("A3", lsTable)
            Assert.False(Harness.Forms.fmAP03.Visible)
            Assert.Equal(0, CInt(Harness.Scalar("SELECT SeqCount FROM TBLINFO WHERE TblName = 'A3'")))
            Assert.Empty(Harness.Unexpected)
        Finally
            gsTableService = "N"
            lvMap.Dispose()
        End Try
    End Sub

End Class
