''' <summary>
''' The program's global connections. The start opens goFC on the main database (FITSPOS) and
''' sets goFC_IDMENU, the connection the login uses, to the same connection.
''' </summary>
Public Module FitsDB
    Public goFC As FitsConnection
    Public goFC_IDMENU As FitsConnection
End Module

Namespace My
    Partial Class MyApplication
        Private moTKConnection As FitsConnection

        ''' <summary>
        ''' The HQ ticket database BHQ on the host of parameter TKHost (port TKHost_Port, else 5432),
        ''' opened on first use; host "S" or "(LOCAL)" means the main database. Nothing when it
        ''' cannot be opened.
        ''' </summary>
        Public ReadOnly Property TKConnection As FitsConnection
            Get
                Dim lsHost As String, lsPort As String = "", lsConn As String
                If moTKConnection IsNot Nothing AndAlso moTKConnection.IsOpen Then Return moTKConnection
                moTKConnection = Nothing
                If FitsDB.goFC Is Nothing OrElse Not FitsDB.goFC.IsOpen Then Return Nothing
                lsHost = FitsDB.goFC.Param("TKHost", "")
                If lsHost = "" Then Return Nothing
                If Not FitsDB.goFC.GetParamValue("TKHost_Port", lsPort) Then lsPort = "5432"
                lsConn = "DRIVER={PostgreSQL Unicode};DATABASE=BHQ;SERVER=" & lsHost & _
                  ";PORT=" & lsPort & ";UID=YOUR_USER;PWD=YOUR_PASSWORD;"
                If lsHost = "S" Or lsHost = "(LOCAL)" Then lsConn = FitsDB.goFC.ConnectionString
                Dim loCn As New FitsConnection(lsConn)
                If Not loCn.IsOpen Then Return Nothing
                moTKConnection = loCn
                Return moTKConnection
            End Get
        End Property
    End Class
End Namespace
