Option Explicit On
''' <summary>
''' The framework's code picker: a two-column list (code, description) in the public grid fgCode.
''' Callers either fill fgCode themselves (AddItem "code" &amp; vbTab &amp; "dscp", row 0 = header)
''' and call SelectItem / PickList, or hand over a FitsRS (PickRST) or a SQL text (PickItem,
''' PickSQL) whose first two columns are listed. The picked row's code and description come back
''' in the ByRef arguments; False when nothing is picked.
''' </summary>
Public Class frmCombo
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Public so callers can fill rows before SelectItem or PickList; row 0 is the fixed header and
    ''' data rows start at 1.
    ''' </summary>
    Public WithEvents fgCode As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents lblTitle As Label
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        fgCode = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        lblTitle = New Label
        cmdOK = New Button
        cmdCancel = New Button
        Me.SuspendLayout()
        lblTitle.Location = New Point(10, 6)
        lblTitle.Size = New Size(460, 30)
        lblTitle.Font = New Font("Arial", 12)
        fgCode.Location = New Point(10, 40)
        fgCode.Size = New Size(460, 420)
        fgCode.Font = New Font("Arial", 14)
        fgCode.Cols = 2
        fgCode.FixedCols = 0
        fgCode.FixedRows = 1
        fgCode.Rows = 1
        fgCode.ColWidth(0) = 120
        fgCode.ColWidth(1) = 320
        fgCode.ExtendLastCol = True
        fgCode.RowHeightMin = 36
        fgCode.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionByRow
        fgCode.Item(0, 0) = bmBase._T("代碼", "")
        fgCode.Item(0, 1) = bmBase._T("說明", "")
        cmdOK.Text = "OK"
        cmdOK.Font = New Font("Arial", 14)
        cmdOK.Size = New Size(150, 50)
        cmdOK.Location = New Point(90, 470)
        cmdCancel.Text = "取消"
        cmdCancel.Font = New Font("Arial", 14)
        cmdCancel.Size = New Size(150, 50)
        cmdCancel.Location = New Point(250, 470)
        Me.Controls.Add(lblTitle)
        Me.Controls.Add(fgCode)
        Me.Controls.Add(cmdOK)
        Me.Controls.Add(cmdCancel)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.ClientSize = New Size(480, 530)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>Lists the rows already put into fgCode and returns the picked code / description.</summary>
    Public Function SelectItem(ByRef pvCode As Object, Optional ByRef pvDscp As Object = "", Optional ByVal psCap0 As String = "", Optional ByVal psCap1 As String = "") As Boolean
        ' Nothing is cleared here: the list shows whatever rows fgCode holds, including rows left
        ' from an earlier fill unless the caller resets Rows.
        SelectItem = Pick1(pvCode, pvDscp, psCap0, psCap1)
    End Function

    ''' <summary>Same as SelectItem: the caller has filled fgCode.</summary>
    Public Function PickList(ByRef pvCode As Object, Optional ByRef pvDscp As Object = "", Optional ByVal psCap0 As String = "", Optional ByVal psCap1 As String = "") As Boolean
        PickList = Pick1(pvCode, pvDscp, psCap0, psCap1)
    End Function

    ''' <summary>Lists the first two columns of prs (captions psCap0/psCap1, else the field names).</summary>
    Public Function PickRST(ByVal prs As FitsRS, ByRef pvCode As Object, Optional ByRef pvDscp As Object = "", Optional ByVal psCap0 As String = "", Optional ByVal psCap1 As String = "") As Boolean
        On Error GoTo L1
        PickRST = False
        Dim liCols As Integer
        ' Rows = 1 drops the rows of any earlier use and keeps only the header.
        fgCode.Rows = 1
        ' With no recordset the list stays empty, nothing is shown and the result is False.
        If prs Is Nothing Then GoTo L0
        liCols = prs.FieldCount
        ' Captions that are not given default to the field names of the first two columns.
        If psCap0 = "" And liCols > 0 Then psCap0 = prs.FieldName(0)
        If psCap1 = "" And liCols > 1 Then psCap1 = prs.FieldName(1)
        ' Reads from the recordset's current position to EOF and leaves it there; PickRST does not
        ' close prs.
        Do While Not prs.EOF
            If liCols > 1 Then
                ' The tab splits the text into the two grid columns; CellText turns DBNull into
                ' "".
                fgCode.AddItem(CellText(prs(0)) & vbTab & CellText(prs(1)))
            Else
                fgCode.AddItem(CellText(prs(0)))
            End If
            prs.MoveNext()
        Loop
        PickRST = Pick1(pvCode, pvDscp, psCap0, psCap1)
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("frmCombo.PickRST") : Resume L0
    End Function

    ''' <summary>Runs psSQL through FitsDB.goFC and lists its first two columns.</summary>
    Public Function PickItem(ByVal psSQL As String, ByRef pvCode As Object, Optional ByRef pvDscp As Object = "", Optional ByVal psCap0 As String = "", Optional ByVal psCap1 As String = "") As Boolean
        On Error GoTo L1
        PickItem = False
        Dim lrs As FitsRS
        lrs = FitsDB.goFC.Execute(psSQL)
        PickItem = PickRST(lrs, pvCode, pvDscp, psCap0, psCap1)
        ' The recordset opened here is closed after the pick.
        lrs.Close()
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("frmCombo.PickItem") : Resume L0
    End Function

    ''' <summary>Same as PickItem (callers name the two column captions).</summary>
    Public Function PickSQL(ByVal psSQL As String, ByRef pvCode As Object, Optional ByRef pvDscp As Object = "", Optional ByVal psCap0 As String = "", Optional ByVal psCap1 As String = "") As Boolean
        PickSQL = PickItem(psSQL, pvCode, pvDscp, psCap0, psCap1)
    End Function

    ''' <summary>
    ''' Nothing and DBNull become "", and any other value becomes CStr of it.
    ''' </summary>
    Private Function CellText(ByVal pv As Object) As String
        If pv Is Nothing OrElse IsDBNull(pv) Then Return ""
        Return CStr(pv)
    End Function

    Private Function Pick1(ByRef pvCode As Object, ByRef pvDscp As Object, ByVal psCap0 As String, ByVal psCap1 As String) As Boolean
        On Error GoTo L1
        Pick1 = False
        mbOK = False
        ' A header cell changes only when a caption is given; otherwise the header from the last
        ' use or the constructor stays.
        If psCap0 <> "" Then fgCode.Item(0, 0) = psCap0
        If psCap1 <> "" And fgCode.Cols > 1 Then fgCode.Item(0, 1) = psCap1
        ' The title prefers the second caption: a recordset with fields CODE and NAME and no
        ' captions gives the title "NAME".
        lblTitle.Text = IIf(psCap1 <> "", psCap1, psCap0)
        Me.Text = lblTitle.Text
        ' Preselects the first data row so that OK picks it at once.
        If fgCode.Rows > 1 Then fgCode.Row = 1
        If Me.Visible Then Me.Hide()
        Me.ShowDialog()
        ' The row check makes OK on a header-only list return False; pvCode and pvDscp are then
        ' left unchanged.
        If mbOK And fgCode.Row >= 1 And fgCode.Row < fgCode.Rows Then
            pvCode = CellText(fgCode.Item(fgCode.Row, 0))
            ' A one-column list leaves pvDscp unchanged.
            If fgCode.Cols > 1 Then pvDscp = CellText(fgCode.Item(fgCode.Row, 1))
            Pick1 = True
        End If
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("frmCombo.Pick") : Resume L0
    End Function

    ''' <summary>
    ''' A double-click picks the current row at once; the header row is ignored.
    ''' </summary>
    Private Sub fgCode_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles fgCode.DoubleClick
        If fgCode.Row >= 1 Then
            mbOK = True
            Me.Hide()
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        mbOK = False
        Me.Hide()
    End Sub
End Class
