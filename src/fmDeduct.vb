Option Explicit On
''' <summary>
''' Electronic stored-value card (ESV) kept in the POS's own card log (batch key "XX", no outside
''' IC-card program). A card exists once issued ("ESV開卡" row in VCARDLOG); its balance is the sum
''' of TxnAmt and its points the sum of TxnPoint over its VCARDLOG rows whose TxnType starts "ESV".
''' Every posting is one VCARDLOG row (RefCheckNo = gPOSID until the checkout writes the check
''' number; Remark = the order/table the caller passes).
''' </summary>
Public Class fmDeduct
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs one stored-value card action in a modal dialog. DoESVCard copies the requested action,
    ''' amount and points into the form's fields, clears the result fields and shows the form; the
    ''' cashier enters a card number and may query it first. cmdOK_Click reads the card's totals
    ''' through ReadCard, checks the action against them, writes at most one VCARDLOG row, keeps its
    ''' RNo and the deducted amount in fields, and hides. DoESVCard then copies those fields to the
    ''' caller only when mbOK was set. Leaving or failing a check leaves mbOK False.
    ''' </summary>
    Friend WithEvents lblTitle As Label
    Friend WithEvents txtCardNo As TextBox
    Friend WithEvents lblBalance As Label
    Friend WithEvents cmdQuery As Button
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    Private mbOK As Boolean
    Private msTxnType As String
    Private msOrderPID As String
    Private mdTxnAmt As Decimal
    Private miTxnPoint As Integer
    Private mdDeductAmt As Decimal
    Private miLogRNo As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim loLbl As New Label
        lblTitle = New Label : txtCardNo = New TextBox : lblBalance = New Label
        cmdQuery = New Button : cmdOK = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 14)
        lblTitle.SetBounds(12, 8, 460, 56)
        loLbl.Text = "卡號" : loLbl.SetBounds(12, 73, 70, 28)
        txtCardNo.SetBounds(85, 70, 250, 30)
        cmdQuery.Text = "查詢" : cmdQuery.SetBounds(345, 66, 100, 40)
        lblBalance.SetBounds(12, 115, 460, 56)
        cmdOK.Text = "確認" : cmdOK.SetBounds(240, 180, 110, 42)
        cmdExit.Text = "離開" : cmdExit.SetBounds(360, 180, 110, 42)
        Me.Controls.AddRange(New Control() {lblTitle, loLbl, txtCardNo, cmdQuery, lblBalance, cmdOK, cmdExit})
        Me.AcceptButton = cmdQuery
        Me.ClientSize = New Size(485, 235)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "儲值卡"
    End Sub

    ''' <summary>
    ''' psTxnType: "" or "Query" (read the card), "IsuCard" (issue), "DAmt" (deduct up to
    ''' piTxnAmt), "AddAmt" (top up piTxnAmt), "AddPoint" / "DPoint" (add / take piTxnPoint points).
    ''' On True psCardNo is the card; for postings piLogRNo is the VCARDLOG row and for DAmt
    ''' pdDeductAmt is the amount really deducted (at most the balance).
    ''' </summary>
    Public Function DoESVCard(ByVal psTxnType As String, ByVal psOrderPID As String, ByVal piTxnAmt As Decimal, ByVal piTxnPoint As Integer, ByRef psCardNo As String, ByRef piLogRNo As Integer, Optional ByRef pdDeductAmt As Decimal = 0) As Boolean
        On Error GoTo L1
        Dim lsTitle As String

        DoESVCard = False
        mbOK = False
        msTxnType = psTxnType
        msOrderPID = psOrderPID
        mdTxnAmt = piTxnAmt
        miTxnPoint = piTxnPoint
        ' These are cleared on every call because the form keeps its fields between showings. A
        ' query or a refused posting leaves miLogRNo at 0.
        mdDeductAmt = 0
        miLogRNo = 0
        Select Case psTxnType
            Case "IsuCard" : lsTitle = _T("儲值卡開卡")
            Case "DAmt" : lsTitle = _T("儲值卡抵扣") & ": " & Format(piTxnAmt, "#,##0")
            Case "AddAmt" : lsTitle = _T("儲值卡加值") & ": " & Format(piTxnAmt, "#,##0")
            Case "AddPoint" : lsTitle = _T("儲值卡加點") & ": " & piTxnPoint
            Case "DPoint" : lsTitle = _T("儲值卡扣點") & ": " & piTxnPoint
            Case Else : lsTitle = _T("儲值卡查詢")
        End Select
        lblTitle.Text = lsTitle & vbCrLf & _T("請刷卡或輸入卡號")
        txtCardNo.Text = ""
        lblBalance.Text = ""
        Me.ShowDialog()
        If mbOK Then
            psCardNo = Trim(txtCardNo.Text)
            ' Only a written row sets miLogRNo, so after a plain query piLogRNo keeps the value
            ' the caller passed.
            If miLogRNo > 0 Then piLogRNo = miLogRNo
            If psTxnType = "DAmt" Then pdDeductAmt = mdDeductAmt
            DoESVCard = True
        End If
L0:
        Exit Function
L1:     ErrorProc("fmDeduct_DoESVCard")
        Resume L0
    End Function

    ''' <summary>Reads the card: False when it was never issued. Balance and points come back.</summary>
    Private Function ReadCard(ByVal psCardNo As String, ByRef pdBalance As Decimal, ByRef piPoint As Integer) As Boolean
        ' The query returns a single aggregate row: column 1 is the amount sum and column 2 the
        ' point sum, each 0 when the card has no rows. Column 3 counts issue rows. The Like 'ESV%'
        ' filter keeps rows of other types, such as the ones fmEDC writes, out of the balance.
        Dim loRd As FitsRS = bmADODB.ParamQuery(Nothing, "Select Count(*), Coalesce(Sum(TxnAmt), 0), Coalesce(Sum(TxnPoint), 0), Sum(Case When TxnType = 'ESV開卡' Then 1 Else 0 End) From VCARDLOG Where CardNo = ? And TxnType Like 'ESV%'", psCardNo)
        ' A card exists once it has at least one issue row; the balance and points are returned
        ' either way.
        ReadCard = bmBase.ValFS(loRd(3) & "") > 0
        pdBalance = bmBase.ValFS(loRd(1) & "")
        piPoint = bmBase.ValFS(loRd(2) & "")
    End Function

    Private Sub cmdQuery_Click(sender As Object, e As EventArgs) Handles cmdQuery.Click
        On Error GoTo L1
        Dim ldBal As Decimal, liPoint As Integer
        If Trim(txtCardNo.Text) = "" Then GoTo L0
        If ReadCard(Trim(txtCardNo.Text), ldBal, liPoint) Then
            lblBalance.Text = _T("餘額") & ": " & Format(ldBal, "#,##0") & "   " & _T("點數") & ": " & liPoint
        Else
            lblBalance.Text = _T("本卡尚未開卡")
        End If
