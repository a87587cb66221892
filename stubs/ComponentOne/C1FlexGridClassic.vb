' Stand-in for the ComponentOne C1FlexGridClassic grid control (namespace C1.Win.C1FlexGrid.Classic),
' which no package registry serves. Written from the calls that AP03 makes: it stores rows x cols of
' cell values with per-cell text, colours and alignment, paints them (fixed rows/cols shaded, the
' current row highlighted, hidden rows/cols skipped, scrolled from TopRow and across from the first
' scrollable column shown), selects the row under a mouse click, and loads/saves its cells as
' comma-separated text. Sizes are in pixels.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports C1.Win.C1FlexGrid

Namespace C1.Win.C1FlexGrid.Classic

    ' Same numbering as TextAlignEnum: 0-2 left, 3-5 centre, 6-8 right, 9 general.
    Public Enum AlignmentSettings
        flexAlignCenterCenter = 4
        flexAlignRightCenter = 7
    End Enum

    Public Enum CellPropertySettings
        flexcpText = 0
        flexcpAlignment = 2
        flexcpBackColor = 6
        flexcpForeColor = 7
    End Enum

    Public Enum ExplorerBarSettings
        None = 0
        SortShow = 5
    End Enum

    Public Enum SelModeSettings
        flexSelectionByRow = 1
        ByRow = 1
        FullRow = 1
        ListBox = 3
    End Enum

    Friend Class FGCell
        Public Data As Object
        Public BackColor As Color = Color.Empty
        Public ForeColor As Color = Color.Empty
        Public Align As Integer = -1
    End Class

    Friend Class FGRow
        Public ReadOnly Cells As New List(Of FGCell)
        Public Hidden As Boolean
        Public Data As Object
    End Class

    Friend Class FGCol
        Public Width As Integer = -1
        Public Hidden As Boolean
        Public Align As Integer = -1
        Public FixedAlign As Integer = -1
        Public DataType As Type
    End Class

    Public Class C1FlexGridClassic
        Inherits Control
        Implements ISupportInitialize

        Private Const ALIGN_GENERAL As Integer = 9
        Private Const DEFAULT_COLWIDTH As Integer = 64

        Private ReadOnly mlRows As New List(Of FGRow)
        Private ReadOnly mlCols As New List(Of FGCol)
        Private miFixedRows As Integer
        Private miFixedCols As Integer
        Private miRow As Integer = -1
        Private miCol As Integer = -1
        Private miTopRow As Integer
        Private miRowHeightMin As Integer
        Private msColumnInfo As String = ""
        Private mScrollBars As ScrollBars = ScrollBars.Both
        Private mbInScroll As Boolean
        Private ReadOnly mVScroll As New VScrollBar()
        Private ReadOnly mHScroll As New HScrollBar()
        Private mbHBar As Boolean
        Private miLeftCol As Integer

        Public Event AfterRowColChange(ByVal sender As Object, ByVal e As RangeEventArgs)
        ' Raised by the real grid when the user adds a row through its new-row template, which this
        ' stand-in does not offer; declared for the handlers that the forms attach.
        Public Event AfterAddRow(ByVal sender As Object, ByVal e As RowColEventArgs)

        ' Kept as given; they have no behaviour here.
        Public Property AllowSorting As AllowSortingEnum
        Public Property AutoSearch As AutoSearchEnum
        Public Property ExplorerBar As ExplorerBarSettings
        Public Property NodeClosedPicture As Image
        Public Property NodeOpenPicture As Image
        Public Property OutlineCol As Integer = -1
        Public Property SelectionMode As SelModeSettings = SelModeSettings.flexSelectionByRow
        Public Property StyleInfo As String
        Public Property TreeColor As Color = Color.DarkGray
        Public Property VisualStyle As VisualStyle

        ' Used when painting.
        Public Property BackColorAlternate As Color = Color.Empty
        Public Property BackColorBkg As Color = SystemColors.AppWorkspace
        Public Property BackColorFixed As Color = SystemColors.Control
        Public Property BackColorSel As Color = SystemColors.Highlight
        Public Property ForeColorFixed As Color = SystemColors.ControlText
        Public Property ForeColorSel As Color = SystemColors.HighlightText
        Public Property GridColorFixed As Color = SystemColors.ControlDark
        Public Property ExtendLastCol As Boolean

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer _
                Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = SystemColors.Window
            mVScroll.Dock = DockStyle.Right
            mVScroll.Visible = False
            AddHandler mVScroll.ValueChanged, AddressOf VScroll_ValueChanged
            Controls.Add(mVScroll)
            mHScroll.Dock = DockStyle.Bottom
            mHScroll.Visible = False
            AddHandler mHScroll.ValueChanged, AddressOf HScroll_ValueChanged
            Controls.Add(mHScroll)
            ' The real grid starts with 50 rows and 10 columns, one of each fixed.
            Cols = 10
            Rows = 50
            FixedRows = 1
            FixedCols = 1
            SetRowCol(1, 1)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            UpdateScroll()
        End Sub

