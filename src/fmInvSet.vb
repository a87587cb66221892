Option Explicit On
''' <summary>
''' Sets the amount of the paper invoice of the current checkout (when it differs from the check
''' amount). The callers read and clear txtInvAmt directly.
''' </summary>
Public Class fmInvSet
    Inherits System.Windows.Forms.Form

    Public WithEvents txtInvAmt As TextBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim loLbl As New Label
        txtInvAmt = New TextBox : cmdOK = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 14)
        loLbl.Text = "發票金額" : loLbl.SetBounds(12, 15, 110, 28)
        txtInvAmt.SetBounds(125, 12, 160, 30)
        cmdOK.Text = "確認" : cmdOK.SetBounds(70, 60, 100, 40)
        cmdExit.Text = "離開" : cmdExit.SetBounds(180, 60, 100, 40)
        Me.Controls.AddRange(New Control() {loLbl, txtInvAmt, cmdOK, cmdExit})
        Me.ClientSize = New Size(300, 112)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "發票設定"
    End Sub

    ''' <summary>True when an amount (or an empty field, meaning no set amount) was confirmed.</summary>
    Public Function ShowForm() As Boolean
        On Error GoTo L1
        ShowForm = False
        mbOK = False
        Me.ShowDialog()
        ShowForm = mbOK
L0:
        Exit Function
L1:     ErrorProc("fmInvSet_ShowForm")
        Resume L0
    End Function

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        txtInvAmt.Text = Trim(txtInvAmt.Text)
        If txtInvAmt.Text <> "" Then
            If Not IsNumeric(txtInvAmt.Text) OrElse Val(txtInvAmt.Text) < 0 Then
                frmMsg.ShowMsg(_T("發票金額錯誤"), "", False)
                Exit Sub
            End If
        End If
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub

End Class
