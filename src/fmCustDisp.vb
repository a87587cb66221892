''' <summary>
''' A customer-facing display form that shows three text lines and mirrors each update to
''' fmCustDisp2L through its ShowMsg. The constructor places the form at the top of the second
''' monitor (or the first if only one exists), spans that screen's width, fills the header labels,
''' and for gvCustApp "SDUCK" recolours and shrinks it. ClearForm and HideForm only start a
''' one-second timer; when the shared counter m passes 3, the tick either hides both forms and
''' deletes the POS.ON flag file (gvCDType "SCREEN2") or resets the lines to the welcome text.
''' Errors are logged through bmBase and execution resumes at the next statement.
''' </summary>
Public Class fmCustDisp
    ''' <summary>
    ''' Counts timer ticks since the countdown began. ShowForm and the expiring tick set it back to
    ''' 0.
    ''' </summary>
    Private m As Integer

    Public Sub ShowForm(ByVal psLine1 As String, ByVal psLine2 As String, ByVal psLine3 As String)
        On Error GoTo ex
        Dim lsSql As String = ""
        Dim lsSql2 As String = ""
        bmBase.WriteLog("fmCustDisp.ShowForm")
        ' Stops a pending hide or reset so it cannot blank the new lines; m is reset, so a
        ' later countdown starts again from zero.
        Timer1.Enabled = False
        m = 0
        Me.Show()
        fmCustDisp2L.Show()

        ShowMsg(psLine1, psLine2, psLine3)

        On Error Resume Next
        Exit Sub
ex:
        bmBase.ErrorSave("fmCustDisp_ShowForm", "")
        Resume Next
    End Sub

    Public Sub ShowMsg(ByVal psLine1 As String, ByVal psLine2 As String, ByVal psLine3 As String)
        On Error GoTo ex
        Dim lsSql As String = ""
        Dim lsSql2 As String = ""
        lblLine1.Text = psLine1
        lblLine2.Text = psLine2
        lblLine3.Text = psLine3
        ' For SDUCK the header repeats the third line, as initForm does at construction, so the
        ' header follows each new message.
        If gvCustApp = "SDUCK" Then lblHead1.Text = lblLine3.Text
        fmCustDisp2L.ShowMsg()

        On Error Resume Next
        Exit Sub
ex:
        bmBase.ErrorSave("frmCustDisp_ShowMsg", "")
        Resume Next
    End Sub

    Private Sub initForm()
        On Error GoTo ex
        bmBase.WriteLog("fmCustDisp.initForm")

        C1SizerLight1.Enabled = False
        Me.StartPosition = FormStartPosition.Manual
        Dim loScreen As Screen
        Dim lsHead As String
        ' AllScreens(1) is the second monitor in enumeration order. Height is left at the designer
        ' value except in the SDUCK branch.
        If Screen.AllScreens.Length > 1 Then
            loScreen = Screen.AllScreens(1)
            Me.Top = loScreen.Bounds.Top
            Me.Left = loScreen.Bounds.Left
            Me.Width = loScreen.Bounds.Width
        Else
            loScreen = Screen.AllScreens(0)
            Me.Left = loScreen.Bounds.Left
            Me.Top = loScreen.Bounds.Top
            Me.Width = loScreen.Bounds.Width
        End If

        ' The second header prefers the SlipRemark parameter and falls back to the corporate name
        ' when it is empty.
        lsHead = FitsDB.goFC.Param("SlipRemark", "")
        If lsHead = "" Then lsHead = bmBase.gCorpName
        lblHead1.Text = bmBase.gCustName
        lblHead2.Text = lsHead
        lblHead3.Text = Format(Date.Now, "yyyy/MM/dd")

        If gvCustApp = "SDUCK" Then
            pnlTop.BackColor = Color.FromArgb(190, 138, 47)
            lblHead1.Text = lblLine3.Text
            lblHead1.ForeColor = Color.Black
            lblHead2.Visible = False
            lblHead3.Visible = False
            Me.Height = 80
            ' Scales width from a 1024-pixel baseline, e.g. 1920 / 1024 * 330 = 618.75, truncated
            ' to 618. Screens 1024 pixels wide or less keep the full width set earlier.
            If loScreen.Bounds.Width > 1024 Then Me.Width = CInt(Int(loScreen.Bounds.Width / 1024 * 330))
            pnlMain.BackColor = Color.FromArgb(190, 138, 47)
            lblLine1.ForeColor = Color.Black
            lblLine2.ForeColor = Color.Black
            lblLine3.ForeColor = Color.Black
        End If
        Me.Text = ""
        bmBase.initCaption(Me, False)
        C1SizerLight1.Enabled = True

        On Error Resume Next
        Exit Sub
ex:
        bmBase.ErrorProc("initForm")
        Resume Next
    End Sub

    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()
        ' initForm reads and changes designer controls, so it must run after InitializeComponent.
        initForm()
        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。

    End Sub

    Public Sub ClearForm()
        On Error GoTo ex
        ' ClearForm and HideForm set the same timer. What happens when it expires is chosen in
        ' Timer1_Tick by gvCDType, not by which method was called.
        Timer1.Interval = 1000
        Timer1.Enabled = True

        On Error Resume Next
        Exit Sub
ex:
        bmBase.ErrorSave("ClearForm", "")
        Resume Next
    End Sub

    Public Sub HideForm()
        On Error GoTo ex
        Timer1.Interval = 1000
        Timer1.Enabled = True

        On Error Resume Next
        Exit Sub
ex:
        bmBase.ErrorSave("fmCustDisp_HideForm", "")
        Resume Next
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error GoTo ex
        m = m + 1

        ' Starting from m = 0, this is true on the fourth tick, about four seconds after the timer
        ' starts.
        If m > 3 Then
            Select Case gvCDType
                Case "SCREEN2"
                    m = 0
                    Timer1.Enabled = False
                    Me.Hide()
                    fmCustDisp2L.Hide()
                    ClearPOSONfile()
                Case Else
                    m = 0
                    Timer1.Enabled = False
                    lblLine1.Text = bmBase._T("歡迎光臨", "")
                    lblLine2.Text = ""
                    lblLine3.Text = ""
                    fmCustDisp2L.ShowMsg()
            End Select

        End If

        On Error Resume Next
        Exit Sub
ex:
        bmBase.ErrorSave("fmCustDsip.Timer", "")
        Resume Next
    End Sub

    Private Sub ClearPOSONfile()
        ' If the check or the delete fails, the error is ignored and the form continues.
        On Error Resume Next
        If bmBase.FileExists("C:\Image\POS.ON") = True Then
            System.IO.File.Delete("C:\Image\POS.ON")
        End If

    End Sub
End Class
