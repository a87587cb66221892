' Edits lines in the pending-order grid fgTmp: it applies a discount to an item as an extra
' negative-priced line, inserts a separator line, and moves the selected line up or down. Every
' handler works on fgTmp's current row. The line-order handlers treat rows 1 through the number
' held in fgTmp.Tag as fixed, and after an insert or move they renumber column 0 as row index
' minus that Tag value. Each handler sends runtime errors to ErrorProc and then resumes at its own
' exit label.
Imports C1.Win.C1FlexGrid.Classic
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Applies a discount to the selected line. When the row's FGTMP_RNo column holds a positive
    ''' quantity, the work is handed to SendItemDO. Otherwise the source row is marked "ND" and a
    ''' new "DO" line with a negative price is added, and totals are recomputed through CalcTotal.
    ''' </summary>
    Private Sub cmdItemDO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdItemDO.Click
        On Error GoTo ErrorHandler

        Dim vPrice, vDiscountAmt, vDiscount As Decimal
        Dim vNewPrice As Object
        Dim vDiscountRate As Integer
        Dim VRowPos As Integer, vBalance As Decimal
        Dim vDefault As Decimal
        Dim vItemNo2, vItemCode As String
        Dim vMsg As String = ""
        Dim vKPDesc, vItemName As String
        Dim vNewDscp As String
        Dim vPriceType As String
        Dim vPassword As String = ""

        ' Rows <= 1 means the grid holds only its header row, so there is nothing to discount.
        If fgTmp.Rows <= 1 Then GoTo ExitHandler
        VRowPos = fgTmp.Row
        If VRowPos < 1 Then GoTo ExitHandler

        If CheckLockItem(VRowPos) Then GoTo ExitHandler

        ' The prompt appears only when a discount password is configured, and the entry must match
        ' it exactly.
        If mvDiscountPassword <> "" Then
            If frmANumKey.ShowInput(vPassword, "") = False Then GoTo ExitHandler
            If vPassword <> mvDiscountPassword Then
                vMsg = _T("折扣密碼錯誤", "") + "(DiscountPassword)"
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo ExitHandler
            End If
        End If
        lblMsg.Text = ""

        Dim vQty As Integer = ValFS(fgTmp(VRowPos, FGTMP_RNo))
        ' The form is disabled and the button hidden while dialogs run; ExitHandler restores both
        ' on every path, including errors.
        Me.Enabled = False
        cmdItemDO.Visible = False
        If pnlCheck.Visible = True Then
            pnlCheck.Visible = False
            pnlMenu.Visible = True
        End If

        If vQty > 0 Then
            SendItemDO(VRowPos, vQty)

        Else

            Dim vItemStatus As String = fgTmp(VRowPos, 8)
            vItemNo2 = fgTmp(VRowPos, 7)
            vItemCode = fgTmp(VRowPos, Fgtmp_ItemCode)
            ' A status of 100 or more, or "ND" in column 7, marks the item as not discountable; it
            ' can be discounted only when mvDiscountNDItem is "Y".
            If Val(vItemStatus) >= 100 Or vItemNo2 = "ND" Then
                If mvDiscountNDItem = "Y" Then
                Else
                    vMsg = _T("本品項已設定不能折扣", "")
                    frmMsg.ShowMsg(vMsg, "", False)
                    GoTo ExitHandler
                End If
            End If

            vItemName = fgTmp(VRowPos, 1)
            If RightFS(vItemName, 3) = "*ND" Then
                If mvDiscountNDItem = "Y" Then
                Else
                    vMsg = _T("本品項已設定不能折扣", "")
                    frmMsg.ShowMsg(vMsg, "", False)
                    GoTo ExitHandler
                End If
            End If

            ' Column 3 supplies the default portion count, column 5 the unit price, column 6 the
            ' price type and column 2 the item number that is later tagged with "ND".
            vDefault = Val(fgTmp(VRowPos, 3))
            vPrice = Val(fgTmp(VRowPos, 5))
            vBalance = Val(fgTmp(VRowPos, 4))
            vPriceType = fgTmp(VRowPos, 6)
            vItemNo2 = fgTmp(VRowPos, 2)
            If vPrice <= 0 Then GoTo ExitHandler
            ' A price type beginning with "D" means the line was already discounted, so a second
            ' discount is refused.
            If Mid(vPriceType, 1, 1) = "D" Then
                vMsg = _T("本品項已折扣過,請先恢復原價再折價", "")
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo ExitHandler
            End If

            ' vNewPrice holds a portion count, not a price. A default of 1 is used without
            ' prompting; otherwise the entry must lie in 1..vDefault, so with a default of 3 an
            ' entry of 4 is rejected.
            If vDefault = 1 Then
                vNewPrice = vDefault
            Else
                vMsg = _T("輸入要折價的份數", "")
                vPassword = vDefault
                If frmNumKey.ShowInput(vPassword, vMsg, "") = False Then GoTo ExitHandler
                vNewPrice = ValFS(vPassword)
                If vNewPrice <= 0 Then
                    vMsg = _T("輸入份數需大於0", "")
                    frmMsg.ShowMsg(vMsg, "", False)
                    GoTo ExitHandler
                End If
                If vNewPrice > vDefault Then
                    vMsg = _T("輸入份數大於>原點數量", "")
                    frmMsg.ShowMsg(vMsg, "", False)
                    GoTo ExitHandler
                End If
            End If

            ' Discount choices come from xxCODE rows whose CodeType is 'Discount'; the pick fills
            ' vNewDscp, which picks the discount method, and vKPDesc, which is appended to the new
            ' line's name.
            vSQL = "Select Code, Dscp"
            vSQL += " From xxCODE"
            vSQL += " WHERE CodeType = 'Discount' "
            vSQL += " Order By Code Desc"
            vNewDscp = ""
            If frmCombo.PickItem(vSQL, vNewDscp, vKPDesc, "", "") = False Then GoTo ExitHandler

            ' Code "S" takes a fixed amount per portion, and that amount must be above 0 and no
            ' more than the unit price. Any other value exits silently.
            If vNewDscp = "S" Then
                If frmNumKey.ShowInput(vPassword, _T("輸入要折價的金額(每份)", ""), "") = False Then GoTo ExitHandler

                vDiscount = ValFS(vPassword)
                If vDiscount <= 0 Or vDiscount > vPrice Then GoTo ExitHandler
            Else
                ' Any other code is read as a percentage to pay: price 120 with "80%" gives 96
                ' before rounding by mvDiscountRound, so the discount is 120 - 96 = 24.
                vNewDscp = Replace(vNewDscp, "%", "")
                vDiscountRate = Val(vNewDscp)

                vDiscountAmt = vPrice * vDiscountRate / 100
                vDiscountAmt = RoundDiscount(vDiscountAmt, mvDiscountRound)
                vDiscount = vPrice - vDiscountAmt


            End If

            ' The source row gets an "ND" prefix only once, so repeated discounts do not stack
            ' prefixes.
            If InStr(vItemNo2, "ND") <= 0 Then
                vItemNo2 = "ND" & vItemNo2
            End If
            fgTmp(VRowPos, 2) = vItemNo2

            ' The new line carries the discount as a negative unit price times the portions: a
            ' discount of 24 on 2 portions gives Price -24 and Amt -48. PriceType "D" makes the
            ' repeat check above reject another discount on it.
            Dim vItem As OrderItem
            vItem.ItemName = vItemName & "-" & vKPDesc
            vItem.TypeNo = vItemStatus
            vItem.KPType = "DO"
            vItem.ItemType = "NS"
            ' For customer app "SMY" with one specific description, the line keeps the original
            ' item code and a blank item type instead of "NS".
            If gvCustApp = "SMY" And vKPDesc = "招待" Then
                vItem.ItemType = ""
                vItem.ItemCode = vItemCode
            End If
            vItem.Price = vDiscount * -1
            vItem.Qty = vNewPrice
            vItem.Amt = vItem.Price * vItem.Qty
            vItem.PriceType = "D"
            vItem.PriceCap = "ND"
            ' Position 0 is the same argument cmdLine passes when it appends at the end of the
            ' grid.
            AddFgTmp(vItem, 0)
            CalcTotal()

        End If


ExitHandler:
        ' Resume Next keeps a failure while restoring the form from re-entering ErrorHandler.
        On Error Resume Next
        Me.Enabled = True
        cmdItemDO.Visible = True
        fgTmp.Focus()
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID + "_" + "cmdItemDO_Click")
        Resume ExitHandler
        Resume Next
    End Sub
    Private Sub btnTotalDO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Inserts a "------" separator line with zero price and quantity, centered in column 1, either
    ''' after the selected row or at the end of the grid.
    ''' </summary>
    Private Sub cmdLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLine.Click
        On Error GoTo ErrorHandler

        Dim VRowPos As Integer
        Dim vMsg As String
        Dim vCurRow As OrderItem

        vCurRow.ItemName = "------"
        vCurRow.TypeNo = 0
        vCurRow.Remark = ""
        vCurRow.ItemCode = ""
        vCurRow.CtrlFlag = ""
        vCurRow.KPType = "K"
        vCurRow.ItemType = ""
        vCurRow.Price1 = 0
        vCurRow.Price2 = 0
        vCurRow.Price3 = 0
        vCurRow.Price1Cap = ""
        vCurRow.Price2Cap = ""
        vCurRow.Price3Cap = ""
        vCurRow.DelMark = ""
        vCurRow.Price = vCurRow.Price1
        vCurRow.PriceCap = vCurRow.Price1Cap
        vCurRow.PriceType = "1"
        vCurRow.Qty = 0
        vCurRow.AvailQty = 0
        vCurRow.Amt = vCurRow.Price
        vCurRow.RowData = ""
        vCurRow.ItemNote = ""
        VRowPos = fgTmp.Row
        ' A selection inside the fixed rows (below fgTmp.Tag) is refused, since the line would
        ' land among them.
        If ValFS(fgTmp.Tag) > VRowPos Then
            vMsg = _T("點單區所選位置無法劃線, 請調整位置", "")
            frmMsg.ShowMsg(vMsg, "", False)
        ElseIf VRowPos = fgTmp.Rows - 1 Or VRowPos < 1 Then
            AddFgTmp(vCurRow, 0)
            fgTmp.Row = fgTmp.Rows - 1
            fgTmp.Cell(CellPropertySettings.flexcpAlignment, fgTmp.Row, 1) = AlignmentSettings.flexAlignCenterCenter
        Else
            AddFgTmp(vCurRow, VRowPos + 1)
            fgTmp.Row = fgTmp.Rows - 1
            Dim i As Integer
            ' Column 0 is renumbered from the inserted row down: with Tag 2, a line inserted at
            ' row 5 shows 3, and later rows follow on.
            For i = VRowPos + 1 To fgTmp.Rows - 1
                fgTmp(i, 0) = i - ValFS(fgTmp.Tag)
            Next
            fgTmp.Row = VRowPos + 1
            fgTmp.Cell(CellPropertySettings.flexcpAlignment, fgTmp.Row, 1) = AlignmentSettings.flexAlignCenterCenter
        End If


ExitHandler:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID + "_" + "cmdLine_Click")
        Resume ExitHandler
        Resume Next

    End Sub

    ''' <summary>
    ''' Swaps the selected row with the one above, exchanging the text of every column, column 1's
    ''' alignment and fore color, and RowData, so the selection moves with the line.
    ''' </summary>
    Private Sub cmdItemUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdItemUp.Click
        On Error GoTo errhand

        Dim i, vCurRow As Integer

        If fgTmp.Row < 1 Then Exit Sub
        vCurRow = fgTmp.Row
        ' With Tag 2, row 3 cannot move up because row 2 is fixed; this also stops row 1 from
        ' swapping with the header.
        If ValFS(fgTmp.Tag) >= vCurRow - 1 Then Exit Sub

        Dim vItemOrder, vItemName, vRowData, vTmpRowData1 As Object
        vItemOrder = fgTmp.Cell(CellPropertySettings.flexcpAlignment, fgTmp.Row, 1)
        vItemName = fgTmp.Cell(CellPropertySettings.flexcpForeColor, fgTmp.Row, 1)
        vRowData = fgTmp.RowData(fgTmp.Row)

        ' The ranged flexcpText read and write copies the whole row's cells in one step, while the
        ' saved row is kept in vTmpRowData1.
        vTmpRowData1 = fgTmp.Cell(CellPropertySettings.flexcpText, vCurRow, 0, vCurRow, fgTmp.Cols - 1)
        fgTmp.Cell(CellPropertySettings.flexcpText, vCurRow, 0, vCurRow, fgTmp.Cols - 1) = fgTmp.Cell(CellPropertySettings.flexcpText, vCurRow - 1, 0, vCurRow - 1, fgTmp.Cols - 1)

        fgTmp.Cell(CellPropertySettings.flexcpAlignment, vCurRow, 1) = fgTmp.Cell(CellPropertySettings.flexcpAlignment, vCurRow - 1, 1)
        fgTmp.Cell(CellPropertySettings.flexcpForeColor, vCurRow, 1) = fgTmp.Cell(CellPropertySettings.flexcpForeColor, vCurRow - 1, 1)
        fgTmp.RowData(vCurRow) = fgTmp.RowData(vCurRow - 1)

        fgTmp.Cell(CellPropertySettings.flexcpText, vCurRow - 1, 0, vCurRow - 1, fgTmp.Cols - 1) = vTmpRowData1
        fgTmp.Cell(CellPropertySettings.flexcpForeColor, vCurRow - 1, 1) = vItemName
        fgTmp.Cell(CellPropertySettings.flexcpAlignment, vCurRow - 1, 1) = vItemOrder
        fgTmp.RowData(vCurRow - 1) = vRowData

        fgTmp.Row = vCurRow - 1
        ' Renumbering starts at the new, upper position, which covers both swapped rows.
        For i = fgTmp.Row To fgTmp.Rows - 1
            fgTmp(i, 0) = i - ValFS(fgTmp.Tag)
        Next

ExitHandler:
        On Error Resume Next
        Exit Sub
errhand:
        ErrorProc(gPOSID + "_" + "cmdItemUp_Click")
        Resume ExitHandler
        Resume Next

    End Sub

    ''' <summary>
    ''' Swaps the selected row with the one below; the text, column 1 formatting and RowData are
    ''' exchanged the same way as in cmdItemUp_Click.
    ''' </summary>
    Private Sub cmdItemDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdItemDown.Click
        On Error GoTo errhand

        Dim i, vCurRow As Integer

        If fgTmp.Row < 1 Then Exit Sub
        vCurRow = fgTmp.Row
        ' The last row has nothing below it to swap with.
        If vCurRow >= fgTmp.Rows - 1 Then Exit Sub
        ' Rows up to Tag are fixed and cannot move down either.
        If ValFS(fgTmp.Tag) >= vCurRow Then Exit Sub

        Dim vItemOrder, vItemName, vRowData, vTmpRowData1 As Object
        vItemOrder = fgTmp.Cell(CellPropertySettings.flexcpAlignment, fgTmp.Row, 1)
        vItemName = fgTmp.Cell(CellPropertySettings.flexcpForeColor, fgTmp.Row, 1)
        vRowData = fgTmp.RowData(fgTmp.Row)

        vTmpRowData1 = fgTmp.Cell(CellPropertySettings.flexcpText, vCurRow, 0, vCurRow, fgTmp.Cols - 1)
        fgTmp.Cell(CellPropertySettings.flexcpText, vCurRow, 0, vCurRow, fgTmp.Cols - 1) = fgTmp.Cell(CellPropertySettings.flexcpText, vCurRow + 1, 0, vCurRow + 1, fgTmp.Cols - 1)

        fgTmp.Cell(CellPropertySettings.flexcpAlignment, vCurRow, 1) = fgTmp.Cell(CellPropertySettings.flexcpAlignment, vCurRow + 1, 1)
        fgTmp.Cell(CellPropertySettings.flexcpForeColor, vCurRow, 1) = fgTmp.Cell(CellPropertySettings.flexcpForeColor, vCurRow + 1, 1)
        fgTmp.RowData(vCurRow) = fgTmp.RowData(vCurRow + 1)

        fgTmp.Cell(CellPropertySettings.flexcpText, vCurRow + 1, 0, vCurRow + 1, fgTmp.Cols - 1) = vTmpRowData1
        fgTmp.Cell(CellPropertySettings.flexcpForeColor, vCurRow + 1, 1) = vItemName
        fgTmp.Cell(CellPropertySettings.flexcpAlignment, vCurRow + 1, 1) = vItemOrder
        fgTmp.RowData(vCurRow + 1) = vRowData


        fgTmp.Row = vCurRow + 1
        ' Renumbering starts at the original row, one above the new selection, so both swapped
        ' rows get fresh numbers.
        For i = fgTmp.Row - 1 To fgTmp.Rows - 1
            fgTmp(i, 0) = i - ValFS(fgTmp.Tag)
        Next


ExitHandler:
        On Error Resume Next
        Exit Sub
errhand:
        ErrorProc(gPOSID + "_" + "cmdItemDown_Click")
        Resume ExitHandler
        Resume Next
    End Sub
End Class
