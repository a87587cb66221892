Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' Framework helpers of the program (VB6-style): captions, SQL quoting, text and number
''' formatting, log files, paths, starting outside programs, messages and the customer display.
''' Every file path goes through FSPath, so Windows paths (C:\CTK, App.Path &amp; "\..\DAT") work on
''' Linux too.
''' </summary>
Public Module bmBase

    Public gUserID As String = ""
    Public gGrpID As String = ""
    Public gAmtFmt As String = "#,##0"
    ''' <summary>SQL text of the current time, appended to SQL as is (PostgreSQL).</summary>
    Public gGetDate As String = "LOCALTIMESTAMP(0)"
    Public gCustName As String = ""
    Public gCorpName As String = ""
    Public vMsg As String = ""

    Private ReadOnly mCI As CultureInfo = CultureInfo.InvariantCulture

#Region "Text"
    ''' <summary>Caption text: no caption file is used, so the text comes back as given.</summary>
    Public Function _T(ByVal psText As String, Optional ByVal psDefault As String = "") As String
        If psText Is Nothing Then Return ""
        Return psText
    End Function

    ''' <summary>SQL string literal, quotes doubled. Arg 2 (N-prefix in the SQL Server days) is not
    ''' needed on the Unicode PostgreSQL database.</summary>
    Public Function QuotStr(ByVal pvText As Object, Optional ByVal pbUnicode As Boolean = True) As String
        Return "'" & Replace(NzStr(pvText), "'", "''") & "'"
    End Function

    ''' <summary>SQL date literal 'yyyy/MM/dd' (with the time when it has one), as
    ''' FitsConnection.QuotDate writes it. Empty gives NULL. Arg 2, when not empty, is a FormatFS
    ''' format for the literal.</summary>
    Public Function QuotDate(ByVal pvDate As Object, Optional ByVal psFmt As String = "") As String
        Dim ldDate As Date
        If NzStr(pvDate).Trim = "" Then Return "NULL"
        If Not ToDateFS(pvDate, ldDate) Then Return QuotStr(pvDate)
        If psFmt Is Nothing OrElse psFmt = "" Then
            If ldDate.TimeOfDay.Ticks = 0 Then Return "'" & ldDate.ToString("yyyy/MM/dd", mCI) & "'"
            Return "'" & ldDate.ToString("yyyy/MM/dd HH:mm:ss", mCI) & "'"
        End If
        Return "'" & FormatFS(ldDate, psFmt) & "'"
    End Function

    ''' <summary>Val that takes Nothing, DBNull and "" as 0 and ignores thousands separators.</summary>
    Public Function ValFS(ByVal pvValue As Object) As Double
        Dim lsText As String = NzStr(pvValue).Trim
        If lsText = "" Then Return 0
        lsText = Replace(lsText, ",", "")
        Return Val(lsText)
    End Function

    ''' <summary>Left that takes Nothing and DBNull as "" (counted in characters, as the callers
    ''' compare with texts of the same character length, e.g. LeftFS(x, 4) = "訂單提貨").</summary>
    Public Function LeftFS(ByVal pvText As Object, ByVal piLen As Integer) As String
        Dim lsText As String = NzStr(pvText)
        If piLen <= 0 Then Return ""
        If piLen >= lsText.Length Then Return lsText
        Return lsText.Substring(0, piLen)
    End Function

    ''' <summary>Right that takes Nothing and DBNull as "" (counted in characters).</summary>
    Public Function RightFS(ByVal pvText As Object, ByVal piLen As Integer) As String
        Dim lsText As String = NzStr(pvText)
        If piLen <= 0 Then Return ""
        If piLen >= lsText.Length Then Return lsText
        Return lsText.Substring(lsText.Length - piLen)
    End Function

    ''' <summary>VB6 Format: date formats in VB6 tokens (YYYY, MM, DD, hh/HH, mm after hh or
    ''' before ss = minutes, nn, ss/SS), number formats (#,##0, 000 ...). Dates may come as
    ''' Date or as text (2024/01/15, 20240115, 20240115123000). Nothing/DBNull give "".</summary>
    Public Function FormatFS(ByVal pvValue As Object, ByVal psFmt As String) As String
        If pvValue Is Nothing OrElse IsDBNull(pvValue) Then Return ""
        If psFmt Is Nothing OrElse psFmt = "" Then Return NzStr(pvValue)
        If IsDateFormat(psFmt) Then
            Dim ldDate As Date
            If Not ToDateFS(pvValue, ldDate) Then Return NzStr(pvValue)
            Return ldDate.ToString(ConvertDateFmt(psFmt), mCI)
        End If

        Dim lsText As String
        If TypeOf pvValue Is String Then
            lsText = CStr(pvValue).Replace(",", "").Trim
            If lsText = "" Then Return ""
            If Not IsNumeric(lsText) Then Return CStr(pvValue)
        End If
        Try
            Return CDec(pvValue).ToString(psFmt, mCI)
        Catch
            Return CDbl(pvValue).ToString(psFmt, mCI)
        End Try
    End Function

    Private Function IsDateFormat(ByVal psFmt As String) As Boolean
        For Each c As Char In psFmt
            If "yYmMdDhHnNsS".IndexOf(c) >= 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>VB6 date format tokens to a .NET custom date format.</summary>
    Private Function ConvertDateFmt(ByVal psFmt As String) As String
        Dim lsOut As New StringBuilder
        Dim i As Integer = 0, n As Integer
        Dim lc As Char
        Dim lbAfterHour As Boolean = False
        Do While i < psFmt.Length
            lc = Char.ToLowerInvariant(psFmt(i))
            If "ymdhns".IndexOf(lc) < 0 Then
                lsOut.Append("\"c).Append(psFmt(i))
                i += 1
                Continue Do
            End If
            n = 1
            Do While i + n < psFmt.Length AndAlso Char.ToLowerInvariant(psFmt(i + n)) = lc
                n += 1
            Loop
            Select Case lc
                Case "y"c
                    lsOut.Append(If(n >= 3, "yyyy", "yy"))
                    lbAfterHour = False
                Case "m"c
                    If lbAfterHour OrElse NextTokenIs(psFmt, i + n, "s"c) Then
                        lsOut.Append(If(n = 1, "%m", "mm"))
                    Else
                        lsOut.Append(If(n = 1, "%M", New String("M"c, Math.Min(n, 4))))
                    End If
                    lbAfterHour = False
                Case "n"c
                    lsOut.Append(If(n = 1, "%m", "mm"))
                    lbAfterHour = False
                Case "d"c
                    lsOut.Append(If(n = 1, "%d", New String("d"c, Math.Min(n, 4))))
                    lbAfterHour = False
                Case "h"c
                    lsOut.Append(If(n = 1, "%H", "HH"))
                    lbAfterHour = True
                Case "s"c
                    lsOut.Append(If(n = 1, "%s", "ss"))
                    lbAfterHour = False
            End Select
            i += n
        Loop
        ' "%" is only needed for a format of one single token
        Dim lsFmt As String = lsOut.ToString
        If lsFmt.Length > 2 Then lsFmt = lsFmt.Replace("%", "")
        Return lsFmt
    End Function

    Private Function NextTokenIs(ByVal psFmt As String, ByVal piFrom As Integer, ByVal pcToken As Char) As Boolean
        For j As Integer = piFrom To psFmt.Length - 1
            Dim lc As Char = Char.ToLowerInvariant(psFmt(j))
            If "ymdhns".IndexOf(lc) >= 0 Then Return lc = pcToken
        Next
        Return False
    End Function

    ''' <summary>A date from a Date or a text (any date text IsDate takes, or digits yyyyMMdd,
    ''' yyMMdd, yyyyMMddHHmmss).</summary>
    Friend Function ToDateFS(ByVal pvValue As Object, ByRef pdDate As Date) As Boolean
        If pvValue Is Nothing OrElse IsDBNull(pvValue) Then Return False
        If TypeOf pvValue Is Date Then pdDate = CDate(pvValue) : Return True
        Dim lsText As String = NzStr(pvValue).Trim
        If lsText = "" Then Return False
        Dim lsFmt As String = ""
        If lsText.Length >= 6 AndAlso lsText.All(Function(c) Char.IsDigit(c)) Then
            Select Case lsText.Length
                Case 6 : lsFmt = "yyMMdd"
                Case 8 : lsFmt = "yyyyMMdd"
                Case 12 : lsFmt = "yyyyMMddHHmm"
                Case 14 : lsFmt = "yyyyMMddHHmmss"
            End Select
            If lsFmt <> "" Then Return Date.TryParseExact(lsText, lsFmt, mCI, DateTimeStyles.None, pdDate)
        End If
        If Date.TryParse(lsText, mCI, DateTimeStyles.None, pdDate) Then Return True
        If IsDate(lsText) Then pdDate = CDate(lsText) : Return True
        Return False
    End Function

    ''' <summary>VB6 CVDate: the date of a Date or date text; raises on text that is no date.</summary>
    Public Function CVDate(ByVal pvValue As Object) As Date
        Dim ldDate As Date
        If ToDateFS(pvValue, ldDate) Then Return ldDate
        Return CDate(pvValue)
    End Function

    ''' <summary>Day of month (DateAndTime.Day; declared here so that Day(gOPDate) is not taken for
    ''' the enum System.Windows.Forms.Day).</summary>
    Public Function Day(ByVal pvDate As Object) As Integer
        Return CVDate(pvDate).Day
    End Function

    Friend Function NzStr(ByVal pvValue As Object) As String
        If pvValue Is Nothing OrElse IsDBNull(pvValue) Then Return ""
        Return CStr(pvValue)
    End Function
#End Region

#Region "Paths and files"
    ''' <summary>Maps a Windows path for this platform: on Linux "\" becomes "/" and a leading
    ''' drive "X:" becomes gDriveRoot/X. On Windows the path is returned unchanged.</summary>
    Public Function FSPath(ByVal psPath As String) As String
        If psPath Is Nothing Then Return ""
        If Path.DirectorySeparatorChar = "\"c Then Return psPath
        Dim lsPath As String = psPath.Replace("\"c, "/"c)
        If lsPath.Length >= 2 AndAlso lsPath(1) = ":"c AndAlso Char.IsLetter(lsPath(0)) Then
            Dim lsRoot As String = NzStr(bmMain.gDriveRoot).TrimEnd("/"c)
            lsPath = lsRoot & "/" & Char.ToUpperInvariant(lsPath(0)) & lsPath.Substring(2)
        End If
        Return MatchCase(lsPath)
    End Function

    ''' <summary>Windows names are case-blind: a missing name takes the case of the one that
    ''' exists beside it (OUT.txt for Out.txt), folder by folder.</summary>
    Private Function MatchCase(ByVal psPath As String) As String
        If psPath = "" OrElse File.Exists(psPath) OrElse Directory.Exists(psPath) Then Return psPath
        Dim lsDir As String = Path.GetDirectoryName(psPath)
        Dim lsName As String = Path.GetFileName(psPath)
        If String.IsNullOrEmpty(lsDir) OrElse lsName = "" Then Return psPath
        lsDir = MatchCase(lsDir)
        If Directory.Exists(lsDir) Then
            For Each lsEntry As String In Directory.GetFileSystemEntries(lsDir)
                If String.Equals(Path.GetFileName(lsEntry), lsName, StringComparison.OrdinalIgnoreCase) Then Return lsEntry
            Next
        End If
        Return Path.Combine(lsDir, lsName)
    End Function

    ' The VB file functions the code calls with Windows paths, through FSPath.
    Public Sub Kill(ByVal psFile As String)
        FileSystem.Kill(FSPath(psFile))
    End Sub

    Public Sub FileCopy(ByVal psSource As String, ByVal psDest As String)
        FileSystem.FileCopy(FSPath(psSource), FSPath(psDest))
    End Sub

    Public Sub MkDir(ByVal psDir As String)
        FileSystem.MkDir(FSPath(psDir))
    End Sub

    Public Sub ChDir(ByVal psDir As String)
        FileSystem.ChDir(FSPath(psDir))
    End Sub

    Public Function FileDateTime(ByVal psFile As String) As Date
        Return FileSystem.FileDateTime(FSPath(psFile))
    End Function

    Public Function Dir(ByVal psPattern As String) As String
        Return FileSystem.Dir(FSPath(psPattern))
    End Function

    Public Function Dir() As String
        Return FileSystem.Dir()
    End Function

    ' VB's Format: a String that holds a number or a date is formatted as one, as the code expects
    ' (frmDate.DatePicked "yyyy/MM/dd" ...); Mono's run-time gives back the style itself for any String.
    Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
        If TypeOf Expression Is String AndAlso Style <> "" Then
            If IsNumeric(Expression) Then Return Strings.Format(CDbl(Expression), Style)
            If IsDate(Expression) Then Return Strings.Format(CDate(Expression), Style)
        End If
        Return Strings.Format(Expression, Style)
    End Function

    Public Function FileExists(ByVal psFile As String) As Boolean
        If psFile Is Nothing OrElse psFile = "" Then Return False
        Return File.Exists(FSPath(psFile))
    End Function

    Public Function DirExists(ByVal psDir As String) As Boolean
        If psDir Is Nothing OrElse psDir = "" Then Return False
        Return Directory.Exists(FSPath(psDir))
    End Function

    ''' <summary>The path with one trailing separator (arg 2, default "\").</summary>
    Public Function AddBackslash(ByVal psPath As String, Optional ByVal psSep As String = "\") As String
        If psPath Is Nothing Then psPath = ""
        If psPath = "" Then Return psPath
        If psPath.EndsWith("\") OrElse psPath.EndsWith("/") Then Return psPath
        Return psPath & psSep
    End Function

    ''' <summary>Extension without the dot.</summary>
    Public Function GetFileExt(ByVal psFile As String) As String
        Dim liSep As Integer = LastSep(psFile)
        Dim liDot As Integer = psFile.LastIndexOf("."c)
        If liDot <= liSep Then Return ""
        Return psFile.Substring(liDot + 1)
    End Function

    ''' <summary>The path without its extension (folder kept).</summary>
    Public Function GetFileNameNoExt(ByVal psFile As String) As String
        Dim liSep As Integer = LastSep(psFile)
        Dim liDot As Integer = psFile.LastIndexOf("."c)
        If liDot <= liSep Then Return psFile
        Return psFile.Substring(0, liDot)
    End Function

    ''' <summary>The folder part of a file path, without the trailing separator.</summary>
    Public Function GetPath(ByVal psFile As String) As String
        Dim liSep As Integer = LastSep(psFile)
        If liSep < 0 Then Return ""
        Return psFile.Substring(0, liSep)
    End Function

    Private Function LastSep(ByVal psFile As String) As Integer
        Return Math.Max(psFile.LastIndexOf("\"c), psFile.LastIndexOf("/"c))
    End Function
#End Region

#Region "Log"
    ''' <summary>Folder of the log files: App.Path\..\LOG.</summary>
    Friend Function LogDir() As String
        Return FSPath(App.Path & "\..\LOG")
    End Function

    ''' <summary>Appends a time-stamped line to the day's log (App.Path\..\LOG\AP03_yyyyMMdd.log)
    ''' or to the file named in arg 2. Never raises.</summary>
    Public Sub WriteLog(ByVal psMsg As String, Optional ByVal psFile As String = "")
        Dim lsFile As String
        Try
            If psFile Is Nothing OrElse psFile = "" Then
                lsFile = Path.Combine(LogDir(), App.EXEName & "_" & Now.ToString("yyyyMMdd", mCI) & ".log")
            Else
                lsFile = FSPath(psFile)
            End If
            Dim lsDir As String = Path.GetDirectoryName(lsFile)
            If lsDir <> "" AndAlso Not Directory.Exists(lsDir) Then Directory.CreateDirectory(lsDir)
            File.AppendAllText(lsFile, Now.ToString("yyyy/MM/dd HH:mm:ss", mCI) & " " & psMsg & vbCrLf, New UTF8Encoding(False))
        Catch
        End Try
    End Sub

    ''' <summary>Writes the current VB error (Err) with the procedure name to the day's log and to
    ''' the error log (App.Path\..\LOG\AP03_ERR_yyyyMMdd.log). Arg 2 is extra text.</summary>
    Public Sub ErrorSave(ByVal psProcName As String, Optional ByVal psMsg As String = "")
        Dim lsMsg As String = ErrText(psProcName, psMsg)
        WriteLog(lsMsg)
        WriteLog(lsMsg, Path.Combine(LogDir(), App.EXEName & "_ERR_" & Now.ToString("yyyyMMdd", mCI) & ".log"))
    End Sub

    ''' <summary>Logs the current VB error like ErrorSave and shows it.</summary>
    Public Sub ErrorProc(ByVal psProcName As String)
        Dim lsMsg As String = ErrText(psProcName, "")
        WriteLog(lsMsg)
        WriteLog(lsMsg, Path.Combine(LogDir(), App.EXEName & "_ERR_" & Now.ToString("yyyyMMdd", mCI) & ".log"))
        Try
            frmMsg.ShowMsg(lsMsg)
        Catch
        End Try
    End Sub

    Private Function ErrText(ByVal psProcName As String, ByVal psMsg As String) As String
        Dim lsMsg As String = psProcName & " Error " & Err.Number & ": " & Err.Description
        If Err.Erl > 0 Then lsMsg &= " (line " & Err.Erl & ")"
        If psMsg IsNot Nothing AndAlso psMsg <> "" Then lsMsg &= " " & psMsg
        Return lsMsg
    End Function

    ''' <summary>Shows a whole text file (log, error list) in the message box's scrolling text box, its end in view.</summary>
    Public Sub OpenTxtFile(ByVal psFile As String)
        If Not FileExists(psFile) Then
            frmMsg.ShowMsg(_T("沒找到檔案:") & psFile)
            Exit Sub
        End If
        frmMsg.ShowText(File.ReadAllText(FSPath(psFile)), psFile)
    End Sub
#End Region

#Region "Programs"
    ''' <summary>Starts a program without waiting (arg 3 > 0: waits up to that many seconds). A
    ''' relative name is looked up in App.Path first. A .exe on Linux runs through mono.</summary>
    Public Sub StartProg(ByVal psExe As String, ByVal psArgs As String, Optional ByVal piWait As Integer = 0)
        Try
            Dim loProc As Process = StartProcess(psExe, psArgs)
            If piWait > 0 AndAlso loProc IsNot Nothing Then loProc.WaitForExit(piWait * 1000)
        Catch ex As Exception
            WriteLog("StartProg " & psExe & " " & psArgs & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>Runs a command line and waits until it ends (piTimeOut seconds, 0 = no limit),
    ''' keeping the screen painted. piStyle (window style) has no use here.</summary>
    Public Sub ShellAndWait(ByVal psCmd As String, ByVal piStyle As Integer, ByVal piTimeOut As Integer)
        Dim lsExe As String = psCmd.Trim, lsArgs As String = ""
        Dim liPos As Integer
        If lsExe.StartsWith("""") Then
            liPos = lsExe.IndexOf(""""c, 1)
            If liPos > 0 Then lsArgs = lsExe.Substring(liPos + 1).Trim : lsExe = lsExe.Substring(1, liPos - 1)
        Else
            liPos = lsExe.ToLowerInvariant.IndexOf(".exe ")
            If liPos > 0 Then lsArgs = lsExe.Substring(liPos + 5).Trim : lsExe = lsExe.Substring(0, liPos + 4)
        End If
        Try
            Dim loProc As Process = StartProcess(lsExe, lsArgs)
            Dim loWatch As Stopwatch = Stopwatch.StartNew
            Do Until loProc.HasExited
                Application.DoEvents()
                Threading.Thread.Sleep(50)
                If piTimeOut > 0 AndAlso loWatch.Elapsed.TotalSeconds > piTimeOut Then Exit Do
            Loop
        Catch ex As Exception
            WriteLog("ShellAndWait " & psCmd & ": " & ex.Message)
        End Try
    End Sub

    Private Function StartProcess(ByVal psExe As String, ByVal psArgs As String) As Process
        Dim lsExe As String = FSPath(psExe)
        Dim loInfo As ProcessStartInfo
        If Not Path.IsPathRooted(lsExe) AndAlso File.Exists(Path.Combine(App.Path, lsExe)) Then
            lsExe = Path.Combine(App.Path, lsExe)
        End If
        If psArgs Is Nothing Then psArgs = ""
        If Path.DirectorySeparatorChar = "/"c AndAlso lsExe.ToLowerInvariant.EndsWith(".exe") Then
            loInfo = New ProcessStartInfo("mono", """" & lsExe & """ " & psArgs)
        Else
            loInfo = New ProcessStartInfo(lsExe, psArgs)
        End If
        loInfo.UseShellExecute = False
        If Path.IsPathRooted(lsExe) Then loInfo.WorkingDirectory = Path.GetDirectoryName(lsExe)
        WriteLog("Start: " & lsExe & " " & psArgs)
        Return Process.Start(loInfo)
    End Function

    ''' <summary>True when running under a debugger (the IDE).</summary>
    Public Function CheckIDE() As Boolean
        Return Debugger.IsAttached
    End Function
#End Region

#Region "UI"
    Public Sub DoEvents()
        Application.DoEvents()
    End Sub

    ''' <summary>Waits the given seconds (fractions allowed) while the screen keeps painting.</summary>
    Public Sub Pause(ByVal pdSeconds As Double)
        Dim loWatch As Stopwatch = Stopwatch.StartNew
        Do While loWatch.Elapsed.TotalSeconds < pdSeconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>Applies _T to the captions of a form or control and all its children. Arg 2
    ''' (caption file) has no use, as no caption file exists.</summary>
    Public Sub initCaption(ByVal poCtl As Control, Optional ByVal pbUseCaptionFile As Boolean = False)
        If poCtl Is Nothing Then Exit Sub
        Dim lsText As String = _T(poCtl.Text)
        If lsText <> poCtl.Text Then poCtl.Text = lsText
        For Each loChild As Control In poCtl.Controls
            initCaption(loChild, pbUseCaptionFile)
        Next
    End Sub

    ''' <summary>Centres a form on the screen.</summary>
    Public Sub CCenterForm(ByVal poForm As Form)
        Dim loArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        poForm.StartPosition = FormStartPosition.Manual
        poForm.Left = loArea.Left + (loArea.Width - poForm.Width) \ 2
        poForm.Top = loArea.Top + (loArea.Height - poForm.Height) \ 2
    End Sub

    ''' <summary>Shows a message on the form's message label; arg 3 non-zero also writes it to the
    ''' log.</summary>
    Public Sub DisplblMsg(ByVal poLabel As Object, ByRef psMsg As String, Optional ByVal piMode As Integer = 0)
        poLabel.Text = psMsg
        poLabel.Refresh()
        If piMode <> 0 Then WriteLog(psMsg)
    End Sub

    ''' <summary>Customer display: the screen types show the lines on fmCustDisp (which also
    ''' updates fmCustDisp2L); the serial types write them to the display on psPort. LED8N shows
    ''' the amount of line 1 (ESC Q A amount CR); other serial displays get two lines of 20
    ''' characters after a clear (FF). An empty type means no display.</summary>
    Public Sub DispCD(ByVal psType As String, ByVal psPort As String, ByVal psLine1 As String, ByVal psLine2 As String, ByVal psLine3 As String)
        Dim liPort As IntPtr
        Dim lsBuf As String
        On Error GoTo L1
        Select Case UCase(NzStr(psType))
            Case ""
                Exit Sub
            Case "SCREEN", "SCREEN2", "SCREENFS"
                fmCustDisp.ShowMsg(psLine1, psLine2, psLine3)
                Exit Sub
            Case "LED8N"
                lsBuf = Chr(27) & "QA" & NzStr(psLine1).Trim & vbCr
                If Not PortOpen(psPort, liPort, 2400, 0, 1000, 8) Then GoTo L2
            Case Else
                lsBuf = Chr(12) & FixCD(psLine1) & FixCD(psLine2)
                If Not PortOpen(psPort, liPort, 9600, 0, 1000, 8) Then GoTo L2
        End Select
        PortPut(liPort, lsBuf)
        PortClose(liPort)
L0:
        Exit Sub
L2:
        WriteLog(_T("客顯器通訊埠開啟錯誤") & ":" & psPort)
        Exit Sub
L1:
        ErrorSave("DispCD")
        Resume L0
    End Sub

    Private Function FixCD(ByVal psLine As String) As String
        Dim lsLine As String = NzStr(psLine)
        If lsLine.Length > 20 Then Return lsLine.Substring(0, 20)
        Return lsLine.PadRight(20)
    End Function
#End Region

End Module
