' Handles quantity and amount editing for the order lines held in the fgTmp grid, plus the
' price-level buttons and a manual override of the amount due. The plus and minus buttons
' recompute a row's quantity and amount, then call AdjustS2Qty so side rows directly under an S1,
' SN or TK row follow the main quantity, and finally call CalcTotal. Moving the grid cursor
' refreshes the three price buttons through AdjustPriceButton, which reads the price and caption
' columns of the current row. Every routine except AdjustPriceButton sends errors to ErrorProc
' tagged with gPOSID and resumes at the next statement.
Option Explicit On

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Acts only when the current row is not the last and a main row (column 7 S1, SN or TK) is
    ''' directly followed by a side row (S2, S3, SX, A1 or IA); piS1Qty is the main row's new
    ''' quantity. A zero quantity deletes the run of side rows below it, and any other value
    ''' rescales each side row in that run.
    ''' </summary>
    Private Sub AdjustS2Qty(ByVal piS1Qty As Decimal)
        On Error GoTo ErrHand
        Dim vMsg As String
        vMsg = ""

        ' The last row has no following row to inspect, so nothing is done there.
        If fgTmp.Row <> fgTmp.Rows - 1 Then

            Dim vCkIndex As Integer
            Dim vS1Qty As Decimal
            Dim vMText As String


            Select Case fgTmp(fgTmp.Row, 7)
                Case "S1", "SN", "TK"
                    Select Case fgTmp(fgTmp.Row + 1, 7)
                        Case "S2", "S3", "SX", "A1", "IA"
                            vS1Qty = ValFS(CStr(piS1Qty))
                            ' Only a nonzero quantity asks for confirmation, and declining leaves
                            ' the side rows unchanged; the zero case used on deletion goes
                            ' straight to removal.
                            If vS1Qty > 0 Then
                                vMsg = _T("是否一併調整附餐數量?", "")
                                If Not frmSure.ShowMsg(vMsg, "", True) Then Exit Sub
                            End If

                            vCkIndex = fgTmp.Row + 1
                            If vS1Qty = 0 Then
                                ' RemoveItem shifts later rows up, so the index stays put and the
                                ' loop tests the row that just moved into place; it stops at the
                                ' first row of another type or at the grid end. IA rows are not in
                                ' this list, so they end the run.
                                Do While vCkIndex <= fgTmp.Rows - 1
                                    Select Case fgTmp(vCkIndex, 7)
                                        Case "S2", "SX", "S3", "A1"
                                            fgTmp.RemoveItem(vCkIndex)
                                        Case Else
                                            Exit Do
                                    End Select
                                Loop
                            Else
                                ' RowData holds the side row's multiplier per main unit, and
                                ' values above 1 scale the quantity. Example: main quantity 3,
                                ' RowData 2 and unit price 10 in column 5 give quantity 6 and
                                ' amount 60; with RowData 1 the result is 3 and 30.
                                For vCkIndex = vCkIndex To fgTmp.Rows - 1
                                    vMText = fgTmp(vCkIndex, 1) & "=>"
                                    vMText = vMText & fgTmp.RowData(vCkIndex) & "*"
                                    Select Case fgTmp(vCkIndex, 7)
                                        Case "S2", "SX", "S3", "A1"
                                            If ValFS(fgTmp.RowData(vCkIndex)) > 1 Then
                                                fgTmp(vCkIndex, 3) = vS1Qty * ValFS(fgTmp.RowData(vCkIndex))
                                                fgTmp(vCkIndex, 4) = vS1Qty * ValFS(fgTmp.RowData(vCkIndex)) * ValFS(fgTmp(vCkIndex, 5))
                                            Else
                                                fgTmp(vCkIndex, 3) = vS1Qty
                                                fgTmp(vCkIndex, 4) = vS1Qty * ValFS(fgTmp(vCkIndex, 5))
                                            End If

                                        Case Else
                                            Exit For
                                    End Select
                                Next
                            End If
                    End Select

            End Select
        End If
        Exit Sub
