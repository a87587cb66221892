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

    ' Opens a table on the floor map (table service) and leaves its order screen with 結束;
    ' returns the table the order screen showed.
    Private Shared Function OpenTable(ByVal pvMap As fmTblInfo, ByVal psTable As String) As String
        Dim lsTable = ""
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmAP03 OrElse Not f.Visible OrElse Not f.Enabled Then Return False
                           lsTable = CType(f, fmAP03).cmdTbl.Text
                           CType(f, fmAP03).cmdExit.PerformClick()
                           Return True
                       End Function)
        Harness.ClickButton(pvMap.tabPage, psTable)
        Return lsTable
    End Function

    ' Types into the next number/text pad (frmNumKey, frmANumKey) and confirms.
    Private Shared Sub AnswerInput(ByVal psText As String)
        Harness.Answer(Function(f)
                           If Not f.Visible OrElse Not f.Enabled Then Return False
                           If TypeOf f Is frmNumKey Then
                               CType(f, frmNumKey).txtInput.Text = psText
                               CType(f, frmNumKey).cmdOK.PerformClick()
                           ElseIf TypeOf f Is frmANumKey Then
                               CType(f, frmANumKey).txtInput.Text = psText
                               CType(f, frmANumKey).cmdOK.PerformClick()
                           Else
                               Return False
                           End If
                           Return True
                       End Function)
    End Sub

    ' The floor map of table service (the home screen), shown; the order screen hidden.
    Private Shared Function ShowMap() As fmTblInfo
        gsTableService = "Y"
        Harness.Forms.fmAP03.Dispose()
        Dim lvMap = Harness.Forms.fmTblInfo
        lvMap.Show()
        Application.DoEvents()
        Return lvMap
    End Function

    Private Shared Sub CloseMap(ByVal pvMap As fmTblInfo)
        gsTableService = "N"
        pvMap.Dispose()
        Harness.Forms.fmAP03.Dispose()
    End Sub

    ' Job 3 (table service): a table on the floor map opens the order screen for it; 結束 there
    ' only hides the order screen, frees the table, and the map takes the next table.
    <Fact>
    Public Sub TableButtonOpensOrder()
        Dim lvMap = ShowMap()
        Try
            Assert.Equal("A3", OpenTable(lvMap, "A3"))
            Assert.Equal("", Harness.Scalar("SELECT Status FROM TBLINFO WHERE TblName = 'A3'"))
            Assert.Equal("A3", OpenTable(lvMap, "A3"))
            Assert.Empty(Harness.Unexpected)
        Finally
            CloseMap(lvMap)
        End Try
    End Sub

    ' Job 3 (counter service): 桌號 opens the table picker (fmTblInfo.ShowTbl); the picked table
    ' becomes the order's table. 客數 takes the guest count.
    <Fact>
    Public Sub CounterPicksTableAndGuests()
        Dim lvForm = Harness.Forms.fmAP03
        lvForm.Show()
        Application.DoEvents()
        Dim lbShown = False
        Dim lvShown As EventHandler = Sub() lbShown = True
        AddHandler Harness.Forms.fmTblInfo.Shown, lvShown
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmTblInfo OrElse Not lbShown Then Return False
                           Harness.FindButton(f, "A2").PerformClick()
                           Return True
                       End Function)
        lvForm.cmdTbl.PerformClick()
        RemoveHandler Harness.Forms.fmTblInfo.Shown, lvShown
        Assert.Equal("A2", lvForm.cmdTbl.Text)
        AnswerInput("4")
        lvForm.cmdCustTotal.PerformClick()
        Assert.Equal("4人", lvForm.cmdCustTotal.Text)
        Assert.True(lvForm.Enabled)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 4: with 訂位/備註 ticked a free table is reserved with the typed remark; 重新整理 shows it.
    <Fact>
    Public Sub ReserveTable()
        Dim lvMap = ShowMap()
        Try
            lvMap.tabPage.SelectedIndex = 1     '二樓
            lvMap.chkTblRemark.Checked = True
            AnswerInput("王先生 7點")
            Harness.ClickButton(lvMap.tabPage, "B1")
            Assert.Equal(-1, CInt(Harness.Scalar("SELECT SeqCount FROM TBLINFO WHERE TblName = 'B1'")))
            lvMap.cmdRefresh.PerformClick()
            Assert.NotNull(Harness.FindButton(lvMap.tabPage, "B1" & vbCrLf & "王先生 7點"))
            Assert.Empty(Harness.Unexpected)
        Finally
            Harness.Scalar("UPDATE TBLINFO SET SeqCount = 0, Remark = '' WHERE TblName = 'B1' RETURNING 1")
            CloseMap(lvMap)
        End Try
    End Sub

End Class
