Option Explicit On
''' <summary>
''' The framework's numeric keypad (frmNumKey.ShowInput / My.Forms.frmNumKey.ShowInput).
''' </summary>
Public Class frmNumKey
    Inherits System.Windows.Forms.Form
    Friend WithEvents lblTitle As Label
    Friend WithEvents txtInput As TextBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Private mbOK As Boolean
    Private mbFresh As Boolean      'the first key replaces the starting value

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim lsKeys() As String = {"7", "8", "9", "4", "5", "6", "1", "2", "3", "0", ".", "←", "C", "-", "00"}
        Dim i As Integer
        Dim lB As Button
        lblTitle = New Label
        txtInput = New TextBox
        cmdOK = New Button
        cmdCancel = New Button
        Me.SuspendLayout()
        lblTitle.Location = New Point(10, 8)
        lblTitle.Size = New Size(300, 40)
        lblTitle.Font = New Font("Arial", 12)
        txtInput.Location = New Point(10, 52)
        txtInput.Size = New Size(300, 36)
        txtInput.Font = New Font("Arial", 18)
        txtInput.TextAlign = HorizontalAlignment.Right
        Me.Controls.Add(lblTitle)
        Me.Controls.Add(txtInput)
        For i = 0 To lsKeys.Length - 1
            lB = New Button
            lB.Text = lsKeys(i)
            lB.Font = New Font("Arial", 16)
            lB.Size = New Size(96, 56)
            lB.Location = New Point(10 + (i Mod 3) * 102, 96 + (i \ 3) * 62)
            AddHandler lB.Click, AddressOf cmdKey_Click
            Me.Controls.Add(lB)
        Next
        cmdOK.Text = "OK"
        cmdOK.Font = New Font("Arial", 16)
        cmdOK.Size = New Size(147, 56)
        cmdOK.Location = New Point(10, 96 + 5 * 62)
        cmdCancel.Text = "取消"
        cmdCancel.Font = New Font("Arial", 16)
        cmdCancel.Size = New Size(147, 56)
        cmdCancel.Location = New Point(163, 96 + 5 * 62)
        Me.Controls.Add(cmdOK)
        Me.Controls.Add(cmdCancel)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.ClientSize = New Size(320, 96 + 6 * 62)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' True on OK with the typed value in pvValue; False on cancel (pvValue unchanged). The box
    ''' starts with pvDefault, or else with the incoming pvValue. A numeric variable gets Val of
    ''' the text, a string variable the text itself.
    ''' </summary>
    Public Function ShowInput(ByRef pvValue As Object, Optional ByVal psTitle As String = "", Optional ByVal pvDefault As Object = "") As Boolean
        On Error GoTo L1
        ShowInput = False
        mbOK = False
        lblTitle.Text = psTitle & ""
        Me.Text = psTitle & ""
        ' A default that is not empty wins over pvValue: a default of 0 shows "0".
        If pvDefault & "" <> "" Then
            txtInput.Text = pvDefault & ""
        ElseIf pvValue Is Nothing OrElse IsDBNull(pvValue) Then
            txtInput.Text = ""
        ElseIf TypeOf pvValue Is String Then
            txtInput.Text = pvValue
        ElseIf Val(pvValue) <> 0 Then
            txtInput.Text = CStr(pvValue)
        Else
            txtInput.Text = ""
        End If
        ' Set before each showing so the first on-screen key clears the starting text.
        mbFresh = True
        txtInput.SelectAll()
        Me.ActiveControl = txtInput
        If Me.Visible Then Me.Hide()
        Me.ShowDialog()
        If mbOK Then
            ' The type of the incoming pvValue decides the result: Nothing, String or DBNull get
            ' the text; a number gets Val, so "12.5" gives 12.5 and "" gives 0.
            If pvValue Is Nothing OrElse TypeOf pvValue Is String OrElse IsDBNull(pvValue) Then
                pvValue = txtInput.Text
            Else
                pvValue = Val(txtInput.Text)
            End If
            ShowInput = True
        End If
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("frmNumKey.ShowInput") : Resume L0
    End Function

    Private Sub cmdKey_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim lsKey As String = CType(sender, Button).Text
        ' Runs on the first on-screen key after opening; that key clears the whole starting value
        ' before it is applied.
        If mbFresh Then
            txtInput.Text = ""
            mbFresh = False
        End If
        Select Case lsKey
            Case "C"
                txtInput.Text = ""
            Case "←"
                ' The back key drops the last character whatever the caret position.
                If txtInput.Text <> "" Then txtInput.Text = Microsoft.VisualBasic.Left(txtInput.Text, Len(txtInput.Text) - 1)
            Case Else
                ' Keys are always appended at the end, not at the caret; "00" adds two zeros.
                txtInput.Text = txtInput.Text & lsKey
        End Select
        ' Keeps the caret at the end, where the next key goes.
        txtInput.SelectionStart = Len(txtInput.Text)
    End Sub

    ''' <summary>
    ''' Typing on the keyboard turns the flag off, so later on-screen keys append to what was typed.
    ''' </summary>
    Private Sub txtInput_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtInput.KeyPress
        mbFresh = False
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
