Option Strict Off
Option Explicit On

' Stand-in for APICTK.exe (C:\APICTK\APICTK.EXE), the voucher (禮券) service client of
' bmDRADAVEX.ProcAPICTK. Reads APIIN.txt beside it, one line: API id (4 chars), TxnType (8 chars),
' "0000", then the payload; answers in apiout.txt beside it (the name the POS reads), one line in
' the same layout: API id (4), TxnType (8), return code (4: "0000" done, "0001" unknown request),
' then RMSG, comma separated:
'   QSELLTIK "0,TKNo"  -> "1,TKNo,Price,true|false"          (true = not yet sold)
'   QUERYTIK "TKNo"    -> "1,TKNo,Status,Price,true|false"   (true = sold and not used)
'   USETICKS "TKNo,Store,Check,Inv,0|1"        -> "1,TKNo,used|unused" (0 use, 1 cancel the use)
'   BUYTICKS "Store,Check,Inv,0|1,0,Amt,TKNo"  -> "1,TKNo,sold|unsold" (0 sell, 1 cancel the sale)
'   a refused request or unknown voucher        -> "0,TKNo,<reason>"
' Vouchers are kept in APICTK.tickets beside it, one "TKNo,Price,Sold(0/1),Used(0/1)" a line (the
' issuer's list: a voucher not in it is unknown). Every request is logged in APICTK.log.
Public Module bmAPICTK

    Private Class Ticket
        Public No As String, Price As Decimal, Sold As Boolean, Used As Boolean
    End Class

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim lsIn As String = FindHere("APIIN.txt")
        Dim lsLine As String = ""
        Dim lsAPID As String, lsType As String, lsPay As String, lsCode As String = "0000", lsMsg As String
        Dim loTK As Dictionary(Of String, Ticket) = LoadTickets()
        Dim lsF() As String

        If File.Exists(lsIn) Then lsLine = File.ReadAllText(lsIn, Encoding.UTF8).Trim(ChrW(&HFEFF), vbCr, vbLf)
        lsLine = lsLine.PadRight(16)
        lsAPID = Mid(lsLine, 1, 4)
        lsType = Trim(Mid(lsLine, 5, 8))
        lsPay = Trim(Mid(lsLine, 17))
        lsF = Split(lsPay, ",")
        Select Case lsType
            Case "QSELLTIK"
                lsMsg = Query(loTK, If(lsF.Length > 1, lsF(1), ""), True)
            Case "QUERYTIK"
                lsMsg = Query(loTK, lsF(0), False)
            Case "USETICKS"
                lsMsg = Change(loTK, lsF(0), If(lsF.Length > 4, lsF(4), ""), False)
            Case "BUYTICKS"
                lsMsg = Change(loTK, If(lsF.Length > 6, lsF(6), ""), If(lsF.Length > 3, lsF(3), ""), True)
            Case Else
                lsCode = "0001" : lsMsg = "0,,unknown request " & lsType
        End Select
        SaveTickets(loTK)
        WriteAnswer(Here("apiout.txt"), lsAPID.PadRight(4).Substring(0, 4) & lsType.PadRight(8) & lsCode & lsMsg & vbCrLf)
        WriteLog("APICTK.log", lsLine.TrimEnd & " => " & lsCode & " " & lsMsg)
        Return 0
    End Function

    Private Function Query(ByVal poTK As Dictionary(Of String, Ticket), ByVal psNo As String, ByVal pbSell As Boolean) As String
        Dim loT As Ticket = Nothing
        If Not poTK.TryGetValue(psNo, loT) Then Return "0," & psNo & ",voucher not found"
        If pbSell Then Return "1," & psNo & "," & loT.Price.ToString("0") & "," & If(loT.Sold, "false", "true")
        Return "1," & psNo & "," & StatusOf(loT) & "," & loT.Price.ToString("0") & "," & If(loT.Sold AndAlso Not loT.Used, "true", "false")
    End Function

    Private Function Change(ByVal poTK As Dictionary(Of String, Ticket), ByVal psNo As String, ByVal psFlag As String, ByVal pbSale As Boolean) As String
        Dim loT As Ticket = Nothing
        If Not poTK.TryGetValue(psNo, loT) Then Return "0," & psNo & ",voucher not found"
        If psFlag <> "0" AndAlso psFlag <> "1" Then Return "0," & psNo & ",bad flag " & psFlag
        If pbSale Then
            If loT.Sold = (psFlag = "0") OrElse loT.Used Then Return "0," & psNo & ",voucher is " & StatusOf(loT)
            loT.Sold = (psFlag = "0")
            Return "1," & psNo & "," & If(loT.Sold, "sold", "unsold")
        End If
        If Not loT.Sold OrElse loT.Used = (psFlag = "0") Then Return "0," & psNo & ",voucher is " & StatusOf(loT)
        loT.Used = (psFlag = "0")
        Return "1," & psNo & "," & If(loT.Used, "used", "unused")
    End Function

    Private Function StatusOf(ByVal poT As Ticket) As String
        If poT.Used Then Return "used"
        If poT.Sold Then Return "sold"
        Return "unsold"
    End Function

    Private Function LoadTickets() As Dictionary(Of String, Ticket)
        Dim loTK As New Dictionary(Of String, Ticket)(StringComparer.OrdinalIgnoreCase)
        Dim lsF() As String
        If File.Exists(Here("APICTK.tickets")) Then
            For Each lsLine As String In File.ReadAllLines(Here("APICTK.tickets"), Encoding.UTF8)
                lsF = Split(lsLine, ",")
                If lsF.Length >= 4 AndAlso Trim(lsF(0)) <> "" Then
                    loTK(Trim(lsF(0))) = New Ticket With {.No = Trim(lsF(0)), .Price = NumOf(lsF(1)), .Sold = Trim(lsF(2)) = "1", .Used = Trim(lsF(3)) = "1"}
                End If
            Next
        End If
        Return loTK
    End Function

    Private Sub SaveTickets(ByVal poTK As Dictionary(Of String, Ticket))
        Dim loText As New StringBuilder
        For Each loT As Ticket In poTK.Values
            loText.Append(loT.No & "," & loT.Price.ToString("0") & "," & If(loT.Sold, "1", "0") & "," & If(loT.Used, "1", "0") & vbCrLf)
        Next
        WriteAnswer(Here("APICTK.tickets"), loText.ToString)
    End Sub

End Module
