Option Strict Off
Option Explicit On

' Stand-in for GoOrder.exe (C:\GoBK\GoOrder.exe), the online-order platform client that
' fmPOControl, fmPOFinish and fmOPQuery start with the arguments "<status> <order id>"
' (status accept / deny / cancel / finish). It answers in OUT.txt beside it, one line whose first
' four characters are the result code the POS reads: "0000,<order>,<status>" when the change is
' allowed, else "0001,<order>,<reason>" (0002 for a bad call). Each order's status is kept in
' GoOrder.state beside it, so an order can be accepted once, finished only after it was accepted,
' and nothing changes a denied, cancelled or finished order.
Public Module bmGoOrder

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim loState As Dictionary(Of String, String) = ReadState("GoOrder.state")
        Dim lsStatus As String = "", lsOrder As String = "", lsNow As String, lsAns As String
        If psArgs.Length >= 1 Then lsStatus = psArgs(0).ToLowerInvariant
        If psArgs.Length >= 2 Then lsOrder = psArgs(1)
        lsNow = StateValue(loState, lsOrder, "")

        If lsOrder = "" OrElse Array.IndexOf({"accept", "deny", "cancel", "finish"}, lsStatus) < 0 Then
            lsAns = "0002," & lsOrder & ",bad call: " & String.Join(" ", psArgs)
        ElseIf Allowed(lsNow, lsStatus) Then
            loState(lsOrder) = lsStatus
            SaveState("GoOrder.state", loState)
            lsAns = "0000," & lsOrder & "," & lsStatus
        Else
            lsAns = "0001," & lsOrder & ",order is " & If(lsNow = "", "new", lsNow) & ", cannot " & lsStatus
        End If
        WriteAnswer(Here("OUT.txt"), lsAns & vbCrLf)
        WriteLog("GoOrder.log", String.Join(" ", psArgs) & " => " & lsAns)
        Return 0
    End Function

    Private Function Allowed(ByVal psNow As String, ByVal psNew As String) As Boolean
        Select Case psNow
            Case "" : Return psNew <> "finish"
            Case "accept" : Return psNew = "cancel" OrElse psNew = "finish"
            Case Else : Return False
        End Select
    End Function

End Module