#Region "Size and layout"

        Public Property Rows() As Integer
            Get
                Return mlRows.Count
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                While mlRows.Count < value
                    mlRows.Add(NewRow())
                End While
                If mlRows.Count > value Then mlRows.RemoveRange(value, mlRows.Count - value)
                If miFixedRows > value Then miFixedRows = value
                FixRowCol()
            End Set
        End Property

        Public Property Cols() As Integer
            Get
                Return mlCols.Count
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                While mlCols.Count < value
                    mlCols.Add(New FGCol())
                End While
                If mlCols.Count > value Then mlCols.RemoveRange(value, mlCols.Count - value)
                For Each loRow As FGRow In mlRows
                    While loRow.Cells.Count < value
                        loRow.Cells.Add(New FGCell())
                    End While
                    If loRow.Cells.Count > value Then loRow.Cells.RemoveRange(value, loRow.Cells.Count - value)
                Next
                If miFixedCols > value Then miFixedCols = value
                FixRowCol()
            End Set
        End Property

        Public Property FixedRows() As Integer
            Get
                Return miFixedRows
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                If value > Rows Then Rows = value
                miFixedRows = value
                FixRowCol()
            End Set
        End Property

        Public Property FixedCols() As Integer
            Get
                Return miFixedCols
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                If value > Cols Then Cols = value
                miFixedCols = value
                FixRowCol()
            End Set
        End Property

        ' Designer string "cols,fixedcols,...,Columns:..."; only the two counts are taken from it.
        Public Property ColumnInfo() As String
            Get
                Return msColumnInfo
            End Get
            Set(ByVal value As String)
                msColumnInfo = value
                Dim laPart() As String = Split(value & "", ",")
                If laPart.Length >= 2 AndAlso IsNumeric(laPart(0)) AndAlso IsNumeric(laPart(1)) Then
                    Cols = CInt(laPart(0))
                    FixedCols = CInt(laPart(1))
                End If
            End Set
        End Property

        Public Property RowHeightMin() As Integer
            Get
                Return miRowHeightMin
            End Get
            Set(ByVal value As Integer)
                miRowHeightMin = value
                UpdateScroll()
            End Set
        End Property

        Public Property ScrollBars() As ScrollBars
            Get
                Return mScrollBars
            End Get
            Set(ByVal value As ScrollBars)
                mScrollBars = value
                UpdateScroll()
            End Set
        End Property

        Public Property FontName() As String
            Get
                Return Font.Name
            End Get
            Set(ByVal value As String)
                Font = New Font(value, Font.Size, Font.Style)
            End Set
        End Property

        Public Property FontSize() As Single
            Get
                Return Font.Size
            End Get
            Set(ByVal value As Single)
                Font = New Font(Font.FontFamily, value, Font.Style)
            End Set
        End Property

        Public Property ColWidth(ByVal col As Integer) As Integer
            Get
                If mlCols(col).Width < 0 Then Return DEFAULT_COLWIDTH
                Return mlCols(col).Width
            End Get
            Set(ByVal value As Integer)
                mlCols(col).Width = value
                UpdateScroll()
            End Set
        End Property

        Public Property ColHidden(ByVal col As Integer) As Boolean
            Get
                Return mlCols(col).Hidden
            End Get
            Set(ByVal value As Boolean)
                mlCols(col).Hidden = value
                UpdateScroll()
            End Set
        End Property

        Public Property RowHidden(ByVal row As Integer) As Boolean
            Get
                Return mlRows(row).Hidden
            End Get
            Set(ByVal value As Boolean)
                mlRows(row).Hidden = value
                Invalidate()
            End Set
        End Property

        Public Property ColAlignment(ByVal col As Integer) As AlignmentSettings
            Get
                Return CType(If(mlCols(col).Align < 0, ALIGN_GENERAL, mlCols(col).Align), AlignmentSettings)
            End Get
            Set(ByVal value As AlignmentSettings)
                mlCols(col).Align = CInt(value)
                Invalidate()
            End Set
        End Property

        Public Property FixedAlignment(ByVal col As Integer) As AlignmentSettings
            Get
                Return CType(If(mlCols(col).FixedAlign < 0, ALIGN_GENERAL, mlCols(col).FixedAlign), AlignmentSettings)
            End Get
            Set(ByVal value As AlignmentSettings)
                mlCols(col).FixedAlign = CInt(value)
                Invalidate()
            End Set
        End Property

        ' Values written to the column are converted to this type ("" becomes Nothing).
        Public Property ColDataType(ByVal col As Integer) As Type
            Get
                Return mlCols(col).DataType
            End Get
            Set(ByVal value As Type)
                mlCols(col).DataType = value
            End Set
        End Property

        Public Property RowData(ByVal row As Integer) As Object
            Get
                Return mlRows(row).Data
            End Get
            Set(ByVal value As Object)
                mlRows(row).Data = value
            End Set
        End Property

