' Adds order items to the fgTmp grid, settles a cash payment, and issues check numbers for a POS
' order form. AddFgTmp builds a tab-delimited row from an OrderItem and either appends it with row
' colouring or inserts it at a given row. CalcCashChange works out change, opens the cash drawer
' and updates the customer display. getNextCheckNo keeps drawing sequence numbers until it finds
' one that is not already in OCHECK. Each routine sends runtime errors to ErrorProc, tagged with
' gPOSID, and then leaves through its exit label.
Option Explicit On

Imports ADODB
Imports System.Math
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

#Region "Add Items"

    ''' <summary>
    ''' piRow &gt; 0 inserts the row at that index, and such rows get no colouring and no RowData.
    ''' When piRow is 0 the row is appended and styled according to RNo and ItemType.
    ''' </summary>
    Private Sub AddFgTmp(ByVal puOrderItem As OrderItem, Optional ByVal piRow As Integer = 0)
        On Error GoTo errHandler2
        Dim liInsertAt As Integer
        Dim ldCost As Decimal
        Dim ldAmt As Decimal
        Dim ldQty As Decimal
        Dim lsItem As String
        Dim liNextRow As Integer
        Dim ls2ndLine As String

        ' fgTmp.Tag holds the row where numbering starts. It is clamped to the last row index, so
        ' a stale Tag larger than the grid cannot produce a negative sequence number.
        liInsertAt = ValFS(fgTmp.Tag)
        If liInsertAt > 0 Then
            If liInsertAt > fgTmp.Rows - 1 Then liInsertAt = fgTmp.Rows - 1
        End If

        If cmdSplitOrder.Visible Then cmdSplitOrder.Visible = False


        ' Column 0 holds ListNo for rows that already have an RNo. New rows are numbered relative
        ' to the Tag row instead. For example, with Rows = 5 and Tag = 1, an appended row shows 4.
        If puOrderItem.RNo > 0 Then ls2ndLine = puOrderItem.ListNo Else If (piRow > 0) Then ls2ndLine = (piRow - liInsertAt) _
            Else ls2ndLine = (fgTmp.Rows - liInsertAt)

        ' A positive DelMark reduces the quantity by the deleted count. The amount is then
        ' recomputed as qty × price, unless a nonzero price has a zero amount, which keeps the
        ' zero amount. For example, Qty 3, DelMark 1 and Price 50 give qty 2 and amt 100.
        If ValFS(puOrderItem.DelMark) > 0 Then
            ldQty = ValFS(puOrderItem.Qty) - ValFS(puOrderItem.DelMark)
            ldCost = puOrderItem.Price
            ldAmt = puOrderItem.Amt
            If Not (ldCost <> 0 And ldAmt = 0) Then
                If ldQty < 0 Then ldQty = 0
                ldAmt = ldQty * ValFS(puOrderItem.Price)
            End If
        Else
            ldQty = puOrderItem.Qty
            ldAmt = puOrderItem.Amt
        End If
        ' AddItem splits this string on tabs, so the field order is the grid's column order: 0
        ' number, 1 name, 2 PriceCap, 3 qty, 4 amt, 5 price, and so on. Reordering these lines
        ' shifts every column index used elsewhere, including FGTMP_ItemNote.
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.ItemName
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.PriceCap
        ls2ndLine = ls2ndLine & vbTab & ldQty
        ls2ndLine = ls2ndLine & vbTab & ldAmt
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.Price
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.PriceType
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.ItemType
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.TypeNo
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.KPType
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.ItemNote
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.DelMark
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.Remark
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.AvailQty
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.ItemCode
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.CtrlFlag
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.Price1
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.Price2
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.Price3
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.Price1Cap
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.Price2Cap
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.Price3Cap
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.ServType
        ls2ndLine = ls2ndLine & vbTab & puOrderItem.RNo

        If piRow > 0 Then
            fgTmp.AddItem(ls2ndLine, piRow)

        Else
            fgTmp.AddItem(ls2ndLine)

            ' Rows with an RNo are shaded light grey. For the S2/SX and A1/AN/T1/TN types, only
            ' columns 0–5 and the note column are shaded, and the name is coloured blue or red and
            ' right-aligned. All other types shade the whole row.
            If puOrderItem.RNo > 0 Then

                Select Case puOrderItem.ItemType
                    Case "S2", "SX"
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 0) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 1) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 2) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 3) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 4) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 5) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, FGTMP_ItemNote) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpForeColor, fgTmp.Rows - 1, 1) = Color.Blue
                        fgTmp.Cell(CellPropertySettings.flexcpAlignment, fgTmp.Rows - 1, 1) = TextAlignEnum.RightCenter
                    Case "A1", "AN", "T1", "TN"
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 0) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 1) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 2) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 3) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 4) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 5) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, FGTMP_ItemNote) = Color.LightGray
                        fgTmp.Cell(CellPropertySettings.flexcpForeColor, fgTmp.Rows - 1, 1) = Color.Red
                        fgTmp.Cell(CellPropertySettings.flexcpAlignment, fgTmp.Rows - 1, 1) = TextAlignEnum.RightCenter
                    Case Else
                        fgTmp.Cell(CellPropertySettings.flexcpBackColor, fgTmp.Rows - 1, 0, fgTmp.Rows - 1, fgTmp.Cols - 1) = Color.LightGray
                End Select
            Else
                ' Rows without an RNo get only the name colour and alignment for these item types.
                Select Case puOrderItem.ItemType
                    Case "S2", "SX"
                        fgTmp.Cell(CellPropertySettings.flexcpForeColor, fgTmp.Rows - 1, 1) = Color.Blue
                        fgTmp.Cell(CellPropertySettings.flexcpAlignment, fgTmp.Rows - 1, 1) = TextAlignEnum.RightCenter
                    Case "A1", "AN", "T1", "TN"
                        fgTmp.Cell(CellPropertySettings.flexcpForeColor, fgTmp.Rows - 1, 1) = Color.Red
                        fgTmp.Cell(CellPropertySettings.flexcpAlignment, fgTmp.Rows - 1, 1) = TextAlignEnum.RightCenter
                End Select
            End If

            If puOrderItem.RowData = "LK" Then
                fgTmp.RowData(fgTmp.Rows - 1) = "LK"
            End If

        End If

        ' This reads the added row: piRow when inserting, otherwise the last grid row.
        If piRow > 0 Then liNextRow = piRow Else liNextRow = fgTmp.Rows - 1
        ' For this one gvCustApp value, the new row is read back from the grid to show name,
        ' quantity and unit price in lblMsg, and price column 5 is shaded.
        Select Case gvCustApp
            Case "TALBEMEX"
                lsItem = fgTmp(liNextRow, 1)
                ldQty = ValFS(fgTmp(liNextRow, 3))
                ldCost = ValFS(fgTmp(liNextRow, 5))
                lblMsg.Text = "品名:" & lsItem & ", 數量:" & ldQty & ", 單價:" & ldCost
                fgTmp.Cell(CellPropertySettings.flexcpBackColor, liNextRow, 5, liNextRow, 5) = Color.FromArgb(224, 224, 224)
            Case Else

        End Select

