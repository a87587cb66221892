Option Strict Off
Option Explicit On

' Stand-in for InvPost.exe, the e-invoice upload and number-range program that the checkout
' (fmAP03.Invoice, fmAP03.InvoiceVoid, fmAP03.SaveCheck) starts from the program folder when the invoice numbers run low or out, and
' the start of day (fmAP03.InvoiceSettings) starts with "DU" to send the voided invoices.
' The folders come from the registry as the POS keeps them: BK3\IP\InvE_Dir (InvE_BakDir, if set,
' else InvE_Dir\BAK, for the sent files); drive paths are mapped as the POS's FSPath does.
'  - no argument: each InvE_Dir\ADD\<InvNo>.txt (first line "InvDate,Time,CheckNo,BNo,Carrier,
'    LoveCode,Random,PreTax,Tax,InvAmt,...") is "uploaded": a well-formed one moves to <bak>\ADD
'    and is logged in InvPost.log, a bad one moves to InvE_Dir\ERR and is logged in InvPost.err.
'    When BK3\IP\NextInvNo is empty (the range is used up) the next range of the same track is
'    issued: the 50 numbers after BK3\IP\MaxInvNo go to NextInvNo/MaxInvNo and BK3\IP\POS is
'    cleared.
'  - "DU": each InvE_Dir\Void\<InvNo>.txt is sent the same way to <bak>\Void.
' InvPost.log / InvPost.err are beside it (the POS trims gWorkDir\InvPost.log; gWorkDir assumed
' to be the program folder).
Public Module bmInvPost

    Private Const RANGE_SIZE As Integer = 50

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim lsInvDir As String = GetSetting("BK3", "IP", "InvE_Dir", "")
        Dim lsBakDir As String = GetSetting("BK3", "IP", "InvE_BakDir", "")
        Dim lbVoid As Boolean = psArgs.Length > 0 AndAlso psArgs(0).ToUpperInvariant = "DU"
        If lsInvDir = "" Then
            WriteLog("InvPost.err", "BK3\IP\InvE_Dir is not set")
            Return 1
        End If
        lsInvDir = MapPath(lsInvDir)
        lsBakDir = If(lsBakDir = "", Path.Combine(lsInvDir, "BAK"), MapPath(lsBakDir))
        If lbVoid Then
            SendFolder(Path.Combine(lsInvDir, "Void"), Path.Combine(lsBakDir, "Void"), lsInvDir, True)
        Else
            SendFolder(Path.Combine(lsInvDir, "ADD"), Path.Combine(lsBakDir, "ADD"), lsInvDir, False)
            NewRange()
        End If
        Return 0
    End Function

    Private Sub SendFolder(ByVal psFrom As String, ByVal psTo As String, ByVal psInvDir As String, ByVal pbVoid As Boolean)
        Dim lsNo As String, lsLines() As String, lsF() As String
        If Not Directory.Exists(psFrom) Then Exit Sub
        For Each lsFile As String In Directory.GetFiles(psFrom, "*.txt")
            lsNo = Path.GetFileNameWithoutExtension(lsFile).ToUpperInvariant
            lsLines = File.ReadAllLines(lsFile, Encoding.UTF8)
            lsF = If(lsLines.Length > 0, Split(lsLines(0), ","), New String() {})
            If Not Text.RegularExpressions.Regex.IsMatch(lsNo, "^[A-Z]{2}[0-9]{8}$") Then
                MoveTo(lsFile, Path.Combine(psInvDir, "ERR"))
                WriteLog("InvPost.err", lsNo & ": bad invoice number")
            ElseIf Not pbVoid AndAlso (lsF.Length < 10 OrElse Not IsNumeric(lsF(9))) Then
                MoveTo(lsFile, Path.Combine(psInvDir, "ERR"))
                WriteLog("InvPost.err", lsNo & ": bad invoice header: " & If(lsLines.Length > 0, lsLines(0), "(empty)"))
            Else
                MoveTo(lsFile, psTo)
                If pbVoid Then
                    WriteLog("InvPost.log", "VOID " & lsNo)
                Else
                    WriteLog("InvPost.log", "UPLOAD " & lsNo & " date=" & lsF(0) & " check=" & lsF(2) & " amt=" & lsF(9) & " items=" & (lsLines.Length - 1))
                End If
            End If
        Next
    End Sub

    Private Sub MoveTo(ByVal psFile As String, ByVal psDir As String)
        Dim lsTo As String = Path.Combine(psDir, Path.GetFileName(psFile))
        Directory.CreateDirectory(psDir)
        If File.Exists(lsTo) Then File.Delete(lsTo)
        File.Move(psFile, lsTo)
    End Sub

    ''' <summary>Issues the next range when the current one is used up.</summary>
    Private Sub NewRange()
        Dim lsMax As String = GetSetting("BK3", "IP", "MaxInvNo", "")
        Dim llMax As Long
        If GetSetting("BK3", "IP", "NextInvNo", "") <> "" Then Exit Sub
        If Not Text.RegularExpressions.Regex.IsMatch(lsMax, "^[A-Z]{2}[0-9]{8}$") Then
            WriteLog("InvPost.err", "no range issued: BK3\IP\MaxInvNo '" & lsMax & "' gives no track")
            Exit Sub
        End If
        llMax = CLng(lsMax.Substring(2))
        If llMax + RANGE_SIZE > 99999999 Then
            WriteLog("InvPost.err", "no range issued: track " & lsMax.Substring(0, 2) & " is used up")
            Exit Sub
        End If
        SaveSetting("BK3", "IP", "NextInvNo", lsMax.Substring(0, 2) & (llMax + 1).ToString("00000000"))
        SaveSetting("BK3", "IP", "MaxInvNo", lsMax.Substring(0, 2) & (llMax + RANGE_SIZE).ToString("00000000"))
        SaveSetting("BK3", "IP", "POS", "")
        WriteLog("InvPost.log", "RANGE " & GetSetting("BK3", "IP", "NextInvNo", "") & "-" & GetSetting("BK3", "IP", "MaxInvNo", ""))
    End Sub

End Module
