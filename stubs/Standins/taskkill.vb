Option Strict Off
Option Explicit On

' Stand-in for Windows' taskkill, which the POS runs through Shell to end CTK.exe and ApiCTK.exe
' ("taskkill /F /IM ctk.exe"). Placed as "taskkill" (no extension) beside AP03.exe, a folder that
' run.sh and .ci/run put on the PATH. It ends every running process of the named image(s): a
' process one of whose command-line arguments is a file of that name, whatever the case (under
' Mono the exe is an argument of mono). Answers as taskkill does: 0 when one was ended, 128 when
' none runs. /F and /T are taken and change nothing (a process is always ended at once).
Public Module bmTaskkill

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim llImages As New List(Of String)
        Dim liEnded As Integer = 0
        For liArg As Integer = 0 To psArgs.Length - 2
            If psArgs(liArg).ToUpperInvariant = "/IM" Then llImages.Add(psArgs(liArg + 1))
        Next
        For Each lsDir As String In Directory.GetDirectories("/proc")
            Dim liPid As Integer
            If Not Integer.TryParse(Path.GetFileName(lsDir), liPid) OrElse liPid = Diagnostics.Process.GetCurrentProcess.Id Then Continue For
            Dim lsCmd() As String
            Try
                lsCmd = File.ReadAllText(Path.Combine(lsDir, "cmdline")).Split(ChrW(0))
            Catch
                Continue For
            End Try
            For Each lsImage As String In llImages
                If lsCmd.Any(Function(a) String.Equals(Path.GetFileName(a.Replace("\"c, "/"c)), lsImage, StringComparison.OrdinalIgnoreCase)) Then
                    Try
                        Diagnostics.Process.GetProcessById(liPid).Kill()
                        Console.WriteLine("SUCCESS: The process """ & lsImage & """ with PID " & liPid & " has been terminated.")
                        liEnded += 1
                    Catch
                    End Try
                End If
            Next
        Next
        If liEnded > 0 Then Return 0
        Console.WriteLine("ERROR: The process """ & String.Join(", ", llImages) & """ not found.")
        Return 128
    End Function

End Module
