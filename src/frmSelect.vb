Option Explicit On
''' <summary>
''' The framework's multi-column list picker. PickRST lists a FitsRS, PickList runs a SQL text
''' first, ShowList shows tab-separated lines; the captions come as "A|B||C" (an empty caption
''' hides that column). After a pick, PickCode / PickDscp hold columns 0 / 1 of the picked row,
''' SelectedRows the picked rows and Item(r, c) their cells.
''' </summary>
Public Class frmSelect
    Inherits System.Windows.Forms.Form
    Friend WithEvents lblTitle As Label
    Friend WithEvents dgList As DataGridView
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    ''' <summary>
    ''' Set True only by the OK button or a row double-click, and reset before each showing, so
    ''' ShowPick can tell an accepted pick from Cancel, Esc or closing the window.
    ''' </summary>
    Private mbOK As Boolean
    Private msPickCode As String = ""
    Private msPickDscp As String = ""
    ''' <summary>
    ''' Grid row indexes of the last pick, filled by ShowPick after an OK and emptied by ClearList
    ''' at the start of every listing.
    ''' </summary>
    Private mlRows As New List(Of Integer)

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lblTitle = New Label
        dgList = New DataGridView
        cmdOK = New Button
        cmdCancel = New Button
        Me.SuspendLayout()
        lblTitle.Location = New Point(10, 6)
        lblTitle.Size = New Size(760, 30)
        lblTitle.Font = New Font("Arial", 12)
        dgList.Location = New Point(10, 40)
        dgList.Size = New Size(760, 440)
        dgList.Font = New Font("Arial", 12)
        dgList.ReadOnly = True
        dgList.AllowUserToAddRows = False
        dgList.AllowUserToDeleteRows = False
        dgList.RowHeadersVisible = False
        dgList.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        cmdOK.Text = "OK"
        cmdOK.Font = New Font("Arial", 14)
        cmdOK.Size = New Size(150, 50)
        cmdOK.Location = New Point(230, 490)
        cmdCancel.Text = "取消"
        cmdCancel.Font = New Font("Arial", 14)
        cmdCancel.Size = New Size(150, 50)
        cmdCancel.Location = New Point(400, 490)
        Me.Controls.Add(lblTitle)
        Me.Controls.Add(dgList)
        Me.Controls.Add(cmdOK)
        Me.Controls.Add(cmdCancel)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.ClientSize = New Size(780, 550)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    Public ReadOnly Property PickCode() As String
        Get
            Return msPickCode
        End Get
    End Property

    Public ReadOnly Property PickDscp() As String
        Get
            Return msPickDscp
        End Get
    End Property

    ''' <summary>The rows picked in the last call (indexes for Item).</summary>
    Public ReadOnly Property SelectedRows() As List(Of Integer)
        Get
            ' Hands out the form's own list, not a copy, so the next listing empties what a caller
            ' still holds.
            Return mlRows
        End Get
    End Property

    ''' <summary>Text of cell (piRow, piCol) of the list shown last.</summary>
    Public Function Item(ByVal piRow As Integer, ByVal piCol As Integer) As String
        ' Reads straight from the grid, so cells stay readable after the dialog closes until the
        ' next listing; any row or column outside the grid gives an empty string.
        Item = ""
        If piRow >= 0 And piRow < dgList.Rows.Count And piCol >= 0 And piCol < dgList.Columns.Count Then
            Item = dgList.Rows(piRow).Cells(piCol).Value & ""
        End If
    End Function

    ''' <summary>
    ''' Lists prs under the captions psCaption ("A|B|C"). pbViewOnly: a list to read only (Close
    ''' button, returns False). piRowHeight: row height in pixels (0 = default).
    ''' </summary>
    Public Function PickRST(ByVal prs As FitsRS, ByVal psCaption As String, Optional ByVal psTitle As String = "", Optional ByVal pbViewOnly As Boolean = False, Optional ByVal piRowHeight As Integer = 0) As Boolean
        On Error GoTo L1
        PickRST = False
        Dim li As Integer
        Dim loVals() As Object
        ClearList()
        ' With no recordset the grid is left empty and no dialog is shown, so the result is False.
        If prs Is Nothing Then GoTo L0
        For li = 0 To prs.FieldCount - 1
            ' One grid column per field, so column li matches field li and caption li.
            AddColumn(li, psCaption, prs.FieldName(li))
        Next
        Do While Not prs.EOF
            ReDim loVals(prs.FieldCount - 1)
            For li = 0 To prs.FieldCount - 1
                ' Database nulls become empty cells, so Item returns "" for them.
                loVals(li) = IIf(IsDBNull(prs(li)), "", prs(li))
            Next
            dgList.Rows.Add(loVals)
            prs.MoveNext()
        Loop
        PickRST = ShowPick(psTitle, pbViewOnly, piRowHeight)
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("frmSelect.PickRST") : Resume L0
    End Function

    ''' <summary>Runs psSQL through FitsDB.goFC and lists the result (see PickRST).</summary>
    Public Function PickList(ByVal psSQL As String, ByVal pvCaption As Object, Optional ByVal psTitle As String = "", Optional ByVal pbViewOnly As Boolean = False) As Boolean
        On Error GoTo L1
        PickList = False
        Dim lrs As FitsRS
        lrs = FitsDB.goFC.Execute(psSQL)
        PickList = PickRST(lrs, pvCaption & "", psTitle, pbViewOnly, 0)
        ' PickRST has already copied every row into the grid, so closing the recordset here does
        ' not affect Item or the picked values.
        lrs.Close()
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("frmSelect.PickList") : Resume L0
    End Function

    ''' <summary>Shows plRows (tab-separated cells) under psHead ("A|B|C") to be read.</summary>
    Public Sub ShowList(ByVal plRows As List(Of String), ByVal psHead As String, Optional ByVal psTitle As String = "")
        On Error GoTo L1
        Dim lsCaps() As String = Split(psHead & "", "|")
        Dim li As Integer
        Dim lsLine As String
        Dim lsCells() As String
        ClearList()
        For li = 0 To UBound(lsCaps)
            ' Every column here has a caption, so the empty field name is never shown as a header.
            AddColumn(li, psHead, "")
        Next
        For Each lsLine In plRows
            lsCells = Split(lsLine, vbTab)
            ' Cells past the last caption are dropped: head "A|B" with line "x<tab>y<tab>z" shows
            ' x and y; a line with fewer cells leaves the rest empty.
            If UBound(lsCells) > dgList.Columns.Count - 1 Then ReDim Preserve lsCells(dgList.Columns.Count - 1)
            dgList.Rows.Add(lsCells)
        Next
        ' View-only: OK is hidden and nothing can be picked, so the result is ignored.
        Call ShowPick(psTitle, True, 0)
L0:     On Error Resume Next
        Exit Sub
L1:     Call bmBase.ErrorProc("frmSelect.ShowList") : Resume L0
    End Sub

    Private Sub ClearList()
        ' Clearing the results first means a cancelled or failed listing never leaves the previous
        ' pick behind.
        mlRows.Clear()
        msPickCode = ""
        msPickDscp = ""
        dgList.Rows.Clear()
        dgList.Columns.Clear()
    End Sub

    ' Column piCol gets caption piCol of psCaption; an empty caption hides the column, a column
    ' past the captions shows its field name.
    Private Sub AddColumn(ByVal piCol As Integer, ByVal psCaption As String, ByVal psFieldName As String)
        Dim lsCaps() As String = Split(psCaption & "", "|")
        Dim liIdx As Integer
        liIdx = dgList.Columns.Add("C" & piCol, psFieldName)
        If piCol <= UBound(lsCaps) Then
            dgList.Columns(liIdx).HeaderText = lsCaps(piCol)
            dgList.Columns(liIdx).Visible = (lsCaps(piCol) <> "")
        End If
        ' With sorting off, grid row indexes stay in the order rows were added, which SelectedRows
        ' and Item rely on.
        dgList.Columns(liIdx).SortMode = DataGridViewColumnSortMode.NotSortable
    End Sub

    Private Function ShowPick(ByVal psTitle As String, ByVal pbViewOnly As Boolean, ByVal piRowHeight As Integer) As Boolean
        Dim loRow As DataGridViewRow
        ShowPick = False
        mbOK = False
        lblTitle.Text = psTitle & ""
        Me.Text = psTitle & ""
        ' In view-only mode only the cancel button shows, captioned as Close; the double-click
        ' handler also checks cmdOK.Visible.
        cmdOK.Visible = Not pbViewOnly
        cmdCancel.Text = IIf(pbViewOnly, bmBase._T("關閉", ""), bmBase._T("取消", ""))
        dgList.MultiSelect = Not pbViewOnly
        If piRowHeight > 0 Then
            For Each loRow In dgList.Rows
                loRow.Height = piRowHeight
            Next
        End If
        ' ShowDialog cannot open a form that is already visible, so it is hidden first.
        If Me.Visible Then Me.Hide()
        Me.ShowDialog()
        ' A pick needs OK, pick mode and at least one selected row.
        If mbOK And Not pbViewOnly And dgList.SelectedRows.Count > 0 Then
            For Each loRow In dgList.SelectedRows
                mlRows.Add(loRow.Index)
            Next
            ' The grid's selected rows need not come in row order; sorting gives ascending
            ' indexes, e.g. picking row 5 then row 2 gives [2, 5].
            mlRows.Sort()
            ' Code and description come from the current row, which need not be the first of
            ' SelectedRows.
            msPickCode = Item(dgList.CurrentRow.Index, 0)
            msPickDscp = Item(dgList.CurrentRow.Index, 1)
            ShowPick = True
        End If
    End Function

    Private Function FirstVisibleCol() As Integer
        Dim li As Integer
        For li = 0 To dgList.Columns.Count - 1
            If dgList.Columns(li).Visible Then Return li
        Next
        Return 0
    End Function

    Private Sub frmSelect_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        On Error Resume Next
        ' The handler also runs on hiding; only the showing needs the first row selected.
        If Not Me.Visible Then Exit Sub
        dgList.ClearSelection()
        If dgList.Rows.Count > 0 Then
            ' The current cell must lie in a visible column, since the grid rejects a hidden one.
            dgList.CurrentCell = dgList.Rows(0).Cells(FirstVisibleCol())
            dgList.Rows(0).Selected = True
        End If
        dgList.Focus()
    End Sub

    Private Sub dgList_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgList.CellDoubleClick
        ' RowIndex -1 is the header row; double-clicks there and in view-only mode are ignored.
        If e.RowIndex >= 0 And cmdOK.Visible Then
            mbOK = True
            Me.Hide()
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' Hiding the modal form ends ShowDialog in ShowPick.
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        mbOK = False
        ' Setting DialogResult closes the modal form and ends ShowDialog; Esc reaches here because
        ' this is the form's CancelButton.
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
