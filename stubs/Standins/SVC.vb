Option Strict Off
Option Explicit On

' Stand-in for the stored-value card machine that src/bmVIP.vb ProcSVC talks to through files in
' xxPARAM SVC_DIR (C:\SVC): started as SVC.exe in that folder (the machine being switched on), it
' waits up to 60 s (or argument 1 seconds) for SVC_IN.txt, one line
' "TransType|CardType|TransAmt|CouponID|CheckNo|ROC|POSID|StoreID", takes it away and answers
' SVC_OUT.txt (temp file, then rename): "ResponseCode|CardNo|BalPoint|ROC|Message", 00 = done.
' The card on the reader is the first line of SVC.cards beside it ("CardNo=Balance,Points").
' 01 query; 61 top-up; 81 stored-value deduction (51 when the balance is short); 82 its reversal
' (the amount back); 71 / 72 point deduction / exchange (51 when short); 86 accrual of 1 point
' per 100; 85 its reversal. The ROC of each 81 / 86 is kept with its amount in SVC.rocs
' ("ROC=Amount"): an 82 / 85 that names it reverses that amount, once. BalPoint is the balance (points for 71/72/85/86); ROC is computed from
' the card, type, amount and time. Every answer is logged in SVC.log.
Public Module bmSVC

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim lsIn As String = Here("SVC_IN.txt")
        Dim liWait As Integer = If(psArgs.Length > 0, CInt(NumOf(psArgs(0))), 60)
        Dim loWatch As Stopwatch = Stopwatch.StartNew
        Do Until File.Exists(lsIn)
            If loWatch.Elapsed.TotalSeconds > liWait Then Return 1
            Threading.Thread.Sleep(100)
        Loop
        Threading.Thread.Sleep(100)
        Dim lsF() As String = (File.ReadAllText(lsIn, Encoding.UTF8).Trim(ChrW(&HFEFF), vbCr, vbLf, " "c) & "|||||||").Split("|"c)
        File.Delete(lsIn)
        Dim loCards As Dictionary(Of String, String) = ReadState("SVC.cards")
        Dim lsCard As String = If(loCards.Count > 0, loCards.Keys.First, "")
        Dim lsV() As String = (StateValue(loCards, lsCard, "0,0") & ",0").Split(","c)
        Dim ldBal As Decimal = NumOf(lsV(0)), ldPts As Decimal = NumOf(lsV(1))
        Dim ldAmt As Decimal = NumOf(lsF(2))
        Dim loROCs As Dictionary(Of String, String) = ReadState("SVC.rocs")
        If (lsF(0) = "82" OrElse lsF(0) = "85") AndAlso loROCs.ContainsKey(lsF(5)) Then ldAmt = NumOf(loROCs(lsF(5))) : loROCs.Remove(lsF(5))
        Dim lsCode As String = "00", lsMsg As String = "OK"
        Dim lbPoint As Boolean = False
        Select Case lsF(0)
            Case "01"
            Case "61", "82" : ldBal += ldAmt
            Case "81" : If ldAmt > ldBal Then lsCode = "51" Else ldBal -= ldAmt
            Case "71", "72" : lbPoint = True : If ldAmt > ldPts Then lsCode = "51" Else ldPts -= ldAmt
            Case "86" : lbPoint = True : ldPts += Math.Floor(ldAmt / 100)
            Case "85" : lbPoint = True : ldPts = Math.Max(0, ldPts - Math.Floor(ldAmt / 100))
            Case Else : lsCode = "12"
        End Select
        If lsCard = "" Then lsCode = "14"
        If lsCode = "00" Then
            loCards(lsCard) = ldBal.ToString("0") & "," & ldPts.ToString("0")
            SaveState("SVC.cards", loCards)
        Else
            lsMsg = If(lsCode = "51", "餘額不足", If(lsCode = "14", "無卡片", "交易類別錯誤"))
        End If
        Dim lsROC As String = (HashOf(lsCard & "|" & lsF(0) & "|" & ldAmt & "|" & Now.Ticks) Mod 1000000000000UL).ToString("000000000000")
        If lsCode = "00" AndAlso (lsF(0) = "81" OrElse lsF(0) = "86") Then loROCs(lsROC) = ldAmt.ToString("0")
        If lsCode = "00" Then SaveState("SVC.rocs", loROCs)
        Dim lsOut As String = lsCode & "|" & lsCard & "|" & If(lbPoint, ldPts, ldBal).ToString("0") & "|" & lsROC & "|" & lsMsg
        WriteAnswer(Here("SVC_OUT.txt"), lsOut & vbCrLf)
        WriteLog("SVC.log", String.Join("|", lsF.Take(8)) & " => " & lsOut)
        Return 0
    End Function

End Module
