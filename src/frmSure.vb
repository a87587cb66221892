Option Explicit On
''' <summary>
''' The framework's yes/no question box, reached through the default instance (frmSure.ShowMsg).
''' </summary>
Public Class frmSure
    Inherits System.Windows.Forms.Form
    Friend WithEvents lblMsg As Label
    Friend WithEvents cmdYes As Button
    Friend WithEvents cmdNo As Button
    ''' <summary>
    ''' Set only by the Yes button and reset before each showing, so No, Esc and closing the window
    ''' all return False.
    ''' </summary>
    Private mbYes As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lblMsg = New Label
        cmdYes = New Button
        cmdNo = New Button
        Me.SuspendLayout()
        lblMsg.Location = New Point(12, 12)
        lblMsg.Size = New Size(536, 206)
        lblMsg.Font = New Font("Arial", 14)
        lblMsg.TextAlign = ContentAlignment.MiddleCenter
        cmdYes.Location = New Point(120, 226)
        cmdYes.Size = New Size(150, 56)
        cmdYes.Font = New Font("Arial", 14)
        cmdNo.Location = New Point(290, 226)
        cmdNo.Size = New Size(150, 56)
        cmdNo.Font = New Font("Arial", 14)
        Me.CancelButton = cmdNo
        Me.ClientSize = New Size(560, 294)
        Me.Controls.Add(lblMsg)
        Me.Controls.Add(cmdYes)
        Me.Controls.Add(cmdNo)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Asks psMsg; True when the user answers yes. pvTitle is the caption. pvDefault (True/"Y" or
    ''' False/"N") says which button has the focus. psYes / psNo replace the button captions
    ''' ("離開" / "查詢票券" in bmDRADAVEX).
    ''' </summary>
    Public Function ShowMsg(ByVal psMsg As String, Optional ByVal pvTitle As Object = "", Optional ByVal pvDefault As Object = True, Optional ByVal psYes As String = "", Optional ByVal psNo As String = "") As Boolean
        On Error GoTo L1
        ShowMsg = False
        mbYes = False
        lblMsg.Text = psMsg & ""
        ' the label, the buttons below it and the form follow the text's height
        lblMsg.Height = Math.Max(206, TextRenderer.MeasureText(lblMsg.Text, lblMsg.Font, New Size(lblMsg.Width, 0), TextFormatFlags.WordBreak).Height)
        ' With the label's top at 12, text 300 pixels high puts the buttons at 320 and makes the
        ' form 388 high; the 206 minimum gives 226 and 294, the designer layout.
        cmdYes.Top = lblMsg.Bottom + 8 : cmdNo.Top = cmdYes.Top
        Me.ClientSize = New Size(560, cmdYes.Bottom + 12)
        Me.Text = pvTitle & ""
        cmdYes.Text = IIf(psYes = "", bmBase._T("是", ""), psYes)
        cmdNo.Text = IIf(psNo = "", bmBase._T("否", ""), psNo)
        ' The default is compared as uppercase text: False, "False", "n" or "N" focus No, and
        ' every other value, True included, focuses Yes and lets Enter press it.
        Select Case UCase(pvDefault & "")
            Case "N", "FALSE"
                Me.AcceptButton = cmdNo
                Me.ActiveControl = cmdNo
            Case Else
                Me.AcceptButton = cmdYes
                Me.ActiveControl = cmdYes
        End Select
        ' ShowDialog cannot open a visible form, so it is hidden first.
        If Me.Visible Then Me.Hide()
        ' Returns when a button hides the form; Esc clicks No as the CancelButton.
        Me.ShowDialog()
        ShowMsg = mbYes
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("frmSure.ShowMsg") : Resume L0
    End Function

    Private Sub cmdYes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdYes.Click
        mbYes = True
        Me.Hide()
    End Sub

    Private Sub cmdNo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNo.Click
        mbYes = False
        Me.Hide()
    End Sub
End Class
