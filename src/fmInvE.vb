Option Explicit On
Imports System.Text.RegularExpressions
''' <summary>
''' E-invoice data of the current checkout: carrier type and code, donation (love) code and a set
''' invoice amount. The callers read and clear the public fields directly; the values stay on the
''' default instance until a caller clears them.
''' </summary>
Public Class fmInvE
    Inherits System.Windows.Forms.Form

    ''' <summary>"0" mobile barcode, "1" citizen certificate, "2" member carrier, "" none.</summary>
    Public mvCarrierType As String = ""
    ''' <summary>
    ''' The callers read these three text boxes directly. Only cmdOK_Click rewrites txtCarrierCode,
    ''' and it does so only when every check passes.
    ''' </summary>
    Public WithEvents txtCarrierCode As TextBox
    Public WithEvents txtLoveCode As TextBox
    Public WithEvents txtInvAmt As TextBox
    Friend WithEvents optType0 As RadioButton
    Friend WithEvents optType1 As RadioButton
    Friend WithEvents optType2 As RadioButton
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdClear As Button
    Friend WithEvents cmdExit As Button
    ''' <summary>
    ''' Set to True only by cmdOK_Click after all checks pass. ShowForm returns this value.
    ''' </summary>
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim liY As Integer = 12
        txtCarrierCode = New TextBox : txtLoveCode = New TextBox : txtInvAmt = New TextBox
        optType0 = New RadioButton : optType1 = New RadioButton : optType2 = New RadioButton
        cmdOK = New Button : cmdClear = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 14)
        optType0.Text = "手機條碼" : optType0.SetBounds(130, liY, 120, 30) : optType0.Checked = True
        optType1.Text = "自然人憑證" : optType1.SetBounds(250, liY, 130, 30)
        optType2.Text = "會員載具" : optType2.SetBounds(380, liY, 120, 30)
        AddLabel("載具類別", 12, liY)
        liY += 45 : AddLabel("載具號碼", 12, liY) : txtCarrierCode.SetBounds(130, liY, 300, 30)
        liY += 45 : AddLabel("捐贈碼", 12, liY) : txtLoveCode.SetBounds(130, liY, 150, 30)
        liY += 45 : AddLabel("發票金額", 12, liY) : txtInvAmt.SetBounds(130, liY, 150, 30)
        liY += 55
        cmdOK.Text = "確認" : cmdOK.SetBounds(130, liY, 100, 40)
        cmdClear.Text = "清除" : cmdClear.SetBounds(240, liY, 100, 40)
        cmdExit.Text = "離開" : cmdExit.SetBounds(350, liY, 100, 40)
        Me.Controls.AddRange(New Control() {optType0, optType1, optType2, txtCarrierCode, txtLoveCode, txtInvAmt, cmdOK, cmdClear, cmdExit})
        Me.ClientSize = New Size(510, liY + 55)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "電子發票"
    End Sub

    ''' <summary>
    ''' The label sits 3 pixels below the given Y, so it lines up with the control placed at the
    ''' same Y. Its width of 115 keeps it clear of the input column at x = 130.
    ''' </summary>
    Private Sub AddLabel(ByVal psText As String, ByVal piX As Integer, ByVal piY As Integer)
        Dim loLbl As New Label
        loLbl.Text = psText : loLbl.SetBounds(piX, piY + 3, 115, 28)
        Me.Controls.Add(loLbl)
    End Sub

    ''' <summary>
    ''' Shows the current values for editing. True when confirmed; the fields then hold the
    ''' checked values (mvCarrierType is "" when there is no carrier code). False on exit, with the
    ''' fields as they were typed (the callers clear them).
    ''' </summary>
    Public Function ShowForm() As Boolean
        On Error GoTo L1
        ShowForm = False
        mbOK = False
        ' The option is chosen from the stored type. "0", "" and any other value select the mobile
        ' barcode option.
        Select Case mvCarrierType
            Case "1" : optType1.Checked = True
            Case "2" : optType2.Checked = True
            Case Else : optType0.Checked = True
        End Select
        ' ShowDialog returns once cmdOK or cmdExit hides the form. mbOK was reset above, so every
        ' path except a confirmed OK returns False.
        Me.ShowDialog()
        ShowForm = mbOK
L0:
        Exit Function
L1:     ErrorProc("fmInvE_ShowForm")
        Resume L0
    End Function

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        On Error GoTo L1
        Dim lsCode As String, lsType As String, lsMsg As String = ""

        ' The code is trimmed and uppercased before it is checked. It is written back to the text
        ' box only on success.
        lsCode = UCase(Trim(txtCarrierCode.Text))
        txtLoveCode.Text = Trim(txtLoveCode.Text)
        txtInvAmt.Text = Trim(txtInvAmt.Text)
        lsType = ""
        If lsCode <> "" Then
            ' A leading "/" always selects the mobile barcode type, whatever option was checked.
            ' For example, "/ab12345" becomes "/AB12345" with type "0".
            If Strings.Left(lsCode, 1) = "/" Then optType0.Checked = True
            If optType0.Checked Then lsType = "0" Else If optType1.Checked Then lsType = "1" Else lsType = "2"
            ' Type "2" has no format check. An empty code leaves lsType as "", so mvCarrierType
            ' becomes "" whichever option is checked.
            Select Case lsType
                Case "0"
                    ' The code must be "/" followed by exactly 7 characters from digits, uppercase
                    ' letters, ".", "+" and "-". For example, "/AB.1+23" passes.
                    If Not Regex.IsMatch(lsCode, "^/[0-9A-Z.+\-]{7}$") Then lsMsg = "手機條碼格式錯誤 (/ + 7碼)"
                Case "1"
                    ' The code must be two letters and then 14 digits, as in "AB12345678901234".
                    If Not Regex.IsMatch(lsCode, "^[A-Z]{2}[0-9]{14}$") Then lsMsg = "自然人憑證格式錯誤 (2碼英文 + 14碼數字)"
            End Select
        End If
        ' Each later check runs only while lsMsg is still empty, so the user sees only the first
        ' failure.
        If lsMsg = "" And txtLoveCode.Text <> "" Then
            If Not Regex.IsMatch(txtLoveCode.Text, "^[0-9]{3,7}$") Then lsMsg = "捐贈碼為3到7碼數字"
        End If
        If lsMsg = "" And txtInvAmt.Text <> "" Then
            ' Any non-negative number passes, including 0.
            If Not IsNumeric(txtInvAmt.Text) OrElse Val(txtInvAmt.Text) < 0 Then lsMsg = "發票金額錯誤"
        End If
        ' On failure the form stays open. The love code and amount stay trimmed, but the carrier
        ' code text is left as typed.
        If lsMsg <> "" Then
            frmMsg.ShowMsg(_T(lsMsg), "", False)
            GoTo L0
        End If
        txtCarrierCode.Text = lsCode
        mvCarrierType = lsType
        mbOK = True
        Me.Hide()
L0:
        Exit Sub
L1:     ErrorProc("fmInvE_cmdOK_Click")
        Resume L0
    End Sub

    ''' <summary>
    ''' Clear neither closes the form nor sets mbOK. Confirming afterwards returns True with all
    ''' fields empty.
    ''' </summary>
    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click
        txtCarrierCode.Text = ""
        txtLoveCode.Text = ""
        txtInvAmt.Text = ""
        mvCarrierType = ""
        optType0.Checked = True
    End Sub

    ''' <summary>
    ''' Exit keeps the fields as typed and keeps mvCarrierType as it was before the dialog opened.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub

End Class
