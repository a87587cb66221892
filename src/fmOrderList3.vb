Option Explicit On
''' <summary>
''' Large read-only list of the lines on the order screen (double-click on the order grid), with
''' the choice to clear the lines that are not yet sent. pbOK is True when the cashier chose to
''' clear; the order screen then empties its grid and recalculates.
''' </summary>
Public Class fmOrderList3
    Inherits System.Windows.Forms.Form

    Friend WithEvents lvList As ListView
    Friend WithEvents lblTotal As Label
    Friend WithEvents cmdClear As Button
    Friend WithEvents cmdExit As Button
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim lsCol As String
        lvList = New ListView : lblTotal = New Label : cmdClear = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 14)
        lvList.View = View.Details : lvList.FullRowSelect = True : lvList.GridLines = True
        lvList.SetBounds(12, 12, 760, 470)
        For Each lsCol In Split("No|品名|數量|金額|備註", "|")
            lvList.Columns.Add(lsCol, IIf(lsCol = "品名" Or lsCol = "備註", 250, 80))
        Next
        lblTotal.SetBounds(12, 495, 400, 30)
        cmdClear.Text = "清除點單" : cmdClear.SetBounds(530, 490, 120, 42)
        cmdExit.Text = "離開" : cmdExit.SetBounds(652, 490, 120, 42)
        Me.Controls.AddRange(New Control() {lvList, lblTotal, cmdClear, cmdExit})
        Me.ClientSize = New Size(785, 545)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "點單明細"
    End Sub

    Public Sub ShowForm(ByRef pbOK As Boolean)
        On Error GoTo L1
        Dim loFG As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        Dim loForm As Form, loItem As ListViewItem
        Dim liRow As Integer, ldAmt As Decimal

        pbOK = False
        mbOK = False
        loFG = Nothing
        ' The order screen that is open (its own instance, not necessarily the default one).
        For Each loForm In Application.OpenForms
            If TypeOf loForm Is fmAP03 Then loFG = CType(loForm, fmAP03).fgTmp
        Next
        If loFG Is Nothing Then loFG = fmAP03.fgTmp

        lvList.Items.Clear()
        ldAmt = 0
        For liRow = 1 To loFG.Rows - 1
            loItem = lvList.Items.Add(loFG(liRow, 0) & "")
            loItem.SubItems.Add(loFG(liRow, 1) & "")
            loItem.SubItems.Add(loFG(liRow, 3) & "")
            loItem.SubItems.Add(loFG(liRow, 4) & "")
            loItem.SubItems.Add(loFG(liRow, 10) & "")
            ldAmt += bmBase.ValFS(loFG(liRow, 4))
        Next
        lblTotal.Text = _T("合計") & ": " & Format(ldAmt, bmBase.gAmtFmt)
        ' fgTmp.Tag is the number of rows already sent; those can't be cleared here.
        cmdClear.Enabled = (loFG.Rows > 1 And bmBase.ValFS(loFG.Tag) = 0)

        Me.ShowDialog()
        pbOK = mbOK
L0:
        Exit Sub
L1:     ErrorProc("fmOrderList3_ShowForm")
        Resume L0
    End Sub

    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click
        If Not frmSure.ShowMsg(_T("確定清除全部點單?"), "", True) Then Exit Sub
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub

End Class
