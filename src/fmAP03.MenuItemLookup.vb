' Looks up one menu item by type number and name, fills an order line from it, and handles a few
' clicks on the form. getMenuItem reads the item joined to its type, sets defaults from price slot
' 1, then applies the availability-time, suspended-sale, open-price and quantity-prompt checks,
' returning True only when every step passes. Double-clicking the order grid opens an order list
' form and, when that form reports success, empties the grid and recomputes totals.
' Double-clicking the member label clears the member fields unless a row in the grid blocks it.
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' puItem is filled in place, so on any early exit it may be partly written while the function
    ''' returns False; callers should trust it only when True comes back.
    ''' </summary>
    Private Function getMenuItem(ByVal piTypeNo As Integer, ByVal psItemName As String, ByRef puItem As OrderItem) As Boolean
        On Error GoTo errHandle
        Dim liPowerAmt As Integer
        Dim sMsg$, sTime$, sOpenCode$, X$
        Dim rsMenuItem As FitsRS

        sMsg = "" : X = "" : getMenuItem = False
        goFC.SQL = "SELECT t.TypeName, t.Price1Cap,t.Price2Cap,t.Price3Cap, t.Discount, i.*  " & _
                    "From MENUITEM i LEFT JOIN MENUTYPE t On  i.TypeNo = t.TypeNo " & _
                    " WHERE i.TypeNo = " & piTypeNo & " and i.Itemname = " & QuotStr(psItemName, False)
        rsMenuItem = goFC.Execute("", 0)
        ' No matching row means the item is gone from the menu, so the SQL is logged and the
        ' cashier is told to leave and re-enter the POS screen.
        If rsMenuItem.EOF Then
            sMsg = _T("本品項已經被刪除了,請跳出POS收銀作業,重新進入!", "")
            WriteLog("getMenuItem Fail:" & goFC.SQL)
            frmMsg.ShowMsg(sMsg, "", False)
            Exit Function
        End If
        sTime = rsMenuItem("AvailTime")
        sOpenCode = UCase$(rsMenuItem("OpenCode"))
        liPowerAmt = Val(rsMenuItem("Discount"))
        With puItem
            .ItemName = rsMenuItem("ItemName")
            .TypeNo = rsMenuItem("TypeNo")
            .Remark = rsMenuItem("Remark")
            .ItemCode = rsMenuItem("ItemCode")
            .CtrlFlag = rsMenuItem("CtrlFlag")
            .KPType = rsMenuItem("KPtype")
            .ItemType = rsMenuItem("ItemType")
            .Price1 = rsMenuItem("Price1")
            .Price2 = rsMenuItem("Price2")
            .Price3 = rsMenuItem("Price3")
            .Price1Cap = rsMenuItem("Price1Cap")
            .Price2Cap = rsMenuItem("Price2Cap")
            .Price3Cap = rsMenuItem("Price3Cap")
            .DelMark = ""
            .Price = .Price1
            .PriceCap = .Price1Cap
            .PriceType = "1"
            .Qty = 1
            .AvailQty = ValFS(rsMenuItem!AvailQty)
            ' An empty AvailTime skips the time check; a failed check exits with False and shows
            ' no message here.
            If sTime <> "" Then If OrderTimeCheck(sTime) = False Then Exit Function
            ' A KPType starting with "-" marks the item as suspended from sale, so it is refused.
            If Mid$(.KPType, 1, 1) = "-" Then
                sMsg = _T("本品項已暫停出售...", "")
                frmMsg.ShowMsg(sMsg, "", False)
                Exit Function
            End If
            .Amt = .Price
            If sOpenCode = "Y" Then
                If frmNumKey.ShowInput(X, _T("請輸入價格", ""), "") = False Then Exit Function
                ' The typed open price keeps the sign of the stored price, so a negative
                ' (refund-style) item stays negative; for example, a stored price of -1 with input
                ' 50 gives -50.
                If .Price < 0 Then .Price = Val(X) * -1 Else .Price = Val(X)
                .Amt = .Price
                .PriceType = "N"
                .PriceCap = _T("時價", "")
            End If
            ' Only "QQ" acts here; the other listed flags fall through with quantity 1.
            Select Case LeftFS(.CtrlFlag, 2)
                Case "QQ"
                    If frmNumKey.ShowInput(X, "", "") Then
                        If Val(X) > 0 Then
                            .Qty = Val(X)
                            .Amt = .Qty * .Price
                            ' Rounds half up to a whole amount, e.g. Qty 3 × Price 12.5 = 37.5
                            ' becomes 38.
                            .Amt = Int(.Amt + 0.5)
                        End If
                    End If
                Case "P+"
                Case "P-"
                Case "BR"
            End Select
            getMenuItem = True
        End With
exitProc:
        On Error Resume Next
        Exit Function
errHandle:
        ErrorProc(gPOSID & "_getMenuItem")
        Resume exitProc
    End Function


    Private Sub lblMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMsg.Click
        If pnlCheck.Visible Then lblMsg.Text = "*" Else lblMsg.Text = ""
    End Sub
    Private Sub fgTmp_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgTmp.Disposed

    End Sub
    Private Sub fgTmp_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgTmp.DoubleClick
        On Error GoTo errHandle
        Dim bOK As Boolean = False
        fmOrderList3.ShowForm(bOK)
        If bOK Then
            ' Setting Rows to 1 keeps only the header row, so CalcTotal then sees an empty order.
            fgTmp.Rows = 1
            CalcTotal()
        End If
exitProc:
        On Error Resume Next
        Exit Sub
errHandle:
        ErrorProc(gPOSID & "_fgTmp_DoubleClick")
        Resume Next
    End Sub
    Private Sub lblVipNo_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblVipNo.DoubleClick
        Dim i
        On Error GoTo errHandle
        If gvCustApp = "MILK" Then
            ' Row 0 is the header, so the scan starts at 1; column 8 holding "988" blocks clearing
            ' the member.
            For i = 1 To fgTmp.Rows - 1
                If fgTmp(i, 8) = "988" Then
                    Dim strMessage As String
                    strMessage = "已經有核銷OCARD禮券, 不可清除會員資料"

                    frmMsg.ShowMsg(strMessage, "", False)
                    Exit Sub
                End If
            Next
        End If
        ' Resetting both Tag values to 0 clears the member state kept on the label and the button.
        lblVipNo.Text = ""
        lblVipNo.Tag = 0
        cmdVipNo.Tag = 0
exitProc:
        On Error Resume Next
        Exit Sub
errHandle:
        ErrorProc(gPOSID & "_lblVipNo_DoubleClick")
        Resume Next
    End Sub


End Class