' Normal flow falls through to this label and exits. errHandler2 logs the error and resumes here.
errHandler:
        On Error Resume Next
        Exit Sub
errHandler2:
        ErrorProc(gPOSID & "_AddFgTmp")
        Resume errHandler
        Resume Next

    End Sub


#End Region

    ''' <summary>
    ''' Returns True once the payment is settled and the drawer has been kicked. Cancelling input or
    ''' entering too little cash returns False, with no drawer kick and no display update.
    ''' psChangeMsg receives the text shown in lblMsg.
    ''' </summary>
    Private Function CalcCashChange(ByVal pdCashAmt As Decimal, ByRef psChangeMsg As String) As Boolean
        On Error GoTo errHandler2

        Dim lsErrMsg As String = ""
        Dim lsBuf As String = ""
        Dim lsCustDispMsg As String = ""

        Dim lbRet As Boolean = False

        Dim lsCash As String = ""

        Dim ldCashReceive As Decimal = 0
        Dim ldCashChange As Decimal = 0

        ' A negative amount means change is already owed, so no cash is asked for. ldCashReceive
        ' stays 0, and the display shows Pay:0.
        If pdCashAmt < 0 Then
            ldCashChange = Abs(pdCashAmt)
            psChangeMsg = _T("找零", "") & ":" & Abs(pdCashAmt)
            DisplblMsg(lblMsg, psChangeMsg, 1)

        Else

            If frmNumKey.ShowInput(lsCash, _T("請輸入收款額", ""), "") = False Then GoTo errExit

            ' Empty input is taken as exact payment, so the change is 0.
            If lsCash = "" Then
                ldCashReceive = pdCashAmt
            Else
                ldCashReceive = ValFS(lsCash)
            End If

            ' When mvCashAlertAmt is above 0, receipts larger than it need confirmation, and
            ' declining exits with False.
            If mvCashAlertAmt > 0 Then
                If ldCashReceive > mvCashAlertAmt Then
                    lsBuf = "結帳金額:" & pdCashAmt & "元" & vbNewLine
                    lsBuf = lsBuf & "現收金額:" & ldCashReceive & "元" & vbNewLine
                    lsBuf = lsBuf & "檢查金額:" & mvCashAlertAmt & "元" & vbNewLine
                    lsBuf = lsBuf & "現收金額超過檢查金額是否要繼續?"
                    If frmSure.ShowMsg(lsBuf, "", True) = False Then
                        GoTo errExit
                    End If
                End If
            End If

            ' The change is rounded to one decimal place. For example, receiving 500 against
            ' 432.46 gives 67.54, which becomes 67.5.
            ldCashChange = ldCashReceive - pdCashAmt
            ldCashChange = Round(ldCashChange, 1)

            If ldCashChange < 0 Then
                ' The message echoes the raw input text rather than the parsed amount.
                lsErrMsg = _T("現收金額", "") & ":" & lsCash & ", " & _T("少於現金應收額", "")
                frmMsg.ShowMsg(lsErrMsg, "", False)
                GoTo errExit

            Else
                psChangeMsg = _T("現收", "") & ":" & ldCashReceive & ", " & _T("找零", "") & ":" & ldCashChange
                DisplblMsg(lblMsg, psChangeMsg, 1)

            End If

        End If

        KickCashDrawer()

        Dim lsCDTxt1 As String = ""
        Dim lsCDTxt2 As String = ""
        Dim lsCDTxt3 As String = ""
        lsCDTxt1 = IDMsg("Pay", "", "", "") & ":" & ldCashReceive
        lsCDTxt2 = IDMsg("Change", "", "", "") & ":" & ldCashChange
        lsCDTxt3 = " ..." & IDMsg("Thank_U", "", "", "") & "..."

        ' The three SCREEN types show all three lines. LED8N shows only the change value and its
        ' label, and every other type goes through DispCD.
        Select Case gvCDType
            Case "SCREEN"
                fmCustDisp.ShowMsg(lsCDTxt1, lsCDTxt2, lsCDTxt3)
            Case "SCREEN2"
                fmCustDisp.ShowMsg(lsCDTxt1, lsCDTxt2, lsCDTxt3)
            Case "SCREENFS"
                fmCustDisp.ShowMsg(lsCDTxt1, lsCDTxt2, lsCDTxt3)
            Case "LED8N"
                lsCDTxt1 = ldCashChange
                lsCDTxt2 = _T("找零", "")
                DispCD(gvCDType, gvCDPort, lsCDTxt1, lsCDTxt2, lsCDTxt3)
            Case Else
                DispCD(gvCDType, gvCDPort, lsCDTxt1, lsCDTxt2, lsCDTxt3)
        End Select

        lbRet = True

errExit:
        On Error Resume Next
        Return lbRet
errHandler2:
        ErrorProc(gPOSID & "_CalcCashChange")
        Resume errExit
        Resume Next

    End Function

    ''' <summary>
    ''' On success it fills psCheckNo and piSeqNo and returns True. It returns False only when
    ''' GetNextXXNo fails or an error occurs.
    ''' </summary>
    Public Function getNextCheckNo(ByRef psCheckNo As String, ByRef piSeqNo As Integer) As Boolean
        On Error GoTo errHandler2

        Dim lrHD As FitsRS
        Dim liSeqNo As Integer
        Dim lsCheckNo As String
        Dim lsCheckNoBase As String
        Dim liNoBase As Integer = 0
        Dim lsErr As String

        Dim lbRet As Boolean = False

        ' CheckNoBase offsets every sequence drawn. For example, base 100 and sequence 7 give 107,
        ' which is formatted as "0107".
        lsCheckNoBase = goFC.Param("CheckNoBase", "")
        If lsCheckNoBase <> "" Then liNoBase = CType(ValFS(lsCheckNoBase), Integer)

TRY_NEXT_XXNO:
        If Not goFC.GetNextXXNo("CK", gvNoByDate, liSeqNo, lsCheckNoBase) Then
            lsErr = _T("取號錯誤", "")
            WriteLog(lsErr & ":" & "CK=>" & gvNoByDate)
            frmMsg.ShowMsg(lsErr, "", False)
            GoTo errExit
        End If

        If liNoBase > 0 Then liSeqNo = liSeqNo + liNoBase

        ' The number is gvNoByDate from its third character onward, then msCHECKID when
        ' gsSingleSEQ is "Y", then the four-digit sequence.
        If gsSingleSEQ = "Y" Then
            lsCheckNo = "" & Mid(gvNoByDate, 3) & msCHECKID & Format(liSeqNo, "0000")
        Else
            lsCheckNo = "" & Mid(gvNoByDate, 3) & Format(liSeqNo, "0000")
        End If
        ' If the candidate already exists in OCHECK, control jumps back and draws the next
        ' sequence from GetNextXXNo.
        vSQL = "Select CheckNo From OCHECK"
        vSQL = vSQL & " WHERE CheckNo = " & QuotStr(lsCheckNo, False)
        lrHD = goFC.Execute(vSQL, 0)
        If Not lrHD.EOF Then GoTo TRY_NEXT_XXNO

        psCheckNo = lsCheckNo
        piSeqNo = liSeqNo

        lbRet = True

errExit:
        On Error Resume Next
        Return lbRet
errHandler2:
        ErrorProc(gPOSID & "_getNextCheckNo")
        Resume errExit
        Resume Next

    End Function

    ''' <summary>
    ''' Returns True whenever its body completes; False comes back only through the error path.
    ''' </summary>
    Private Function HasCheckChanged(ByVal psCheckNo) As Boolean
        On Error GoTo errHandler2

        Dim lbRet As Boolean = False


        lbRet = True

errExit:
        On Error Resume Next
        Return lbRet
errHandler2:
        ErrorProc(gPOSID & "_HasCheckChanged")
        Resume errExit
        Resume Next

    End Function


End Class
