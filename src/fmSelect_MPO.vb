Option Explicit On
''' <summary>
''' Lists a recordset (one row per MPO customer order) and lets the cashier pick one; PickCode is
''' then the first column of the picked row (the order number).
''' </summary>
Public Class fmSelect_MPO
    Inherits System.Windows.Forms.Form

    Public PickCode As String = ""
    Friend WithEvents lblTitle As Label
    Friend WithEvents lvList As ListView
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lblTitle = New Label : lvList = New ListView : cmdOK = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 12)
        lblTitle.SetBounds(12, 8, 760, 28) : lblTitle.Font = New Font("新細明體", 14)
        lvList.View = View.Details : lvList.FullRowSelect = True : lvList.GridLines = True
        lvList.HideSelection = False
        lvList.SetBounds(12, 40, 860, 440)
        cmdOK.Text = "確認" : cmdOK.SetBounds(640, 490, 110, 42)
        cmdExit.Text = "離開" : cmdExit.SetBounds(762, 490, 110, 42)
        Me.Controls.AddRange(New Control() {lblTitle, lvList, cmdOK, cmdExit})
        Me.ClientSize = New Size(885, 545)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "MPO"
    End Sub

    ''' <summary>
    ''' prs: the rows to show (read to the end); psHeader: the column captions joined by "|";
    ''' psTitle: the caption above the list; pbMultiSelect: lets more rows be marked (PickCode is
    ''' the first marked one). True when a row was picked.
    ''' </summary>
    Public Function PickRST(ByVal prs As FitsRS, ByVal psHeader As String, ByVal psTitle As String, ByVal pbMultiSelect As Boolean) As Boolean
        On Error GoTo L1
        Dim lsCols() As String, liCol As Integer, loItem As ListViewItem

        PickRST = False
        mbOK = False
        PickCode = ""
        lblTitle.Text = psTitle
        lvList.MultiSelect = pbMultiSelect
        lvList.Items.Clear()
        lvList.Columns.Clear()
        lsCols = Split(psHeader, "|")
        For liCol = 0 To UBound(lsCols)
            lvList.Columns.Add(lsCols(liCol), 110)
        Next
        Do While Not prs.EOF
            loItem = lvList.Items.Add(prs(0) & "")
            For liCol = 1 To UBound(lsCols)
                If liCol < prs.FieldCount Then loItem.SubItems.Add(prs(liCol) & "") Else loItem.SubItems.Add("")
            Next
            prs.MoveNext()
        Loop
        If lvList.Items.Count > 0 Then lvList.Items(0).Selected = True
        Me.ShowDialog()
        PickRST = mbOK
L0:
        Exit Function
L1:     ErrorProc("fmSelect_MPO_PickRST")
        Resume L0
    End Function

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If lvList.SelectedItems.Count = 0 Then Exit Sub
        PickCode = lvList.SelectedItems(0).Text
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub lvList_DoubleClick(sender As Object, e As EventArgs) Handles lvList.DoubleClick
        cmdOK_Click(sender, e)
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub

End Class
