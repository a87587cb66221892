Option Strict Off
Option Explicit On

' Stand-in entry point: this one exe is copied under the name of each outside program that AP03
' starts (CTK.exe, APICTK.exe, ICERAPI.exe, BKICCard.exe, InvPost.exe, BKPrintInv.exe,
' GoOrder.exe, ddpost.exe, APSendHQ.exe, BKPunch.exe, EDC.exe, SVC.exe, Scale.exe, taskkill) and plays the program whose file
' name it was started under. Each program's part is in its own file. Shared helpers are here.
Public Module bmMain

    Public Function Main(ByVal psArgs() As String) As Integer
        Dim lsName As String = Path.GetFileNameWithoutExtension(ExeFile()).ToUpperInvariant
        On Error GoTo L1
        Select Case lsName
            Case "CTK" : Main = bmCTK.Run(psArgs)
            Case "APICTK" : Main = bmAPICTK.Run(psArgs)
            Case "ICERAPI" : Main = bmICERAPI.Run(psArgs)
            Case "BKICCARD" : Main = bmBKICCard.Run(psArgs)
            Case "INVPOST" : Main = bmInvPost.Run(psArgs)
            Case "BKPRINTINV" : Main = bmBKPrintInv.Run(psArgs)
            Case "GOORDER" : Main = bmGoOrder.Run(psArgs)
            Case "DDPOST" : Main = bmDDPost.Run(psArgs)
            Case "APSENDHQ" : Main = bmAPSendHQ.Run(psArgs)
            Case "BKPUNCH" : Main = bmBKPunch.Run(psArgs)
            Case "EDC" : Main = bmEDC.Run(psArgs)
            Case "SVC" : Main = bmSVC.Run(psArgs)
            Case "SCALE" : Main = bmScale.Run(psArgs)
            Case "TASKKILL" : Main = bmTaskkill.Run(psArgs)
            Case Else
                Console.Error.WriteLine("Standins: copy this exe under the name of the program to play " &
                    "(CTK, APICTK, ICERAPI, BKICCard, InvPost, BKPrintInv, GoOrder, ddpost, APSendHQ, BKPunch, EDC, SVC, Scale, taskkill).")
                Main = 2
        End Select
        Exit Function
