Option Strict Off
Option Explicit On

' Stand-in for ICERAPI.exe (D:\UDongle2\ICERAPI.exe), the EasyCard (悠遊卡) reader program of
' fmUCardPay3. File handshake in ICERData beside it: the POS writes ICERAPI.REQ (XML
' <TransXML><TRANS><Txxxx>..</Txxxx>..) and the empty ICERAPI.REQ.OK, starts this program and
' waits for ICERAPI.RES.OK; it then reads ICERAPI.RES (same XML form). Amounts are in hundredths.
' Answered processes (T0300): 606100 deduct, 620061 refund, 296000 card query, 214100 read
' the card's log entry T5594, 881999 sign-on, 900099 settlement (T5591 count / T559201 sum of
' batch T5501 compared with this reader's own record: T3912 0 = balanced, 1 = not). T3901 is 0 on
' success, -123 for a balance too low, -106 for an unknown process, -101 with T3900 25 for a log
' entry that does not exist.
' The card on the reader is kept in ICERAPI.state beside it (CardNo, Balance, DeviceID; a first
' run makes card 1000000000000001 with balance 1000) and every deduct/refund is appended to
' ICERAPI.txlog ("seq,yyyyMMddHHmmss,type,amount,before,after,batch").
Public Module bmICERAPI

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim lsDir As String = Path.Combine(ExeDir(), "ICERData")
        Dim lsReq As String = "", lsProc As String
        Dim loCard As Dictionary(Of String, String) = ReadState("ICERAPI.state")
        Dim lsCardNo As String = StateValue(loCard, "CardNo", "1000000000000001")
        Dim lsDevice As String = StateValue(loCard, "DeviceID", "0" & (HashOf(ExeDir()) Mod 1000000000UI).ToString("000000000"))
        Dim ldBal As Decimal = NumOf(StateValue(loCard, "Balance", "1000"))
        Dim ldAmt As Decimal, ldBefore As Decimal
        Dim lsTime As String, lsBatch As String, lsErr As String = "0"
        Dim loAns As New List(Of String)
        Dim loLog As List(Of String) = ReadTxLog()
        Dim lsF() As String

        Directory.CreateDirectory(lsDir)
        If File.Exists(Path.Combine(lsDir, "ICERAPI.REQ")) Then lsReq = File.ReadAllText(Path.Combine(lsDir, "ICERAPI.REQ"), Encoding.UTF8)
        lsProc = GetTag(lsReq, "T0300")
        ldAmt = NumOf(GetTag(lsReq, "T0400")) / 100
        lsTime = GetTag(lsReq, "T1300") & GetTag(lsReq, "T1200")
        If lsTime.Length <> 14 Then lsTime = Now.ToString("yyyyMMddHHmmss")
        lsBatch = GetTag(lsReq, "T5501")
        ldBefore = ldBal

        Select Case lsProc
            Case "606100", "620061"
                If ldAmt <= 0 Then
                    lsErr = "-109"
                ElseIf lsProc = "606100" AndAlso ldAmt > ldBal Then
                    lsErr = "-123"
                Else
                    ldBal = If(lsProc = "606100", ldBal - ldAmt, ldBal + ldAmt)
                    loLog.Add(String.Join(",", {(loLog.Count + 1).ToString, lsTime, lsProc, ldAmt.ToString("0"), ldBefore.ToString("0"), ldBal.ToString("0"), lsBatch}))
                    File.WriteAllLines(Here("ICERAPI.txlog"), loLog)
                    loAns.Add(Tag("T0400", (ldAmt * 100).ToString("0")))
                    loAns.Add(Tag("T0415", (ldBefore * 100).ToString("0")))
                    loAns.Add(Tag("T554802", CardLog(lsCardNo, loLog.Count, lsTime, ldAmt, ldBal, lsDevice)))
                    loAns.Add(Tag("T554805", ("RPN" & loLog.Count.ToString("000000000")).PadRight(130, "0"c)))
                    loAns.Add(Tag("T3700", lsTime.Substring(2) & loLog.Count.ToString("000000")))
                    loAns.Add(Tag("T0409", "0"))
                End If
            Case "296000"
                loAns.Add(Tag("T554801", LastRecords(loLog)))
                loAns.Add(Tag("T0409", "0"))
                loAns.Add(Tag("T1402", ""))
            Case "214100"
                Dim liNo As Integer = CInt(NumOf(GetTag(lsReq, "T5594")))
                If liNo < 1 OrElse liNo > loLog.Count Then
                    lsErr = "-101" : loAns.Add(Tag("T3900", "25"))
                Else
                    lsF = Split(loLog(liNo - 1), ",")
                    loAns.Add(Tag("T0400", (NumOf(lsF(3)) * 100).ToString("0")))
                    loAns.Add(Tag("T0410", (NumOf(lsF(5)) * 100).ToString("0")))
                    loAns.Add(Tag("T554801", CardLog(lsCardNo, liNo, lsF(1), NumOf(lsF(3)), NumOf(lsF(5)), lsDevice) & New String("0"c, 130)))
                End If
            Case "881999"
            Case "900099"
                Dim liCnt As Integer = 0, ldSum As Decimal = 0
                For Each lsLine As String In loLog
                    lsF = Split(lsLine, ",")
                    If lsF.Length >= 7 AndAlso lsF(6) = lsBatch Then liCnt += 1 : ldSum += NumOf(lsF(3))
                Next
                Dim lbOK As Boolean = (liCnt = NumOf(GetTag(lsReq, "T5591")) AndAlso ldSum * 100 = NumOf(GetTag(lsReq, "T559201")))
                loAns.Add(Tag("T3912", If(lbOK, "0", "1")))
                loAns.Add(Tag("T3911", liCnt & "/" & ldSum.ToString("0")))
            Case Else
                lsErr = "-106"
        End Select

        If loAns.Find(Function(s) s.StartsWith("<T0400>")) Is Nothing Then loAns.Add(Tag("T0400", (ldAmt * 100).ToString("0")))
        If loAns.Find(Function(s) s.StartsWith("<T0410>")) Is Nothing Then loAns.Add(Tag("T0410", (ldBal * 100).ToString("0")))
        loAns.Insert(0, Tag("T3901", lsErr))
        loAns.Insert(0, Tag("T0300", lsProc))
        loAns.Insert(0, Tag("T0100", FormatMsgType(GetTag(lsReq, "T0100"))))
        loAns.Add(Tag("T0215", lsCardNo))
        loAns.Add(Tag("T0221", lsCardNo))
        loAns.Add(Tag("T0212", "0"))
        loAns.Add(Tag("T1100", GetTag(lsReq, "T1100")))
        loAns.Add(Tag("T1101", GetTag(lsReq, "T1101")))
        loAns.Add(Tag("T4110", lsDevice))
        loAns.Add(Tag("T1200", lsTime.Substring(8)))
        loAns.Add(Tag("T1300", lsTime.Substring(0, 8)))

        loCard("CardNo") = lsCardNo
        loCard("Balance") = ldBal.ToString("0")
        loCard("DeviceID") = lsDevice
        SaveState("ICERAPI.state", loCard)

        WriteAnswer(Path.Combine(lsDir, "ICERAPI.RES"), "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & vbCrLf &
            "<TransXML><TRANS>" & vbCrLf & String.Join(vbCrLf, loAns) & vbCrLf & "</TRANS></TransXML>" & vbCrLf)
        File.WriteAllText(Path.Combine(lsDir, "ICERAPI.RES.OK"), "")
        WriteLog("ICERAPI.log", lsProc & " amt=" & ldAmt & " => T3901=" & lsErr & " balance " & ldBefore & " -> " & ldBal)
        Return 0
    End Function

    ''' <summary>Value of the first &lt;psTag&gt;..&lt;/psTag&gt; in the XML text ("" if none).</summary>
    Private Function GetTag(ByVal psXML As String, ByVal psTag As String) As String
        Dim liStart As Integer = psXML.IndexOf("<" & psTag & ">")
        Dim liEnd As Integer = psXML.IndexOf("</" & psTag & ">")
        If liStart < 0 OrElse liEnd < liStart Then Return ""
        liStart += psTag.Length + 2
        Return psXML.Substring(liStart, liEnd - liStart).Trim
    End Function

    Private Function Tag(ByVal psTag As String, ByVal psValue As String) As String
        Return "<" & psTag & ">" & psValue & "</" & psTag & ">"
    End Function

    ''' <summary>Answer message type: the request's plus 10 (0200 -> 0210).</summary>
    Private Function FormatMsgType(ByVal psType As String) As String
        Return (CInt(NumOf(psType)) + 10).ToString("0000")
    End Function

    Private Function ReadTxLog() As List(Of String)
        If Not File.Exists(Here("ICERAPI.txlog")) Then Return New List(Of String)
        Return File.ReadAllLines(Here("ICERAPI.txlog")).Where(Function(s) s.Trim <> "").ToList
    End Function

    ''' <summary>A 399-character card log record: card no (1-16), entry no (17-24), device (25-34),
    ''' amount (59-66), balance after (67-74), time yyyyMMddHHmmss (375-388), the rest "0".</summary>
    Private Function CardLog(ByVal psCardNo As String, ByVal piNo As Integer, ByVal psTime As String, ByVal pdAmt As Decimal, ByVal pdBal As Decimal, ByVal psDevice As String) As String
        Dim lcLog() As Char = New String("0"c, 399).ToCharArray
        Put(lcLog, 1, psCardNo.PadLeft(16, "0"c))
        Put(lcLog, 17, piNo.ToString("00000000"))
        Put(lcLog, 25, psDevice.PadLeft(10, "0"c))
        Put(lcLog, 59, pdAmt.ToString("00000000"))
        Put(lcLog, 67, pdBal.ToString("00000000"))
        Put(lcLog, 375, psTime)
        Return New String(lcLog)
    End Function

    Private Sub Put(ByVal pcBuf() As Char, ByVal piPos As Integer, ByVal psText As String)
        psText.ToCharArray.CopyTo(pcBuf, piPos - 1)
    End Sub

    ''' <summary>The 296000 query data: 136 characters, then the last refund (add) record and the
    ''' last deduct record, 77 characters each: time at 9-22, balance before at 25-32, amount at
    ''' 33-40, balance after at 41-48.</summary>
    Private Function LastRecords(ByVal poLog As List(Of String)) As String
        Return New String("0"c, 136) & LastOf(poLog, "620061") & LastOf(poLog, "606100")
    End Function

    Private Function LastOf(ByVal poLog As List(Of String), ByVal psType As String) As String
        Dim lcRec() As Char = New String("0"c, 77).ToCharArray
        Dim lsF() As String
        For liI As Integer = poLog.Count - 1 To 0 Step -1
            lsF = Split(poLog(liI), ",")
            If lsF.Length >= 6 AndAlso lsF(2) = psType Then
                Put(lcRec, 1, CInt(lsF(0)).ToString("00000000"))
                Put(lcRec, 9, lsF(1))
                Put(lcRec, 25, NumOf(lsF(4)).ToString("00000000"))
                Put(lcRec, 33, NumOf(lsF(3)).ToString("00000000"))
                Put(lcRec, 41, NumOf(lsF(5)).ToString("00000000"))
                Exit For
            End If
        Next
        Return New String(lcRec)
    End Function

End Module
