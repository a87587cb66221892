' Three button handlers on the order form act on the selected row of the fgTmp grid. The first
' applies a percentage discount or a set price to a line. The second attaches a return reason,
' free text or a flavour note, with an optional surcharge, to a line. The third enters the cash
' tendered. Discount and note changes rewrite the unit price (column 5) and line amount (column 4)
' and then call CalcTotal. Each handler routes runtime errors to ErrorProc and then jumps to a
' cleanup label before leaving.
Imports C1.Win.C1FlexGrid

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form


    'VB6:常數, C#:const

    'VB6:常數, C#:const

    'VB6:常數, C#:const

    'VB6:常數, C#:const

    Private Sub cmdItemDiscount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdItemDiscount.Click
        ' A runtime error jumps to L3, which logs through ErrorProc and continues at L2, so the
        ' form is re-enabled and the button shown again.
        On Error GoTo L3
        Dim vDiscount As Integer
        Dim vNewPrice As Decimal 'Double
        Dim vPrice As Decimal
        Dim Price As Decimal 'Double
        Dim vQty As Decimal
        Dim vRNo As Integer
        Dim vResult As String
        Dim vRow As Integer
        Dim vMsg As String = ""
        Dim vItemNo As String
        Dim vLine As String
        Dim vDisName As String
        Dim vItemCode As String
        Dim vPassword As String = ""
        Dim Alt As String


        ' Row 0 is the header, so a grid with one row has no item. Rejections jump to L2 rather
        ' than exiting so the cleanup steps still run.
        If fgTmp.Rows <= 1 Then GoTo L2
        vRow = fgTmp.Row
        If vRow < 1 Then GoTo L2
        '有出菜的不能做
        If CheckLockItem(vRow) Then GoTo L2

        ' The prompt appears only when a discount password is configured. A cancelled prompt or a
        ' wrong entry ends the handler with the row unchanged.
        If mvDiscountPassword <> "" Then
            If frmANumKey.ShowInput(vPassword, "") = False Then GoTo L2
            If vPassword <> mvDiscountPassword Then
                vMsg = _T("折扣密碼錯誤", "") & "(DiscountPassword)"
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo L2
            End If
        End If


        lblMsg.Text = ""
        ' The RNo value picks the path. A positive value sends the discount through
        ' SendItemDiscount, and zero or less edits only the grid here.
        vRNo = Convert.ToInt32(ValFS(fgTmp.Item(vRow, FGTMP_RNo)))
        ' The form stays disabled and the button hidden while the discount is chosen, and L2
        ' restores both.
        Me.Enabled = False
        cmdItemDiscount.Visible = False
        Pause(0.1)
        If pnlCheck.Visible = True Then
            '在銷售菜色畫面
            pnlCheck.Visible = False
            pnlMenu.Visible = True
        End If
        If vRNo > 0 Then
            '已存入Sales if have stock, add itemstock
            'updated stock rJRQty and set stockstatus to S1 or S2 if below safty stock
            SendItemDiscount(vRow, vRNo)
        Else
            'If in POSTemp not write to Sales, only update POSTemp
            '將資料存入TEMP File POSTemp
            Alt = fgTmp.Item(vRow, 8)
            vItemNo = fgTmp.Item(vRow, 1)     'ItemNo
            vQty = Val(fgTmp.Item(vRow, 3)) 'Qty
            vPrice = Val(fgTmp.Item(vRow, 5))
            vLine = fgTmp.Item(vRow, 6)
            vDisName = fgTmp.Item(vRow, 2)
            ' Lines with a zero or negative unit price are left alone, since a percentage of them
            ' has no meaning here.
            If vPrice <= 0 Then
                GoTo L2
            End If
            vItemCode = fgTmp.Item(vRow, 7)
            ' Column 8 values of 100 or more, code ND, or an item number ending in "*ND" block the
            ' discount unless mvDiscountNDItem is "Y".
            If Val(Alt) >= 100 Or vItemCode = "ND" Then
                If mvDiscountNDItem <> "Y" Then
                    vMsg = _T("本品項已設定不能折扣", "")
                    frmMsg.ShowMsg(vMsg, "", False)
                    GoTo L2
                End If
            End If
            If RightFS(vItemNo, 3) = "*ND" Then
                If mvDiscountNDItem <> "Y" Then
                    vMsg = _T("本品項已設定不能折扣", "")
                    frmMsg.ShowMsg(vMsg, "", False)
                    GoTo L2
                End If
            End If

            ' A column 6 value starting with "D" is the marker set below after a discount, so the
            ' same line cannot be discounted twice on top of itself.
            If Mid(vLine, 1, 1) = "D" Then
                vMsg = _T("本品項已折扣過,請先恢復原價再折扣", "")
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo L2
            End If

            ' The check rejects any display name in column 2 that contains "ND".
            If InStr(1, vDisName, "ND") <> 0 Then
                vMsg = _T("本品項已折價過.", "")
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo L2
            End If

            '20031230 add outsorce discount
            vSQL = "Select Code, Dscp"
            ' The choices are xxCODE rows of type Discount, highest code first. The picked code
            ' comes back in vResult.
            vSQL = vSQL & " From xxCODE"
            vSQL = vSQL & " WHERE CodeType = 'Discount' "
            vSQL = vSQL & " Order By Code Desc"
            vResult = ""
            If frmCombo.PickItem(vSQL, vResult, "", "", "") = False Then GoTo L2

            ' Code "S" means a set price: the typed value becomes the new unit price. vPassword is
            ' reused here as the input buffer.
            If vResult = "S" Then
                'if result is set price(code=S)then get new price
                If frmNumKey.ShowInput(vPassword, _T("輸入要設定的單價", ""), "") = False Then GoTo L2
                vNewPrice = ValFS(vPassword)
            Else
                ' Other codes are percentages such as "80%". Stripping the sign gives 80, so a
                ' unit price of 150 becomes 150*80/100 = 120 before RoundDiscount applies the
                ' configured rounding.
                vResult = Replace(vResult, "%", "")
                vDiscount = Val(vResult)
                vNewPrice = vPrice * vDiscount / 100
                vNewPrice = RoundDiscount(vNewPrice, mvDiscountRound)
            End If
            ' The line amount is the new unit price times quantity, for example 120 × 2 = 240.
            ' Column 6 gets the "D" marker that the earlier check looks for.
            Price = vNewPrice * vQty
            fgTmp.Item(vRow, 5) = vNewPrice
            fgTmp.Item(vRow, 6) = "D"
            ' The code and "%" are appended to the name, so a set price shows as "...S%".
            fgTmp.Item(vRow, 2) = vDisName & vResult & "%"
            fgTmp.Item(vRow, 4) = Price
            CalcTotal()
        End If
