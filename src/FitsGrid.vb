Imports C1.Win.C1FlexGrid.Classic

''' <summary>
''' Wrapper of a C1FlexGridClassic grid: columns reached by index or by the names given in ColNames,
''' FormatString for the header captions ("&gt;" right, "^" centre), LoadRecordSet to fill it
''' from a FitsRS. Row 0 is the header row.
''' </summary>
Public Class FitsGrid
    Private moGrid As C1FlexGridClassic
    Private msColNames() As String = New String() {}

    Public Sub New(ByVal pGrid As C1FlexGridClassic)
        moGrid = pGrid
    End Sub

    Public Property Rows As Integer
        Get
            Return moGrid.Rows
        End Get
        Set(ByVal value As Integer)
            moGrid.Rows = value
        End Set
    End Property

    Public Property Row As Integer
        Get
            Return moGrid.Row
        End Get
        Set(ByVal value As Integer)
            moGrid.Row = value
        End Set
    End Property

    Public ReadOnly Property LastRow As Integer
        Get
            Return moGrid.Rows - 1
        End Get
    End Property

    Public ReadOnly Property LastCol As Integer
        Get
            Return moGrid.Cols - 1
        End Get
    End Property

    Public WriteOnly Property ExtendLastCol As Boolean
        Set(ByVal value As Boolean)
            moGrid.ExtendLastCol = value
        End Set
    End Property

    ''' <summary>Header captions, "|" between columns; a leading "&gt;" right-aligns, "^" centres the column.</summary>
    Public WriteOnly Property FormatString As String
        Set(ByVal value As String)
            Dim lsCaps() As String = Split(value, "|")
            Dim lsCap As String
            If moGrid.Rows < 1 Then moGrid.Rows = 1
            moGrid.Cols = lsCaps.Length
            For i As Integer = 0 To lsCaps.Length - 1
                lsCap = lsCaps(i)
                If lsCap.StartsWith(">") Then
                    moGrid.ColAlignment(i) = AlignmentSettings.flexAlignRightCenter
                    lsCap = Mid(lsCap, 2)
                ElseIf lsCap.StartsWith("^") Then
                    moGrid.ColAlignment(i) = AlignmentSettings.flexAlignCenterCenter
                    lsCap = Mid(lsCap, 2)
                ElseIf lsCap.StartsWith("<") Then
                    lsCap = Mid(lsCap, 2)
                End If
                moGrid(0, i) = lsCap
            Next
        End Set
    End Property

    ''' <summary>Names of the columns, "|" between them, used by Item and ColHidden.</summary>
    Public WriteOnly Property ColNames As String
        Set(ByVal value As String)
            msColNames = Split(value, "|")
        End Set
    End Property

    Private Function ColIndex(ByVal pvCol As Object) As Integer
        If TypeOf pvCol Is String Then
            For i As Integer = 0 To msColNames.Length - 1
                If String.Compare(msColNames(i), CStr(pvCol), True) = 0 Then Return i
            Next
            Throw New ArgumentException("FitsGrid: no column " & CStr(pvCol))
        End If
        Return CInt(pvCol)
    End Function

    Public WriteOnly Property ColHidden(ByVal pvCol As Object) As Boolean
        Set(ByVal value As Boolean)
            moGrid.ColHidden(ColIndex(pvCol)) = value
        End Set
    End Property

    Public WriteOnly Property FixedColAlign(ByVal pvCol As Object) As C1.Win.C1FlexGrid.TextAlignEnum
        Set(ByVal value As C1.Win.C1FlexGrid.TextAlignEnum)
            moGrid.FixedAlignment(ColIndex(pvCol)) = CType(CInt(value), AlignmentSettings)
        End Set
    End Property

    Default Public Property Item(ByVal piRow As Integer, ByVal pvCol As Object) As Object
        Get
            If piRow < 0 Then Return ""   'no cursor row (an emptied grid raises AfterRowColChange with row -1)
            Return moGrid(piRow, ColIndex(pvCol))
        End Get
        Set(ByVal value As Object)
            moGrid(piRow, ColIndex(pvCol)) = value
        End Set
    End Property

    ''' <summary>Fits the widths of columns piCol1..piCol2 (-1: up to the last) to their text.</summary>
    Public Sub AutoSize(ByVal piCol1 As Integer, ByVal piCol2 As Integer)
        moGrid.AutoSize(piCol1, piCol2)
    End Sub

    ''' <summary>Adds a row at the end; psText holds its cells with Tab between them.</summary>
    Public Sub AddRow(ByVal psText As String)
        moGrid.AddItem(psText)
    End Sub

    Public Sub RemoveRow(ByVal piRow As Integer)
        moGrid.RemoveItem(piRow)
    End Sub

    ''' <summary>
    ''' Replaces the rows under the header with the records of pRS, each field in the column of
    ''' the same name (ColNames). With pbHeader, or when no ColNames were given, the columns
    ''' become the fields of pRS with their names as captions.
    ''' </summary>
    Public Sub LoadRecordSet(ByVal pRS As FitsRS, ByVal pbHeader As Boolean)
        Dim liRow As Integer, liCol As Integer, lsName As String
        If pbHeader Or msColNames.Length = 0 Then
            ReDim msColNames(pRS.FieldCount - 1)
            moGrid.Rows = 1
            moGrid.Cols = pRS.FieldCount
            For i As Integer = 0 To pRS.FieldCount - 1
                msColNames(i) = pRS.FieldName(i)
                moGrid(0, i) = pRS.FieldName(i)
            Next
        End If
        moGrid.Rows = 1
        Do While Not pRS.EOF
            moGrid.Rows = moGrid.Rows + 1
            liRow = moGrid.Rows - 1
            For i As Integer = 0 To pRS.FieldCount - 1
                lsName = pRS.FieldName(i)
                liCol = Array.FindIndex(msColNames, Function(s) String.Compare(s, lsName, True) = 0)
                If liCol >= 0 AndAlso liCol < moGrid.Cols AndAlso Not IsDBNull(pRS(i)) Then moGrid(liRow, liCol) = pRS(i)
            Next
            pRS.MoveNext()
        Loop
    End Sub
End Class
