Option Explicit On
''' <summary>
''' Customer order / pre-order entry: the customer, shipping and deposit data of a new PO_H order.
''' The callers read the public text boxes after a True result and write PO_H themselves.
''' </summary>
Public Class fmToPO
    Inherits System.Windows.Forms.Form

    Public WithEvents txtVIPNo As TextBox
    Public WithEvents txtCustName As TextBox
    Public WithEvents txtTEL1 As TextBox
    Public WithEvents txtTEL2 As TextBox
    Public WithEvents txtShipDate As TextBox
    Public WithEvents txtShipTime As TextBox
    Public WithEvents txtShipTerm As TextBox
    Public WithEvents txtShipAddr As TextBox
    Public WithEvents txtPayedAmt As TextBox
    Public WithEvents txtRemark As TextBox
    Friend WithEvents lblTitle As Label
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    ''' <summary>
    ''' Reset to False by ClearFields before each showing and set True only by cmdOK_Click after
    ''' every check passes, so it tells the Show functions whether the dialog was confirmed.
    ''' </summary>
    Private mbOK As Boolean
    ''' <summary>
    ''' Set by ShowSave or ShowPrePaySave before the dialog opens and read only by the validation in
    ''' cmdOK_Click.
    ''' </summary>
    Private mbNeedTel As Boolean
    Private mbPrePay As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim liY As Integer
        txtVIPNo = New TextBox : txtCustName = New TextBox : txtTEL1 = New TextBox : txtTEL2 = New TextBox
        txtShipDate = New TextBox : txtShipTime = New TextBox : txtShipTerm = New TextBox
        txtShipAddr = New TextBox : txtPayedAmt = New TextBox : txtRemark = New TextBox
        lblTitle = New Label : cmdOK = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 14)
        lblTitle.SetBounds(12, 8, 560, 30)
        Me.Controls.Add(lblTitle)
        liY = 45
        AddField("會員編號", txtVIPNo, liY, 200) : liY += 40
        AddField("客戶名稱", txtCustName, liY, 300) : liY += 40
        AddField("電話1", txtTEL1, liY, 200) : liY += 40
        AddField("電話2", txtTEL2, liY, 200) : liY += 40
        AddField("取貨日期", txtShipDate, liY, 150) : liY += 40
        AddField("取貨時間", txtShipTime, liY, 100) : liY += 40
        AddField("送貨方式", txtShipTerm, liY, 200) : liY += 40
        AddField("送貨地址", txtShipAddr, liY, 420) : liY += 40
        AddField("訂金", txtPayedAmt, liY, 150) : liY += 40
        AddField("備註", txtRemark, liY, 420) : liY += 50
        cmdOK.Text = "確認" : cmdOK.SetBounds(340, liY, 110, 42)
        cmdExit.Text = "離開" : cmdExit.SetBounds(460, liY, 110, 42)
        Me.Controls.AddRange(New Control() {cmdOK, cmdExit})
        Me.ClientSize = New Size(585, liY + 55)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "訂單"
    End Sub

    ''' <summary>
    ''' Puts the caption at x 12, 3 pixels below the box's top, and the box at x 145, so every row
    ''' lines up at the y the caller passes.
    ''' </summary>
    Private Sub AddField(ByVal psCaption As String, ByVal poText As TextBox, ByVal piY As Integer, ByVal piWidth As Integer)
        Dim loLbl As New Label
        loLbl.Text = psCaption : loLbl.SetBounds(12, piY + 3, 130, 28)
        poText.SetBounds(145, piY, piWidth, 30)
        Me.Controls.Add(loLbl)
        Me.Controls.Add(poText)
    End Sub

    ''' <summary>
    ''' New customer order. psShipDate: the proposed ship date (empty = operating date); on True it
    ''' is set to the entered date (yyyy/MM/dd). psTblName: the table the order is taken from (a
    ''' phone order; then a phone number is required). pbShip: shows the delivery fields.
    ''' </summary>
    Public Function ShowSave(ByRef psShipDate As String, ByVal psTblName As String, ByVal psVIPNo As String, ByVal pbShip As Boolean) As Boolean
        On Error GoTo L1
        ShowSave = False
        ClearFields(psVIPNo)
        If psShipDate <> "" Then txtShipDate.Text = FormatFS(psShipDate, "yyyy/MM/dd")
        txtShipTerm.Enabled = pbShip
        txtShipAddr.Enabled = pbShip
        ' A phone number is required only when a table name is passed.
        mbNeedTel = (psTblName <> "")
        mbPrePay = False
        lblTitle.Text = _T("新增訂單") & IIf(psTblName <> "", "  " & _T("桌號") & ":" & psTblName, "")
        ' Blocks until cmdOK or cmdExit hides the form. With ControlBox off, those two buttons are
        ' the only way out.
        Me.ShowDialog()
        ' The caller's date is changed only on confirmation. After cancel or an error, it keeps
        ' the value it came in with.
        If mbOK Then psShipDate = txtShipDate.Text
        ShowSave = mbOK
L0:
        Exit Function
L1:     ErrorProc("fmToPO_ShowSave")
        Resume L0
    End Function

    ''' <summary>Deposit (prepayment) order: a paid amount above 0 is required.</summary>
    Public Function ShowPrePaySave(ByVal psVIPNo As String) As Boolean
        On Error GoTo L1
        ShowPrePaySave = False
        ClearFields(psVIPNo)
        txtShipTerm.Enabled = False
        txtShipAddr.Enabled = False
        mbNeedTel = False
        ' Deposit orders disable delivery, skip the phone requirement, and still validate the ship
        ' date.
        mbPrePay = True
        lblTitle.Text = _T("預收訂金")
        Me.ShowDialog()
        ShowPrePaySave = mbOK
