Option Explicit On
''' <summary>
''' Guest count with four split counts (InputCustCount on). The caller fills txtCustCount and
''' txtCustCount1..4 before InputCustCount and reads txtCustCount1..4 after it. When split counts
''' are entered the total is their sum; otherwise the typed total counts.
''' </summary>
Public Class fmCustCount
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs a modal guest-count dialog. InputCustCount clears the OK flag and shows the form, then
    ''' reads the total back from txtCustCount once the form hides. cmdOK_Click checks the split
    ''' boxes, settles the total and writes it into txtCustCount before setting the flag.
    ''' cmdExit_Click hides with the flag cleared, so InputCustCount returns False.
    ''' </summary>
    Friend WithEvents txtCustCount As TextBox
    Friend WithEvents txtCustCount1 As TextBox
    Friend WithEvents txtCustCount2 As TextBox
    Friend WithEvents txtCustCount3 As TextBox
    Friend WithEvents txtCustCount4 As TextBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    ''' <summary>
    ''' Only cmdOK_Click sets this after every check passes. InputCustCount clears it first, so a
    ''' reused form never reports an earlier OK.
    ''' </summary>
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim liI As Integer, loLbl As Label, loTxt As TextBox
        Dim lsCap() As String = Split("客數合計|客數1|客數2|客數3|客數4", "|")
        txtCustCount = New TextBox : txtCustCount1 = New TextBox : txtCustCount2 = New TextBox
        txtCustCount3 = New TextBox : txtCustCount4 = New TextBox
        cmdOK = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 16)
        Dim loTxts() As TextBox = {txtCustCount, txtCustCount1, txtCustCount2, txtCustCount3, txtCustCount4}
        For liI = 0 To 4
            loLbl = New Label : loLbl.Text = lsCap(liI) : loLbl.SetBounds(20, 20 + liI * 46, 120, 30)
            loTxt = loTxts(liI) : loTxt.SetBounds(150, 16 + liI * 46, 120, 34) : loTxt.TextAlign = HorizontalAlignment.Right
            Me.Controls.Add(loLbl) : Me.Controls.Add(loTxt)
        Next
        cmdOK.Text = "確定" : cmdOK.SetBounds(40, 255, 110, 44)
        cmdExit.Text = "取消" : cmdExit.SetBounds(160, 255, 110, 44)
        Me.Controls.AddRange(New Control() {cmdOK, cmdExit})
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(295, 315)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "客數"
    End Sub

    ''' <summary>True on OK: piCustTotal is the new total (1..999 unless xxPARAM InputCustCount0 = Y).</summary>
    Public Function InputCustCount(ByRef piCustTotal As Integer) As Boolean
        On Error GoTo L1
        InputCustCount = False
        mbOK = False
        Me.ActiveControl = txtCustCount1
        Me.ShowDialog()
        If mbOK Then
            piCustTotal = bmBase.ValFS(txtCustCount.Text)
            InputCustCount = True
        End If
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("fmCustCount.InputCustCount") : Resume L0
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim ldSum As Double, ldTotal As Double, loTxt As TextBox
        ldSum = 0
        For Each loTxt In New TextBox() {txtCustCount1, txtCustCount2, txtCustCount3, txtCustCount4}
            ' The "0" prefix lets an empty box count as zero while text such as "x" still fails.
            ' The first bad box gets focus and nothing is stored.
            If bmBase.ValFS(loTxt.Text) < 0 Or Not IsNumeric("0" & Trim(loTxt.Text)) Then
                frmMsg.ShowMsg(bmBase._T("輸入值錯誤", ""), "", False) : loTxt.Focus() : Exit Sub
            End If
            ldSum = ldSum + bmBase.ValFS(loTxt.Text)
        Next
        ' A positive split sum overrides the typed total: splits 2, 3, 0, 0 give 5. When every
        ' split is empty or zero, the typed total is used.
        ldTotal = IIf(ldSum > 0, ldSum, bmBase.ValFS(txtCustCount.Text))
        If FitsDB.goFC.Param("InputCustCount0", "") <> "Y" Then
            If ldTotal <= 0 Or ldTotal > 999 Then
                frmMsg.ShowMsg(bmBase._T("輸入值錯誤", ""), "", False) : Exit Sub
            End If
        End If
        ' Int drops a fraction, so 4.5 is written back as 4.
        txtCustCount.Text = CStr(Int(ldTotal))
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub
End Class
