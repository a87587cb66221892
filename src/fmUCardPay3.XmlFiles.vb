' Exchanges card-payment transactions with an external program through files. WriteXMLFile deletes
' the old request and response files, writes the request fields as XML, then creates an empty
' check file to mark the request as ready. ReadXMLFile parses the response only once the response
' check file exists. Responses are read by plain string search through GetTag, not by an XML
' parser. Amounts cross the boundary in hundredths: "00" is appended on the way out and values are
' divided by 100 on the way in. The batch number and host serial number persist between runs in
' the BK3/UCARD application settings, and every function traps errors through ErrorProc and
' returns the value it preset before the failure.
Partial Public Class fmUCardPay3
    Inherits System.Windows.Forms.Form

#Region "/*** UCard Function ***/"

    Private Function HaveTag(ByVal psXMLData As String, ByVal psTag As String) As Boolean
        'To Check XMLData have Tag
        On Error GoTo ErrHand
        Dim iPos1 As Integer, iPos2 As Integer
        HaveTag = False
        ' Both searches match the bare tag name, with no angle brackets, and only the first
        ' occurrence of each is used.
        iPos1 = InStr(1, psXMLData, psTag, CompareMethod.Binary)
        iPos2 = InStr(1, psXMLData, "/" & psTag, CompareMethod.Binary)
        ' A missing closing tag makes iPos2 zero, so the test fails and the result stays False.
        If iPos1 >= 1 AndAlso iPos1 <= iPos2 Then
            HaveTag = True
        End If

ExitHand:
        On Error Resume Next
        Exit Function
' ErrorProc logs the failure, then control jumps to ExitHand, so the caller gets the False set at
' the start.
ErrHand:
        Call ErrorProc("fmUCardPay3_HaveTag")
        GoTo ExitHand
        Resume Next
    End Function

    Private Function GetTag(ByVal psXMLData As String, ByVal psTag As String) As String
        'To Get XMLData Tag Value
        On Error GoTo ErrHand
        Dim iPos1 As Integer, iPos2 As Integer
        Dim sPos1 As String, sPos2 As String
        GetTag = ""
        iPos1 = InStr(1, psXMLData, psTag, CompareMethod.Binary)
        iPos2 = InStr(1, psXMLData, "/" & psTag, CompareMethod.Binary)
        If iPos1 < 1 Then
            GetTag = ""
        ElseIf iPos1 <= iPos2 Then
            ' iPos1 points at the tag name just after "<", so adding the name length plus one for
            ' ">" gives the first value character: for "<T3901>0</T3901>", iPos1 is 2 and sPos1 is
            ' 8.
            sPos1 = iPos1 + Len(psTag) + 1
            ' The length runs up to the "<" before "/": with iPos2 at 10, the length is 10-8-1 =
            ' 1, which yields "0".
            sPos2 = Mid(psXMLData, CInt(sPos1), iPos2 - sPos1 - 1)
            GetTag = sPos2
        End If

ExitHand:
        On Error Resume Next
        Exit Function
ErrHand:
        Call ErrorProc("fmUCardPay3_GetTag")
        GoTo ExitHand
        Resume Next
    End Function

    ''' <summary>
    ''' Returns the stored batch number if there is one, otherwise builds and saves a new one; it
    ''' returns "" when numbering fails.
    ''' </summary>
    Private Function GetBatchNo() As String
        On Error GoTo ErrHand
        Dim sBatchNo As String
        Dim sErrMsg As String
        Dim sFltNo As Integer
        Dim sUseNo As String = ""
        GetBatchNo = ""
        sBatchNo = ""
        sErrMsg = ""
        ' While this setting is non-empty, every call returns the same batch number without
        ' drawing a new sequence.
        sBatchNo = GetSetting("BK3", "UCARD", "BatchNo", "")

        If sBatchNo <> "" Then
            GetBatchNo = sBatchNo
        Else
            Dim sTmp As String
            sTmp = FormatFS(Now(), "YYMMDD")
            If goFC.GetNextXXNo("UCARD", sTmp, sFltNo, sUseNo) = False Then
                sErrMsg = "悠遊卡批次號碼取號錯誤!"
                frmMsg.ShowMsg(sErrMsg, "", False)
                Call WriteAPLog("UCard", "取批次號", sErrMsg, Nothing)
                Exit Function
            End If
            ' The number is the YYMMDD date followed by the two-digit sequence, so sequence 7
            ' gives the date digits plus "07".
            sBatchNo = sTmp & bmBase.FormatFS(sFltNo, "00")
            Call SaveSetting("BK3", "UCARD", "BatchNo", sBatchNo)
            Call WriteAPLog("UCard", "取批次號", sBatchNo, Nothing)
            GetBatchNo = sBatchNo
        End If

