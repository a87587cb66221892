Option Explicit On
''' <summary>
''' Picks an open sitting (ORDERH with OPDate NULL), e.g. the table a join check (併桌結帳) moves the
''' balance to. Gives back its AreaNo, TblNo, TblName and TblSeq.
''' </summary>
Public Class fmSelectTBL
    Inherits System.Windows.Forms.Form

    Friend WithEvents lvList As ListView
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    ''' <summary>
    ''' Set to True only by cmdOK_Click, and only when a row is selected. It is cleared before each
    ''' show, and ShowSelect reads it after ShowDialog returns to decide whether to fill the ByRef
    ''' arguments.
    ''' </summary>
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim lsCol As String
        lvList = New ListView : cmdOK = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 14)
        lvList.View = View.Details : lvList.FullRowSelect = True : lvList.GridLines = True
        lvList.MultiSelect = False : lvList.HideSelection = False
        lvList.SetBounds(12, 12, 460, 400)
        For Each lsCol In Split("桌次|客數|金額", "|")
            lvList.Columns.Add(lsCol, IIf(lsCol = "桌次", 200, 110))
        Next
        cmdOK.Text = "確定" : cmdOK.SetBounds(228, 420, 118, 44)
        cmdExit.Text = "離開" : cmdExit.SetBounds(354, 420, 118, 44)
        Me.Controls.AddRange(New Control() {lvList, cmdOK, cmdExit})
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(485, 475)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "選擇桌次"
    End Sub

    ''' <summary>
    ''' True when a sitting was picked: piAreaNo, piTblNo, psTblName and piTblSeq are its values.
    ''' </summary>
    Public Function ShowSelect(ByRef piAreaNo As Integer, ByRef piTblNo As Integer, ByRef psTblName As String, ByRef piTblSeq As Integer) As Boolean
        On Error GoTo L1
        Dim loRS As FitsRS, loItem As ListViewItem
        ShowSelect = False
        mbOK = False
        lvList.Items.Clear()
        ' Only open sittings with TblSeq > 0 are listed. Sorting by TblName, then TblSeq, keeps
        ' the sittings of one table next to each other.
        loRS = bmADODB.ParamQuery(Nothing, "SELECT AreaNo, TblNo, TblName, TblSeq, CustTotal, OrderAmt FROM ORDERH WHERE OPDate IS NULL AND TblSeq > 0 ORDER BY TblName, TblSeq")
        Do While Not loRS.EOF
            loItem = lvList.Items.Add(loRS("TblName") & "-" & loRS("TblSeq"))
            ' The Tag keeps the four values in the order ShowSelect unpacks them (indexes 0 to 3).
            ' TblName is joined with "" so that a null name becomes an empty string.
            loItem.Tag = New Object() {loRS("AreaNo"), loRS("TblNo"), loRS("TblName") & "", loRS("TblSeq")}
            loItem.SubItems.Add(loRS("CustTotal") & "")
            loItem.SubItems.Add(bmBase.FormatFS(loRS("OrderAmt"), bmBase.gAmtFmt))
            loRS.MoveNext()
        Loop
        ' With no open sitting the dialog is never shown, the function returns False, and the
        ' ByRef arguments keep their incoming values.
        If lvList.Items.Count = 0 Then
            frmMsg.ShowMsg(bmBase._T("目前沒有未結帳的桌次", ""), "", False)
            GoTo L0
        End If
        Me.ShowDialog()
        If mbOK Then
            ' SelectedItems(0) exists here because mbOK is only set with a row selected, and
            ' MultiSelect is off, so it is the single picked row.
            Dim lvData() As Object = lvList.SelectedItems(0).Tag
            piAreaNo = bmBase.ValFS(lvData(0))
            piTblNo = bmBase.ValFS(lvData(1))
            psTblName = lvData(2)
            piTblSeq = bmBase.ValFS(lvData(3))
            ShowSelect = True
        End If
' Every path ends here. An error goes through ErrorProc and resumes at L0, so the function returns
' False unless the copy-out had already finished.
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("fmSelectTBL.ShowSelect") : Resume L0
    End Function

    ''' <summary>
    ''' This handles both the OK button and a double-click on the list. With nothing selected it
    ''' does nothing, and setting DialogResult closes the modal dialog.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click, lvList.DoubleClick
        If lvList.SelectedItems.Count = 0 Then Exit Sub
        mbOK = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