L0:
        Exit Function
L1:     ErrorProc("fmToPO_ShowPrePaySave")
        Resume L0
    End Function

    ''' <summary>Empties the fields; a member number fills name, phones and address from CUST.</summary>
    Private Sub ClearFields(ByVal psVIPNo As String)
        Dim loRd As FitsRS
        mbOK = False
        txtVIPNo.Text = psVIPNo
        txtCustName.Text = "" : txtTEL1.Text = "" : txtTEL2.Text = ""
        ' The default ship date is the operating date. ShowSave then overrides it when it is given
        ' a date.
        txtShipDate.Text = FormatFS(bmBK3.gOPDate, "yyyy/MM/dd")
        txtShipTime.Text = "" : txtShipTerm.Text = "" : txtShipAddr.Text = ""
        txtPayedAmt.Text = "0" : txtRemark.Text = ""
        ' With no member number, every field except the default date and the 0 deposit stays
        ' empty.
        If Trim(psVIPNo) = "" Then Exit Sub

        ' Trimmed member number as the query parameter. If no CUST row is found, the fields stay
        ' as cleared above.
        loRd = bmADODB.ParamQuery(Nothing, "Select CustName, Tel1, Tel2, Mobile, BillAddr2 From CUST Where CustNo = ?", Trim(psVIPNo))
        If Not loRd.EOF Then
            txtCustName.Text = loRd("CustName") & ""
            txtTEL1.Text = loRd("Tel1") & ""
            txtTEL2.Text = loRd("Mobile") & ""
            ' The mobile number is preferred for the second phone, and Tel2 is used only when the
            ' mobile is empty.
            If txtTEL2.Text = "" Then txtTEL2.Text = loRd("Tel2") & ""
            txtShipAddr.Text = loRd("BillAddr2") & ""
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        On Error GoTo L1
        Dim lsMsg As String = ""

        txtShipTime.Text = Trim(txtShipTime.Text)
        txtPayedAmt.Text = Trim(txtPayedAmt.Text)
        ' A blank deposit counts as 0. That passes a normal order but fails the deposit-order
        ' check below.
        If txtPayedAmt.Text = "" Then txtPayedAmt.Text = "0"
        If Not IsDate(txtShipDate.Text) Then
            lsMsg = "取貨日期錯誤"
        ElseIf txtShipTime.Text <> "" And Not IsDate("2000/01/01 " & txtShipTime.Text) Then
            lsMsg = "取貨時間錯誤 (HH:mm)"
        ElseIf Not IsNumeric(txtPayedAmt.Text) OrElse Val(txtPayedAmt.Text) < 0 Then
            lsMsg = "訂金金額錯誤"
        ElseIf mbPrePay And Val(txtPayedAmt.Text) <= 0 Then
            lsMsg = "請輸入訂金金額"
        ElseIf mbNeedTel And Trim(txtTEL1.Text) = "" Then
            lsMsg = "請輸入電話"
        End If
        If lsMsg <> "" Then
            frmMsg.ShowMsg(_T(lsMsg), "", False)
            GoTo L0
        End If
        ' The validated text is rewritten in a fixed format, so callers always receive yyyy/MM/dd
        ' whatever form was typed.
        txtShipDate.Text = Format(CDate(txtShipDate.Text), "yyyy/MM/dd")
        If txtShipTime.Text <> "" Then txtShipTime.Text = Format(CDate("2000/01/01 " & txtShipTime.Text), "HH:mm")
        mbOK = True
        ' The form is hidden, not closed, so callers can still read the text boxes. This also lets
        ' the same instance be shown again, which is why ClearFields resets every field.
        Me.Hide()
L0:
        Exit Sub
L1:     ErrorProc("fmToPO_cmdOK_Click")
        Resume L0
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub

End Class