ExitHand:
        On Error Resume Next
        Exit Function
ErrHand:
        Call ErrorProc("fmUCardPay3_GetBatchNo")
        GoTo ExitHand
        Resume Next
    End Function

    Private Function WriteXMLFile(ByRef uInData As udt_UCard_InData) As Boolean
        On Error GoTo ErrHand
        Dim sText As String

        ' Stays False if any delete or write raises an error, so callers must not assume a request
        ' was sent.
        WriteXMLFile = False

        '寫檔前先刪除重寫，因為用AP方式，必須用檔案是否存在，不存在表示傳輸完成
        If bmBase.FileExists(mvFileName_REQ) Then
            Kill(mvFileName_REQ)
        End If
        If bmBase.FileExists(mvFileName_REQCHK) Then
            Kill(mvFileName_REQCHK)
        End If
        If bmBase.FileExists(mvFileName_RES) Then
            Kill(mvFileName_RES)
        End If
        If bmBase.FileExists(mvFileName_RESCHK) Then
            Kill(mvFileName_RESCHK)
        End If
        ' Starting from no files means any response or check file that appears later belongs to
        ' this request.
        bmBase.DoEvents()

        'write data file use XMLFormat
        'open Request File
        sText = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>"
        sText = sText & "<TransXML><TRANS>"

        ' Only non-empty fields produce a tag, so unset members of the input are simply left out
        ' of the request.
        If uInData.MessageType <> "" Then
            sText = sText & vbCrLf & "<T0100>" & uInData.MessageType & "</T0100>"
        End If

        If uInData.ProcessID <> "" Then
            sText = sText & vbCrLf & "<T0300>" & uInData.ProcessID & "</T0300>"
        End If

        If uInData.TxnAmt <> "" Then
            ' Amounts are sent in hundredths: a TxnAmt of "150" is written as "15000", matching
            ' the division by 100 in ReadXMLFile.
            sText = sText & vbCrLf & "<T0400>" & uInData.TxnAmt & "00</T0400>"
        End If

        If uInData.TxnSeq <> "" Then
            sText = sText & vbCrLf & "<T1100>" & uInData.TxnSeq & "</T1100>"
        End If

        If uInData.TxnTime <> "" Then
            sText = sText & vbCrLf & "<T1200>" & uInData.TxnTime & "</T1200>"
        End If

        If uInData.TxnDate <> "" Then
            sText = sText & vbCrLf & "<T1300>" & uInData.TxnDate & "</T1300>"
        End If

        If uInData.LCDControlFlag <> "" Then
            sText = sText & vbCrLf & "<T4108>" & uInData.LCDControlFlag & "</T4108>"
        End If

        If uInData.PurseFlag <> "" Then
            sText = sText & vbCrLf & "<T4830>" & uInData.PurseFlag & "</T4830>"
        End If

        If uInData.QueryNo <> "" Then
            sText = sText & vbCrLf & "<T5594>" & uInData.QueryNo & "</T5594>"
        End If

        If uInData.HostSerialNo <> "" Then
            sText = sText & vbCrLf & "<T1101>" & uInData.HostSerialNo & "</T1101>"
        End If

        If uInData.BatchNO <> "" Then
            sText = sText & vbCrLf & "<T5501>" & uInData.BatchNO & "</T5501>"
        End If

        If uInData.TotalTxn <> "" Then
            sText = sText & vbCrLf & "<T5591>" & uInData.TotalTxn & "</T5591>"
        End If

        If uInData.TotalAmt <> "" Then
            sText = sText & vbCrLf & "<T5592>"
            sText = sText & vbCrLf & "    <T559201>" & uInData.TotalAmt & "00</T559201>"
            sText = sText & vbCrLf & "</T5592>"
        End If

        sText = sText & vbCrLf & "</TRANS></TransXML>"
        Call WriteText(sText, mvFileName_REQ, Nothing)
        bmBase.DoEvents()
        ' The empty check file is written only after the request file, so its presence signals
        ' that the request is complete.
        Call WriteText("", mvFileName_REQCHK, Nothing)

        WriteXMLFile = True

