' Records a deposit payment against one purchase order header in PO_H, adding the paid amount to
' its running total. When the new total reaches the order amount, the status is also set to '已付訂'.
' Matched orders are logged and their order file regenerated; an unmatched order number is only
' logged.
Option Strict Off
Option Explicit On
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

End Class

Partial Class fmAP03
    '以訂金收款為主，非明細之總金額收款
    Private Sub UPDPO_Status_IXLATO(ByVal psOrderNo As String, ByVal pdAddPayedAmt As Decimal, ByVal psCheckNo As String)
        Dim rsDOItem As FitsRS
        Dim ldTotAmt As Decimal
        Dim lsUpdUserID As String
        Dim ldPayedAmt As Decimal

        On Error GoTo Err_Handle

        vSQL = "Select PayedAmt, Amt, UpdUserID From PO_H Where OrderNo = " & QuotStr(psOrderNo, False)
        rsDOItem = goFC.Execute(vSQL, 0)
        If Not rsDOItem.EOF Then
            ' Appends "<" and the check number to the previous updater, then keeps only the first
            ' 40 characters.
            lsUpdUserID = rsDOItem("UpdUserID") & "<" & psCheckNo
            lsUpdUserID = Mid(lsUpdUserID, 1, 40)
            ' Appending "" turns a null column into empty text before ValFS parses it.
            ldPayedAmt = ValFS(rsDOItem("PayedAmt") & "")
            ldTotAmt = ValFS(rsDOItem("amt") & "")
            ' For example, paid 300 plus 200 added against an amount of 500 reaches 500, so this
            ' branch also sets the status.
            If ldPayedAmt + pdAddPayedAmt >= ldTotAmt Then
                vSQL = "Update PO_H set status = '已付訂' "
                vSQL = vSQL & " , PayedAmt = " & (ldPayedAmt + pdAddPayedAmt)
                vSQL = vSQL & " , InvMark = " & QuotStr(psCheckNo, False)
                vSQL = vSQL & " , UpdUserID = " & QuotStr(lsUpdUserID, False)
                vSQL = vSQL & " , UpdDate = " & gGetDate
                vSQL = vSQL & " Where OrderNo = " & QuotStr(psOrderNo, False)
                goFC.Execute(vSQL, 0)
                WriteAPLog("BKPOS02", _T("訂單訂金", ""), _T("單號", "") & ":" & psOrderNo & _T("已付清", ""), Nothing)
                Call WriteLog(_T("訂單訂金", "") & _T("單號", "") & ":" & psOrderNo & _T("已付清", ""))
            Else
                vSQL = "Update PO_H set PayedAmt = " & (ldPayedAmt + pdAddPayedAmt)
                vSQL = vSQL & " , InvMark = " & QuotStr(psCheckNo, False)
                vSQL = vSQL & " , UpdUserID = " & QuotStr(lsUpdUserID, False)
                vSQL = vSQL & " , UpdDate = " & gGetDate
                vSQL = vSQL & " Where OrderNo = " & QuotStr(psOrderNo, False)
                goFC.Execute(vSQL, 0)
                WriteAPLog("BKPOS02", _T("訂單訂金", ""), _T("單號", "") & ":" & psOrderNo, Nothing)
                Call WriteLog(_T("訂單訂金", "") & _T("單號", "") & "=>" & psOrderNo)
            End If
            ' Runs after either update, so the order file under DAT is rebuilt for every matched
            ' order.
            Call GenPOFile(App.Path & "\..\DAT", psOrderNo)
        Else
            WriteAPLog("BKPOS02", _T("訂單訂金", ""), _T("單號", "") & ":" & psOrderNo & _T("無法對應", ""), Nothing)
            Call WriteLog(_T("訂單訂金", "") & _T("單號", "") & ":" & psOrderNo & _T("無法對應", ""))
        End If

EndProc:
        ' Resuming here lets Close fail quietly when the query errored before rsDOItem was set.
        On Error Resume Next
        rsDOItem.Close()
        Exit Sub
Err_Handle:
        ' Reports the error under this method's name, then goes through the same cleanup.
        Call ErrorProc("UPDPO_Status_IXLATO")
        GoTo EndProc
        Resume Next

    End Sub

End Class