' Resume Next continues with the statement after the one that failed, so a bad cell value skips
' only that step.
ErrHand:
        ErrorProc(gPOSID & "_AdjustS2Qty")
        Resume Next
    End Sub

    ''' <summary>
    ''' Adds one to the selected row's quantity (column 3) and recomputes its amount (column 4) from
    ''' the unit price in column 5; the Row &gt;= 1 test keeps row 0 out. With table service on,
    ''' CheckSendItem must pass, and a locked row is left alone.
    ''' </summary>
    Private Sub cmdQtyAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQtyAdd.Click
        On Error GoTo ErrHand

        Dim vRow As Integer
        Dim vQty As Decimal
        Dim vPrice As Decimal
        Dim vAmt As Decimal
        Dim vDelMark As String

        If fgTmp.Row >= 1 Then
            vRow = fgTmp.Row

            If gsTableService = "Y" Then
                If CheckSendItem(vRow) = False Then
                    Exit Sub
                End If
            End If

            If CheckLockItem(vRow) = True Then
                Exit Sub
            End If

            '餐廳分類商品不可手動增減數量之判斷 2007.08.28
            If gvCustApp = "MILK" Or gvCustApp = "LY9Y" Or gvCustApp = "LY9T" Or gvCustApp = "LYST" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then
                ' Under these customer settings, rows whose column 8 is 988 or 998 keep their
                ' quantity.
                If fgTmp(vRow, 8) = "988" Or fgTmp(vRow, 8) = "998" Then
                    Exit Sub
                End If
            End If

            vQty = Val(CStr(fgTmp(vRow, 3)))
            vPrice = CDec(fgTmp(vRow, 5))

            vQty = vQty + 1
            vDelMark = UCase(fgTmp(vRow, FGTMP_DelMark))
            vAmt = CDec(fgTmp(vRow, 4))
            ' A row that has a price but a zero amount keeps its amount at zero, so such an entry
            ' stays free as its quantity grows.
            If vPrice <> 0 And vAmt = 0 Then
                vAmt = 0
            Else
                vAmt = vQty * vPrice
                ' With an integer amount format the amount is rounded half up: quantity 3 at 12.5
                ' gives 37.5, and Int(38.0) = 38.
                If gAmtFmt = "#,##0" Then
                    vAmt = Int(Convert.ToDouble(vAmt) + 0.5)
                End If
            End If

            fgTmp(vRow, 3) = vQty
            fgTmp(vRow, 4) = vAmt

            ' The new quantity is passed on so that attached side rows follow it, and totals are
            ' recalculated after both changes.
            Call AdjustS2Qty(vQty)
            Call CalcTotal()

        End If
        Exit Sub
ErrHand:
        ErrorProc(gPOSID & "_cmdQtyAdd_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Mirrors cmdQtyAdd with a step of minus one; when the quantity reaches exactly zero, the row
    ''' is deleted instead of storing the new quantity.
    ''' </summary>
    Private Sub cmdQtyMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQtyMinus.Click
        On Error GoTo ErrHand

        Dim vRow As Integer
        Dim vQty As Decimal
        Dim vPrice As Decimal
        Dim vDelMark As String
        Dim vAmt As Decimal

        If fgTmp.Row >= 1 Then
            vRow = fgTmp.Row

            If gsTableService = "Y" Then
                If CheckSendItem(vRow) = False Then
                    Exit Sub
                End If
            End If

            If CheckLockItem(vRow) = True Then
                Exit Sub
            End If

            '餐廳分類商品不可手動增減數量之判斷 2007.08.28
            If gvCustApp = "MILK" Or gvCustApp = "LY9Y" Or gvCustApp = "LY9T" Or gvCustApp = "LYST" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then
                If fgTmp(vRow, 8) = "988" Or fgTmp(vRow, 8) = "998" Then
                    Exit Sub
                End If
            End If

            vQty = Val(CStr(fgTmp(vRow, 3)))
            vPrice = CDec(fgTmp(vRow, 5))

            vQty = vQty - 1

            If vQty = 0 Then
                ' Side rows are removed first, while the selected row is still the main row that
                ' AdjustS2Qty inspects; deleting the main row first would break its main-to-side
                ' row check. Passing 0 also skips the confirmation prompt.
                Call AdjustS2Qty(0)
                Call DelItem(vRow)
                Call CalcTotal()

                ' LoadHPCount is called when mvTblHold is P, and only on this deletion path.
                If mvTblHold = "P" Then
                    Call LoadHPCount()
                End If

                Exit Sub
            End If

            vDelMark = UCase(fgTmp(vRow, FGTMP_DelMark))
            vAmt = CDec(fgTmp(vRow, 4))
            If vPrice <> 0 And vAmt = 0 Then
                vAmt = 0
            Else
                vAmt = vQty * vPrice
                If gAmtFmt = "#,##0" Then
                    vAmt = Int(Convert.ToDouble(vAmt) + 0.5)
                End If
            End If

            fgTmp(vRow, 3) = vQty
            fgTmp(vRow, 4) = vAmt

            Call AdjustS2Qty(vQty)
            Call CalcTotal()
        End If
        Exit Sub
ErrHand:
        ErrorProc(gPOSID & "_cmdQtyMinus_Click")
        Resume Next
    End Sub

    Private Sub fgTmp_AfterAddRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgTmp.AfterAddRow
        On Error GoTo ErrHand

        Exit Sub
ErrHand:
        ErrorProc(gPOSID & "_fgTmp_AfterAddRow")
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps the price buttons in step with the selected row. They are hidden when Row &lt; 1 and
    ''' on rows with a nonzero FGTMP_RNo value; otherwise AdjustPriceButton rebuilds them.
    ''' </summary>
    Private Sub fgTmp_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgTmp.AfterRowColChange
        On Error GoTo ErrHand

        If fgTmp.Row < 1 Then
            cmdPrice1.Visible = False
            cmdPrice2.Visible = False
            cmdPrice3.Visible = False
            Exit Sub
        End If

        If ValFS(CStr(fgTmp(fgTmp.Row, FGTMP_RNo))) <> 0 Then
            cmdPrice1.Visible = False
            cmdPrice2.Visible = False
            cmdPrice3.Visible = False
            Exit Sub
        End If
        Call AdjustPriceButton()

        Dim vRow As Integer
        Dim vName As String
        Dim vQty As Decimal
        Dim vPrice As Decimal

        vRow = fgTmp.Row

        ' Under the RPSC setting the status label also shows the row's name, quantity and unit
        ' price.
        Select Case gvCustApp
            Case "RPSC"
                vName = CStr(fgTmp(vRow, 1))
                vQty = ValFS(CStr(fgTmp(vRow, 3)))
                vPrice = ValFS(CStr(fgTmp(vRow, 5)))
                lblMsg.Text = "品名:" & vName & ", 數量:" & vQty & ", 單價:" & vPrice
        End Select

        Exit Sub
ErrHand:
        ErrorProc(gPOSID & "_fgTmp_AfterRowColChange")
        Resume Next
    End Sub

    ''' <summary>
    ''' Column 16 holds price 1, and FGTMP_Price2 and FGTMP_Price3 hold the other levels. Each
    ''' button carries its price in Tag and is hidden when that price equals C_ITEMPRICEOFF. On
    ''' Error Resume Next means a failing cell read skips only that statement.
    ''' </summary>
    Private Sub AdjustPriceButton()
        On Error Resume Next
        Dim vIdx, vMaxPriceLevel As Integer
        Dim vTR, vDel, vName As String

        vIdx = fgTmp.Row
        vDel = CStr(fgTmp(vIdx, 7))
        vMaxPriceLevel = Convert.ToInt32(ValFS(CStr(fgTmp(vIdx, 16))))

        '   品項名稱
        vName = CStr(fgTmp(vIdx, 1))
        './ 1
        If Val(fgTmp(vIdx, 16)) = C_ITEMPRICEOFF Then
            cmdPrice1.Visible = False
        Else
            ' Price 1 still shows with a generic label when it has no caption, unlike prices 2 and
            ' 3, which are hidden without one.
            If fgTmp(vIdx, FGTMP_Price1Cap) = "" Then
                cmdPrice1.Text = _T("價格", "") & fgTmp(vIdx, 16)
            Else
                cmdPrice1.Text = fgTmp(vIdx, FGTMP_Price1Cap) & ControlChars.CrLf & fgTmp(vIdx, 16)
                ' For an S2 row whose name contains the market-price text, both the button and
                ' column 2 of the grid show that text instead of the price.
                If InStr(vName, "時價") > 0 And vDel = "S2" Then
                    cmdPrice1.Text = _T("時價", "")
                    fgTmp(vIdx, 2) = _T("時價", "")
                End If
            End If
            cmdPrice1.Tag = fgTmp(vIdx, 16)
            cmdPrice1.Visible = True
        End If
        './ 2
        If Val(fgTmp(vIdx, FGTMP_Price2)) = C_ITEMPRICEOFF Then
            cmdPrice2.Visible = False
        Else
            If fgTmp(vIdx, FGTMP_Price2Cap) = "" Then
                cmdPrice2.Text = ""
                cmdPrice2.Visible = False
            Else
                cmdPrice2.Text = fgTmp(vIdx, FGTMP_Price2Cap) & ControlChars.CrLf _
                    & fgTmp(vIdx, FGTMP_Price2)
                cmdPrice2.Tag = fgTmp(vIdx, FGTMP_Price2)
                cmdPrice2.Visible = True
            End If
        End If

        '// 3
        If Val(fgTmp(vIdx, FGTMP_Price3)) = C_ITEMPRICEOFF Then
            cmdPrice3.Visible = False
        Else
            If fgTmp(vIdx, FGTMP_Price3Cap) = "" Then
                cmdPrice3.Text = ""
                cmdPrice3.Visible = False
            Else
                cmdPrice3.Text = fgTmp(vIdx, FGTMP_Price3Cap) & ControlChars.CrLf _
                    & fgTmp(vIdx, FGTMP_Price3)
                cmdPrice3.Tag = fgTmp(vIdx, FGTMP_Price3)
                cmdPrice3.Visible = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Lets the cashier type a new amount due and books the difference against the stored totals
    ''' rather than changing line items. lblCheckAmt, lblTax and lblDiscount keep their numeric
    ''' values in Tag and their formatted text in Text.
    ''' </summary>
    Private Sub cmdCheckAmt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckAmt.Click
        On Error GoTo ErrHand
        Dim vMsg, vUserInput As String
        Dim vNewAmt, vAmt, vTax, vDisc As Decimal

        vUserInput = ""
        vMsg = ""

        If Not frmNumKey.ShowInput(vUserInput, _T("請輸入應收金額..", ""), "") Then Exit Sub

        vAmt = CDec(lblCheckAmt.Tag)
        vNewAmt = ValFS(vUserInput)
        vTax = CDec(lblTax.Tag)
        vDisc = CDec(lblDiscount.Tag)

        If vNewAmt = vAmt Then Exit Sub

        ' A higher amount adds the difference to tax: with 1000 due, entering 1050 adds 50. A
        ' lower amount adds the difference to discount: entering 980 adds 20.
        If vNewAmt > vAmt Then
            vTax = vTax + vNewAmt - vAmt
            lblTax.Tag = vTax
            lblTax.Text = FormatFS(vTax, gAmtFmt)

        Else
            vDisc = vDisc + vAmt - vNewAmt
            lblDiscount.Tag = vDisc
            lblDiscount.Text = FormatFS(vDisc, gAmtFmt)

            Dim vDiscR, vCode As Object
            Dim vRs As FitsRS
            vDiscR = _T("取整折讓", "")
            ' Rounding-reason codes come from xxCODE rows of type DiscTrim. The picker is offered
            ' only when at least one such row exists, and its return value is not checked.
            vSQL = "SELECT Code, Dscp "
            vSQL = vSQL & " From xxCODE "
            vSQL = vSQL & " Where CodeType = 'DiscTrim' "
            vSQL = vSQL & " ORDER BY CODE "
            vRs = goFC.Execute(vSQL, 0)

            If Not vRs.EOF Then
                If frmCombo.PickRST(vRs, vCode, vDiscR, _T("代碼", ""), _T("取整原因", "")) Then
                End If
            End If

            ' Whatever vDiscR holds after the pick, which is the default text if nothing changed
            ' it, is appended to cmdDiscount.Tag, joined to earlier reasons with a dot.
            If cmdDiscount.Tag = "" Then
                cmdDiscount.Tag = vDiscR
            Else
                cmdDiscount.Tag = cmdDiscount.Tag & "." & vDiscR
            End If

        End If
        ' The change is logged with the new and old amounts before CalcCheckAmt is called on the
        ' updated tax and discount.
        Call WriteLog(gPOSID & "_修改結帳金額:" & vNewAmt & "/原結帳金額:" & vAmt)
        Call CalcCheckAmt()
        Exit Sub
ErrHand:
        ErrorProc(gPOSID & "_cmdCheckAmt_Click")
        Resume Next
    End Sub
End Class