ExitHand:
        On Error Resume Next
        Exit Function
ErrHand:
        Call ErrorProc("fmUCardPay3_WriteXMLFile")
        GoTo ExitHand
        Resume Next
    End Function

    Private Function ReadXMLFile(ByRef puOut As udt_UCard_OutData) As Boolean
        On Error GoTo ErrHand
        Dim sData_R As String

        Dim sFileA As Object
        Dim sQueryData1 As String
        Dim sHostSerialNo As String
        Dim sErrCode As Object

        ReadXMLFile = False

        ' The flags are cleared first, so a failed or early return never leaves values from an
        ' earlier transaction.
        puOut.TxnOK = False
        puOut.AuotAddAmt = False
        puOut.RetryFlag = False
        puOut.RetryFlag2 = False

        ' Without the response check file, nothing is parsed and the function returns False.
        If Not bmBase.FileExists(mvFileName_RESCHK) Then
            sData_R = "ReadXMLFile Not Found:" & mvFileName_RESCHK
            Call WriteLog(sData_R)
            Exit Function
        End If

        Dim sr As System.IO.StreamReader 'Open for Read
        sData_R = ""
        sr = New System.IO.StreamReader(FSPath(mvFileName_RES), System.Text.Encoding.Default)
        Do Until sr.EndOfStream = True
            sData_R = sData_R & sr.ReadLine() & vbCrLf
        Loop
        sr.Close()

        puOut.ErrCode = GetTag(sData_R, "T3901")
        Dim sMsgCode As Object

        sMsgCode = GetTag(sData_R, "T0300")
        puOut.CardNo = GetTag(sData_R, "T0215")

        Dim sHostSeriNo_R As Object

        ' Amounts arrive in hundredths: "15000" becomes "150".
        puOut.Balance = CStr(ValFS(GetTag(sData_R, "T0410")) / 100)
        puOut.BeforeAmt = CStr(ValFS(GetTag(sData_R, "T0415")) / 100)
        puOut.TxnAmt = CStr(ValFS(GetTag(sData_R, "T0400")) / 100)
        puOut.TxnSeq = GetTag(sData_R, "T1100")
        puOut.DeviceID = GetTag(sData_R, "T4110") '設備代號
        ' Spaces inside the log fields are turned into "0" so that the fixed-position slicing
        ' below reads digits.
        puOut.CardLog = Replace(GetTag(sData_R, "T554802"), " ", "0")
        puOut.CArdLog2 = Replace(GetTag(sData_R, "T554805"), " ", "0")
        puOut.AddAmtLog = Replace(GetTag(sData_R, "T554803"), " ", "0")
        puOut.QueryData = Replace(GetTag(sData_R, "T554801"), " ", "0")
        puOut.LockCardLog = GetTag(sData_R, "T554804")
        puOut.PrintCardNo = GetTag(sData_R, "T0221")
        puOut.PrintCardNo2 = GetTag(sData_R, "T0220")
        puOut.RPN = GetTag(sData_R, "T3700")
        puOut.SettlementStatus = GetTag(sData_R, "T3912")
        puOut.SettlementCode = GetTag(sData_R, "T3911")
        sHostSeriNo_R = GetTag(sData_R, "T1101")
        ' The next host serial keeps the width of the received one: "000123" becomes "000124",
        ' which is then stored for later requests.
        If mvUCard_CMas = "Y" And sHostSeriNo_R <> "" Then
            sHostSerialNo = CStr(ValFS(sHostSeriNo_R) + 1)
            mvHostSerialNo = FormatFS(sHostSerialNo, New String("0"c, Len(sHostSeriNo_R)))
            Call SaveSetting("BK3", "UCARD", "HostSerialNo", mvHostSerialNo)
        End If

        '沒設備代號時，從LOG內來
        If puOut.DeviceID = "" Then
            If puOut.CardLog <> "" Then
                ' Characters 18 to 27 of the card log are taken as the device code when T4110 is
                ' absent.
                puOut.DeviceID = Mid(puOut.CardLog, 18, 10)
            End If
        End If
        If puOut.DeviceID = "" Then
            If puOut.AddAmtLog <> "" Then
                puOut.DeviceID = Mid(puOut.AddAmtLog, 18, 10)
            End If
        End If

        '退款要回傳ErrCode
        sErrCode = "3901"
        ' A missing T3901 tag gives "", which is not "0", so it is also handled as an error.
        If puOut.ErrCode <> "0" Then
            ' These three codes mean the real error code sits in another tag, and sErrCode records
            ' which tag ProcessErr should report.
            If puOut.ErrCode = "-101" Then
                puOut.ErrCode = GetTag(sData_R, "T3900")
                sErrCode = "3900"
            End If

            If puOut.ErrCode = "-102" Then
                puOut.ErrCode = GetTag(sData_R, "T3902")
                sErrCode = "3902"
            End If

            If puOut.ErrCode = "-119" Then
                puOut.ErrCode = GetTag(sData_R, "T3904")
                sErrCode = "3904"
            End If
            Call ProcessErr(sErrCode, puOut)
            ' True here means the response was read, not that the transaction succeeded; TxnOK
            ' keeps the False set above.
            ReadXMLFile = True
            Exit Function
        End If

        '更新取到最後一筆的資料
        If puOut.QueryData <> "" Then
            ' For message 296000, the last 77 characters hold the last deduction and the 77
            ' characters from position 137 hold the last top-up. In each block the time is 14
            ' characters from position 9, followed by 8-character fields for the balance before,
            ' the amount and the balance after, at positions 25, 33 and 41.
            If sMsgCode = "296000" Then
                sQueryData1 = puOut.QueryData
                Dim sFlag As Object, sEMVData As Object
                sFlag = RightFS(sQueryData1, 77)
                sEMVData = Mid(sQueryData1, 137, 77)
                puOut.LastDeduct_Time = Mid(sFlag, 9, 14)
                puOut.LastDeduct_TxnAmt = ValFS(Mid(sFlag, 33, 8))
                puOut.LastDeduct_Balance = ValFS(Mid(sFlag, 41, 8))
                puOut.LastDeduct_BalanceB = ValFS(Mid(sFlag, 25, 8))
                puOut.LastAddAmt_Time = Mid(sEMVData, 9, 14)
                puOut.LastAddAmt_TxnAmt = ValFS(Mid(sEMVData, 33, 8))
                puOut.LastAddAmt_Balance = ValFS(Mid(sEMVData, 41, 8))
                puOut.LastAddAmt_BalanceB = ValFS(Mid(sEMVData, 25, 8))
            Else
                ' For other message codes, these slices replace the CardLog and CArdLog2 values
                ' read from T554802 and T554805.
                puOut.CardLog = LeftFS(puOut.QueryData, 399)
                puOut.CArdLog2 = RightFS(puOut.QueryData, 130)
            End If
        End If
        '加值金額
        puOut.AddAmt = CStr(ValFS(GetTag(sData_R, "T0409")) / 100)

        ' Only an explicit "0" clears the flag, so a missing T0212 tag also sets AuotAddAmt to
        ' True.
        If GetTag(sData_R, "T0212") = "0" Then
            puOut.AuotAddAmt = False
        Else
            puOut.AuotAddAmt = True
        End If

        puOut.ValidDate = GetTag(sData_R, "T1402")

        sQueryData1 = GetTag(sData_R, "T0200")
        puOut.CarrierID = sQueryData1
        sQueryData1 = GetTag(sData_R, "T0211")
        ' Both values are always joined by "||", giving "||" when neither tag is present.
        puOut.CarrierID = puOut.CarrierID & "||" & sQueryData1

        sFileA = bmBase.GetFileNameNoExt(mvFileName_RES) & ".bak"
        ' The first response is kept as the backup, and later responses do not overwrite it.
        If Not bmBase.FileExists(sFileA) Then
            FileCopy(mvFileName_RES, sFileA)
        End If

        ReadXMLFile = True

ExitHand:
        On Error Resume Next
        Exit Function
ErrHand:
        Call ErrorProc("fmUCardPay3_ReadXMLFile")
        GoTo ExitHand
        Resume Next
    End Function

#End Region
End Class
