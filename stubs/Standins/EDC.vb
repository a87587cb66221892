Option Strict Off
Option Explicit On

' Stand-in for EDC.exe (C:\EDC\EDC.exe), the credit-card / e-ticket terminal program that
' src/fmEDC.vb drives (protocol at the top of that file).
' Reads IN.txt beside it (UTF-8, one line "ReqID,TxnType,Amount,CheckNo,EDCType") and writes
' OUT.txt beside it (temp file, then rename): "ReqID,RespCode,AuthCode,CardNo,ECardType,Message".
' A positive amount is approved ("00") with an auth code and a masked card number computed from
' ReqID+Amount; an amount of 0 or less, a bad line or an unknown TxnType is declined. Every
' answer is also logged in EDC.log.
Public Module bmEDC

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim lsIn As String = FindHere("IN.txt")
        Dim lsLine As String = ""
        Dim lsF() As String
        Dim lsReq As String = "", lsCode As String, lsAuth As String = "", lsCard As String = ""
        Dim lsKind As String = "", lsMsg As String
        Dim ldAmt As Decimal
        Dim liHash As UInteger

        If File.Exists(lsIn) Then lsLine = File.ReadAllText(lsIn, Encoding.UTF8).Trim(ChrW(&HFEFF), vbCr, vbLf, " "c)
        lsF = Split(lsLine, ",")
        If lsF.Length < 5 Then
            lsCode = "30" : lsMsg = "格式錯誤"
            If lsF.Length > 0 Then lsReq = lsF(0)
        Else
            lsReq = lsF(0)
            ldAmt = NumOf(lsF(2))
            liHash = HashOf(lsReq & "|" & lsF(2))
            Select Case lsF(1).ToUpperInvariant
                Case "CREDIT" : lsKind = ""
                Case "TICKET_U" : lsKind = "ECC"
                Case "TICKET_Y" : lsKind = "IPASS"
                Case "TICKET_A" : lsKind = "ICASH"
                Case "ECTICKET" : lsKind = {"ECC", "IPASS", "ICASH"}(CInt(liHash Mod 3UI))
                Case "ECPAY" : lsKind = ""
                Case Else : lsKind = "?"
            End Select
            If lsKind = "?" Then
                lsCode = "12" : lsMsg = "交易類別錯誤:" & lsF(1) : lsKind = ""
            ElseIf ldAmt <= 0 Then
                lsCode = "13" : lsMsg = "金額錯誤:" & lsF(2) : lsKind = ""
            Else
                lsCode = "00"
                lsAuth = (liHash Mod 1000000UI).ToString("000000")
                If lsKind = "" Then
                    lsCard = "4" & ((liHash >> 8) Mod 1000UI).ToString("000") & "********" & (liHash Mod 10000UI).ToString("0000")
                Else
                    lsCard = ((liHash >> 4) Mod 100000000UI).ToString("00000000") & "****" & (liHash Mod 10000UI).ToString("0000")
                End If
                lsMsg = "核准 " & ldAmt.ToString("0") & " 元"
            End If
        End If
        WriteAnswer(Here("OUT.txt"), String.Join(",", {lsReq, lsCode, lsAuth, lsCard, lsKind, lsMsg}) & vbCrLf)
        WriteLog("EDC.log", lsLine & " => " & lsCode & "," & lsAuth & "," & lsCard & "," & lsKind & "," & lsMsg)
        Return 0
    End Function

End Module
