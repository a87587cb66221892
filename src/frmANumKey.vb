Option Explicit On
''' <summary>
''' The framework's alphanumeric entry box (text, bar codes, passwords): frmANumKey.ShowInput,
''' ShowInput2 and EnterPWD, through the default instance or New frmANumKey.
''' </summary>
Public Class frmANumKey
    Inherits System.Windows.Forms.Form
    Friend WithEvents lblTitle As Label
    Friend WithEvents txtInput As TextBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    ''' <summary>
    ''' Set True only by cmdOK_Click; Input1 clears it before each showing and reads it after
    ''' ShowDialog returns, so Cancel or the window's close box leaves it False.
    ''' </summary>
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim lsKeys As String = "1234567890QWERTYUIOPASDFGHJKL-ZXCVBNM./←"
        Dim i As Integer
        Dim lB As Button
        lblTitle = New Label
        txtInput = New TextBox
        cmdOK = New Button
        cmdCancel = New Button
        Me.SuspendLayout()
        lblTitle.Location = New Point(10, 8)
        lblTitle.Size = New Size(600, 40)
        lblTitle.Font = New Font("Arial", 12)
        txtInput.Location = New Point(10, 52)
        txtInput.Size = New Size(600, 36)
        txtInput.Font = New Font("Arial", 18)
        Me.Controls.Add(lblTitle)
        Me.Controls.Add(txtInput)
        ' On-screen keys, 10 a row; a scanner or a keyboard types into txtInput directly.
        For i = 0 To Len(lsKeys) - 1
            lB = New Button
            lB.Text = lsKeys.Substring(i, 1)
            lB.Font = New Font("Arial", 14)
            lB.Size = New Size(56, 50)
            lB.Location = New Point(10 + (i Mod 10) * 61, 96 + (i \ 10) * 55)
            AddHandler lB.Click, AddressOf cmdKey_Click
            Me.Controls.Add(lB)
        Next
        cmdOK.Text = "OK"
        cmdOK.Font = New Font("Arial", 16)
        cmdOK.Size = New Size(180, 56)
        cmdOK.Location = New Point(130, 96 + 4 * 55 + 6)
        cmdCancel.Text = "取消"
        cmdCancel.Font = New Font("Arial", 16)
        cmdCancel.Size = New Size(180, 56)
        cmdCancel.Location = New Point(320, 96 + 4 * 55 + 6)
        Me.Controls.Add(cmdOK)
        Me.Controls.Add(cmdCancel)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.ClientSize = New Size(620, 96 + 5 * 55 + 20)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>Text entry starting with the incoming pvValue; True on OK with the text in pvValue.</summary>
    Public Function ShowInput(ByRef pvValue As Object, Optional ByVal psTitle As String = "") As Boolean
        ' No default text is passed, so the box starts with pvValue itself, or empty when it is
        ' Nothing or DBNull.
        ShowInput = Input1(pvValue, psTitle, "", False)
    End Function

    ''' <summary>Text entry with a title; it starts with pvDefault, or else with the incoming pvValue.</summary>
    Public Function ShowInput2(ByRef pvValue As Object, ByVal psTitle As String, Optional ByVal pvDefault As Object = "") As Boolean
        ' pvDefault & "" turns Nothing into ""; an empty default falls through in Input1 to the
        ' incoming pvValue.
        ShowInput2 = Input1(pvValue, psTitle, pvDefault & "", False)
    End Function

    ''' <summary>Password entry: masked, starts empty; True on OK with the password in pvValue.</summary>
    Public Function EnterPWD(ByRef pvValue As Object, Optional ByVal psTitle As String = "") As Boolean
        ' psTitle & "" makes a Nothing title count as empty, so it falls back to the translated
        ' prompt.
        EnterPWD = Input1(pvValue, IIf(psTitle & "" = "", bmBase._T("請輸入密碼", ""), psTitle), "", True)
    End Function

    Private Function Input1(ByRef pvValue As Object, ByVal psTitle As String, ByVal psDefault As String, ByVal pbPWD As Boolean) As Boolean
        On Error GoTo L1
        Input1 = False
        mbOK = False
        lblTitle.Text = psTitle & ""
        Me.Text = psTitle & ""
        ' UseSystemPasswordChar is cleared because it would override PasswordChar; Chr(0) as
        ' PasswordChar shows the text plainly.
        txtInput.UseSystemPasswordChar = False
        txtInput.PasswordChar = IIf(pbPWD, "*"c, Chr(0))
        ' The password branch comes first, so a password box never shows the caller's old value or
        ' a default.
        If pbPWD Then
            txtInput.Text = ""
        ElseIf psDefault <> "" Then
            txtInput.Text = psDefault
        ElseIf pvValue Is Nothing OrElse IsDBNull(pvValue) Then
            txtInput.Text = ""
        Else
            txtInput.Text = CStr(pvValue)
        End If
        ' With the whole text selected, the first key or scanner input replaces the starting text
        ' instead of adding to it.
        txtInput.SelectAll()
        Me.ActiveControl = txtInput
        ' ShowDialog raises an error on a form that is already visible, so the reused instance is
        ' hidden first.
        If Me.Visible Then Me.Hide()
        Me.ShowDialog()
        If mbOK Then
            ' pvValue is written only on OK and always as a String; on cancel the caller's value
            ' is left unchanged.
            pvValue = txtInput.Text
            Input1 = True
        End If
        ' Clears the box so a typed password does not stay in the reused instance until the next
        ' call.
        txtInput.Text = ""
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("frmANumKey.Input") : Resume L0
    End Function

    ''' <summary>
    ''' One handler serves every on-screen key; the key's caption is the text it types at the caret.
    ''' </summary>
    Private Sub cmdKey_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim lsKey As String = CType(sender, Button).Text
        Dim liPos As Integer = txtInput.SelectionStart
        If lsKey = "←" Then
            If txtInput.SelectionLength > 0 Then
                txtInput.SelectedText = ""
            ElseIf liPos > 0 Then
                ' Backspace without a selection removes the character left of the caret: "AB12"
                ' with the caret at 3 becomes "AB2" with the caret at 2.
                txtInput.Text = txtInput.Text.Remove(liPos - 1, 1)
                txtInput.SelectionStart = liPos - 1
            End If
        Else
            ' Assigning SelectedText replaces the selection or inserts at the caret, so after
            ' Input1's SelectAll the first key replaces the starting text.
            txtInput.SelectedText = lsKey
        End If
        ' Returns focus to txtInput after the button took it, so keyboard and scanner input keep
        ' going to the box.
        txtInput.Focus()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        mbOK = False
        Me.Close()
    End Sub
End Class
