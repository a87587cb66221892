Option Strict Off
Option Explicit On

''' <summary>
''' Database helpers of the framework: the shared SQL buffer vSQL, the application log table
''' xxAPLOG, xxPARAM and xxCODE look-ups, message texts. New SQL here runs with ? parameters through
''' FitsConnection.RunSQL on goFC (or on the connection passed in).
''' </summary>
Public Module bmADODB

    ''' <summary>The shared SQL text buffer.</summary>
    Public vSQL As String = ""
    ''' <summary>Records affected, filled by goFC.Execute(vSQL, vRecAffected).</summary>
    Public vRecAffected As Integer = 0

    ''' <summary>Writes one row to xxAPLOG through FitsConnection.WriteAPLog (ProgID = arg 1, Remark =
    ''' arg 2 (the action), LogMsg = arg 3, ActionID = today as yyyyMMdd) on arg 4 (Nothing = goFC),
    ''' and to the log file. Never raises.</summary>
    Public Sub WriteAPLog(ByVal psProgID As String, ByVal psAction As String, ByVal psMsg As String, Optional ByVal poConn As FitsConnection = Nothing)
        WriteLog("APLOG " & psProgID & " " & psAction & " " & psMsg)
        If poConn Is Nothing Then poConn = FitsDB.goFC
        If poConn Is Nothing Then Exit Sub
        poConn.WriteAPLog(psProgID, psAction, psMsg)
    End Sub

    ''' <summary>Value of an xxPARAM parameter (ByRef arg 2); False when it does not exist. Arg 3:
    ''' the connection, Nothing = goFC.</summary>
    Public Function GetParamValue(ByVal psParamID As String, ByRef psValue As String, Optional ByVal poConn As FitsConnection = Nothing) As Boolean
        Dim loConn As FitsConnection = If(poConn, FitsDB.goFC)
        Return CBool(loConn.GetParamValue(psParamID, psValue))
    End Function

    ''' <summary>Dscp (ByRef arg 3) and Remark (ByRef arg 4) of the xxCODE row CodeType = arg 1,
    ''' Code = arg 2; False when there is no such row. Arg 5: the connection, Nothing = goFC.</summary>
    Public Function GetCodeDscp(ByVal psCodeType As String, ByVal psCode As String, ByRef psDscp As String, ByRef psRemark As String, Optional ByVal poConn As FitsConnection = Nothing) As Boolean
        Dim loRS As FitsRS = ParamQuery(poConn, "SELECT Dscp, Remark FROM xxCODE WHERE CodeType = ? AND Code = ?", psCodeType, psCode)
        If loRS.EOF Then Return False
        psDscp = NzStr(loRS(0))
        psRemark = NzStr(loRS(1))
        Return True
    End Function

    ''' <summary>Message text of an id (no message file: the id itself through _T), with %1..%3
    ''' replaced by args 2..4.</summary>
    Public Function IDMsg(ByVal psMsgID As String, Optional ByVal ps1 As String = "", Optional ByVal ps2 As String = "", Optional ByVal ps3 As String = "") As String
        Dim lsMsg As String = _T(psMsgID)
        lsMsg = Replace(lsMsg, "%1", ps1)
        lsMsg = Replace(lsMsg, "%2", ps2)
        lsMsg = Replace(lsMsg, "%3", ps3)
        Return lsMsg
    End Function

#Region "Parameterised SQL"
    ''' <summary>Rows of a query with ? parameters (values in the order of the ?), on arg 1
    ''' (Nothing = goFC), inside its open transaction.</summary>
    Friend Function ParamQuery(ByVal poConn As FitsConnection, ByVal psSQL As String, ByVal ParamArray pvArgs() As Object) As FitsRS
        Dim loConn As FitsConnection = If(poConn, FitsDB.goFC)
        Return loConn.RunSQL(psSQL, pvArgs)
    End Function

    ''' <summary>Runs a statement with ? parameters; returns the records affected.</summary>
    Friend Function ParamExecute(ByVal poConn As FitsConnection, ByVal psSQL As String, ByVal ParamArray pvArgs() As Object) As Integer
        Dim liRec As Integer = 0
        Dim loConn As FitsConnection = If(poConn, FitsDB.goFC)
        loConn.RunSQL(psSQL, pvArgs, liRec)
        Return liRec
    End Function
#End Region

End Module
