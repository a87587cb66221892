' Partial form code that builds the next free check number, opens the purchase-order finish dialog
' when finishable orders exist, and starts an external punch program. getNextCheckNo gets a
' sequence value from goFC, adds the CheckNoBase offset, and prefixes gvNoByDate without its first
' two characters, plus an optional POS tag. It retries until OCHECK holds no row with that number.
Imports ADODB
Imports VB = Microsoft.VisualBasic

Partial Public Class fmTblInfo
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True and fills both ByRef outputs only when an unused number is found; on a sequence
    ''' or runtime error it returns False and leaves them unchanged.
    ''' </summary>
    Function getNextCheckNo(ByRef psCheckNo As String, ByRef piSeqNo As Integer) As Boolean
        On Error GoTo ErrHand
        getNextCheckNo = False
        Dim rs As FitsRS
        Dim lcResult As String, lcCheckNo As String
        Dim i As Integer, lsBase As String
        Dim liCheckNoBase As Integer = 0
        Dim lsPosID As String

        lsBase = goFC.get_Param("CheckNoBase", "")
        If lsBase <> "" Then
            liCheckNoBase = bmBase.ValFS(lsBase)
        End If
loop1:
        If Not goFC.GetNextXXNo("CK", gvNoByDate, i, lsBase) Then
            lcResult = _T("取號錯誤")
            WriteLog(lcResult & ":CK=>" & gvNoByDate)
            frmMsg.ShowMsg(lcResult)
            Exit Function
        End If

        ' Example: base 5000 and sequence 12 give 5012; values above 9999 simply widen past four
        ' digits.
        If liCheckNoBase > 0 Then i += liCheckNoBase
        If gsSingleSEQ = "Y" Then
            lsPosID = RightFS(gPOSID, 2)
            ' A two-character POS suffix starting with "0" becomes "P" plus its last character, so
            ' "03" becomes "P3" while "12" stays "12".
            If Mid(lsPosID, 1, 1) = "0" Then lsPosID = "P" & RightFS(gPOSID, 1)
            lcCheckNo = Mid(gvNoByDate, 3) & lsPosID & Format(i, "0000")
        Else
            lcCheckNo = Mid(gvNoByDate, 3) & Format(i, "0000")
        End If

        vSQL = "Select CheckNo From OCHECK"
        vSQL = vSQL & " WHERE CheckNo = " & QuotStr(lcCheckNo)
        rs = goFC.Execute(vSQL)
        ' An existing row jumps back for another sequence value.
        If Not rs.EOF Then GoTo loop1

        psCheckNo = lcCheckNo
        piSeqNo = i

        getNextCheckNo = True

ExitHand:
        On Error Resume Next
        Exit Function
ErrHand:
        ErrorProc(gPOSID & "_getNextCheckNo")
        GoTo ExitHand
        Resume Next
    End Function

    Private Sub cmdPOFinish_Click(sender As Object, e As EventArgs) Handles cmdPOFinish.Click
        On Error GoTo ErrHand
        Dim rs As FitsRS, lcResult As String
        Dim i As Integer
        vSQL = "Select OrderNo, Status, Amt, CustName, PayType, shiptime, Tel1, Remark  "
        vSQL &= " From PO_H"
        vSQL &= " Where ShipDate = " & goFC.QuotDate(gOPDate)
        vSQL &= "   And OrderType = 'TGV2' "
        vSQL &= "   And Status = '已取貨' "
        vSQL &= "   And (InvType is null or InvType <> 'F') "
        vSQL &= " Order By OrderNo "
        rs = goFC.Execute(vSQL)
        ' The query only tests whether any row exists; the rows themselves are never read.
        If rs.EOF Then
            lcResult = "沒有找到待完成的訂單"
            frmMsg.ShowMsg(lcResult)
            Exit Sub
        End If
        If Not fmPOFinish.ShowForm() Then
        End If
ExitHand:
        On Error Resume Next
        Exit Sub
ErrHand:
        ErrorProc("cmdPOFinish_Click")
        GoTo ExitHand
        Resume Next
    End Sub

    Private Sub cmdBKPunch_Click(sender As Object, e As EventArgs) Handles cmdBKPunch.Click
        On Error GoTo ErrHand
        ' Resume Next replaces the handler above, so launch or activation errors are skipped and
        ' ErrHand is never reached.
        On Error Resume Next
        StartDoc(gBK35EXEPATH & "\BKPunch.exe", 1)
        DoEvents()
        AppActivate("BKPunch")
ExitHand:
        On Error Resume Next
        Exit Sub
ErrHand:
        ErrorProc("cmdBKPunch_Click")
        GoTo ExitHand
        Resume Next
    End Sub

End Class
