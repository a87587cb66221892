Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid.Classic

''' <summary>
''' Grid helpers: load the records of a query into a C1FlexGridClassic, reload one row, set the
''' header from a format string.
''' </summary>
Public Module GridFunc

    ''' <summary>Loads every record of the query (goFC) into the grid, one row each after the
    ''' fixed rows. A grid without a header row first gets the field names as header.</summary>
    Public Sub FGLoad(ByVal poGrid As C1FlexGridClassic, ByVal psSQL As String)
        Dim loRS As FitsRS
        Dim liRow As Integer
        On Error GoTo L1
        loRS = FitsDB.goFC.Execute(psSQL)
        PrepareGrid(poGrid, loRS)
        poGrid.Rows = poGrid.FixedRows
        Do Until loRS.EOF
            poGrid.Rows = poGrid.Rows + 1
            liRow = poGrid.Rows - 1
            SetRow(poGrid, liRow, loRS)
            loRS.MoveNext()
        Loop
        loRS.Close()
L0:
        Exit Sub
L1:
        ErrorProc("FGLoad")
        Resume L0
    End Sub

    ''' <summary>Writes the first record of the query into one grid row: the current row (arg 3
    ''' = 0) or row arg 3. With no record, nothing changes.</summary>
    Public Sub FGLoadRow(ByVal poGrid As C1FlexGridClassic, ByVal psSQL As String, ByVal piRow As Integer)
        Dim loRS As FitsRS
        Dim liRow As Integer
        On Error GoTo L1
        loRS = FitsDB.goFC.Execute(psSQL)
        If loRS.EOF Then GoTo L0
        liRow = If(piRow > 0, piRow, poGrid.Row)
        If liRow < poGrid.FixedRows Or liRow >= poGrid.Rows Then GoTo L0
        If poGrid.Cols < loRS.FieldCount Then poGrid.Cols = loRS.FieldCount
        SetRow(poGrid, liRow, loRS)
        loRS.Close()
L0:
        Exit Sub
L1:
        ErrorProc("FGLoadRow")
        Resume L0
    End Sub

    ''' <summary>Sets the header row from "cap1|cap2|..."; a leading &lt; / ^ / &gt; aligns the
    ''' column left / centre / right.</summary>
    Public Sub FGSetHeader(ByVal poGrid As C1FlexGridClassic, ByVal psHeader As String)
        Dim lsCaps() As String = Split(psHeader, "|")
        Dim lsCap As String
        poGrid.Cols = lsCaps.Length
        If poGrid.Rows < 1 Then poGrid.Rows = 1
        poGrid.FixedRows = 1
        For i As Integer = 0 To lsCaps.Length - 1
            lsCap = lsCaps(i)
            Select Case LeftFS(lsCap, 1)
                Case "<"
                    poGrid.ColAlignment(i) = CType(1, AlignmentSettings)
                    lsCap = Mid(lsCap, 2)
                Case "^"
                    poGrid.ColAlignment(i) = AlignmentSettings.flexAlignCenterCenter
                    lsCap = Mid(lsCap, 2)
                Case ">"
                    poGrid.ColAlignment(i) = AlignmentSettings.flexAlignRightCenter
                    lsCap = Mid(lsCap, 2)
            End Select
            poGrid(0, i) = lsCap
        Next
    End Sub

    Private Sub PrepareGrid(ByVal poGrid As C1FlexGridClassic, ByVal poRS As FitsRS)
        If poGrid.Cols < poRS.FieldCount Then poGrid.Cols = poRS.FieldCount
        If poGrid.Rows < 1 Or poGrid.FixedRows < 1 Then
            poGrid.Rows = 1
            poGrid.FixedRows = 1
            For i As Integer = 0 To poRS.FieldCount - 1
                poGrid(0, i) = poRS.FieldName(i)
            Next
        End If
    End Sub

    Private Sub SetRow(ByVal poGrid As C1FlexGridClassic, ByVal piRow As Integer, ByVal poRS As FitsRS)
        Dim lvValue As Object
        For i As Integer = 0 To poRS.FieldCount - 1
            lvValue = poRS(i)
            If IsDBNull(lvValue) Then lvValue = ""
            poGrid(piRow, i) = lvValue
        Next
    End Sub

End Module