#End Region

#Region "Cells"

        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                Return mlRows(row).Cells(col).Data
            End Get
            Set(ByVal value As Object)
                mlRows(row).Cells(col).Data = Coerce(col, value)
                Invalidate()
            End Set
        End Property

        Public Function GetData(ByVal row As Integer, ByVal col As Integer) As Object
            Return Item(row, col)
        End Function

        Public Sub SetData(ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
            Item(row, col) = value
        End Sub

        ' For a block, flexcpText reads as the cells' text with Tab between columns and Cr between rows,
        ' and takes such a text back cell by cell; a text without separators, and every other setting,
        ' is written to each cell of the block. Other settings read from the top-left cell.
        Public Property Cell(ByVal setting As CellPropertySettings, ByVal r1 As Integer, ByVal c1 As Integer,
                             Optional ByVal r2 As Integer = -1, Optional ByVal c2 As Integer = -1) As Object
            Get
                If r2 < 0 Then r2 = r1
                If c2 < 0 Then c2 = c1
                Dim loCell As FGCell = mlRows(r1).Cells(c1)
                Select Case setting
                    Case CellPropertySettings.flexcpText
                        Dim lsb As New StringBuilder()
                        For liR As Integer = r1 To r2
                            If liR > r1 Then lsb.Append(vbCr)
                            For liC As Integer = c1 To c2
                                If liC > c1 Then lsb.Append(vbTab)
                                lsb.Append(CellText(liR, liC))
                            Next
                        Next
                        Return lsb.ToString()
                    Case CellPropertySettings.flexcpAlignment
                        Return CType(CellAlign(r1, c1), AlignmentSettings)
                    Case CellPropertySettings.flexcpBackColor
                        Return loCell.BackColor
                    Case CellPropertySettings.flexcpForeColor
                        Return loCell.ForeColor
                End Select
                Return Nothing
            End Get
            Set(ByVal value As Object)
                If r2 < 0 Then r2 = r1
                If c2 < 0 Then c2 = c1
                If setting = CellPropertySettings.flexcpText Then
                    Dim lsText As String = If(value Is Nothing, "", CStr(value))
                    If lsText.IndexOf(vbTab) >= 0 OrElse lsText.IndexOf(vbCr) >= 0 OrElse lsText.IndexOf(vbLf) >= 0 Then
                        Dim laLine() As String = Split(Replace(Replace(lsText, vbCrLf, vbCr), vbLf, vbCr), vbCr)
                        For liI As Integer = 0 To Math.Min(laLine.Length - 1, r2 - r1)
                            Dim laField() As String = Split(laLine(liI), vbTab)
                            For liJ As Integer = 0 To Math.Min(laField.Length - 1, c2 - c1)
                                mlRows(r1 + liI).Cells(c1 + liJ).Data = Coerce(c1 + liJ, laField(liJ))
                            Next
                        Next
                        Invalidate()
                        Exit Property
                    End If
                End If
                For liR As Integer = r1 To r2
                    For liC As Integer = c1 To c2
                        Dim loCell As FGCell = mlRows(liR).Cells(liC)
                        Select Case setting
                            Case CellPropertySettings.flexcpText
                                loCell.Data = Coerce(liC, value)
                            Case CellPropertySettings.flexcpAlignment
                                loCell.Align = CInt(value)
                            Case CellPropertySettings.flexcpBackColor
                                loCell.BackColor = ToColor(value)
                            Case CellPropertySettings.flexcpForeColor
                                loCell.ForeColor = ToColor(value)
                        End Select
                    Next
                Next
                Invalidate()
            End Set
        End Property

        ' Adds a row whose cells are the Tab-separated parts of psText, at piIndex or at the end.
        Public Sub AddItem(ByVal psText As String, Optional ByVal piIndex As Integer = -1)
            Dim loRow As FGRow = NewRow()
            If piIndex < 0 OrElse piIndex > mlRows.Count Then piIndex = mlRows.Count
            mlRows.Insert(piIndex, loRow)
            Dim laField() As String = Split(psText & "", vbTab)
            For liC As Integer = 0 To Math.Min(laField.Length, mlCols.Count) - 1
                loRow.Cells(liC).Data = Coerce(liC, laField(liC))
            Next
            FixRowCol()
        End Sub

        Public Sub RemoveItem(ByVal piRow As Integer)
            mlRows.RemoveAt(piRow)
            If piRow < miFixedRows Then miFixedRows -= 1
            FixRowCol()
        End Sub

        ' First row from piStartRow on whose text in column piCol equals pvValue (case ignored), or -1.
        Public Function FindRow(ByVal pvValue As Object, ByVal piStartRow As Integer, ByVal piCol As Integer) As Integer
            Dim lsValue As String = If(pvValue Is Nothing OrElse IsDBNull(pvValue), "", CStr(pvValue))
            For liR As Integer = Math.Max(0, piStartRow) To mlRows.Count - 1
                If String.Compare(CellText(liR, piCol), lsValue, StringComparison.OrdinalIgnoreCase) = 0 Then Return liR
            Next
            Return -1
        End Function

        ' Sets the columns piCol1..piCol2 (-1: the last) to the width of their widest text.
        Public Shadows Sub AutoSize(ByVal piCol1 As Integer, ByVal piCol2 As Integer)
            If piCol2 < 0 OrElse piCol2 >= mlCols.Count Then piCol2 = mlCols.Count - 1
            For liC As Integer = Math.Max(0, piCol1) To piCol2
                Dim liW As Integer = 0
                For liR As Integer = 0 To mlRows.Count - 1
                    If Not mlRows(liR).Hidden Then
                        liW = Math.Max(liW, TextRenderer.MeasureText(CellText(liR, liC), Font).Width)
                    End If
                Next
                mlCols(liC).Width = liW + 8
            Next
            UpdateScroll()
        End Sub

        ' The scrollable cells (fixed rows and columns left out) as comma-separated text lines.
        Public Sub SaveGrid(ByVal psFileName As String, ByVal pFormat As FileFormatEnum, ByVal pFlags As FileFlags, ByVal pEncoding As Encoding)
            ' pFormat and pFlags are not read here. The output is always comma-separated text of
            ' the scrollable cells, with fixed cells left out. The real grid writes in the format
            ' it is given and includes the fixed cells when the flags ask for them.
            Dim lsb As New StringBuilder()
            For liR As Integer = miFixedRows To mlRows.Count - 1
                For liC As Integer = miFixedCols To mlCols.Count - 1
                    If liC > miFixedCols Then lsb.Append(",")
                    Dim lsField As String = CellText(liR, liC)
                    If lsField.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
                        lsField = """" & Replace(lsField, """", """""") & """"
                    End If
                    lsb.Append(lsField)
                Next
                lsb.Append(vbCrLf)
            Next
            File.WriteAllText(MapPath(psFileName), lsb.ToString(), pEncoding)
        End Sub

        ' Replaces the scrollable rows by the lines of a comma-separated file (fixed rows stay).
        Public Sub LoadGrid(ByVal psFileName As String, ByVal pFormat As FileFormatEnum, ByVal pFlags As FileFlags, ByVal pEncoding As Encoding)
            ' pFormat and pFlags are not read here either. The file is always parsed as
            ' comma-separated text into the scrollable rows. The real grid reads the format it is
            ' given and follows the flags when deciding where the data goes.
            Dim llLines As List(Of List(Of String)) = ParseCsv(File.ReadAllText(MapPath(psFileName), pEncoding))
            Dim liMax As Integer = 0
            For Each llFields As List(Of String) In llLines
                liMax = Math.Max(liMax, llFields.Count)
            Next
            If miFixedCols + liMax > mlCols.Count Then Cols = miFixedCols + liMax
            mlRows.RemoveRange(miFixedRows, mlRows.Count - miFixedRows)
            For Each llFields As List(Of String) In llLines
                Dim loRow As FGRow = NewRow()
                mlRows.Add(loRow)
                For liJ As Integer = 0 To llFields.Count - 1
                    loRow.Cells(miFixedCols + liJ).Data = Coerce(miFixedCols + liJ, llFields(liJ))
                Next
            Next
            FixRowCol()
        End Sub

        Private Function NewRow() As FGRow
            Dim loRow As New FGRow()
            For liC As Integer = 1 To mlCols.Count
                loRow.Cells.Add(New FGCell())
            Next
            Return loRow
        End Function

        Private Function CellText(ByVal piRow As Integer, ByVal piCol As Integer) As String
            Dim lvData As Object = mlRows(piRow).Cells(piCol).Data
            If lvData Is Nothing OrElse IsDBNull(lvData) Then Return ""
            Return CStr(lvData)
        End Function

        Private Function CellAlign(ByVal piRow As Integer, ByVal piCol As Integer) As Integer
            Dim liAlign As Integer = mlRows(piRow).Cells(piCol).Align
            If liAlign < 0 AndAlso piRow < miFixedRows Then liAlign = mlCols(piCol).FixedAlign
            If liAlign < 0 Then liAlign = mlCols(piCol).Align
            If liAlign < 0 Then liAlign = ALIGN_GENERAL
            Return liAlign
        End Function

        Private Function Coerce(ByVal piCol As Integer, ByVal pvValue As Object) As Object
            Dim lType As Type = mlCols(piCol).DataType
            If lType Is Nothing OrElse pvValue Is Nothing OrElse IsDBNull(pvValue) Then Return pvValue
            If TypeOf pvValue Is String AndAlso CStr(pvValue) = "" Then Return Nothing
            If lType.IsInstanceOfType(pvValue) Then Return pvValue
            Try
                Return Convert.ChangeType(pvValue, lType)
            Catch
                Return pvValue
            End Try
        End Function

        Private Shared Function ToColor(ByVal pvValue As Object) As Color
            If TypeOf pvValue Is Color Then Return CType(pvValue, Color)
            If pvValue Is Nothing OrElse Not IsNumeric(pvValue) Then Return Color.Empty
            Return ColorTranslator.FromOle(CInt(pvValue))
        End Function

        ' Windows paths from the callers ("...\HT123456_A1.txt") get "/" on Linux.
        Private Shared Function MapPath(ByVal psPath As String) As String
            If Path.DirectorySeparatorChar = "/"c Then Return Replace(psPath, "\", "/")
            Return psPath
        End Function

        Private Shared Function ParseCsv(ByVal psText As String) As List(Of List(Of String))
            Dim llLines As New List(Of List(Of String))
            Dim llFields As New List(Of String)
            Dim lsb As New StringBuilder()
            Dim lbQuoted As Boolean = False
            Dim liI As Integer = 0
            While liI < psText.Length
                Dim lc As Char = psText(liI)
                If lbQuoted Then
                    If lc = """"c Then
                        If liI + 1 < psText.Length AndAlso psText(liI + 1) = """"c Then
                            lsb.Append(lc)
                            liI += 1
                        Else
                            lbQuoted = False
                        End If
                    Else
                        lsb.Append(lc)
                    End If
                ElseIf lc = """"c Then
                    lbQuoted = True
                ElseIf lc = ","c Then
                    llFields.Add(lsb.ToString())
                    lsb.Length = 0
                ElseIf lc = ControlChars.Cr OrElse lc = ControlChars.Lf Then
                    If lc = ControlChars.Cr AndAlso liI + 1 < psText.Length AndAlso psText(liI + 1) = ControlChars.Lf Then liI += 1
                    llFields.Add(lsb.ToString())
                    lsb.Length = 0
                    llLines.Add(llFields)
                    llFields = New List(Of String)
                Else
                    lsb.Append(lc)
                End If
                liI += 1
            End While
            If lsb.Length > 0 OrElse llFields.Count > 0 Then
                llFields.Add(lsb.ToString())
                llLines.Add(llFields)
            End If
            Return llLines
        End Function

#End Region

#Region "Cursor and scrolling"

        Public Property Row() As Integer
            Get
                Return miRow
            End Get
            Set(ByVal value As Integer)
                SetRowCol(Math.Max(-1, Math.Min(value, mlRows.Count - 1)), miCol)
            End Set
        End Property

        Public Property Col() As Integer
            Get
                Return miCol
            End Get
            Set(ByVal value As Integer)
                SetRowCol(miRow, Math.Max(-1, Math.Min(value, mlCols.Count - 1)))
            End Set
        End Property

        ' First scrollable row shown under the fixed rows.
        Public Property TopRow() As Integer
            Get
                Return miTopRow
            End Get
            Set(ByVal value As Integer)
                miTopRow = value
                UpdateScroll()
            End Set
        End Property

        Public Function RowIsVisible(ByVal piRow As Integer) As Boolean
            If piRow < 0 OrElse piRow >= mlRows.Count OrElse mlRows(piRow).Hidden Then Return False
            If piRow < miFixedRows Then Return True
            Return piRow >= miTopRow AndAlso piRow <= BottomRow()
        End Function

        ' Scrolls so that the row is shown.
        Public Sub ShowCell(ByVal piRow As Integer, ByVal piCol As Integer)
            ' piCol is ignored in this stub, so only vertical scrolling is done. The real grid
            ' also scrolls horizontally to bring the column into view.
            If piRow < miFixedRows OrElse piRow >= mlRows.Count Then Exit Sub
            If piRow < miTopRow Then
                TopRow = piRow
            Else
                While BottomRow() < piRow AndAlso miTopRow < piRow
                    miTopRow += 1
                End While
                UpdateScroll()
            End If
        End Sub

        Private Sub SetRowCol(ByVal piRow As Integer, ByVal piCol As Integer)
            If piRow = miRow AndAlso piCol = miCol Then Exit Sub
            miRow = piRow
            miCol = piCol
            Invalidate()
            Dim lRange As New CellRange()
            lRange.r1 = piRow : lRange.r2 = piRow
            lRange.c1 = piCol : lRange.c2 = piCol
            ' A cursor that left the grid (row -1, when the rows are cleared) is no current cell:
            ' no handler is told of it.
            If piRow >= 0 Then RaiseEvent AfterRowColChange(Me, New RangeEventArgs(lRange))
        End Sub

        ' Keeps the cursor inside the grid after a change of size.
        Private Sub FixRowCol()
            Dim liRow As Integer = miRow
            Dim liCol As Integer = miCol
            If liRow >= mlRows.Count Then liRow = mlRows.Count - 1
            If liCol >= mlCols.Count Then liCol = If(mlCols.Count > miFixedCols, mlCols.Count - 1, -1)
            UpdateScroll()
            Invalidate()
            SetRowCol(liRow, liCol)
        End Sub

        Private Function RowHeight() As Integer
            Return Math.Max(miRowHeightMin, Font.Height + 6)
        End Function

        ' Number of scrollable rows that fit under the fixed rows.
        Private Function PageRows() As Integer
            Dim liFixedH As Integer = 0
            For liR As Integer = 0 To miFixedRows - 1
                If Not mlRows(liR).Hidden Then liFixedH += RowHeight()
            Next
            Return Math.Max(1, (ClientSize.Height - liFixedH - If(mbHBar, mHScroll.Height, 0)) \ RowHeight())
        End Function

        ' Last scrollable row shown, hidden rows not counted.
        Private Function BottomRow() As Integer
            Dim liShown As Integer = 0
            Dim liLast As Integer = miTopRow - 1
            Dim liPage As Integer = PageRows()
            For liR As Integer = miTopRow To mlRows.Count - 1
                If Not mlRows(liR).Hidden Then
                    If liShown >= liPage Then Exit For
                    liShown += 1
                End If
                liLast = liR
            Next
            Return liLast
        End Function

        Private Sub UpdateScroll()
            If mbInScroll Then Exit Sub
            mbInScroll = True
            Try
                Dim llCols As List(Of Integer) = ScrollCols()
                Dim liFixedW As Integer = 0
                For liC As Integer = 0 To miFixedCols - 1
                    If Not mlCols(liC).Hidden Then liFixedW += ColWidth(liC)
                Next
                ' The horizontal bar takes room from the rows, so the vertical bar is weighed again once it shows.
                Dim liPage, liMaxLeft As Integer
                Dim lbNeed As Boolean
                mbHBar = False
                For liPass As Integer = 1 To 2
                    liPage = PageRows()
                    lbNeed = (mScrollBars And ScrollBars.Vertical) = ScrollBars.Vertical _
                        AndAlso mlRows.Count - miFixedRows > liPage
                    liMaxLeft = MaxLeft(llCols, ClientSize.Width - If(lbNeed, mVScroll.Width, 0) - liFixedW)
                    mbHBar = (mScrollBars And ScrollBars.Horizontal) = ScrollBars.Horizontal AndAlso liMaxLeft > 0
                Next
                Dim liMaxTop As Integer = Math.Max(miFixedRows, mlRows.Count - liPage)
                If miTopRow > liMaxTop Then miTopRow = liMaxTop
                If miTopRow < miFixedRows Then miTopRow = miFixedRows
                If lbNeed Then
                    mVScroll.Minimum = miFixedRows
                    mVScroll.Maximum = mlRows.Count - 1
                    mVScroll.LargeChange = liPage
                    mVScroll.SmallChange = 1
                    mVScroll.Value = miTopRow
                End If
                mVScroll.Visible = lbNeed
                Dim liLeft As Integer = llCols.FindIndex(Function(piCol) piCol >= miLeftCol)
                If Not mbHBar Then
                    liLeft = 0
                ElseIf liLeft < 0 OrElse liLeft > liMaxLeft Then
                    liLeft = liMaxLeft
                End If
                miLeftCol = If(llCols.Count > 0, llCols(liLeft), miFixedCols)
                If mbHBar Then
                    mHScroll.Minimum = 0
                    mHScroll.Maximum = liMaxLeft
                    mHScroll.LargeChange = 1
                    mHScroll.SmallChange = 1
                    mHScroll.Value = liLeft
                End If
                mHScroll.Visible = mbHBar
            Finally
                mbInScroll = False
            End Try
            Invalidate()
        End Sub

        Private Sub VScroll_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            If mbInScroll Then Exit Sub
            miTopRow = mVScroll.Value
            Invalidate()
        End Sub

        ' Shown scrollable columns; the horizontal bar's value is the index of the first one painted.
        Private Function ScrollCols() As List(Of Integer)
            Dim llCols As New List(Of Integer)
            For liC As Integer = miFixedCols To mlCols.Count - 1
                If Not mlCols(liC).Hidden Then llCols.Add(liC)
            Next
            Return llCols
        End Function

        ' Furthest index in plCols from which the remaining columns fit in piWidth (at least the last one shown).
        Private Function MaxLeft(ByVal plCols As List(Of Integer), ByVal piWidth As Integer) As Integer
            Dim liIx As Integer = plCols.Count
            Dim liW As Integer = 0
            While liIx > 0 AndAlso liW + ColWidth(plCols(liIx - 1)) <= piWidth
                liIx -= 1
                liW += ColWidth(plCols(liIx))
            End While
            Return Math.Max(0, Math.Min(liIx, plCols.Count - 1))
        End Function

        Private Sub HScroll_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            If mbInScroll Then Exit Sub
            miLeftCol = ScrollCols()(mHScroll.Value)
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            UpdateScroll()
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            UpdateScroll()
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            TopRow = miTopRow - Math.Sign(e.Delta) * 3
        End Sub

#End Region

#Region "Painting and mouse"

        ' Left edge and width of each column as painted (width 0: hidden or scrolled off to the left).
        Private Sub ColLayout(ByRef paLeft() As Integer, ByRef paWidth() As Integer)
            Dim liRight As Integer = ClientSize.Width - If(mVScroll.Visible, mVScroll.Width, 0)
            Dim liX As Integer = 0
            Dim liLast As Integer = -1
            ReDim paLeft(mlCols.Count - 1)
            ReDim paWidth(mlCols.Count - 1)
            For liC As Integer = 0 To mlCols.Count - 1
                paLeft(liC) = liX
                If Not mlCols(liC).Hidden AndAlso (liC < miFixedCols OrElse liC >= miLeftCol) Then
                    paWidth(liC) = ColWidth(liC)
                    liX += paWidth(liC)
                    liLast = liC
                End If
            Next
            If ExtendLastCol AndAlso liLast >= 0 AndAlso paLeft(liLast) + paWidth(liLast) < liRight Then
                paWidth(liLast) = liRight - paLeft(liLast)
            End If
        End Sub

        ' Rows as painted from the top: fixed rows, then scrollable rows from TopRow.
        Private Function PaintedRows() As List(Of Integer)
            Dim llRows As New List(Of Integer)
            Dim liY As Integer = 0
            For liR As Integer = 0 To mlRows.Count - 1
                If liR >= miFixedRows AndAlso liR < miTopRow Then Continue For
                If mlRows(liR).Hidden Then Continue For
                If liY >= ClientSize.Height - If(mbHBar, mHScroll.Height, 0) Then Exit For
                llRows.Add(liR)
                liY += RowHeight()
            Next
            Return llRows
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            Dim laLeft() As Integer = Nothing
            Dim laWidth() As Integer = Nothing
            Dim liH As Integer = RowHeight()
            Dim liY As Integer = 0
            g.Clear(BackColorBkg)
            ColLayout(laLeft, laWidth)
            Using loGridPen As New Pen(Color.LightGray), loFixedPen As New Pen(GridColorFixed)
                For Each liR As Integer In PaintedRows()
                    For liC As Integer = 0 To mlCols.Count - 1
                        If laWidth(liC) <= 0 Then Continue For
                        Dim lRect As New Rectangle(laLeft(liC), liY, laWidth(liC), liH)
                        Dim loCell As FGCell = mlRows(liR).Cells(liC)
                        Dim lbFixed As Boolean = liR < miFixedRows OrElse liC < miFixedCols
                        Dim lBack As Color = BackColor
                        Dim lFore As Color = ForeColor
                        If lbFixed Then
                            lBack = BackColorFixed
                            lFore = ForeColorFixed
                        ElseIf liR = miRow Then
                            lBack = BackColorSel
                            lFore = ForeColorSel
                        Else
                            If Not loCell.BackColor.IsEmpty Then
                                lBack = loCell.BackColor
                            ElseIf Not BackColorAlternate.IsEmpty AndAlso (liR - miFixedRows) Mod 2 = 1 Then
                                lBack = BackColorAlternate
                            End If
                            If Not loCell.ForeColor.IsEmpty Then lFore = loCell.ForeColor
                        End If
                        Using loBrush As New SolidBrush(lBack)
                            g.FillRectangle(loBrush, lRect)
                        End Using
                        Dim lsText As String = CellText(liR, liC)
                        Dim liAlign As Integer = CellAlign(liR, liC)
                        Dim lFlags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine _
                            Or TextFormatFlags.NoPrefix Or TextFormatFlags.EndEllipsis
                        If liAlign = ALIGN_GENERAL Then liAlign = If(IsNumeric(lsText), 7, 1)
                        If liAlign >= 6 Then
                            lFlags = lFlags Or TextFormatFlags.Right
                        ElseIf liAlign >= 3 Then
                            lFlags = lFlags Or TextFormatFlags.HorizontalCenter
                        End If
                        TextRenderer.DrawText(g, lsText, Font, Rectangle.Inflate(lRect, -2, 0), lFore, lFlags)
                        Dim loPen As Pen = If(lbFixed, loFixedPen, loGridPen)
                        g.DrawLine(loPen, lRect.Right - 1, lRect.Top, lRect.Right - 1, lRect.Bottom - 1)
                        g.DrawLine(loPen, lRect.Left, lRect.Bottom - 1, lRect.Right - 1, lRect.Bottom - 1)
                    Next
                    liY += liH
                Next
            End Using
        End Sub

        ' A click selects the scrollable row (and column) under the pointer; Click follows on mouse up.
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            ' This stub handles no keys, so the arrow keys and Page Up/Down leave the cursor where
            ' it is. In the real grid they move the cursor and raise AfterRowColChange. Here the
            ' cursor moves only by a click or by code.
            Dim laLeft() As Integer = Nothing
            Dim laWidth() As Integer = Nothing
            Dim liHitRow As Integer = -1
            Dim liHitCol As Integer = -1
            Focus()
            ColLayout(laLeft, laWidth)
            Dim llRows As List(Of Integer) = PaintedRows()
            Dim liIx As Integer = e.Y \ RowHeight()
            If e.Y >= 0 AndAlso liIx < llRows.Count Then liHitRow = llRows(liIx)
            For liC As Integer = 0 To mlCols.Count - 1
                If laWidth(liC) > 0 AndAlso e.X >= laLeft(liC) AndAlso e.X < laLeft(liC) + laWidth(liC) Then liHitCol = liC
            Next
            If liHitRow >= miFixedRows Then
                SetRowCol(liHitRow, If(liHitCol >= miFixedCols, liHitCol, miCol))
            End If
            MyBase.OnMouseDown(e)
        End Sub

#End Region

    End Class

End Namespace
