Option Strict Off
Option Explicit On

Imports System.IO
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Serial port helpers on System.IO.Ports for the customer display, the weight scale and the
''' cash drawer. A handle (IntPtr) stands for an open SerialPort kept here. Port names come from
''' the settings; a Windows name COMn is opened as /dev/ttyS(n-1) on Linux. Bytes and the Strings
''' the callers pass are mapped 1:1 (Latin-1), so binary frames keep their byte values.
''' </summary>
Public Module bmPort

    Private ReadOnly moPorts As New Dictionary(Of Integer, SerialPort)
    ' A pseudo-terminal (a socat pair standing in for a device) has no modem lines, so Mono's
    ' SerialPort cannot open it: it is opened as a file, and read after poll() with the time-out.
    Private ReadOnly moPtys As New Dictionary(Of Integer, FileStream)
    Private ReadOnly moPtyTimeOut As New Dictionary(Of Integer, Integer)
    <StructLayout(LayoutKind.Sequential)> Private Structure PollFd
        Public fd As Integer
        Public events As Short
        Public revents As Short
    End Structure
    <DllImport("libc")> Private Function poll(ByRef pFd As PollFd, ByVal nFds As UInteger, ByVal iTimeOut As Integer) As Integer
    End Function
    Private miNextHandle As Integer = 0
    Private ReadOnly moLatin1 As Encoding = Encoding.GetEncoding(28591)

    ''' <summary>The device name of a port setting on this platform.</summary>
    Private Function DeviceName(ByVal psPort As String) As String
        Dim lsPort As String = Trim(psPort)
        If Path.DirectorySeparatorChar = "/"c AndAlso lsPort.ToUpperInvariant.StartsWith("COM") AndAlso IsNumeric(lsPort.Substring(3)) Then
            Return "/dev/ttyS" & (CInt(lsPort.Substring(3)) - 1)
        End If
        Return lsPort
    End Function

    ''' <summary>
    ''' Opens a serial port: arg 1 the port name, arg 2 (out) the handle, baud rate, parity (0 none,
    ''' 1 odd, 2 even), read/write time-out in ms and data bits; one stop bit. False when it cannot
    ''' be opened.
    ''' </summary>
    Public Function PortOpen(ByVal psPort As String, ByRef phPort As IntPtr, ByVal piBaud As Integer, ByVal piParity As Integer, ByVal piTimeOut As Integer, ByVal piDataBits As Integer) As Boolean
        Dim loPort As SerialPort
        PortOpen = False
        phPort = IntPtr.Zero
        If Trim(psPort) = "" Then Exit Function
        Try
            loPort = New SerialPort(DeviceName(psPort), piBaud, CType(If(piParity >= 0 And piParity <= 4, piParity, 0), Parity), If(piDataBits > 0, piDataBits, 8), StopBits.One)
            loPort.ReadTimeout = If(piTimeOut > 0, piTimeOut, 1000)
            loPort.WriteTimeout = loPort.ReadTimeout
            loPort.Encoding = moLatin1
            loPort.Open()
            SyncLock moPorts
                miNextHandle += 1
                moPorts(miNextHandle) = loPort
                phPort = New IntPtr(miNextHandle)
            End SyncLock
            PortOpen = True
        Catch ex As IOException When Path.DirectorySeparatorChar = "/"c AndAlso ex.Message.Contains("ioctl")
            Try
                Dim loPty As New FileStream(DeviceName(psPort), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
                ' A real port gets nothing of what came while it was closed; a pseudo-terminal keeps
                ' it (a scale's old weights): what is waiting is read away, until 50 ms are quiet.
                Dim loFd As New PollFd With {.fd = loPty.SafeFileHandle.DangerousGetHandle.ToInt32, .events = 1}, lb(4095) As Byte, liWait As Integer = 0
                Do While poll(loFd, 1, liWait) > 0 AndAlso loPty.Read(lb, 0, lb.Length) > 0
                    liWait = 50
                Loop
                SyncLock moPorts
                    miNextHandle += 1
                    moPtys(miNextHandle) = loPty
                    moPtyTimeOut(miNextHandle) = If(piTimeOut > 0, piTimeOut, 1000)
                    phPort = New IntPtr(miNextHandle)
                End SyncLock
                PortOpen = True
            Catch ex2 As Exception
                WriteLog("PortOpen " & psPort & ": " & ex2.Message)
            End Try
        Catch ex As Exception
            WriteLog("PortOpen " & psPort & ": " & ex.Message)
        End Try
    End Function

    Private Function PortOf(ByVal phPort As IntPtr) As SerialPort
        Dim loPort As SerialPort = Nothing
        SyncLock moPorts
            moPorts.TryGetValue(phPort.ToInt32, loPort)
        End SyncLock
        Return loPort
    End Function

    Private Function PtyOf(ByVal phPort As IntPtr) As FileStream
        Dim loPty As FileStream = Nothing
        SyncLock moPorts
            moPtys.TryGetValue(phPort.ToInt32, loPty)
        End SyncLock
        Return loPty
    End Function

    ''' <summary>
    ''' Reads up to piCount bytes into arg 2 (as a String, one character per byte). Waits at most the
    ''' port's time-out (arg 4 &gt; 0: that many ms) for the next byte. True when piCount bytes came.
    ''' </summary>
    Public Function PortRead(ByVal phPort As IntPtr, ByRef psBuf As String, ByVal piCount As Integer, Optional ByVal piTimeOut As Integer = 0) As Boolean
        Dim loPort As SerialPort = PortOf(phPort)
        Dim loPty As FileStream = PtyOf(phPort), loFd As New PollFd With {.events = 1}
        Dim loBuf As New StringBuilder, liByte As Integer
        psBuf = ""
        If loPty IsNot Nothing Then
            If piTimeOut > 0 Then moPtyTimeOut(phPort.ToInt32) = piTimeOut
            loFd.fd = loPty.SafeFileHandle.DangerousGetHandle.ToInt32
            Do While loBuf.Length < piCount AndAlso poll(loFd, 1, moPtyTimeOut(phPort.ToInt32)) > 0
                liByte = loPty.ReadByte()
                If liByte < 0 Then Exit Do
                loBuf.Append(ChrW(liByte))
            Loop
            psBuf = loBuf.ToString
            Return psBuf.Length >= piCount
        End If
        If loPort Is Nothing OrElse Not loPort.IsOpen Then Return False
        Try
            If piTimeOut > 0 Then loPort.ReadTimeout = piTimeOut
            Do While loBuf.Length < piCount
                liByte = loPort.ReadByte()
                If liByte < 0 Then Exit Do
                loBuf.Append(ChrW(liByte))
            Loop
        Catch ex As TimeoutException
        Catch ex As Exception
            WriteLog("PortRead: " & ex.Message)
        End Try
        psBuf = loBuf.ToString
        Return psBuf.Length >= piCount
    End Function

    ''' <summary>Writes the String (one byte per character) to the port. False on error.</summary>
    Public Function PortPut(ByVal phPort As IntPtr, ByVal psBuf As String) As Boolean
        Dim loPort As SerialPort = PortOf(phPort), loPty As FileStream = PtyOf(phPort)
        If loPty Is Nothing AndAlso (loPort Is Nothing OrElse Not loPort.IsOpen) Then Return False
        Try
            Dim lb() As Byte = moLatin1.GetBytes(If(psBuf, ""))
            If loPty IsNot Nothing Then loPty.Write(lb, 0, lb.Length) : loPty.Flush() : Return True
            loPort.Write(lb, 0, lb.Length)
            Return True
        Catch ex As Exception
            WriteLog("PortPut: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Closes the port of the handle (nothing when it is not open).</summary>
    Public Sub PortClose(ByVal phPort As IntPtr)
        Dim loPort As SerialPort = Nothing, loPty As FileStream = Nothing
        SyncLock moPorts
            If moPorts.TryGetValue(phPort.ToInt32, loPort) Then moPorts.Remove(phPort.ToInt32)
            If moPtys.TryGetValue(phPort.ToInt32, loPty) Then moPtys.Remove(phPort.ToInt32)
        End SyncLock
        Try
            If loPort IsNot Nothing Then loPort.Close() : loPort.Dispose()
            If loPty IsNot Nothing Then loPty.Dispose()
        Catch ex As Exception
            WriteLog("PortClose: " & ex.Message)
        End Try
    End Sub

    ''' <summary>The first piCount characters as hex bytes: "53 54 2C 0D".</summary>
    Public Function HexDump(ByVal psBuf As String, ByVal piCount As Integer) As String
        Dim loOut As New StringBuilder
        If psBuf Is Nothing Then Return ""
        For i As Integer = 0 To Math.Min(piCount, psBuf.Length) - 1
            loOut.Append(Hex(AscW(psBuf(i)) And &HFF).PadLeft(2, "0"c) & " ")
        Next
        Return loOut.ToString.TrimEnd
    End Function

    ''' <summary>
    ''' Weight of a DI-166 scale frame. The scale sends lines "ST,GS,+0001.234kg" CR LF: status ST
    ''' (stable), US (unstable) or OL (overload), GS/NT (gross/net), the signed weight and its unit.
    ''' The last complete line in the buffer counts. Arg 2: the weight in kg (a "g" unit is divided by
    ''' 1000); arg 3: set to the unit when it is empty; arg 4: "" or the reason (ERRORDATA, UNSTABLE,
    ''' OVERLOAD). True for a stable weight.
    ''' </summary>
    Public Function parse_DI166Buf(ByVal psBuf As String, ByRef pdWeight As Decimal, ByRef psPriceCap As String, ByRef psMsg As String) As Boolean
        Dim loRe As New Regex("^\s*(ST|US|OL)\s*,\s*(?:(GS|NT|TR)\s*,\s*)?([+-]?)\s*(\d+(?:\.\d+)?)\s*([A-Za-z]*)\s*$")
        Dim loM As Match = Nothing
        Dim lsLines() As String
        parse_DI166Buf = False
        psMsg = ""
        lsLines = If(psBuf, "").Split(New Char() {vbCr(0), vbLf(0)})
        ' The text after the last line break may be cut off, so only finished lines are read.
        For i As Integer = lsLines.Length - 2 To 0 Step -1
            loM = loRe.Match(lsLines(i))
            If loM.Success Then Exit For
        Next
        If loM Is Nothing OrElse Not loM.Success Then
            psMsg = "ERRORDATA"
            Exit Function
        End If
        Select Case loM.Groups(1).Value
            Case "US" : psMsg = "UNSTABLE" : Exit Function
            Case "OL" : psMsg = "OVERLOAD" : Exit Function
        End Select
        pdWeight = CDec(Val(loM.Groups(4).Value))
        If loM.Groups(3).Value = "-" Then pdWeight = -pdWeight
        If LCase(loM.Groups(5).Value) = "g" Then pdWeight = pdWeight / 1000
        If Trim(psPriceCap) = "" Then psPriceCap = loM.Groups(5).Value
        parse_DI166Buf = True
    End Function

    ''' <summary>
    ''' Opens the cash drawer: sends the ESC/POS drawer pulse (1B 70 00 19 FA) to the drawer port. A
    ''' serial port (COMn or a path /dev/..., /tmp/...) gets the bytes at 9600 baud; any other port name is a printer,
    ''' and the bytes go to a file DRAWER_&lt;port&gt;_&lt;time&gt;.prn in bmMain.gPrintDir. Arg 1 is
    ''' the drawer type of the setting (AP7\WS\DrawerType), logged.
    ''' </summary>
    Public Sub OPENCASHDRAWER(ByVal psDrawerType As String, ByVal psDrawerPort As String)
        Dim lsKick As String = ChrW(&H1B) & "p" & ChrW(0) & ChrW(&H19) & ChrW(&HFA)
        Dim lhPort As IntPtr, lsPort As String = Trim(psDrawerPort), lsFile As String
        On Error GoTo L1
        If lsPort = "" Then Exit Sub
        WriteLog("OPENCASHDRAWER " & psDrawerType & "/" & lsPort)
        If lsPort.ToUpperInvariant.StartsWith("COM") Or lsPort.StartsWith("/") Then
            If Not PortOpen(lsPort, lhPort, 9600, 0, 1000, 8) Then
                frmMsg.ShowMsg(_T("錢箱連接埠開啟錯誤", "") & ":" & lsPort, "", False)
                Exit Sub
            End If
            PortPut(lhPort, lsKick)
            PortClose(lhPort)
        Else
            lsFile = Path.Combine(FSPath(bmMain.gPrintDir), "DRAWER_" & Regex.Replace(lsPort, "[^A-Za-z0-9_.-]", "_") & "_" & Format(Now, "yyyyMMddHHmmssfff") & ".prn")
            Directory.CreateDirectory(Path.GetDirectoryName(lsFile))
            File.WriteAllBytes(lsFile, moLatin1.GetBytes(lsKick))
        End If
L0:
        Exit Sub
L1:
        ErrorProc("OPENCASHDRAWER")
        Resume L0
    End Sub

End Module
