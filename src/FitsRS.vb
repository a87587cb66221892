''' <summary>
''' Recordset of the program's data layer: the rows of one query, held in memory (so several can be
''' open on one connection), read forward with EOF/MoveNext. rs("Field") or rs(index) gives the
''' value of the current row, DBNull where the column is NULL (as ADO did).
''' </summary>
Public Class FitsRS
    Private msNames() As String
    Private mdIndex As Dictionary(Of String, Integer)
    Private mlRows As List(Of Object())
    Private miPos As Integer

    Friend Sub New(ByVal psNames() As String, ByVal plRows As List(Of Object()))
        msNames = psNames
        mlRows = plRows
        miPos = 0
        mdIndex = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To msNames.Length - 1
            If Not mdIndex.ContainsKey(msNames(i)) Then mdIndex.Add(msNames(i), i)
        Next
    End Sub

    ''' <summary>An empty recordset (what a statement without rows gives).</summary>
    Friend Sub New()
        Me.New(New String() {}, New List(Of Object()))
    End Sub

    Public ReadOnly Property EOF As Boolean
        Get
            Return mlRows Is Nothing OrElse miPos >= mlRows.Count
        End Get
    End Property

    Public Sub MoveNext()
        If Not EOF Then miPos += 1
    End Sub

    Public Sub Close()
        mlRows = Nothing
    End Sub

    Public ReadOnly Property FieldCount As Integer
        Get
            Return msNames.Length
        End Get
    End Property

    Public ReadOnly Property FieldName(ByVal i As Integer) As String
        Get
            Return msNames(i)
        End Get
    End Property

    ''' <summary>Value of a field of the current row, by name (any case) or by index.</summary>
    Default Public ReadOnly Property Item(ByVal pvKey As Object) As Object
        Get
            If EOF Then Throw New InvalidOperationException("FitsRS: no current record (EOF)")
            Return mlRows(miPos)(FieldIndex(pvKey))
        End Get
    End Property

    Private Function FieldIndex(ByVal pvKey As Object) As Integer
        Dim i As Integer
        If TypeOf pvKey Is String Then
            If mdIndex.TryGetValue(CStr(pvKey), i) Then Return i
            Throw New ArgumentException("FitsRS: field not found: " & CStr(pvKey))
        End If
        i = CInt(pvKey)
        If i < 0 Or i >= msNames.Length Then Throw New ArgumentOutOfRangeException("FitsRS: field index " & i)
        Return i
    End Function

    ''' <summary>
    ''' Writes all rows to a CSV file (strings in double quotes); pbFieldNames puts the field names
    ''' first, pbAppend adds to an existing file. False when the file cannot be written.
    ''' </summary>
    Public Function WriteToCSV(ByVal psFile As String, Optional ByVal pbFieldNames As Boolean = False, Optional ByVal pbAppend As Boolean = False) As Boolean
        Dim loSW As IO.StreamWriter = Nothing
        Dim lsLine As String
        On Error GoTo L1
        WriteToCSV = False
        Dim loEnc As System.Text.Encoding = System.Text.Encoding.Default
        If loEnc.CodePage = 65001 Then loEnc = New System.Text.UTF8Encoding(False)
        loSW = New IO.StreamWriter(FSPath(psFile), pbAppend, loEnc)
        If pbFieldNames Then loSW.WriteLine(String.Join(",", msNames))
        For Each lvRow As Object() In mlRows
            lsLine = ""
            For i As Integer = 0 To lvRow.Length - 1
                If i > 0 Then lsLine &= ","
                lsLine &= CSVValue(lvRow(i))
            Next
            loSW.WriteLine(lsLine)
        Next
        WriteToCSV = True
L0:
        On Error Resume Next
        If loSW IsNot Nothing Then loSW.Close()
        Exit Function
L1:
        WriteLog("FitsRS.WriteToCSV " & psFile & ": " & Err.Description)
        Resume L0
    End Function

    Private Shared Function CSVValue(ByVal pv As Object) As String
        If pv Is Nothing OrElse IsDBNull(pv) Then Return ""
        If TypeOf pv Is String Then Return """" & Replace(CStr(pv), """", """""") & """"
        If TypeOf pv Is Date Then
            If CDate(pv).TimeOfDay.Ticks = 0 Then Return Format(pv, "yyyy/MM/dd")
            Return Format(pv, "yyyy/MM/dd HH:mm:ss")
        End If
        If TypeOf pv Is IFormattable Then Return CType(pv, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture)
        Return pv.ToString()
    End Function
End Class