L2:
        On Error Resume Next
        Me.Enabled = True
        cmdItemDiscount.Visible = True
        fgTmp.Focus()
        Exit Sub
L3:
        ErrorProc(gPOSID & "_cmdItemDiscount_Click")
        GoTo L2
        Resume Next
    End Sub

    Private Sub cmdItemNote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdItemNote.Click
        ' Errors go to L2, which logs and then continues at L1 to refocus the grid.
        On Error GoTo L2
        Dim vAddPrice As Decimal
        Dim vResult As String = ""
        Dim vRow As Integer
        Dim vMsg As String = ""
        Dim vItemNote As String = ""
        Dim vPaymentType As String
        Dim vNewPrice As Decimal
        Dim vQty As Decimal
        Dim vDisplayName As String
        Dim vItemCode As Object
        Dim vUnitPrice As Decimal
        Dim vResultText As String
        Dim vUnitPriceWO As Decimal
        Dim Alt As Decimal
        vRow = fgTmp.Row
        If vRow < 1 Then GoTo L1

        If CheckSendItem(vRow) = False Then
            GoTo L1
        End If

        vItemCode = fgTmp.Item(fgTmp.Row, 7)
        ' Lines whose column 7 value is "EV" cannot take a note.
        If vItemCode = "EV" Then
            vMsg = _T("電子票券不可以設定口味", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo L1
        End If
        ' Both vUnitPrice and vUnitPriceWO read column 5. vUnitPriceWO keeps the price before any
        ' surcharge, which is used to add or undo surcharges. vNewPrice starts as the current line
        ' amount from column 4.
        vItemNote = fgTmp.Item(fgTmp.Row, FGTMP_ItemNote)
        vUnitPrice = Val(fgTmp.Item(fgTmp.Row, 5))
        vDisplayName = fgTmp.Item(fgTmp.Row, 1)
        vQty = Val(fgTmp.Item(fgTmp.Row, 3))
        vNewPrice = Val(fgTmp.Item(fgTmp.Row, 4))
        vUnitPriceWO = Val(fgTmp.Item(fgTmp.Row, 5))
        ' For a negative quantity, a reason is picked from the RETURNCODE codes instead of
        ' flavours, and its description becomes the note.
        If vQty < 0 Then
            vResultText = ""
            vResult = ""
            '20110525 add return Item note code
            vSQL = "SELECT Code, Dscp "
            vSQL = vSQL & " From xxCODE "
            vSQL = vSQL & " Where CodeType = 'RETURNCODE' "
            vSQL = vSQL & " ORDER BY CODE "
            If frmCombo.PickItem(vSQL, vResult, vResultText, "", _T("退菜原因", "")) = False Then GoTo L1

            If vResultText <> "" Then
                fgTmp.Item(fgTmp.Row, FGTMP_ItemNote) = vResultText
            End If
        Else
            ' A positive unit price with a zero line amount gets a FreeTypeCode reason instead.
            ' Cancelling that pick falls through to the regular flavour list at L0.
            If vUnitPriceWO > 0 And vNewPrice = 0 Then
                '因渠道換價未有前台更正前,只有0元的才有口味產生批次一的規則 2021/10/5
                vResultText = ""
                vResult = ""
                '20110525 add return Item note code
                vSQL = "SELECT Code, Dscp "
                vSQL = vSQL & " From xxCODE "
                vSQL = vSQL & " Where CodeType = 'FreeTypeCode' "
                vSQL = vSQL & " ORDER BY CODE "
                If frmCombo.PickItem(vSQL, vResult, vResultText, "", "") = False Then GoTo L0

                If vResultText <> "" Then
                    fgTmp.Item(fgTmp.Row, FGTMP_ItemNote) = vResultText
                    GoTo L1
                Else
                    GoTo L1
                End If
            End If

            ' Lines with a negative unit price, except expense lines, take free text of up to 30
            ' characters instead of a flavour. IXLATO's S2 item is the exception and goes to the
            ' flavour list.
            If vUnitPrice < 0 And vDisplayName <> _T("支出", "") Then

                If gvCustApp = "IXLATO" And vItemCode = "S2" Then
                    GoTo L0
                End If

                If frmANumKey.ShowInput(vItemNote, "") = True Then
                    ' Free text longer than 30 characters is refused with a message, and the
                    ' existing note is kept.
                    If Len(vItemNote) > 30 Then
                        vMsg = _T("最多輸入30碼", "")
                        DisplblMsg(lblMsg, vMsg, 0)
                        GoTo L1
                    Else
                        fgTmp.Item(fgTmp.Row, FGTMP_ItemNote) = vItemNote
                        GoTo L1
                    End If
                Else
                    GoTo L1
                End If
            End If

            ' Lines marked "NI" in column 9 with a non-negative price take the same 30-character
            ' free text.
            If fgTmp.Item(fgTmp.Row, 9) = "NI" And vUnitPrice >= 0 Then
                '供應商飲料 9/20/2012
                If frmANumKey.ShowInput(vItemNote, "") = True Then
                    If Len(vItemNote) > 30 Then
                        vMsg = _T("最多輸入30碼", "")
                        DisplblMsg(lblMsg, vMsg, 0)
                        GoTo L1
                    Else
                        fgTmp.Item(fgTmp.Row, FGTMP_ItemNote) = vItemNote
                        GoTo L1
                    End If
                Else
                    GoTo L1
                End If
            End If

            ' Deposit-offset and charge-repayment lines, matched by their translated display
            ' names, also take free text.
            Select Case vDisplayName
                Case _T("訂金抵扣", ""), _T("簽帳回款", "")
                    If frmANumKey.ShowInput(vItemNote, "") = True Then
                        If Len(vItemNote) > 30 Then
                            vMsg = _T("最多輸入30碼", "")
                            DisplblMsg(lblMsg, vMsg, 0)
                            GoTo L1
                        Else
                            fgTmp.Item(fgTmp.Row, FGTMP_ItemNote) = vItemNote
                            GoTo L1
                        End If
                    Else
                        GoTo L1
                    End If
            End Select
L0:
            ' Flavour notes are MENUNOTE rows for the current miTypeNo. fmItemNote receives the
            ' row's column 8 value and returns a remark and a surcharge text.
            vSQL = "SELECT ItemNote, Remark, ListNo "
            vSQL = vSQL & " From MENUNOTE"
            vSQL = vSQL & " Where TypeNo = " & miTypeNo
            vSQL = vSQL & " ORDER BY ListNo"

            Dim vAddPriceResult As String = ""
            Dim vRemark As String = ""
            Dim vRow2 As Integer = Val(fgTmp.Item(fgTmp.Row, 8))
            vPaymentType = fgTmp.Item(fgTmp.Row, 6)
            If fmItemNote.ShowForm(vRow2, vRemark, vAddPriceResult, "") = False Then GoTo L1
            ' A numeric, non-zero surcharge is added per unit. With a unit price of 100, a
            ' quantity of 2 and a surcharge of 10, the unit price becomes 110 and the line amount
            ' grows by 20.
            If IsNumeric(vAddPriceResult) Then
                vAddPrice = Val(vAddPriceResult)
                If vAddPrice <> 0 Then
                    vNewPrice = vNewPrice + vQty * vAddPrice
                    fgTmp.Item(fgTmp.Row, 5) = vUnitPriceWO + vAddPrice
                    fgTmp.Item(fgTmp.Row, 4) = vNewPrice
                    vMsg = _T("口味備註:", "") & vItemNote & _T(" 加價:", "") & (vQty * vAddPrice)
                    CalcTotal()
                End If
            End If

            ' A remark of "-" is prefixed to the note, which sends it down the multi-row branch
            ' below.
            If vRemark = "-" Then
                vItemNote = vRemark & vItemNote
            ElseIf vRemark = "" Then
                ' An empty remark clears the note and may revert a surcharge. The column 6 value
                ' picks the base price column (16, Price2 or Price3). A revert happens only when
                ' that base exceeds C_ITEMPRICEOFF and is below the current unit price. For
                ' example, a unit price of 110 with a base of 100 gives 10, so the price returns
                ' to 100 and the line amount to quantity × 100.
                vItemNote = ""
                vAddPrice = 0
                Select Case vPaymentType
                    Case "1"
                        Alt = ValFS(fgTmp.Item(vRow, 16))
                        'If price wo not >0 then make reversal
                        If CDbl(Alt) > C_ITEMPRICEOFF Then
                            vAddPrice = vUnitPriceWO - Alt
                        End If

                    Case "2"
                        Alt = ValFS(fgTmp.Item(vRow, FGTMP_Price2))
                        'If price wo not >0 then make reversal
                        If CDbl(Alt) > C_ITEMPRICEOFF Then
                            vAddPrice = vUnitPriceWO - Alt
                        End If

                    Case "3"
                        Alt = ValFS(fgTmp.Item(vRow, FGTMP_Price3))
                        'If price wo not >0 then make reversal
                        If CDbl(Alt) > C_ITEMPRICEOFF Then
                            vAddPrice = vUnitPriceWO - Alt
                        End If
                End Select
                If vAddPrice > 0 Then
                    fgTmp.Item(fgTmp.Row, 5) = Alt
                    fgTmp.Item(fgTmp.Row, 4) = vQty * Alt
                    WriteLog("cmdItemNote_click:" & _T("清除加價", ""))
                End If
            Else
                ' Any other remark is joined to the existing note with a dot.
                If vItemNote = "" Then
                    vItemNote = vRemark
                Else
                    vItemNote = vItemNote & "." & vRemark
                End If
            End If

            ' Notes are cut to 40 characters before they are stored.
            vItemNote = Mid(vItemNote, 1, 40)


            Select Case Mid(vItemNote, 1, 1)
                ' A leading "-" writes the rest of the note to the selected row and every row
                ' below it. If that text is the return marker, each of those rows has its quantity
                ' and amount negated and the totals recalculated.
                Case "-"
                    '共用
                    For vRow = fgTmp.Row To fgTmp.Rows - 1
                        fgTmp.Item(vRow, FGTMP_ItemNote) = Mid(vItemNote, 2)
                        If Mid(vItemNote, 2) = _T("退項", "") Then
                            fgTmp.Item(vRow, 3) = ValFS(fgTmp.Item(vRow, 3)) * -1
                            fgTmp.Item(vRow, 4) = ValFS(fgTmp.Item(vRow, 4)) * -1
                            CalcTotal()
                        End If
                    Next
                Case Else
                    fgTmp.Item(fgTmp.Row, FGTMP_ItemNote) = vItemNote
                    ' With a screen customer display, the note is mirrored to the same row of that
                    ' display's grid.
                    If gvCDType = "SCREEN" Then
                        fmCustDisp2L.fgTmp.Item(fgTmp.Row, FGTMP_ItemNote) = vItemNote   'Show to screen
                    End If
                    ' A note equal to the return marker flips the sign of quantity and amount on
                    ' this row only.
                    If vItemNote = _T("退項", "") Then
                        fgTmp.Item(fgTmp.Row, 3) = ValFS(fgTmp.Item(fgTmp.Row, 3)) * -1
                        fgTmp.Item(fgTmp.Row, 4) = ValFS(fgTmp.Item(fgTmp.Row, 4)) * -1
                        CalcTotal()
                    End If
            End Select
            If vItemNote <> "" Then
                vMsg = _T("口味備註", "") & ":" & vItemNote
                DisplblMsg(lblMsg, vMsg, 0)
            End If
        End If
L1:
        On Error Resume Next
        fgTmp.Focus()
        Exit Sub
L2:
        ErrorProc(gPOSID & "_cmdItemNote_Click")
        GoTo L1
        Resume Next
    End Sub

    Private Sub cmdCashAmt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCashAmt.Click
        On Error GoTo L1
        Dim vMsg As String = ""
        Dim vResult As String = ""
        Dim vCheckAmt As Decimal
        Dim vCashAmt As Decimal
        Dim vPayCredit As Decimal
        Dim vPayTicket As Decimal
        Dim vPayOther As Decimal
        Dim vPayPoints As Decimal
        Dim vAmt As Decimal
        Dim vNewAmt As String

        ' Amounts come from the labels' Tag values, not their formatted text.
        vCheckAmt = lblCheckAmt.Tag
        vCashAmt = lblCashAmt.Tag
        vPayCredit = lblPayAmt1.Tag
        vPayTicket = lblPayAmt2.Tag
        vPayOther = lblPayAmt3.Tag
        vPayPoints = lblPayAmt4.Tag
        'Must recalculate for change, because hard to find name from Recipt file
        vCashAmt = 0
        vAmt = vCashAmt + vPayCredit + vPayTicket + vPayOther + vPayPoints
        If vAmt > 0 Then
            If vCheckAmt < vAmt Then
                vNewAmt = ""
            Else
                vNewAmt = vCheckAmt - vAmt
            End If
        ElseIf vAmt = 0 Then
            vNewAmt = vCheckAmt
        End If

        ' Cancelling leaves the cash unchanged, and an empty entry also exits without changes.
        If frmNumKey.ShowInput(vResult, "", vNewAmt) = False Then GoTo L0

        If vResult = "" Then
            Exit Sub
        End If

        ' Cash above the check total is refused with a message.
        If Val(vResult) > lblCheckAmt.Tag Then
            vMsg = _T("超過結帳金額", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo L0
        End If

        ' Accepted cash is kept in the Tag and shown formatted. When invoice printing is
        ' configured, the print box is ticked.
        lblCashAmt.Tag = Val(vResult)
        lblCashAmt.Text = Format(lblCashAmt.Tag, gAmtFmt)
        If mvPrintInvoice = "Y" And chkPrintInv.Checked = False Then
            chkPrintInv.Checked = True
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc(gPOSID & "_cmdCashAmt_Click")
        GoTo L0
        Resume Next
    End Sub

End Class
