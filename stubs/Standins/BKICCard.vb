Option Strict Off
Option Explicit On

' Stand-in for BKICCard.exe, the IC stored-value card program that fmAP03.RightsAndTableOrder DoICCard starts from
' the program folder and waits for. Handshake through the registry (VB GetSetting/SaveSetting,
' app "BK3", section "ICCard", the same store the POS uses; under Mono ~/.mono/registry):
'   in : TxnType ("" or Query, IsuCard, DAmt, AddAmt, AddPoint, DPoint), TxnAmt, TxnPoint, OrderPID;
'        SYS\ID\UserID for the log
'   out: Result ("Y" = done, else "N"), CardNo, LogRNo, DeductAmt (DAmt only: the amount taken)
' The card on the reader is kept in BKICCard.state beside it (CardNo, Balance, Points, LastRNo);
' IsuCard issues the next card number with balance 0. DAmt takes at most the balance (N when it
' is 0), DPoint needs enough points. Each transaction gets the next LogRNo and a line in
' BKICCard.log.
Public Module bmBKICCard

    Private Const APP As String = "BK3"
    Private Const SEC As String = "ICCard"

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim loCard As Dictionary(Of String, String) = ReadState("BKICCard.state")
        Dim lsType As String = GetSetting(APP, SEC, "TxnType", "")
        Dim ldAmt As Decimal = NumOf(GetSetting(APP, SEC, "TxnAmt", "0"))
        Dim ldPoint As Decimal = NumOf(GetSetting(APP, SEC, "TxnPoint", "0"))
        Dim lsOrder As String = GetSetting(APP, SEC, "OrderPID", "")
        Dim lsCardNo As String = StateValue(loCard, "CardNo", "IC00000001")
        Dim ldBal As Decimal = NumOf(StateValue(loCard, "Balance", "0"))
        Dim ldPts As Decimal = NumOf(StateValue(loCard, "Points", "0"))
        Dim liRNo As Integer = CInt(NumOf(StateValue(loCard, "LastRNo", "0")))
        Dim lsResult As String = "Y", lsMsg As String = ""
        Dim ldTaken As Decimal = 0

        Select Case lsType
            Case "", "Query"
            Case "IsuCard"
                lsCardNo = "IC" & (CLng(NumOf(Mid(lsCardNo, 3))) + 1).ToString("00000000")
                ldBal = 0 : ldPts = 0
            Case "DAmt"
                ldTaken = Math.Min(ldAmt, ldBal)
                If ldAmt <= 0 OrElse ldTaken <= 0 Then lsResult = "N" : lsMsg = "餘額不足" Else ldBal -= ldTaken
            Case "AddAmt"
                If ldAmt <= 0 Then lsResult = "N" : lsMsg = "金額錯誤" Else ldBal += ldAmt
            Case "AddPoint"
                If ldPoint <= 0 Then lsResult = "N" : lsMsg = "點數錯誤" Else ldPts += ldPoint
            Case "DPoint"
                If ldPoint <= 0 OrElse ldPoint > ldPts Then lsResult = "N" : lsMsg = "點數不足" Else ldPts -= ldPoint
            Case Else
                lsResult = "N" : lsMsg = "交易類別錯誤"
        End Select

        If lsResult = "Y" AndAlso lsType <> "" AndAlso lsType <> "Query" Then liRNo += 1
        loCard("CardNo") = lsCardNo
        loCard("Balance") = ldBal.ToString("0")
        loCard("Points") = ldPts.ToString("0")
        loCard("LastRNo") = liRNo.ToString
        SaveState("BKICCard.state", loCard)

        SaveSetting(APP, SEC, "CardNo", lsCardNo)
        SaveSetting(APP, SEC, "LogRNo", liRNo.ToString)
        SaveSetting(APP, SEC, "DeductAmt", If(lsType = "DAmt" AndAlso lsResult = "Y", ldTaken.ToString("0"), ""))
        SaveSetting(APP, SEC, "Result", lsResult)
        WriteLog("BKICCard.log", lsType & " amt=" & ldAmt & " pt=" & ldPoint & " order=" & lsOrder &
            " user=" & GetSetting("SYS", "ID", "UserID", "") & " card=" & lsCardNo & " => " & lsResult &
            " " & lsMsg & " RNo=" & liRNo & " balance=" & ldBal & " points=" & ldPts)
        Return 0
    End Function

End Module
