Option Strict Off
Option Explicit On

' Stand-in for ddpost.exe (C:\GoBK\ddpost.exe), the cloud upload of a day's sales that the day
' close (fmAP03.DailyClose) starts with the business date "yyyy-MM-dd" as its argument. It records the
' upload in ddpost.log beside it: the date and the number of uploads of that date so far, or the
' refusal of a missing or bad date.
Public Module bmDDPost

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim ldDate As Date
        Dim lsArg As String = If(psArgs.Length > 0, psArgs(0), "")
        Dim liCount As Integer = 0
        If Not Date.TryParseExact(lsArg, "yyyy-M-d", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, ldDate) Then
            WriteLog("ddpost.log", "ERR bad date '" & lsArg & "'")
            Return 1
        End If
        If File.Exists(Here("ddpost.log")) Then
            liCount = File.ReadAllLines(Here("ddpost.log")).Count(Function(s) s.Contains(" UPLOAD " & ldDate.ToString("yyyy-MM-dd")))
        End If
        WriteLog("ddpost.log", "UPLOAD " & ldDate.ToString("yyyy-MM-dd") & " #" & (liCount + 1))
        Return 0
    End Function

End Module
