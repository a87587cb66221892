Option Strict Off
Option Explicit On

' Stand-in for a DI-166 weight scale on a serial line (AP7\Weight WeightType DI-166), which the POS
' reads in fmAP03.getWeightScale: started as Scale.exe with the port path of the scale's end (one
' end of a socat pseudo-terminal pair whose other end is the POS's WeightPort), it sends the weight
' that lies on it five times a second as a stable frame "ST,GS,+0000.350kg" CR LF. The weight is
' read anew for each frame from Scale.state beside it ("Weight=0.350", in kg; 0 when the file is
' missing), so a test or a person puts a weight on it by writing that file.
Public Module bmScale

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim ldWeight As Decimal = 0, lsWeight As String = "", lb() As Byte
        If psArgs.Length < 1 Then Console.Error.WriteLine("usage: Scale.exe PORT") : Return 2
        For i As Integer = 1 To 50
            If File.Exists(psArgs(0)) Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Using loPort As New FileStream(psArgs(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
            Do
                ' A file being written (no Weight line yet) leaves the weight as it was.
                If Not File.Exists(Here("Scale.state")) Then
                    ldWeight = 0
                Else
                    Try
                        If ReadState("Scale.state").TryGetValue("Weight", lsWeight) Then ldWeight = NumOf(lsWeight)
                    Catch ex As IOException
                    End Try
                End If
                lb = Encoding.ASCII.GetBytes("ST,GS," & If(ldWeight < 0, "-", "+") &
                    Math.Abs(ldWeight).ToString("0000.000", Globalization.CultureInfo.InvariantCulture) & "kg" & vbCrLf)
                loPort.Write(lb, 0, lb.Length)
                loPort.Flush()
                Threading.Thread.Sleep(200)
            Loop
        End Using
    End Function

End Module
