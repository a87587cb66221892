Option Explicit On
''' <summary>
''' The framework's message box: shows a text and waits for OK. Reached through the default
''' instance (frmMsg.ShowMsg / My.Forms.frmMsg).
''' </summary>
Public Class frmMsg
    Inherits System.Windows.Forms.Form
    Friend WithEvents lblMsg As Label
    Friend WithEvents cmdOK As Button
    Private WithEvents tmrClose As Timer
    Private mbOK As Boolean
    Private mvText As TextBox       'the box of ShowText while it is shown

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lblMsg = New Label
        cmdOK = New Button
        tmrClose = New Timer
        Me.SuspendLayout()
        lblMsg.Location = New Point(12, 12)
        lblMsg.Size = New Size(536, 206)
        lblMsg.TextAlign = ContentAlignment.MiddleCenter
        cmdOK.Location = New Point(215, 226)
        cmdOK.Size = New Size(130, 56)
        cmdOK.Font = New Font("Arial", 14)
        cmdOK.Text = "確定"
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdOK
        Me.ClientSize = New Size(560, 294)
        Me.Controls.Add(lblMsg)
        Me.Controls.Add(cmdOK)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Shows psMsg until OK is pressed; True for OK, False when the window is closed otherwise.
    ''' pvTitle is the caption; a number there (5, 20 ...) closes the box by itself after that many
    ''' seconds. pvFlag is passed by the callers (True/False) and has no effect here.
    ''' </summary>
    Public Function ShowMsg(ByVal psMsg As String, Optional ByVal pvTitle As Object = "", Optional ByVal pvFlag As Object = False) As Boolean
        ShowMsg = Show1(psMsg, pvTitle, 14)
    End Function

    ''' <summary>A long text (a log file) in a read-only box that scrolls, its last lines in view.</summary>
    Public Sub ShowText(ByVal psText As String, Optional ByVal pvTitle As Object = "")
        mvText = New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                                   .Bounds = lblMsg.Bounds, .Text = psText}
        Me.Controls.Add(mvText)
        lblMsg.Visible = False
        Call Show1("", pvTitle, 14)
        lblMsg.Visible = True
        Me.Controls.Remove(mvText)
        mvText.Dispose()
        mvText = Nothing
    End Sub

    Private Sub frmMsg_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible AndAlso mvText IsNot Nothing Then mvText.SelectionStart = mvText.TextLength : mvText.ScrollToCaret()
    End Sub

    ''' <summary>The same box with a large font (LF), for the change amount after checkout.</summary>
    Public Sub ShowMsgLF(ByVal psMsg As String, Optional ByVal pvTitle As Object = "", Optional ByVal pvFlag As Object = False)
        Call Show1(psMsg, pvTitle, 28)
    End Sub

    Private Function Show1(ByVal psMsg As String, ByVal pvTitle As Object, ByVal psgFontSize As Single) As Boolean
        On Error GoTo L1
        Show1 = False
        mbOK = False
        lblMsg.Font = New Font("Arial", psgFontSize)
        lblMsg.Text = psMsg & ""
        tmrClose.Enabled = False
        Me.Text = ""
        If IsNumeric(pvTitle) Then
            If CInt(pvTitle) > 0 Then
                tmrClose.Interval = CInt(pvTitle) * 1000
                tmrClose.Enabled = True
            End If
        Else
            Me.Text = pvTitle & ""
        End If
        If Me.Visible Then Me.Hide()
        Me.ShowDialog()
        tmrClose.Enabled = False
        Show1 = mbOK
L0:     On Error Resume Next
        Exit Function
        ' Only logged: ErrorProc shows its message through this box again.
L1:     Call bmBase.WriteLog("frmMsg.ShowMsg Error " & Err.Number & ": " & Err.Description) : Resume L0
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrClose.Tick
        tmrClose.Enabled = False
        mbOK = True
        Me.Hide()
    End Sub
End Class