L1:
        WriteLog(lsName & ".log", "ERROR " & Err.Description)
        Console.Error.WriteLine(lsName & ": " & Err.Description)
        Main = 1
    End Function

    ''' <summary>The full path this exe was started as (e.g. .../C/CTK/CTK.exe).</summary>
    Public Function ExeFile() As String
        Return Reflection.Assembly.GetEntryAssembly().Location
    End Function

    ''' <summary>The folder of this exe: every program keeps its files here.</summary>
    Public Function ExeDir() As String
        Return Path.GetDirectoryName(ExeFile())
    End Function

    ''' <summary>A file beside this exe.</summary>
    Public Function Here(ByVal psFile As String) As String
        Return Path.Combine(ExeDir(), psFile)
    End Function

    ''' <summary>Appends one time-stamped line to a log file beside this exe.</summary>
    Public Sub WriteLog(ByVal psFile As String, ByVal psMsg As String)
        File.AppendAllText(Here(psFile), Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & psMsg & vbCrLf, New UTF8Encoding(False))
    End Sub

    ''' <summary>Writes a whole answer file in one go: a temp file first, then a rename.</summary>
    Public Sub WriteAnswer(ByVal psFile As String, ByVal psText As String, Optional ByVal poEnc As Encoding = Nothing)
        Dim lsTmp As String = psFile & ".tmp"
        If poEnc Is Nothing Then poEnc = New UTF8Encoding(False)
        File.WriteAllText(lsTmp, psText, poEnc)
        If File.Exists(psFile) Then File.Delete(psFile)
        File.Move(lsTmp, psFile)
    End Sub

    ''' <summary>A file beside this exe, found whatever the case of its name (the POS names some
    ''' files in another case than it reads them, e.g. APIOUT.txt / apiout.txt).</summary>
    Public Function FindHere(ByVal psFile As String) As String
        For Each lsFile As String In Directory.GetFiles(ExeDir())
            If String.Equals(Path.GetFileName(lsFile), psFile, StringComparison.OrdinalIgnoreCase) Then Return lsFile
        Next
        Return Here(psFile)
    End Function

    ''' <summary>A stable number from a text (FNV-1a), for auth codes and card numbers.</summary>
    Public Function HashOf(ByVal psText As String) As UInteger
        Dim llHash As ULong = 2166136261UL
        For Each lcChar As Char In psText
            llHash = ((llHash Xor CULng(AscW(lcChar))) * 16777619UL) And &HFFFFFFFFUL
        Next
        Return CUInt(llHash)
    End Function

    ''' <summary>Key=Value state file beside this exe.</summary>
    Public Function ReadState(ByVal psFile As String) As Dictionary(Of String, String)
        Dim loState As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim liPos As Integer
        If File.Exists(Here(psFile)) Then
            For Each lsLine As String In File.ReadAllLines(Here(psFile), Encoding.UTF8)
                liPos = lsLine.IndexOf("="c)
                If liPos > 0 Then loState(lsLine.Substring(0, liPos).Trim) = lsLine.Substring(liPos + 1).Trim
            Next
        End If
        Return loState
    End Function

    Public Sub SaveState(ByVal psFile As String, ByVal poState As Dictionary(Of String, String))
        Dim loText As New StringBuilder
        For Each loPair As KeyValuePair(Of String, String) In poState
            loText.Append(loPair.Key).Append("=").Append(loPair.Value).Append(vbCrLf)
        Next
        WriteAnswer(Here(psFile), loText.ToString)
    End Sub

    ''' <summary>A value of a state dictionary, or the default when it is missing.</summary>
    Public Function StateValue(ByVal poState As Dictionary(Of String, String), ByVal psKey As String, ByVal psDefault As String) As String
        Dim lsValue As String = ""
        If poState.TryGetValue(psKey, lsValue) Then Return lsValue
        Return psDefault
    End Function

    ''' <summary>An appSettings value of AP03.exe.config beside this exe (for the programs the POS
    ''' starts from its own folder).</summary>
    Public Function AppSetting(ByVal psKey As String) As String
        Dim lsConfig As String = Here("AP03.exe.config")
        If Not File.Exists(lsConfig) Then Return ""
        Dim loDoc As New Xml.XmlDocument
        loDoc.Load(lsConfig)
        Dim loNode As Xml.XmlNode = loDoc.SelectSingleNode("/configuration/appSettings/add[@key='" & psKey & "']")
        If loNode Is Nothing Then Return ""
        Return loNode.Attributes("value").Value
    End Function

    ''' <summary>Maps a Windows path of the POS the same way its bmBase.FSPath does: "\" -> "/", a
    ''' leading drive X: -> DriveRoot/X, DriveRoot being that of AP03.exe.config beside this exe
    ''' (relative to this folder; "drives" when there is none).</summary>
    Public Function MapPath(ByVal psPath As String) As String
        Dim lsPath As String = psPath.Replace("\"c, "/"c)
        Dim lsRoot As String
        If lsPath.Length >= 2 AndAlso lsPath(1) = ":"c AndAlso Char.IsLetter(lsPath(0)) Then
            lsRoot = AppSetting("DriveRoot")
            If lsRoot = "" Then lsRoot = "drives"
            lsRoot = Path.Combine(ExeDir(), lsRoot).TrimEnd("/"c)
            lsPath = lsRoot & "/" & Char.ToUpperInvariant(lsPath(0)) & lsPath.Substring(2)
        ElseIf Not Path.IsPathRooted(lsPath) Then
            lsPath = Path.Combine(ExeDir(), lsPath)
        End If
        Return lsPath
    End Function

    ''' <summary>Whole-number value of a text ("" and junk give 0).</summary>
    Public Function NumOf(ByVal psText As String) As Decimal
        Dim ldValue As Decimal
        If Decimal.TryParse(Trim(psText), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, ldValue) Then Return ldValue
        Return 0
    End Function

End Module