L0:
        Exit Sub
L1:     ErrorProc("fmDeduct_cmdQuery_Click")
        Resume L0
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        On Error GoTo L1
        Dim lsCardNo As String, ldBal As Decimal, liPoint As Integer, lbExist As Boolean
        Dim lsLogType As String = "", ldAmt As Decimal = 0, liPt As Integer = 0, lsMsg As String = ""
        Dim loLog As VCardLog

        lsCardNo = Trim(txtCardNo.Text)
        If lsCardNo = "" Then GoTo L0
        lbExist = ReadCard(lsCardNo, ldBal, liPoint)
        Select Case msTxnType
            Case "IsuCard"
                ' An issue row carries amount 0 and points 0, so issuing does not change the
                ' balance.
                If lbExist Then lsMsg = "本卡已開卡" Else lsLogType = "ESV開卡"
            Case "DAmt"
                If Not lbExist Then
                    lsMsg = "本卡尚未開卡"
                ElseIf ldBal <= 0 Then
                    lsMsg = "餘額不足"
                Else
                    ' The deduction is capped at the balance and stored as a negative amount. With
                    ' a balance of 300 and a request of 500, -300 is posted; with a balance of
                    ' 800, -500 is posted.
                    ldAmt = -IIf(ldBal < mdTxnAmt, ldBal, mdTxnAmt)
                    lsLogType = "ESV抵扣"
                End If
            Case "AddAmt"
                If Not lbExist Then lsMsg = "本卡尚未開卡" Else ldAmt = mdTxnAmt : lsLogType = "ESV加值"
            Case "AddPoint"
                If Not lbExist Then lsMsg = "本卡尚未開卡" Else liPt = miTxnPoint : lsLogType = "ESV加點"
            Case "DPoint"
                If Not lbExist Then
                    lsMsg = "本卡尚未開卡"
                ElseIf liPoint < miTxnPoint Then
                    lsMsg = "點數不足"
                Else
                    liPt = -miTxnPoint : lsLogType = "ESV扣點"
                End If
            ' A query posts nothing; OK only needs the card to exist.
            Case Else
                If Not lbExist Then lsMsg = "本卡尚未開卡"
        End Select
        If lsMsg <> "" Then
            frmMsg.ShowMsg(_T(lsMsg), "", False)
            GoTo L0
        End If

        If lsLogType <> "" Then
            loLog = New VCardLog
            loLog.TxnType = lsLogType
            loLog.CardNo = lsCardNo
            loLog.TxnAmt = ldAmt
            loLog.TxnPoint = liPt
            loLog.RefCheckNo = bmBK3.gPOSID
            loLog.TxnDate = bmBK3.gOPDate
            loLog.TxnDept = bmBK3.gStoreID
            loLog.POSID = bmBK3.gPOSID
            loLog.UserID = bmBase.gUserID
            loLog.Remark = msOrderPID
            If Not loLog.AddNew(FitsDB.goFC) Then
                frmMsg.ShowMsg(_T("寫入VCardLog失敗"), "", False)
                GoTo L0
            End If
            miLogRNo = loLog.RNo
            ' Negating the stored amount gives the positive sum deducted. For a top-up this comes
            ' out negative, but DoESVCard returns it only for DAmt.
            mdDeductAmt = -ldAmt
            bmBase.WriteLog(bmBK3.gPOSID & "_" & lsLogType & ":" & lsCardNo & "/" & ldAmt & "/" & liPt)
        End If
        mbOK = True
        Me.Hide()
L0:
        Exit Sub
L1:     ErrorProc("fmDeduct_cmdOK_Click")
        Resume L0
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub

End Class
