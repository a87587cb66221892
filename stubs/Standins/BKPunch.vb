Option Strict Off
Option Explicit On

' Stand-in for BKPunch.exe, the staff time clock that the floor map (fmTblInfo.CheckNoAndPunch, button 出勤打卡)
' starts from gBK35EXEPATH. It punches the user the POS last saved in the registry
' (SYS\ID\UserID, as for BKICCard; a first argument overrides it) and appends the punch to
' ..\DAT\BKPunch<yyyyMM>.Log from its folder, the file the day close (fmAP03.DailyClose) backs up from
' App.Path\..\DAT: "yyyy/MM/dd HH:mm:ss,UserID,IN|OUT", IN for the user's first punch of the day,
' then OUT and IN in turn.
Public Module bmBKPunch

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim lsUser As String = If(psArgs.Length > 0, psArgs(0), GetSetting("SYS", "ID", "UserID", ""))
        Dim lsDir As String = Path.GetFullPath(Path.Combine(ExeDir(), "..", "DAT"))
        Dim lsFile As String = Path.Combine(lsDir, "BKPunch" & Now.ToString("yyyyMM") & ".Log")
        Dim lsToday As String = Now.ToString("yyyy/MM/dd")
        Dim liCount As Integer = 0
        If lsUser = "" Then
            WriteLog("BKPunch.log", "ERR no user (registry SYS\ID\UserID is empty)")
            Return 1
        End If
        Directory.CreateDirectory(lsDir)
        If File.Exists(lsFile) Then
            liCount = File.ReadAllLines(lsFile).Count(Function(s) s.StartsWith(lsToday) AndAlso Split(s, ",").Length >= 3 AndAlso Split(s, ",")(1) = lsUser)
        End If
        File.AppendAllText(lsFile, Now.ToString("yyyy/MM/dd HH:mm:ss") & "," & lsUser & "," & If(liCount Mod 2 = 0, "IN", "OUT") & vbCrLf)
        Return 0
    End Function

End Module
