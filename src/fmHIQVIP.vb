Option Explicit On
''' <summary>
''' Asks for the member's number for the HIQ (DRADAVEX) member query: a mobile phone number
''' (NumberType "O") or a member card number (NumberType "C"). Opened with New + ShowDialog; the
''' caller reads DialogResult, NumberType and VIPNo.
''' </summary>
Public Class fmHIQVIP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes a member number in a modal dialog. The caller may preset NumberType and VIPNo; the
    ''' Shown handler puts them onto the radio buttons and the text box. cmdOK_Click writes the
    ''' chosen type and the trimmed number back only after they pass its checks.
    ''' </summary>
    Public NumberType As String = "O"
    Public VIPNo As String = ""
    Friend WithEvents optMobile As RadioButton
    Friend WithEvents optCard As RadioButton
    Friend WithEvents txtVIPNo As TextBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        optMobile = New RadioButton : optCard = New RadioButton : txtVIPNo = New TextBox
        cmdOK = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 14)
        optMobile.Text = "手機號碼" : optMobile.SetBounds(12, 12, 130, 30) : optMobile.Checked = True
        optCard.Text = "會員卡號" : optCard.SetBounds(150, 12, 130, 30)
        txtVIPNo.SetBounds(12, 52, 300, 30)
        cmdOK.Text = "確認" : cmdOK.SetBounds(100, 96, 100, 40)
        cmdExit.Text = "離開" : cmdExit.SetBounds(210, 96, 100, 40)
        Me.Controls.AddRange(New Control() {optMobile, optCard, txtVIPNo, cmdOK, cmdExit})
        Me.AcceptButton = cmdOK
        Me.ClientSize = New Size(325, 148)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "會員查詢"
    End Sub

    Private Sub fmHIQVIP_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' This runs on Shown, so values set after New but before ShowDialog still appear. Any
        ' NumberType other than "C" selects mobile.
        If NumberType = "C" Then optCard.Checked = True Else optMobile.Checked = True
        txtVIPNo.Text = VIPNo
        txtVIPNo.Focus()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim lsNo As String = Trim(txtVIPNo.Text)
        If lsNo = "" Then
            frmMsg.ShowMsg(_T("請輸入手機號碼或會員卡號"), "", False)
            Exit Sub
        End If
        If optMobile.Checked Then
            ' A mobile number is 10 digits starting 09.
            If Not System.Text.RegularExpressions.Regex.IsMatch(lsNo, "^09[0-9]{8}$") Then
                frmMsg.ShowMsg(_T("手機號碼格式錯誤"), "", False)
                Exit Sub
            End If
            NumberType = "O"
        Else
            NumberType = "C"
        End If
        VIPNo = lsNo
        ' Setting DialogResult closes the modal form. Each failed check above exits first, so the
        ' dialog stays open and VIPNo is unchanged.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
