Option Explicit On
Imports System.Text.RegularExpressions
''' <summary>
''' Paper-invoice checkpoint: the cashier compares the next invoice number the program will use
''' (registry BK3\IP\NextInvNo) with the form in the printer, and corrects it when they differ.
''' </summary>
Public Class fmInvCheck
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lets the cashier confirm or correct the next paper invoice number. SetNextInvNo fills the
    ''' label and the box and shows the form modally. cmdOK_Click checks the typed number against
    ''' MaxInvNo, asks once more when it differs from the stored one, writes it and hides.
    ''' </summary>
    Friend WithEvents txtNextInvNo As TextBox
    Friend WithEvents lblMsg As Label
    Friend WithEvents cmdOK As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        txtNextInvNo = New TextBox : lblMsg = New Label : cmdOK = New Button
        Me.Font = New Font("新細明體", 14)
        lblMsg.SetBounds(12, 12, 380, 60)
        txtNextInvNo.SetBounds(12, 80, 200, 30) : txtNextInvNo.MaxLength = 10
        cmdOK.Text = "確認" : cmdOK.SetBounds(230, 76, 100, 40)
        Me.Controls.AddRange(New Control() {lblMsg, txtNextInvNo, cmdOK})
        Me.ClientSize = New Size(400, 130)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "發票號碼檢查"
    End Sub

    ''' <summary>
    ''' Shows psNextInvNo; the confirmed number (2 letters + 8 digits, same track as MaxInvNo and
    ''' not past it) is saved as the next invoice number.
    ''' </summary>
    Public Sub SetNextInvNo(ByVal psNextInvNo As String)
        On Error GoTo L1
        lblMsg.Text = _T("請核對印表機內下一張發票號碼") & vbCrLf & _T("系統下一張發票號碼") & ": " & psNextInvNo
        txtNextInvNo.Text = psNextInvNo
        Me.ShowDialog()
L0:
        Exit Sub
L1:     ErrorProc("fmInvCheck_SetNextInvNo")
        Resume L0
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        On Error GoTo L1
        Dim lsNo As String, lsMax As String, lsOld As String, lsMsg As String = ""

        ' Upper-casing lets a lower-case track such as "ab12345678" pass the pattern.
        lsNo = UCase(Trim(txtNextInvNo.Text))
        lsOld = GetSetting("BK3", "IP", "NextInvNo", "")
        lsMax = GetSetting("BK3", "IP", "MaxInvNo", "")
        If Not Regex.IsMatch(lsNo, "^[A-Z]{2}[0-9]{8}$") Then
            lsMsg = "發票號碼格式錯誤 (2碼字軌 + 8碼數字)"
        ElseIf Len(lsMax) = 10 Then
            If Strings.Left(lsNo, 2) <> Strings.Left(lsMax, 2) Then
                lsMsg = "發票字軌不合:" & Strings.Left(lsMax, 2)
            ElseIf Val(Mid(lsNo, 3)) > Val(Mid(lsMax, 3)) Then
                lsMsg = "超出取號最大號:" & lsMax
            End If
        End If
        If lsMsg <> "" Then
            frmMsg.ShowMsg(_T(lsMsg), "", False)
            GoTo L0
        End If
        ' An unchanged number hides without asking or writing. Declining the question keeps the
        ' dialog open.
        If lsNo <> lsOld Then
            If Not frmSure.ShowMsg(_T("確定將下一張發票號碼設定為:") & lsNo, "", True) Then GoTo L0
            SaveSetting("BK3", "IP", "NextInvNo", lsNo)
            bmBase.WriteLog("fmInvCheck NextInvNo:" & lsOld & "->" & lsNo)
        End If
        Me.Hide()
L0:
        Exit Sub
L1:     ErrorProc("fmInvCheck_cmdOK_Click")
        Resume L0
    End Sub

End Class
