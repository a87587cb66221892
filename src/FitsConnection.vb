Imports System.Data.Odbc

''' <summary>
''' A connection of the program's data layer, on System.Data.Odbc. New FitsConnection(connStr) opens
''' the ODBC connection string as given; IsOpen tells whether that worked. Execute runs a statement
''' and returns its rows as a FitsRS held in memory. Bad SQL raises an error for the caller's
''' On Error handler. Parameters live in xxPARAM (ParamID, ParamValue), codes in xxCODE
''' (CodeType, Code, Dscp), serial numbers in xxNO (NoType, NoKey, SeqNo).
''' </summary>
Public Class FitsConnection
    Private moCn As OdbcConnection
    Private moTrans As OdbcTransaction
    Private miTransLevel As Integer
    Private msConnStr As String
    Private msSQL As String = ""
    Private mbSQLPending As Boolean
    Private mdColumns As New Dictionary(Of String, Dictionary(Of String, Type))(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal psConnStr As String)
        ' The HR connections the code makes to a fixed SQL Server address (OLEDB, catalog Switch)
        ' go to the Switch database of the settings (SwitchConnectionString) instead.
        If InStr(psConnStr, "Provider=SQLOLEDB", CompareMethod.Text) > 0 Then psConnStr = bmMain.gSwitchConnStr
        msConnStr = psConnStr
        Try
            moCn = New OdbcConnection(psConnStr)
            moCn.Open()
        Catch ex As Exception
            WriteLog("FitsConnection: " & ex.Message)
            moCn = Nothing
        End Try
    End Sub

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return moCn IsNot Nothing AndAlso moCn.State = ConnectionState.Open
        End Get
    End Property

    Friend ReadOnly Property ConnectionString As String
        Get
            Return msConnStr
        End Get
    End Property

    Public Sub Close()
        If moCn Is Nothing Then Exit Sub
        If moTrans IsNot Nothing Then RollbackTrans()
        moCn.Close()
        moCn = Nothing
    End Sub

    ''' <summary>The kind of database, read from the driver named in the connection string.</summary>
    Public ReadOnly Property Dscp As DBType
        Get
            If InStr(msConnStr, "SQLite", CompareMethod.Text) > 0 Then Return DBType.SQLite
            If InStr(msConnStr, "Access", CompareMethod.Text) > 0 Or InStr(msConnStr, ".mdb", CompareMethod.Text) > 0 Then Return DBType.Access
            Return DBType.Postgres
        End Get
    End Property

    ''' <summary>Statement buffer: Execute("") or Execute() runs the statement set here since the last such run.</summary>
    Public Property SQL As String
        Get
            Return msSQL
        End Get
        Set(ByVal value As String)
            msSQL = value
            mbSQLPending = True
        End Set
    End Property

    ''' <summary>
    ''' Runs psSQL (or, when empty, the statement in SQL; an empty FitsRS when none is waiting).
    ''' Returns the rows as a FitsRS (empty for a statement without rows); piRecAffected gets the
    ''' number of rows changed (rows read for a query).
    ''' </summary>
    Public Function Execute(Optional ByVal psSQL As String = "", Optional ByRef piRecAffected As Integer = 0) As FitsRS
        If psSQL = "" Then
            If Not mbSQLPending Then Return New FitsRS()
            mbSQLPending = False
            psSQL = msSQL
        End If
        Return RunSQL(psSQL, Nothing, piRecAffected)
    End Function

    Public Function ExecuteSet(ByVal psSQL As String) As FitsRS
        Return Execute(psSQL)
    End Function

    ''' <summary>Runs a statement with ? placeholders filled from plValues, inside the open transaction.</summary>
    Friend Function RunSQL(ByVal psSQL As String, ByVal plValues As IList(Of Object), Optional ByRef piRecAffected As Integer = 0) As FitsRS
        If Not IsOpen Then Throw New InvalidOperationException("FitsConnection: not open")
        Dim lsNames() As String
        Dim llRows As New List(Of Object())
        Dim lvRow() As Object
        ' SQL Server's "SELECT TOP n ..." is "SELECT ... LIMIT n" here.
        Dim loTop = System.Text.RegularExpressions.Regex.Match(psSQL, "^\s*SELECT\s+TOP\s+(\d+)\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If loTop.Success Then psSQL = "SELECT " & psSQL.Substring(loTop.Length) & " LIMIT " & loTop.Groups(1).Value
        Using loCmd As New OdbcCommand(psSQL, moCn)
            loCmd.Transaction = moTrans
            If plValues IsNot Nothing Then
                For Each lv As Object In plValues
                    loCmd.Parameters.Add(MakeParam(lv))
                Next
            End If
            Using loRd As OdbcDataReader = loCmd.ExecuteReader()
                If loRd.FieldCount = 0 Then
                    piRecAffected = loRd.RecordsAffected
                    Return New FitsRS()
                End If
                ReDim lsNames(loRd.FieldCount - 1)
                For i As Integer = 0 To loRd.FieldCount - 1
                    lsNames(i) = loRd.GetName(i)
                Next
                Do While loRd.Read()
                    ReDim lvRow(loRd.FieldCount - 1)
                    loRd.GetValues(lvRow)
                    llRows.Add(lvRow)
                Loop
            End Using
        End Using
        piRecAffected = llRows.Count
        Return New FitsRS(lsNames, llRows)
    End Function

    Private Shared Function MakeParam(ByVal pv As Object) As OdbcParameter
        Dim loP As New OdbcParameter()
        If pv Is Nothing OrElse IsDBNull(pv) Then
            loP.Value = DBNull.Value
        ElseIf TypeOf pv Is Decimal OrElse TypeOf pv Is Double OrElse TypeOf pv Is Single Then
            ' Numbers go as text so that no scale is lost on the way; the database converts them.
            loP.OdbcType = OdbcType.VarChar
            loP.Value = CType(pv, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture)
        Else
            loP.Value = pv
        End If
        Return loP
    End Function

    ''' <summary>Names and .NET types of the columns of a table, in table order (cached).</summary>
    Friend Function TableColumns(ByVal psTable As String) As Dictionary(Of String, Type)
        Dim ldCols As Dictionary(Of String, Type) = Nothing
        If mdColumns.TryGetValue(psTable, ldCols) Then Return ldCols
        ldCols = New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
        Using loCmd As New OdbcCommand("SELECT * FROM " & psTable & " WHERE 1 = 0", moCn)
            loCmd.Transaction = moTrans
            Using loRd As OdbcDataReader = loCmd.ExecuteReader()
                For i As Integer = 0 To loRd.FieldCount - 1
                    If Not ldCols.ContainsKey(loRd.GetName(i)) Then ldCols.Add(loRd.GetName(i), loRd.GetFieldType(i))
                Next
            End Using
        End Using
        mdColumns(psTable) = ldCols
        Return ldCols
    End Function

    ''' <summary>
    ''' A value as the column type wants it: "" is 0 for a number and NULL for a date, a Date goes
    ''' into a text column as yyyy/MM/dd [HH:mm:ss], a text yyyyMMdd into a date column as that day.
    ''' </summary>
    Friend Shared Function ConvertTo(ByVal pv As Object, ByVal ptType As Type) As Object
        Dim ls As String
        If pv Is Nothing OrElse IsDBNull(pv) Then Return DBNull.Value
        If ptType Is Nothing Then Return pv
        Select Case Type.GetTypeCode(ptType)
            Case TypeCode.String
                If TypeOf pv Is Date Then Return DateText(CDate(pv))
                Return CStr(pv)
            Case TypeCode.Decimal, TypeCode.Double, TypeCode.Single, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Byte
                If TypeOf pv Is Boolean Then pv = If(CBool(pv), 1, 0)
                If TypeOf pv Is String Then
                    ls = Trim(CStr(pv))
                    If IsNumeric(ls) Then pv = CDec(ls) Else pv = Val(ls)
                End If
                Return Convert.ChangeType(pv, ptType)
            Case TypeCode.DateTime
                If TypeOf pv Is Date Then Return pv
                ls = Trim(CStr(pv))
                If ls = "" Then Return DBNull.Value
                Return ToDate(ls)
            Case TypeCode.Boolean
                If TypeOf pv Is String Then
                    ls = UCase(Trim(CStr(pv)))
                    Return (ls = "Y" Or ls = "1" Or ls = "T" Or ls = "TRUE")
                End If
                Return CBool(pv)
        End Select
        If ptType Is GetType(TimeSpan) Then
            If TypeOf pv Is Date Then Return CDate(pv).TimeOfDay
            ls = Trim(CStr(pv))
            If ls = "" Then Return DBNull.Value
            Return CDate(ls).TimeOfDay
        End If
        Return pv
    End Function

    Private Shared Function ToDate(ByVal ps As String) As Date
        If ps.Length = 8 AndAlso IsNumeric(ps) Then
            Return Date.ParseExact(ps, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
        End If
        Return CDate(ps)
    End Function

    Private Shared Function DateText(ByVal pd As Date) As String
        If pd.TimeOfDay.Ticks = 0 Then Return Format(pd, "yyyy/MM/dd")
        Return Format(pd, "yyyy/MM/dd HH:mm:ss")
    End Function

    '---------------- transactions: the statements of this connection run inside the open one

    Public Sub BeginTrans()
        If miTransLevel = 0 Then moTrans = moCn.BeginTransaction()
        miTransLevel += 1
    End Sub

    Public Sub CommitTrans()
        If miTransLevel = 0 Then Exit Sub
        miTransLevel -= 1
        If miTransLevel > 0 Then Exit Sub
        moTrans.Commit()
        moTrans = Nothing
    End Sub

    Public Sub RollbackTrans()
        miTransLevel = 0
        If moTrans Is Nothing Then Exit Sub
        Try
            moTrans.Rollback()
        Finally
            moTrans = Nothing
        End Try
    End Sub

    '---------------- parameters (xxPARAM)

    ''' <summary>True and pvValue filled when the xxPARAM row exists; else False, pvValue untouched.</summary>
    Public Function GetParamValue(ByVal psParamID As String, ByRef pvValue As Object) As Boolean
        Dim loRS As FitsRS
        loRS = RunSQL("SELECT ParamValue FROM xxPARAM WHERE upper(ParamID) = upper(?)", New Object() {psParamID})
        If loRS.EOF Then Return False
        pvValue = loRS(0) & ""
        Return True
    End Function

    ''' <summary>Value of an xxPARAM row, psDefault when there is none.</summary>
    Public Function Param(ByVal psParamID As String, Optional ByVal psDefault As String = "") As String
        Dim lvValue As Object = Nothing
        If GetParamValue(psParamID, lvValue) Then Return lvValue
        Return psDefault
    End Function

    Public Function get_Param(ByVal psParamID As String, Optional ByVal psDefault As String = "") As String
        Return Param(psParamID, psDefault)
    End Function

    ''' <summary>Writes an xxPARAM value (updates the row, adds it when missing). False on a failure.</summary>
    Public Function SetParamValue(ByVal psParamID As String, ByVal pvValue As Object) As Boolean
        Dim liRec As Integer
        On Error GoTo L1
        SetParamValue = False
        RunSQL("UPDATE xxPARAM SET ParamValue = ?, UpdDate = " & GetDateString & " WHERE upper(ParamID) = upper(?)", _
               New Object() {CStr(pvValue & ""), psParamID}, liRec)
        If liRec = 0 Then
            RunSQL("INSERT INTO xxPARAM (ParamID, ParamValue, UpdDate) VALUES (?, ?, " & GetDateString & ")", _
                   New Object() {psParamID, CStr(pvValue & "")})
        End If
        SetParamValue = True
L0:
        Exit Function
L1:
        WriteLog("SetParamValue " & psParamID & ": " & Err.Description)
        Resume L0
    End Function

    '---------------- codes (xxCODE)

    ''' <summary>True and psDscp filled when xxCODE has the code of that code type.</summary>
    Public Function GetCodeDscp(ByVal psCodeType As String, ByVal psCode As String, ByRef psDscp As Object) As Boolean
        Dim loRS As FitsRS
        loRS = RunSQL("SELECT Dscp FROM xxCODE WHERE upper(CodeType) = upper(?) AND Code = ?", New Object() {psCodeType, psCode & ""})
        If loRS.EOF Then Return False
        psDscp = loRS(0) & ""
        Return True
    End Function

    ''' <summary>Description of a code ("" when there is none).</summary>
    Public Function CodeDscp(ByVal psCodeType As String, ByVal psCode As String) As String
        Dim lvDscp As Object = ""
        If Not GetCodeDscp(psCodeType, psCode, lvDscp) Then Return ""
        Return lvDscp
    End Function

    ''' <summary>The code whose description is psDscp ("" when there is none).</summary>
    Public Function Code(ByVal psCodeType As String, ByVal psDscp As String) As String
        Dim loRS As FitsRS
        loRS = RunSQL("SELECT Code FROM xxCODE WHERE upper(CodeType) = upper(?) AND Dscp = ? ORDER BY Code", New Object() {psCodeType, psDscp & ""})
        If loRS.EOF Then Return ""
        Return loRS(0) & ""
    End Function

    '---------------- numbers

    ''' <summary>
    ''' Draws the next serial number of a kind (CK check, HP/PP/BO orders, US/UCARD card logs) for a
    ''' key (usually the date) from xxNO: piSeq gets 1, 2, 3 ... False when it cannot be drawn.
    ''' psSeqFea is left as the caller passed it.
    ''' </summary>
    Public Function GetNextXXNo(ByVal psNoType As String, ByVal pvKey As Object, ByRef piSeq As Integer, ByRef psSeqFea As Object) As Boolean
        Dim loRS As FitsRS
        On Error GoTo L1
        GetNextXXNo = False
        loRS = RunSQL("INSERT INTO xxNO (NoType, NoKey, SeqNo) VALUES (?, ?, 1)" & _
                      " ON CONFLICT (NoType, NoKey) DO UPDATE SET SeqNo = xxNO.SeqNo + 1 RETURNING SeqNo", _
                      New Object() {psNoType, CStr(pvKey & "")})
        piSeq = CInt(loRS(0))
        GetNextXXNo = True
L0:
        Exit Function
L1:
        WriteLog("GetNextXXNo " & psNoType & "/" & pvKey & ": " & Err.Description)
        Resume L0
    End Function

    ''' <summary>The RNo (serial) that the last INSERT of this connection produced.</summary>
    Public Function GetNewRNo() As Long
        Return CLng(RunSQL("SELECT lastval()", Nothing)(0))
    End Function

    '---------------- SQL text helpers

    ''' <summary>A date literal: '2024/01/31' (with the time when it has one), the form of gOPDate that the
    ''' text column PO_H.ShipDate holds; NULL when empty.</summary>
    Public Function QuotDate(ByVal pvDate As Object) As String
        Return bmBase.QuotDate(pvDate)
    End Function

    ''' <summary>The SQL expression for the database's current date and time.</summary>
    Public ReadOnly Property GetDateString As String
        Get
            Select Case Dscp
                Case DBType.Access : Return "Now()"
                Case DBType.SQLite : Return "datetime('now','localtime')"
            End Select
            Return "LOCALTIMESTAMP(0)"
        End Get
    End Property

    Public Function TableExists(ByVal psTable As String) As Boolean
        Return Not RunSQL("SELECT table_name FROM information_schema.tables WHERE lower(table_name) = lower(?)", New Object() {psTable}).EOF
    End Function

    ''' <summary>
    ''' Loads a comma separated text file into a table, one row a line. When the first line holds
    ''' column names of the table, it names the columns; otherwise the values fill the table's
    ''' columns in order. piOK / piErr get the lines written / refused. True when all were written.
    ''' </summary>
    Public Function LoadText(ByVal psFile As String, ByVal psTable As String, ByRef piOK As Integer, ByRef piErr As Integer) As Boolean
        Dim lsLines() As String, lsVals As List(Of String)
        Dim ldCols As Dictionary(Of String, Type), llNames As List(Of String)
        Dim liFirst As Integer = 0, lsSQL As String, llValues As List(Of Object)
        piOK = 0 : piErr = 0
        Try
            lsLines = IO.File.ReadAllLines(FSPath(psFile), System.Text.Encoding.Default)
            ldCols = TableColumns(psTable)
        Catch ex As Exception
            WriteLog("LoadText " & psFile & ": " & ex.Message)
            Return False
        End Try
        llNames = New List(Of String)(ldCols.Keys)
        If lsLines.Length > 0 Then
            lsVals = SplitCSV(lsLines(0))
            If lsVals.TrueForAll(Function(s) ldCols.ContainsKey(Trim(s))) Then
                llNames = lsVals.ConvertAll(Function(s) Trim(s))
                liFirst = 1
            End If
        End If
        For i As Integer = liFirst To lsLines.Length - 1
            If Trim(lsLines(i)) = "" Then Continue For
            lsVals = SplitCSV(lsLines(i))
            llValues = New List(Of Object)
            lsSQL = ""
            Try
                For j As Integer = 0 To Math.Min(lsVals.Count, llNames.Count) - 1
                    lsSQL &= If(j = 0, "", ", ") & llNames(j)
                    llValues.Add(ConvertTo(lsVals(j), ldCols(llNames(j))))
                Next
                lsSQL = "INSERT INTO " & psTable & " (" & lsSQL & ") VALUES (" & _
                        String.Join(", ", Enumerable.Repeat("?", llValues.Count)) & ")"
                RunSQL(lsSQL, llValues)
                piOK += 1
            Catch ex As Exception
                piErr += 1
                WriteLog("LoadText " & psTable & " line " & (i + 1) & ": " & ex.Message)
            End Try
        Next
        Return (piErr = 0)
    End Function

    Private Shared Function SplitCSV(ByVal psLine As String) As List(Of String)
        Dim llVals As New List(Of String), lsCur As New System.Text.StringBuilder
        Dim lbQuote As Boolean = False, lc As Char
        Dim i As Integer = 0
        Do While i < psLine.Length
            lc = psLine(i)
            If lbQuote Then
                If lc = """"c Then
                    If i + 1 < psLine.Length AndAlso psLine(i + 1) = """"c Then
                        lsCur.Append(lc) : i += 1
                    Else
                        lbQuote = False
                    End If
                Else
                    lsCur.Append(lc)
                End If
            ElseIf lc = """"c Then
                lbQuote = True
            ElseIf lc = ","c Then
                llVals.Add(lsCur.ToString()) : lsCur.Clear()
            Else
                lsCur.Append(lc)
            End If
            i += 1
        Loop
        llVals.Add(lsCur.ToString())
        Return llVals
    End Function

    ''' <summary>
    ''' Adds a row to xxAPLOG: ProgID, Remark = the action, LogMsg = the message, ActionID = today
    ''' as yyyyMMdd, with the user and POS. A failure is only written to the log file.
    ''' </summary>
    Public Sub WriteAPLog(ByVal psProgID As String, ByVal psAction As String, ByVal psMsg As String)
        On Error GoTo L1
        RunSQL("INSERT INTO xxAPLOG (UserID, LoginWS, ProgID, ActionID, LogMsg, Remark, FileDate)" & _
               " VALUES (?, ?, ?, ?, ?, ?, " & GetDateString & ")", _
               New Object() {gUserID & "", gPOSID & "", psProgID & "", Format(Now, "yyyyMMdd"), psMsg & "", psAction & ""})
L0:
        Exit Sub
L1:
        WriteLog("WriteAPLog: " & Err.Description)
        Resume L0
    End Sub
End Class
