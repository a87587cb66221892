' Replaces an unsent line in the order grid fgTmp with a menu item looked up by type number and
' name, as a side-item swap. AddOrderChange validates the selected row and reads the new item from
' MENUITEM joined to MENUTYPE. It fills an OrderItem from the menu row and prices it against the
' old line's Price2 or its "=" remark. It then either replaces the whole row or splits off the
' swapped quantity through AddFgTmp. It refreshes the price buttons and calls CalcTotal. Errors go
' to ErrProc, which logs them under the POS ID and exits.
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' piTypeNo and psItemName identify the replacement in MENUITEM. The source is always the
    ''' currently selected fgTmp row, so a row must be selected before this is called.
    ''' </summary>
    Private Sub AddOrderChange(ByVal piTypeNo As Integer, ByVal psItemName As String)
        Dim vNoChangeItemType As Object
        On Error GoTo ErrProc
        Dim bReplaceAll As Boolean
        Dim dPrice, dPrice1, dPrice2, dPrice3 As Decimal
        Dim iRNo, iRow As Integer
        Dim rs As FitsRS
        Dim sItemType, sKPType, sMsg As String
        Dim sOpenCode, sPrice1Cap, sPrice2Cap, sPrice3Cap, sPriceCap, sPriceType As String
        Dim oItem As OrderItem
        Dim dDiffPrice As Decimal
        Dim vItemCode, vOldKPType As Object
        Dim dOldPrice As Decimal
        Dim vOldPriceType, vOldQty As Object
        Dim sOldRemark As String
        Dim vOldItemType As Object
        Dim dOldPrice2 As Decimal
        Dim vOldTypeNo, vTypeNo, vQty, vRemark As Object
        Dim iLoop As Integer

        ' Row 0 is the header, so a row below 1, or a grid with only the header, means no order
        ' line is selected.
        If fgTmp.Row < 1 Then
            sMsg = bmBase._T("要先在左邊[點單區]選取被換的菜式", "")
            My.Forms.frmMsg.ShowMsg(sMsg, "", False)
        ElseIf fgTmp.Rows <= 1 Then
            sMsg = bmBase._T("要先在左邊[點單區]選取被換的菜式", "")
            My.Forms.frmMsg.ShowMsg(sMsg, "", False)
        Else
            ' A nonzero RNo marks a line that was already sent, and such lines cannot be swapped.
            iRNo = CInt(bmBase.ValFS(CStr(fgTmp(fgTmp.Row, FGTMP_RNo))))
            If iRNo > 0 Then
                sMsg = bmBase._T("已送單品項無法換菜", "")
                My.Forms.frmMsg.ShowMsg(sMsg, "", False)
            Else
                bmADODB.vSQL = "SELECT t.TypeName, t.Price1Cap,t.Price2Cap,t.Price3Cap"
                bmADODB.vSQL &= " , t.Discount, i.*"
                bmADODB.vSQL &= " FROM MENUITEM i LEFT JOIN MENUTYPE t "
                bmADODB.vSQL &= "   ON i.TypeNo = t.TypeNo"
                ' The type number passes through ValFS and the name through QuotStr before being
                ' concatenated into the SQL text.
                bmADODB.vSQL = bmADODB.vSQL & " WHERE i.TypeNo = " & CStr(bmBase.ValFS(CStr(piTypeNo)))
                bmADODB.vSQL = bmADODB.vSQL & "   AND i.ItemName = " & bmBase.QuotStr(psItemName, False)
                rs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
                ' No matching menu row shows a query error with the item name appended and stops.
                If rs.EOF Then
                    sMsg = bmBase._T("查詢錯誤:", "") & psItemName
                    My.Forms.frmMsg.ShowMsg(sMsg, "", False)
                Else
                    ' The default is to replace the whole selected row. This flips to False only
                    ' when a smaller quantity than the original is chosen.
                    bReplaceAll = True
                    iRow = fgTmp.Row
                    dPrice1 = bmBase.ValFS(rs("Price1") & "")
                    dPrice2 = bmBase.ValFS(rs("Price2") & "")
                    dPrice3 = bmBase.ValFS(rs("Price3") & "")
                    sPrice1Cap = rs("Price1Cap") & ""
                    ' The second and third captions are forced blank, so the cmdPrice2 and
                    ' cmdPrice3 buttons further down always end up hidden.
                    sPrice2Cap = ""
                    sPrice3Cap = ""
                    sItemType = rs("ItemType") & ""
                    sKPType = rs("KPtype") & ""
                    sOpenCode = rs("OpenCode") & ""
                    vItemCode = rs("ItemCode") & ""
                    oItem.ItemName = rs("ItemName")
                    oItem.Remark = rs("Remark")
                    oItem.ItemCode = rs("ItemCode")
                    oItem.CtrlFlag = rs("CtrlFlag")
                    oItem.KPType = rs("KPtype")
                    oItem.ItemType = rs("ItemType")
                    ' Unlike dPrice1 to dPrice3 above, which go through ValFS, these use CDec
                    ' directly. A null price column therefore raises an error and goes to ErrProc.
                    oItem.Price1 = CDec(rs("Price1"))
                    oItem.Price2 = CDec(rs("Price2"))
                    oItem.Price3 = CDec(rs("Price3"))
                    oItem.Price1Cap = sPrice1Cap
                    oItem.Price2Cap = sPrice2Cap
                    oItem.Price3Cap = sPrice3Cap
                    ' Columns 3, 5, 6, 7, 8 and 9 of the old row hold quantity, unit price, price
                    ' type, item type, type number and KP type, as read here.
                    vOldItemType = fgTmp(fgTmp.Row, 7)
                    vOldTypeNo = fgTmp(fgTmp.Row, 8)
                    dOldPrice = bmBase.ValFS(CStr(fgTmp(fgTmp.Row, 5)))
                    vOldPriceType = fgTmp(fgTmp.Row, 6)
                    vOldQty = bmBase.ValFS(CStr(fgTmp(fgTmp.Row, 3)))
                    vOldKPType = fgTmp(fgTmp.Row, 9)
                    sOldRemark = CStr(fgTmp(fgTmp.Row, FGTMP_MenuRemark))
                    ' Quantities below 1 are returned (refund) lines and cannot be swapped.
                    If vOldQty < 1 Then
                        sMsg = bmBase._T("不能更換退單項目", "")
                        My.Forms.frmMsg.ShowMsg(sMsg, "", False)
                    Else
                        vRemark = rs("Remark") & ""
                        dPrice = dPrice1
                        sPriceType = CStr(vOldPriceType)
                        ' This caption is used only for the A1 and T1 path. The S2, S3 and SX
                        ' cases overwrite it with the swap marker.
                        sPriceCap = bmBK3.getPriceCap(piTypeNo, "1")
                        sKPType = UCase(sKPType)
                        ' A KP type starting with "-" marks the item as suspended, and it cannot
                        ' be ordered.
                        If Mid(sKPType, 1, 1) = "-" Then
                            sMsg = bmBase._T("本菜式已暫停出菜...", "")
                            My.Forms.frmMsg.ShowMsg(sMsg, "", False)
                        Else
                            vQty = vOldQty
                            ' A single-unit line swaps its whole quantity with no prompt. Larger
                            ' lines ask how many to swap, and cancelling the keypad exits without
                            ' changes.
                            If vOldQty > 1 Then
                                sMsg = bmBase._T("請輸入要換數量..", "")
                                If Not My.Forms.frmNumKey.ShowInput(vQty, sMsg, "") Then
                                    GoTo ExitProc
                                End If
                                ' An empty entry means swap the full original quantity.
                                If vQty = "" Then
                                    vQty = vOldQty
                                End If
                                vQty = bmBase.ValFS(CStr(vQty))
                                If vQty > vOldQty Then
                                    sMsg = bmBase._T("換菜數量不能超過原點數量!", "")
                                    My.Forms.frmMsg.ShowMsg(sMsg, FGTMP_ItemNote, False)
                                    GoTo ExitProc
                                End If
                                If vQty <= 0 Then
                                    sMsg = bmBase._T("換菜數量不能<=0", "")
                                    My.Forms.frmMsg.ShowMsg(sMsg, FGTMP_ItemNote, False)
                                    GoTo ExitProc
                                End If
                                ' Example: original 3, entered 2. The swap is partial, so the old
                                ' row keeps 1 and a new row gets 2.
                                If vQty < vOldQty Then
                                    bReplaceAll = False
                                End If
                            End If
                            vTypeNo = piTypeNo
                            ' The old line's item type decides whether a swap is allowed. Set
                            ' items (S2, S3, SX) keep their original TypeNo. If the new item is
                            ' not itself a set type, it inherits the old type and starts at price
                            ' 0.
                            Select Case vOldItemType
                                Case "S2", "SX"
                                    sPriceCap = bmBase._T("[換]", "")
                                    vTypeNo = vOldTypeNo
                                    Select Case sItemType
                                        Case "S2", "S3", "SX"
                                        Case Else
                                            sItemType = CStr(vOldItemType)
                                            dPrice = 0
                                    End Select
                                Case "S3"
                                    sPriceCap = bmBase._T("[換]", "")
                                    vTypeNo = vOldTypeNo
                                    Select Case sItemType
                                        Case "S2", "SX", "S3"
                                        Case Else
                                            sItemType = CStr(vOldItemType)
                                            dPrice = 0
                                    End Select
                                Case "A1", "T1"
                                    ' A1 and T1 lines can be swapped only when gvCustApp is
                                    ' RENRAZO, and then only for an item of the same type.
                                    If bmBK3.gvCustApp = "RENRAZO" Then
                                        If sItemType <> vOldItemType Then
                                            sMsg = bmBase._T("類別不同, 無法換菜", "")
                                            My.Forms.frmMsg.ShowMsg(sMsg, 5, False)
                                            GoTo ExitProc
                                        End If
                                    Else
                                        sMsg = bmBase._T("並非附餐項目, 無法換菜", "")
                                        My.Forms.frmMsg.ShowMsg(sMsg, 5, False)
                                        GoTo ExitProc
                                    End If
                                Case Else
                                    sMsg = bmBase._T("並非附餐項目, 無法換菜", "")
                                    My.Forms.frmMsg.ShowMsg(sMsg, 5, False)
                                    GoTo ExitProc
                            End Select
                            dDiffPrice = 0
                            dOldPrice2 = bmBase.ValFS(CStr(fgTmp(fgTmp.Row, FGTMP_Price2)))
                            ' The C_ITEMPRICEOFF sentinel in Price2 counts as no base price.
                            If dOldPrice2 = C_ITEMPRICEOFF Then
                                dOldPrice2 = 0
                            End If
                            ' The customer pays only the excess over the old base price. For
                            ' example, with old Price2 10 and new Price1 25, the price becomes 15.
                            ' With a new Price1 of 8, the price becomes 0. This overrides any zero
                            ' set by the item-type rules above.
                            If dOldPrice2 > 0 Then
                                If dPrice1 >= dOldPrice2 Then
                                    dPrice = dPrice1 - dOldPrice2
                                    dDiffPrice = dPrice
                                ElseIf dPrice1 - dOldPrice2 <= 0 Then
                                    dPrice = 0
                                Else
                                    dPrice = dPrice - dOldPrice2
                                End If
                            ElseIf Mid(sOldRemark, 1, 1) = "=" Then
                                dOldPrice2 = bmBase.ValFS(Mid(sOldRemark, 2))
                                If dPrice1 > dOldPrice2 Then
                                    dPrice = dPrice1 - dOldPrice2
                                    dDiffPrice = dPrice
                                End If
                            End If
                            ' The old kitchen-print type is kept for AK and KA lines, and for
                            ' every line when gvCustApp is VALRIDOR. Otherwise the new item's
                            ' upper-cased KP type is used.
                            If vOldKPType = "AK" Or vOldKPType = "KA" Then
                                sKPType = CStr(vOldKPType)
                            ElseIf bmBK3.gvCustApp = "VALRIDOR" Then
                                sKPType = CStr(vOldKPType)
                            End If
                            ' A missing NoChangeItemType parameter counts as blank. Only "Y" (any
                            ' case) lets the type number from the swap rules be used. Otherwise
                            ' the old row's TypeNo is always kept.
                            If Not bmADODB.GetParamValue("NoChangeItemType", vNoChangeItemType, Nothing) Then
                                vNoChangeItemType = ""
                            Else
                                vNoChangeItemType = UCase(vNoChangeItemType)
                            End If
                            If vNoChangeItemType = "Y" Then
                                oItem.TypeNo = CInt(vTypeNo)
                            Else
                                oItem.TypeNo = CInt(vOldTypeNo)
                            End If
                            oItem.PriceCap = sPriceCap
                            oItem.Qty = CDec(vQty)
                            oItem.Price = dPrice
                            oItem.Price2 = dOldPrice2
                            ' The amount is the swapped quantity times the adjusted price. For
                            ' example, 2 at 15 gives 30.
                            oItem.Amt = CDec(vQty * dPrice)
                            oItem.PriceType = sPriceType
                            oItem.ItemType = sItemType
                            oItem.KPType = sKPType
                            If bReplaceAll Then
                                ' After RemoveItem, if the grid's current row is still iRow, the
                                ' new item is inserted there. Otherwise, as when the removed row
                                ' was last, it is appended and the last row selected.
                                fgTmp.RemoveItem(iRow)
                                If fgTmp.Row = iRow Then
                                    AddFgTmp(oItem, iRow)
                                    fgTmp.Row = iRow
                                Else
                                    AddFgTmp(oItem, 0)
                                    fgTmp.Row = fgTmp.Rows - 1
                                End If
                            Else
                                ' Partial swap: the old row keeps the remainder, with its amount
                                ' recomputed from its unit price. For example, with 3 at 10 and 2
                                ' swapped, it shows 1 and 10. The new item is then added at iRow.
                                fgTmp(iRow, 3) = vOldQty - vQty
                                fgTmp(iRow, 4) = dOldPrice * (vOldQty - vQty)
                                AddFgTmp(oItem, iRow)
                                ' Column 0 holds the row sequence number, so rows after the
                                ' insertion are renumbered to match their new index.
                                For iLoop = iRow + 1 To fgTmp.Rows - 1
                                    fgTmp(iLoop, 0) = iLoop
                                Next
                                fgTmp.Row = iRow
                            End If
                            ' Past row 6, the grid scrolls so the affected row is at the top and
                            ' stays visible.
                            If fgTmp.Row > 6 Then
                                fgTmp.TopRow = fgTmp.Row
                            End If
                            ' Column 1 of swapped set lines is right-aligned. A1 and T1 lines are
                            ' also drawn in red.
                            Select Case sItemType
                                Case "S2", "S3", "SX"
                                    fgTmp.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpAlignment, fgTmp.Row, 1) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignRightCenter
                                Case "A1", "T1"
                                    fgTmp.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpAlignment, fgTmp.Row, 1) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignRightCenter
                                    fgTmp.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpForeColor, fgTmp.Row, 1) = System.Drawing.Color.Red
                            End Select
                            ' The price buttons show the new item's list prices. The first button
                            ' falls back to a default caption when Price1Cap is blank.
                            cmdPrice3.Tag = dPrice3
                            If sPrice1Cap = "" Then
                                sPrice1Cap = bmBase._T("價格", "")
                            End If
                            cmdPrice1.Text = sPrice1Cap & vbCrLf & dPrice1
                            cmdPrice1.Tag = dPrice1
                            ' A blank caption or the C_ITEMPRICEOFF sentinel hides the button, and
                            ' its Tag is reset to 0.
                            If sPrice2Cap = "" Or dPrice2 = C_ITEMPRICEOFF Then
                                cmdPrice2.Visible = False
                                cmdPrice2.Tag = 0
                            Else
                                cmdPrice2.Visible = True
                                cmdPrice2.Text = sPrice2Cap & vbCrLf & dPrice2
                                cmdPrice2.Tag = dPrice2
                            End If
                            If sPrice3Cap = "" Or dPrice3 = C_ITEMPRICEOFF Then
                                cmdPrice3.Visible = False
                                cmdPrice3.Tag = 0
                            Else
                                cmdPrice3.Visible = True
                                cmdPrice3.Text = sPrice3Cap & vbCrLf & dPrice3
                                cmdPrice3.Tag = dPrice3
                            End If
                            ' The order totals are recomputed only after the grid holds the final
                            ' rows.
                            CalcTotal()
                        End If
                    End If
                End If
            End If
        End If
' Every validation failure jumps here, and errors are suppressed during exit.
ExitProc:
        On Error Resume Next
        Exit Sub
ErrProc:
        ' The error is logged with the POS ID plus the routine name, and the routine then leaves
        ' through ExitProc.
        bmBase.ErrorProc(bmBK3.gPOSID & "_AddOrderChange")
        GoTo ExitProc
        Resume Next
    End Sub
End Class
