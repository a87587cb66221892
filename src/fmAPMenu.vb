Option Explicit On
''' <summary>
''' Program menu, opened from the program label when AP03 runs as the POS (AP7\AP03\StartPOS = Y).
''' 點單作業 goes back to the order screen, 營業查詢 opens the after-sale query, 結束 ends AP03.
''' </summary>
Public Class fmAPMenu
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmdOrder As Button
    Friend WithEvents cmdQuery As Button
    Friend WithEvents cmdExit As Button
    Private lblTitle As Label

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        cmdOrder = New Button : cmdQuery = New Button : cmdExit = New Button : lblTitle = New Label
        Me.Font = New Font("新細明體", 16)
        lblTitle.SetBounds(20, 12, 260, 30) : lblTitle.TextAlign = ContentAlignment.MiddleCenter
        cmdOrder.Text = "點單作業" : cmdOrder.SetBounds(40, 50, 220, 55)
        cmdQuery.Text = "營業查詢" : cmdQuery.SetBounds(40, 115, 220, 55)
        cmdExit.Text = "結束" : cmdExit.SetBounds(40, 180, 220, 55)
        Me.Controls.AddRange(New Control() {lblTitle, cmdOrder, cmdQuery, cmdExit})
        Me.CancelButton = cmdOrder
        Me.ClientSize = New Size(300, 250)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "AP03"
    End Sub

    Public Sub ShowForm()
        On Error GoTo L1
        lblTitle.Text = bmBK3.gPOSID & " / " & bmBase.gUserID
        Me.ShowDialog()
L0:     On Error Resume Next
        Exit Sub
L1:     Call bmBase.ErrorProc("fmAPMenu.ShowForm") : Resume L0
    End Sub

    ''' <summary>
    ''' Esc also lands here, since CancelButton is cmdOrder; closing with Cancel simply returns from
    ''' ShowForm, and the caller goes back to the order screen.
    ''' </summary>
    Private Sub cmdOrder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOrder.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmdQuery_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdQuery.Click
        On Error GoTo L1
        Dim lsReStr As String = ""
        Dim loOPQuery As New fmOPQuery
        ' The query dialog opens on top of the menu, which stays open after it closes.
        loOPQuery.ShowForm(lsReStr)
        loOPQuery = Nothing
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("fmAPMenu.cmdQuery_Click") : Resume L0
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        ' If the confirmation is declined, the menu stays open; otherwise the exit is logged
        ' before Application.Exit and End stop the whole process.
        If Not frmSure.ShowMsg(bmBase._T("確定結束程式?", ""), "", True) Then Exit Sub
        bmBase.WriteLog("fmAPMenu: exit " & bmBase.gUserID)
        Application.Exit() : End
    End Sub
End Class
