Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text

''' <summary>
''' Calls to the outside gateway program CTK.exe (C:\CTK\CTK.exe: tickets, members, points, LINE
''' Pay / JKO Pay / iPASS and other payment services), which the program talks to through files.
'''
''' File protocol (CTK.exe has no documentation here; this is the protocol of this program, and the
''' stand-in CTK.exe in stubs/ follows it). All paths go through bmBase.FSPath (C:\CTK = gDriveRoot/C/CTK).
''' 1. ProcCTK deletes C:\CTK\OUT.txt and writes the request to C:\CTK\IN.txt: UTF-8 text, one
'''    "Key=Value" line per field (values on one line; CR/LF become spaces). Keys: TKAPID, TxnType,
'''    TKNo, TKType, CTK_Request, CTK_TxnID, CheckNo, StoreNo, TxnAmt, TKPrice, Quantity,
'''    LINE_CardNo, LINE_PayInfo, JKOS_PayInfo, OtherPay_PayInfo, CALL_TIME_OUT, and the context
'''    POSID, StoreID, UserID, OPDate.
''' 2. It starts C:\CTK\CTK.exe with two arguments: the full paths of IN.txt and OUT.txt.
''' 3. CTK.exe answers in OUT.txt (same Key=Value format, UTF-8; written to another name first and
'''    then renamed, so that it appears complete). Keys read back: CTK_RCode (required; "0000" =
'''    success), RMSG (the reply data, usually comma-separated), ErrorMsg, CTK_TxnID, CTK_RData,
'''    LINE_CardNo, LINE_PayInfo, JKOS_PayInfo, OtherPay_PayInfo, OtherPay_RCarrierCode,
'''    OtherPay_RCarrierType, CarrierCode, VCardLog_RNo, TKNo, TKAPID (a ticket's issuer), TKPrice,
'''    StoreNo. Keys not in the answer keep their value.
''' 4. ProcCTK waits up to CALL_TIME_OUT seconds (0 = 60) for OUT.txt with a CTK_RCode line, then
'''    returns True for CTK_RCode 0000. Otherwise ErrorMsg holds the reason and it returns False.
''' </summary>
Public Module bmCTK

    Private Const CTK_DIR As String = "C:\CTK"
    Private Const CTK_EXE As String = "C:\CTK\CTK.exe"
    Private Const DEF_TIME_OUT As Integer = 60

    ''' <summary>One CTK request and its answer.</summary>
    Public Structure UDT_CTK
        ''' <summary>Seconds to wait for the answer (0 = 60).</summary>
        Public CALL_TIME_OUT As Integer
        Public TKAPID As String
        Public TxnType As String
        Public TKNo As String
        Public TKType As String
        Public TKPrice As Decimal
        Public TxnAmt As Decimal
        Public Quantity As Integer
        Public CheckNo As String
        Public StoreNo As String
        Public CTK_Request As String
        Public CTK_TxnID As String
        Public CTK_RCode As String
        Public CTK_RData As String
        Public RMSG As String
        Public ErrorMsg As String
        Public LINE_CardNo As String
        Public LINE_PayInfo As String
        Public JKOS_PayInfo As String
        Public OtherPay_PayInfo As String
        Public OtherPay_RCarrierCode As String
        Public OtherPay_RCarrierType As String
        Public CarrierCode As String
        Public VCardLog_RNo As String
    End Structure

    ''' <summary>Sends the request to CTK.exe and reads its answer into puData (see the protocol
    ''' above). True when CTK_RCode is 0000. Arg 2: show the error in a message box as well.</summary>
    Public Function ProcCTK(ByRef puData As UDT_CTK, Optional ByVal pbShowErr As Boolean = False) As Boolean
        Dim lsIn As String = FSPath(CTK_DIR & "\IN.txt")
        Dim lsOut As String = FSPath(CTK_DIR & "\OUT.txt")
        Dim liTimeOut As Integer
        Dim loAns As Dictionary(Of String, String) = Nothing
        Dim loWatch As Stopwatch
        Dim lsStep As String = "Start"
        On Error GoTo L1
        ProcCTK = False

        puData.CTK_RCode = ""
        puData.RMSG = ""
        puData.ErrorMsg = ""
        puData.VCardLog_RNo = ""

        If Not FileExists(CTK_EXE) Then
            puData.ErrorMsg = "CTK介面程式" & CTK_EXE & "找不到!"
            GoTo L2
        End If

        lsStep = "WriteCTK_IN"
        If File.Exists(lsOut) Then File.Delete(lsOut)
        File.WriteAllText(lsIn, RequestText(puData), New UTF8Encoding(False))
        WriteLog("ProcCTK " & puData.TKAPID & "/" & puData.TxnType & " IN: " & Replace(RequestText(puData), vbCrLf, ";"))

        lsStep = "StartCTK"
        StartProg(CTK_EXE, """" & lsIn & """ """ & lsOut & """", 0)

        lsStep = "CheckCTKOUT"
        liTimeOut = If(puData.CALL_TIME_OUT > 0, puData.CALL_TIME_OUT, DEF_TIME_OUT)
        loWatch = Stopwatch.StartNew
        Do
            If File.Exists(lsOut) Then
                loAns = ReadAnswer(lsOut)
                If loAns IsNot Nothing AndAlso loAns.ContainsKey("CTK_RCode") Then Exit Do
                loAns = Nothing
            End If
            If loWatch.Elapsed.TotalSeconds > liTimeOut Then Exit Do
            Pause(0.2)
        Loop
        If loAns Is Nothing Then
            puData.ErrorMsg = "呼叫CTK失敗, 無回應(" & puData.TKAPID & "/" & puData.TxnType & ")"
            GoTo L2
        End If

        lsStep = "ReadCTK_OUT"
        WriteLog("ProcCTK OUT: " & File.ReadAllText(lsOut, Encoding.UTF8).Replace(vbCrLf, ";"))
        SetAnswer(puData, loAns)
        If puData.CTK_RCode <> "0000" Then
            If puData.ErrorMsg = "" Then puData.ErrorMsg = "主機回傳錯誤碼:" & puData.CTK_RCode & "," & puData.RMSG
            GoTo L2
        End If
        ProcCTK = True
L0:
        Exit Function
L2:
        WriteLog("ProcCTK " & puData.TKAPID & "/" & puData.TxnType & ": " & puData.ErrorMsg)
        If pbShowErr Then frmMsg.ShowMsg(puData.ErrorMsg)
        Exit Function
L1:
        puData.ErrorMsg = "ProcCTK " & lsStep & ": " & Err.Description
        ErrorSave("ProcCTK:" & lsStep)
        Resume L2
    End Function

    Private Function RequestText(ByRef puData As UDT_CTK) As String
        Dim loText As New StringBuilder
        Dim lvPairs(,) As Object = {
            {"TKAPID", puData.TKAPID}, {"TxnType", puData.TxnType}, {"TKNo", puData.TKNo},
            {"TKType", puData.TKType}, {"CTK_Request", puData.CTK_Request}, {"CTK_TxnID", puData.CTK_TxnID},
            {"CheckNo", puData.CheckNo}, {"StoreNo", puData.StoreNo}, {"TxnAmt", puData.TxnAmt},
            {"TKPrice", puData.TKPrice}, {"Quantity", puData.Quantity}, {"LINE_CardNo", puData.LINE_CardNo},
            {"LINE_PayInfo", puData.LINE_PayInfo}, {"JKOS_PayInfo", puData.JKOS_PayInfo},
            {"OtherPay_PayInfo", puData.OtherPay_PayInfo}, {"CALL_TIME_OUT", puData.CALL_TIME_OUT},
            {"POSID", gPOSID}, {"StoreID", gStoreID}, {"UserID", gUserID}, {"OPDate", gOPDate}}
        For i As Integer = 0 To lvPairs.GetUpperBound(0)
            loText.Append(lvPairs(i, 0)).Append("=")
            loText.Append(Replace(Replace(NzStr(lvPairs(i, 1)), vbCr, " "), vbLf, " ")).Append(vbCrLf)
        Next
        Return loText.ToString
    End Function

    ''' <summary>Key=Value lines of the answer; Nothing while the file cannot be read yet.</summary>
    Private Function ReadAnswer(ByVal psFile As String) As Dictionary(Of String, String)
        Dim loAns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim liPos As Integer
        Try
            For Each lsLine As String In File.ReadAllLines(psFile, Encoding.UTF8)
                liPos = lsLine.IndexOf("="c)
                If liPos > 0 Then loAns(lsLine.Substring(0, liPos).Trim) = lsLine.Substring(liPos + 1).TrimEnd(Chr(0))
            Next
        Catch
            Return Nothing
        End Try
        Return loAns
    End Function

    Private Sub SetAnswer(ByRef puData As UDT_CTK, ByVal poAns As Dictionary(Of String, String))
        Dim lsValue As String = ""
        If poAns.TryGetValue("CTK_RCode", lsValue) Then puData.CTK_RCode = lsValue.Trim
        If poAns.TryGetValue("RMSG", lsValue) Then puData.RMSG = lsValue
        If poAns.TryGetValue("ErrorMsg", lsValue) Then puData.ErrorMsg = lsValue
        If poAns.TryGetValue("CTK_TxnID", lsValue) Then puData.CTK_TxnID = lsValue
        If poAns.TryGetValue("CTK_RData", lsValue) Then puData.CTK_RData = lsValue Else puData.CTK_RData = puData.RMSG
        If poAns.TryGetValue("LINE_CardNo", lsValue) Then puData.LINE_CardNo = lsValue
        If poAns.TryGetValue("LINE_PayInfo", lsValue) Then puData.LINE_PayInfo = lsValue
        If poAns.TryGetValue("JKOS_PayInfo", lsValue) Then puData.JKOS_PayInfo = lsValue
        If poAns.TryGetValue("OtherPay_PayInfo", lsValue) Then puData.OtherPay_PayInfo = lsValue
        If poAns.TryGetValue("OtherPay_RCarrierCode", lsValue) Then puData.OtherPay_RCarrierCode = lsValue
        If poAns.TryGetValue("OtherPay_RCarrierType", lsValue) Then puData.OtherPay_RCarrierType = lsValue
        If poAns.TryGetValue("CarrierCode", lsValue) Then puData.CarrierCode = lsValue
        If poAns.TryGetValue("VCardLog_RNo", lsValue) Then puData.VCardLog_RNo = lsValue
        If poAns.TryGetValue("TKNo", lsValue) Then puData.TKNo = lsValue
        If poAns.TryGetValue("TKAPID", lsValue) Then puData.TKAPID = lsValue
        If poAns.TryGetValue("TKPrice", lsValue) Then puData.TKPrice = CDec(ValFS(lsValue))
        If poAns.TryGetValue("StoreNo", lsValue) Then puData.StoreNo = lsValue
    End Sub

    ''' <summary>Uploads a check to the TF_M member service (amount negative for a void):
    ''' TKAPID TF_M, TxnType SENDCHECK, request "CheckNo,VIPNo,Amount".</summary>
    Public Sub SendCheckDTF_M(ByVal psCheckNo As String, ByVal psVIPNo As String, ByVal pvAmt As Object)
        SendCheck("TF_M", psCheckNo, psVIPNo, pvAmt)
    End Sub

    ''' <summary>Uploads a check to the INLINE reservation service: TKAPID INLINE, TxnType
    ''' SENDCHECK, request "CheckNo,VIPNo,Amount".</summary>
    Public Sub SendCheckINLINE(ByVal psCheckNo As Object, ByVal psVIPNo As Object, ByVal pvAmt As Object)
        SendCheck("INLINE", NzStr(psCheckNo), NzStr(psVIPNo), pvAmt)
    End Sub

    Private Sub SendCheck(ByVal psAPID As String, ByVal psCheckNo As String, ByVal psVIPNo As String, ByVal pvAmt As Object)
        Dim luCTK As New UDT_CTK
        luCTK.TKAPID = psAPID
        luCTK.TxnType = "SENDCHECK"
        luCTK.CheckNo = psCheckNo
        luCTK.TxnAmt = CDec(ValFS(pvAmt))
        luCTK.CTK_Request = psCheckNo & "," & psVIPNo & "," & luCTK.TxnAmt
        If ProcCTK(luCTK) Then
            WriteAPLog(App.EXEName, psAPID & _T("上傳帳單"), psCheckNo & "\" & psVIPNo & ":" & luCTK.TxnAmt)
        Else
            WriteAPLog(App.EXEName, psAPID & _T("上傳帳單失敗"), psCheckNo & "\" & psVIPNo & ":" & luCTK.ErrorMsg)
            frmMsg.ShowMsg(psAPID & _T("上傳帳單失敗") & vbCrLf & luCTK.ErrorMsg)
        End If
    End Sub

    ''' <summary>Uploads the item lines of a check to the OCBS card service before its points
    ''' request: TKAPID OCBS, TxnType SENDDETAIL, request "CheckNo(10),name@price@qty|...", the
    ''' CheckNo cut to 10 characters as in the GETPOINT request that follows.</summary>
    Public Sub SendDetail2OCard(ByVal psCheckNo As String)
        Dim luCTK As New UDT_CTK
        Dim loItems As New List(Of String)
        Dim ldQty As Decimal
        On Error GoTo L1
        Dim loRS As FitsRS = ParamQuery(Nothing, "SELECT ItemName, Price, Qty, DelMark FROM ORDERI" &
            " WHERE RefCheckNo = ? AND Qty > 0 ORDER BY RNo", psCheckNo)
        Do Until loRS.EOF
            ldQty = CDec(ValFS(loRS(2)) - ValFS(loRS(3)))
            If ldQty > 0 Then loItems.Add(CleanItem(NzStr(loRS(0))) & "@" & CDec(ValFS(loRS(1))) & "@" & ldQty)
            loRS.MoveNext()
        Loop
        luCTK.TKAPID = "OCBS"
        luCTK.TxnType = "SENDDETAIL"
        luCTK.CheckNo = psCheckNo
        luCTK.CTK_Request = LeftFS(psCheckNo, 10) & "," & String.Join("|", loItems)
        If Not ProcCTK(luCTK) Then
            WriteAPLog(App.EXEName, _T("CTK上傳交易明細失敗"), psCheckNo & ":" & luCTK.ErrorMsg)
        End If
L0:
        Exit Sub
L1:
        ErrorSave("SendDetail2OCard")
        Resume L0
    End Sub

    Private Function CleanItem(ByVal psName As String) As String
        Return psName.Replace(","c, " "c).Replace("|"c, " "c).Replace("@"c, " "c)
    End Function

End Module
