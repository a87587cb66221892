''' <summary>
''' Customer-facing display with three text lines. ShowMsg sets the labels and then has the default
''' frmCustDisp2L instance refresh its grid, so one call updates both customer forms. The
''' constructor builds the controls and then runs initForm. initForm places this form at the
''' top-left of the second screen when one exists, otherwise the first, and stretches it to that
''' screen's width. Errors in ShowMsg are saved through bmBase.ErrorSave, errors in initForm go to
''' bmBase.ErrorProc, and both routines then exit without rethrowing.
''' </summary>
Public Class frmCustDisp
#Region " Windows Form Designer generated code "

    Public Sub ShowMsg(ByVal psLine1 As String, ByVal psLine2 As String, ByVal psLine3 As String)
        On Error GoTo ErrHandle
        Dim ssCap As String = ""
        Dim ssLine As String = ""
        lblLine1.Text = psLine1
        lblLine2.Text = psLine2
        lblLine3.Text = psLine3
        ' The shared default instance is used, so the grid window refreshed here is the same one
        ' positioned below this form.
        With frmCustDisp2L
            .SHOWMSG()
        End With
NormExit:
        On Error Resume Next
        Exit Sub
ErrHandle:
        bmBase.ErrorSave("frmCustDisp_ShowMsg", "")
        GoTo NormExit
        Resume Next
    End Sub

    Private Sub initForm()
        On Error GoTo ErrHandle
        ' The sizer is paused while bounds are moved and is switched back on only after the
        ' caption is set.
        C1SizerLight1.Enabled = False
        ' Manual start position is needed, or Windows would ignore the Left and Top assigned
        ' below.
        StartPosition = FormStartPosition.Manual
        Dim oScreen As Screen
        ' Screen index 1 is taken as the external display; there Left, Top and Width are set.
        If Screen.AllScreens.Length > 1 Then '有外面的顯示器
            oScreen = Screen.AllScreens(1)
            Me.Left = oScreen.Bounds.Left
            Me.Top = oScreen.Bounds.Top
            Me.Width = oScreen.Bounds.Width
        Else
            oScreen = Screen.AllScreens(0)
            Me.Left = oScreen.Bounds.Left
            Me.Top = oScreen.Bounds.Top
            Me.Width = oScreen.Bounds.Width
        End If
        Me.Text = ""
        bmBase.initCaption(Me)
        C1SizerLight1.Enabled = True
NormExit:
        On Error Resume Next
        Exit Sub
ErrHandle:
        bmBase.ErrorProc("initForm")
        GoTo NormExit
        Resume Next
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        initForm()
    End Sub

#End Region

End Class
