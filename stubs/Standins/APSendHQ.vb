Option Strict Off
Option Explicit On

' Stand-in for APSendHQ.exe, the head-office upload program that the day close (fmAP03.DailyClose) looks
' for in the program folder (it only checks that the file exists; the upload itself goes through
' FitsFTP). When started, it "sends" each file named in its arguments: copies it into the HQ folder
' beside it and records name and size in APSendHQ.log; a missing file is logged as an error.
Public Module bmAPSendHQ

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim lsDir As String = Here("HQ")
        Dim lsFile As String
        Dim liErr As Integer = 0
        Directory.CreateDirectory(lsDir)
        If psArgs.Length = 0 Then WriteLog("APSendHQ.log", "nothing to send")
        For Each lsArg As String In psArgs
            lsFile = MapPath(lsArg)
            If File.Exists(lsFile) Then
                File.Copy(lsFile, Path.Combine(lsDir, Path.GetFileName(lsFile)), True)
                WriteLog("APSendHQ.log", "SENT " & lsArg & " " & New FileInfo(lsFile).Length & " bytes")
            Else
                WriteLog("APSendHQ.log", "ERR not found " & lsArg)
                liErr += 1
            End If
        Next
        Return If(liErr = 0, 0, 1)
    End Function

End Module
