Option Strict Off
Option Explicit On

''' <summary>
''' JSON text helpers (imported by fmAP03.FormEvents.vb as AP03.bmJsonUtil). The code builds its JSON
''' files for the DRADAVEX/HIQ uploads by hand (bmDRADAVEX.vb, fmAP03.DradavexUpload.vb) with QuotDStr.
''' </summary>
Public Module bmJsonUtil

    ''' <summary>A JSON string literal: the value in double quotes with \, " and control characters
    ''' escaped. QuotDStr("a""b") gives "a\"b".</summary>
    Public Function QuotDStr(ByVal pvText As Object) As String
        Dim lsText As String = NzStr(pvText)
        Dim loOut As New System.Text.StringBuilder("""")
        For Each lc As Char In lsText
            Select Case lc
                Case """"c : loOut.Append("\""")
                Case "\"c : loOut.Append("\\")
                Case vbCr(0) : loOut.Append("\r")
                Case vbLf(0) : loOut.Append("\n")
                Case vbTab(0) : loOut.Append("\t")
                Case Else
                    If AscW(lc) < 32 Then loOut.Append("\u" & AscW(lc).ToString("x4")) Else loOut.Append(lc)
            End Select
        Next
        loOut.Append("""")
        Return loOut.ToString
    End Function

End Module
