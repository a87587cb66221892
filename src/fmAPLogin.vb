Option Explicit On
''' <summary>
''' Log-in dialog: user ID and password, checked against the user table XXUSER (UserID, UserName,
''' Pwd, GrpID). Pwd holds IDCryptB(password). A good log-in fills gUserID, gGrpID and gUserPwd.
''' </summary>
Public Class fmAPLogin
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtUserID As TextBox
    Friend WithEvents txtPwd As TextBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Private lblUserID As Label
    Private lblPwd As Label
    Private lblMsg As Label
    Private moCn As FitsConnection
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        txtUserID = New TextBox : txtPwd = New TextBox : cmdOK = New Button : cmdCancel = New Button
        lblUserID = New Label : lblPwd = New Label : lblMsg = New Label
        Me.Font = New Font("新細明體", 14)
        lblUserID.Text = "使用者" : lblUserID.SetBounds(20, 24, 90, 28)
        txtUserID.SetBounds(115, 20, 200, 30)
        lblPwd.Text = "密碼" : lblPwd.SetBounds(20, 69, 90, 28)
        txtPwd.SetBounds(115, 65, 200, 30) : txtPwd.PasswordChar = "*"c
        lblMsg.SetBounds(20, 108, 300, 28) : lblMsg.ForeColor = Color.Red
        cmdOK.Text = "確定" : cmdOK.SetBounds(115, 140, 95, 40)
        cmdCancel.Text = "取消" : cmdCancel.SetBounds(220, 140, 95, 40)
        Me.Controls.AddRange(New Control() {lblUserID, txtUserID, lblPwd, txtPwd, lblMsg, cmdOK, cmdCancel})
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.ClientSize = New Size(340, 195)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "登入"
    End Sub

    ''' <summary>
    ''' Arg 1: the connection that holds XXUSER (a FitsConnection, or an ODBC connection string;
    ''' Nothing/empty = goFC_IDMENU, else goFC). Arg 2: user ID put in the box beforehand. True after
    ''' a good log-in; False on Cancel.
    ''' </summary>
    Public Function ShowLogin(ByVal pvConn As Object, Optional ByVal psUserID As String = "") As Boolean
        On Error GoTo L1
        ShowLogin = False
        mbOK = False
        moCn = Nothing
        If TypeOf pvConn Is FitsConnection Then
            moCn = pvConn
        ElseIf TypeOf pvConn Is String AndAlso CStr(pvConn) <> "" Then
            moCn = New FitsConnection(CStr(pvConn))
            If Not moCn.IsOpen Then moCn = Nothing
        End If
        If moCn Is Nothing Then moCn = FitsDB.goFC_IDMENU
        If moCn Is Nothing Then moCn = FitsDB.goFC

        txtUserID.Text = psUserID & ""
        txtPwd.Text = ""
        lblMsg.Text = ""
        Me.ActiveControl = IIf(txtUserID.Text = "", txtUserID, txtPwd)
        Me.ShowDialog()
        ShowLogin = mbOK
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("fmAPLogin.ShowLogin") : Resume L0
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        On Error GoTo L1
        Dim loRS As FitsRS
        Dim lsUserID As String = Trim(txtUserID.Text)

        If lsUserID = "" Then
            lblMsg.Text = bmBase._T("請輸入使用者", "")
            txtUserID.Focus()
            Exit Sub
        End If
        loRS = bmADODB.ParamQuery(moCn, "SELECT UserID, GrpID, Pwd FROM XXUSER WHERE UserID = ?", lsUserID)
        If loRS.EOF OrElse (loRS("Pwd") & "") <> IDCryptB(txtPwd.Text) Then
            ' Wrong user or password: the dialog stays open for another try.
            frmMsg.ShowMsg(bmBase._T("使用者或密碼錯誤", ""), "", False)
            bmBase.WriteLog("fmAPLogin: " & lsUserID & " login failed")
            txtPwd.Text = ""
            txtPwd.Focus()
            Exit Sub
        End If
        bmBase.gUserID = loRS("UserID") & ""
        bmBase.gGrpID = loRS("GrpID") & ""
        gUserPwd = loRS("Pwd") & ""
        ' The outside programs (BKPunch, BKICCard ...) read the group and user from these settings.
        SaveSetting("SYS", "ID", "GrpID", bmBase.gGrpID)
        SaveSetting("SYS", "ID", "UserID", bmBase.gUserID)
        bmBase.WriteLog("fmAPLogin: " & bmBase.gUserID & " logged in")
        mbOK = True
        Me.DialogResult = DialogResult.OK
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("fmAPLogin.cmdOK_Click") : Resume L0
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        mbOK = False
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
