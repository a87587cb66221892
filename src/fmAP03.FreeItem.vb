' Handles two actions on the order grid fgTmp: switching the selected row between complimentary
' and charged, and printing item labels for rows whose FGTMP_RNo is zero. cmdFree_Click sends rows
' with a positive FGTMP_RNo to sendItem_Free. Other rows are toggled in place by editing the
' amount (column 4), FGTMP_DelMark and FGTMP_ItemNote, and then CalcTotal is called. PrintLabel
' makes two passes over the grid that use the same department filter. The first pass counts labels
' and the second prints them through a frmL90 instance. Both routines route every exit and error
' through a single cleanup label that restores state.
Option Strict Off
Option Explicit On
Imports C1.Win.C1FlexGrid.Classic

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

#Region "-- 宣告區塊---------------"

    '暫存FGTMP欄位定義

#End Region


    ''' <summary>
    ''' Reads the selected grid row and either delegates to sendItem_Free or flips the row's
    ''' complimentary state. On the way it asks the user for a reason code when the row is being
    ''' made complimentary.
    ''' </summary>
    Private Sub cmdFree_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFree.Click
        On Error GoTo ErrorHandler

        Dim liRow, liRNo As Integer, lcFreeTNo, lcDscp, lcMsg As String
        Dim lrsDB As FitsRS
        Dim ldBillCnt, ldKitchenPrice, ldItemQty_Add, ldOriItemPrice As Decimal
        Dim lcUnit, lcItemCode, lcDelMark As String
        Dim vCode, vDscp
        ' Row 0 is the grid header, so a row index below 1 means nothing usable is selected and
        ' the handler does nothing.
        liRow = fgTmp.Row
        If liRow >= 1 Then
            If CheckLockItem(liRow) Then
                GoTo Exit_sendItem_Free
            End If


            ' For these customer codes, rows whose column 8 holds "998" are refused before any
            ' state is changed.
            If gvCustApp = "LY9Y" Or gvCustApp = "LY9T" Or gvCustApp = "LYST" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then
                If fgTmp.Item(liRow, 8) = "998" Then
                    lcDscp = "本品項不可使用招待功能"
                    frmMsg.ShowMsg(lcDscp)
                    GoTo Exit_sendItem_Free
                End If
            End If
            If gvCustApp = "DRADAVEX" Then
                ' For this customer code, rows are refused by their column 1 text or by any of
                ' several column 8 values.
                If fgTmp.Item(liRow, 1) = "健康幣抵扣" Or fgTmp.Item(liRow, 8) = "988" Or fgTmp.Item(liRow, 8) = "989" Or
               fgTmp.Item(liRow, 8) = "98" Or fgTmp.Item(liRow, 8) = "97" Or fgTmp.Item(liRow, 8) = "800" Or fgTmp.Item(liRow, 8) = "119" Then
                    lcDscp = _T("品項 [") & fgTmp.Item(liRow, 1) & _T("] 不可使用招待功能")
                    frmMsg.ShowMsg(lcDscp)
                    GoTo Exit_sendItem_Free
                End If
            End If

            lblMsg.Text = ""
            liRNo = ValFS(fgTmp.Item(liRow, FGTMP_RNo))
            ' The form is disabled and the button hidden before the work starts, and DoEvents lets
            ' that repaint. Every later path, including the error handler, reaches
            ' Exit_sendItem_Free, which restores both.
            Me.Enabled = False
            cmdFree.Visible = False
            DoEvents()
            ' A positive FGTMP_RNo sends the row to sendItem_Free. Zero or a non-numeric value
            ' that ValFS turns into 0 is handled locally below.
            If liRNo > 0 Then
                sendItem_Free(liRow, liRNo)
            Else
                ldItemQty_Add = ValFS(fgTmp.Item(liRow, 3))
                ldKitchenPrice = ValFS(fgTmp.Item(liRow, 5))
                ldBillCnt = ValFS(fgTmp.Item(liRow, 4))
                lcUnit = fgTmp.Item(liRow, 6)
                lcItemCode = fgTmp.Item(liRow, 2)
                lcDelMark = fgTmp.Item(liRow, FGTMP_DelMark)
                ' Quantities below 1, including 0 and fractions such as 0.5, cannot be made
                ' complimentary.
                If ldItemQty_Add < 1 Then
                    lcDscp = _T("數量小於1,無法設定招待")
                    frmMsg.ShowMsg(lcDscp)
                ElseIf ldKitchenPrice > 0 And ldBillCnt = 0 Or UCase(lcDelMark) = "F" Then
                    '已設定招待
                    fgTmp.Item(liRow, FGTMP_DelMark) = ""
                    ' The amount is rebuilt as quantity times price. For example, quantity 2 at
                    ' price 150 restores an amount of 300.
                    ldBillCnt = ldItemQty_Add * ldKitchenPrice
                    fgTmp.Item(liRow, 4) = ldBillCnt
                    ' Removes only the reason that was appended after the last "." when the row
                    ' was made complimentary.
                    lcDscp = fgTmp.Item(liRow, FGTMP_ItemNote) & ""
                    If InStrRev(lcDscp, ".") > 0 Then
                        ' InStrRev is 1-based and Substring takes a length, so position minus one
                        ' keeps the text before the dot. For example, "less ice.PR" has its dot at
                        ' 9 and keeps the first 8 characters, "less ice".
                        fgTmp.Item(liRow, FGTMP_ItemNote) = lcDscp.Substring(0, InStrRev(lcDscp, ".") - 1)
                    End If
                    CalcTotal()
                Else
                    '尚未設定招待
                    ldKitchenPrice = 0
                    ' Reason codes come from xxCODE under either code type, ordered by Code, and
                    ' feed the pick list below.
                    vSQL = "SELECT Code, Dscp "
                    vSQL = vSQL & " From xxCODE "
                    vSQL = vSQL & " Where ( CodeType = 'FREETYPE' or CodeType = 'FreeTypeCode' ) "
                    vSQL = vSQL & " ORDER BY CODE "

                    lrsDB = goFC.Execute(vSQL)
                    ' When no codes exist, a two-row list is built with the fixed codes "F" and
                    ' "T". Their descriptions come from GetCodeDscp, or the built-in defaults when
                    ' that lookup fails.
                    If lrsDB.EOF Then
                        frmCombo.fgCode.Rows = 1
                        frmCombo.fgCode.Item(0, 1) = _T("說明")
                        If Not goFC.GetCodeDscp("FreeTypeCode", "F", vDscp) Then
                            vDscp = _T("公關")
                        End If
                        frmCombo.fgCode.AddItem("F" & vbTab & vDscp)
                        If Not goFC.GetCodeDscp("FreeTypeCode", "T", vDscp) Then
                            vDscp = _T("試吃")
                        End If
                        frmCombo.fgCode.AddItem("T" & vbTab & vDscp)
                        ' If the user cancels either picker, the handler exits with the row
                        ' unchanged.
                        If Not frmCombo.SelectItem(vCode, vDscp) Then
                            GoTo Exit_sendItem_Free
                        End If
                    ElseIf Not frmCombo.PickRST(lrsDB, vCode, vDscp, _T("代碼"), _T("說明")) Then
                        GoTo Exit_sendItem_Free
                    End If

                    ' The description is appended after a "." separator. That is the separator the
                    ' reverse branch searches for with InStrRev when the mark is removed.
                    If vDscp <> "" Then
                        fgTmp.Item(liRow, FGTMP_ItemNote) = fgTmp.Item(liRow, FGTMP_ItemNote) & "." & vDscp
                    End If

                    ' Setting the amount to 0 while the price stays positive is one of the two
                    ' conditions that the toggle test above reads as complimentary.
                    fgTmp.Item(liRow, 4) = 0
                    ' Numeric codes are stored as "F" and any other code is stored as picked. A
                    ' row with a code like "T" is later recognised by its zero amount rather than
                    ' by the mark.
                    If IsNumeric(vCode) Then
                        fgTmp.Item(liRow, FGTMP_DelMark) = "F"
                    Else
                        fgTmp.Item(liRow, FGTMP_DelMark) = vCode
                    End If
                    CalcTotal()
                End If
            End If
        End If
' The shared exit for all paths. On Error Resume Next keeps the UI restore from being skipped by a
' further error.
Exit_sendItem_Free:
        On Error Resume Next
        Me.Enabled = True
        cmdFree.Visible = True
        Exit Sub
ErrorHandler:
        ' After logging, control jumps to the exit label, so the Resume Next after it is never
        ' reached.
        ErrorProc(gPOSID & "_cmdFree_Click")
        GoTo Exit_sendItem_Free
        Resume Next
    End Sub

    ''' <summary>
    ''' Prints labels for grid rows with a zero FGTMP_RNo whose department passes the
    ''' msPrintLabelDept filter. A first pass totals the label count, and a second pass prints each
    ''' label with that total and a running offset.
    ''' </summary>
    Private Sub PrintLabel(ByVal piSeqNo As Integer)
        '列印標籤
        Dim lfrmL90 As frmL90
        Dim li, li_Qty, li_Total, liRNo As Integer
        Dim lcMsg, lcOrderNo, lcItemClass As String
        Dim lsTblNo As String
        Dim lsItem As String
        Dim lvNo
        Dim lcTblNo As String
        Dim lsPrice As Object, lsOrderNo As String
        Dim laPrintLabel As Boolean
        On Error GoTo ErrorHandler
        ' When take-out label printing is on and the table group matches the given text, only rows
        ' whose note contains the _T("外帶") text are labelled. A piSeqNo of 0 turns this
        ' restriction off.
        laPrintLabel = False
        If mvPrintLabelTakeOut = "Y" Then
            If mvTblGroup = _T("內用") Then
                laPrintLabel = True
            End If
        End If
        If piSeqNo = 0 Then
            laPrintLabel = False
        End If

        Dim lcprice As Decimal, lcMenuNote As String
        Dim liSeqNo As Integer, lilabel_qty
        Dim ldBillCnt As Decimal
        Dim lcDeptCode, lcItemCode As String
        Dim lcItemDept, lcItemNote, lcMenuRemark As String
        Dim liRow, liLabelCnt As Integer, i As Object, liLabelRow As Integer, lcPrinter As String
        ' With only the header row present, nothing is counted or printed, and the exit block
        ' still runs.
        If fgTmp.Rows > 1 Then
            lcPrinter = GetSetting("AP7", "KP", "LabelPrinter", "")
            ' lcTblNo is used as a Y/N switch that decides whether departments starting with "K"
            ' are included. For customer code "LDYR" it is forced on when piSeqNo is 0.
            If msPrintLabel_K = "Y" Then
                lcTblNo = "Y"
            Else
                lcTblNo = "N"
            End If
            If piSeqNo = 0 Then
                If gvCustApp = "LDYR" Then
                    lcTblNo = "Y"
                End If
            End If
            '有印標籤時
            liLabelRow = 0
            liLabelCnt = 0
            For liRow = 1 To fgTmp.Rows - 1
                lcItemDept = fgTmp.Item(liRow, 9)
                ldBillCnt = ValFS(fgTmp.Item(liRow, 3))
                lcItemClass = fgTmp.Item(liRow, 7)
                lcItemNote = fgTmp.Item(liRow, FGTMP_ItemNote)
                liRNo = ValFS(fgTmp.Item(liRow, FGTMP_RNo))

                If liRNo = 0 Then
                    ' A1 and T1 rows never count on their own, because the print pass folds them
                    ' into the item row above them.
                    Select Case lcItemClass
                        '新增傳票時, A-異動單不要印標籤
                        Case "A1"
                            GoTo next_li
                        Case "T1"   '試菜單不印傳票
                            GoTo next_li
                    End Select
                    '需要列印外帶Lable?
                    If laPrintLabel Then
                        If InStr(lcItemNote, _T("外帶")) <= 0 Then
                            GoTo next_li
                        End If
                    End If
                    If ldBillCnt > 0 Then
                        ' A filter of "/" means departments starting with "B" or "L" always count
                        ' and "K" departments count only when the switch is Y. Any other filter is
                        ' matched as "dept/" inside msPrintLabelDept. For example, with filter
                        ' "B1/K2/", dept "K2" matches "K2/" and a quantity of 3 adds 3 labels.
                        If msPrintLabelDept = "/" Then
                            Select Case LeftFS(lcItemDept, 1)
                                Case "B", "L"
                                    liLabelCnt = liLabelCnt + ldBillCnt
                                Case "K"
                                    If lcTblNo = "Y" Then
                                        liLabelCnt = liLabelCnt + ldBillCnt
                                    End If
                            End Select
                        Else
                            Select Case lcItemDept
                                Case ""
                                Case Else
                                    If InStr(msPrintLabelDept, lcItemDept & "/", CompareMethod.Text) > 0 Then
                                        liLabelCnt = liLabelCnt + ldBillCnt
                                    Else
                                        If lcTblNo = "Y" And LeftFS(lcItemDept, 1) = "K" Then
                                            liLabelCnt = liLabelCnt + ldBillCnt
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                End If
next_li:
            Next
            If liLabelCnt <= 0 Then
                lcMsg = _T("沒有需要列印標籤項目")
                If lcTblNo = "Y" Then
                    lcMsg = lcMsg & "(B/L/K)"
                Else
                    lcMsg = lcMsg & "(B/L)"
                End If
            Else
                lfrmL90 = New frmL90
                ' For the four known printer types, the configured printer is validated, the
                ' margins are zeroed and the document is started. An empty type exits, and any
                ' other type falls through to L40 without a started document.
                Select Case mvLabelPrintType
                    Case "WINP35", "WINP40", "WINP35DT", "XBTP40"
                        If lcPrinter = "" Then
                            lcMsg = _T("標籤印表機未設定")
                            WriteLog(lcMsg)
                            frmMsg.ShowMsg(lcMsg)
                            GoTo Exit_PrintLabel
                        ElseIf IsPrinterInstalled(lcPrinter) = False Then
                            lcMsg = _T("標籤印表機未安裝:") & lcPrinter
                            WriteLog(lcMsg)
                            frmMsg.ShowMsg(lcMsg)
                            GoTo Exit_PrintLabel
                        End If
                        With lfrmL90.vsp
                            .Device = lcPrinter
                            .MarginBottom = 0
                            .MarginTop = 0
                            .MarginLeft = 0
                            .MarginRight = 0
                            .FontBold = False
                            .StartDoc()
                        End With
                        GoTo L40
                    Case ""
                        GoTo Exit_PrintLabel
                End Select
L40:
                ' For example, piSeqNo 7 becomes "007". With gvHideCheckNo "Y" it becomes the
                ' current HHmm plus its last digit, so at 14:35 it becomes "14357".
                lsOrderNo = FormatFS(piSeqNo, "000")

                lsPrice = cmdCustTotal.Tag
                If gvHideCheckNo = "Y" Then
                    lsOrderNo = Format(Now, "HHmm") & RightFS(lsOrderNo, 1)
                End If
                lsTblNo = msTblName
                For liRow = 1 To fgTmp.Rows - 1
                    lcItemDept = fgTmp.Item(liRow, 9)
                    lcItemCode = fgTmp.Item(liRow, 1)
                    liRNo = ValFS(fgTmp.Item(liRow, FGTMP_RNo))
                    ' The department filter here matches the counting pass, so the number of
                    ' labels printed lines up with liLabelCnt.
                    If liRNo = 0 Then
                        If msPrintLabelDept = "/" Then
                            Select Case LeftFS(lcItemDept, 1)
                                Case "B"
                                Case "L"
                                Case "K"
                                    If lcTblNo <> "Y" Then
                                        GoTo next_liRow
                                    End If
                                Case Else
                                    GoTo next_liRow
                            End Select
                        Else
                            Select Case lcItemDept
                                Case ""
                                    GoTo next_liRow
                                Case Else
                                    If InStr(msPrintLabelDept, lcItemDept & "/", CompareMethod.Text) <= 0 Then
                                        If lcTblNo = "Y" And LeftFS(lcItemDept, 1) = "K" Then
                                        Else
                                            GoTo next_liRow
                                        End If
                                    End If
                            End Select
                        End If

                        lcOrderNo = fgTmp.Item(liRow, Fgtmp_ItemCode)
                        lcDeptCode = fgTmp.Item(liRow, 2)
                        lcMenuNote = fgTmp.Item(liRow, FGTMP_ItemNote)
                        lcprice = ValFS(fgTmp.Item(liRow, 5))
                        ldBillCnt = ValFS(fgTmp.Item(liRow, 3))
                        lcMenuRemark = fgTmp.Item(liRow, FGTMP_MenuRemark)

                        If laPrintLabel Then
                            If InStr(lcMenuNote, _T("外帶")) <= 0 Then
                                GoTo next_liRow
                            End If
                        End If
                        '將A1 T1 轉成附註
                        lilabel_qty = 0
                        ' Consecutive A1/T1 rows below the item are merged into its label. Each
                        ' adds "-name", plus "xqty" when the quantity is above 1, and its column 4
                        ' amount is summed. liRow is advanced so the outer loop skips those rows.
                        For i = liRow + 1 To fgTmp.Rows - 1
                            lcItemClass = fgTmp.Item(i, 7)
                            Select Case lcItemClass
                                Case "A1", "T1"
                                    lcMenuNote = lcMenuNote + "-" + fgTmp.Item(i, 1)
                                    If ValFS(fgTmp.Item(i, 3)) > 1 Then
                                        lcMenuNote = lcMenuNote & "x" & fgTmp.Item(i, 3)
                                    End If
                                    lilabel_qty = lilabel_qty + ValFS(fgTmp.Item(i, 4))
                                    liRow = liRow + 1
                                Case Else
                                    Exit For
                            End Select
                        Next
                        ' The summed column 4 amounts of the merged rows are added to the item
                        ' price. For example, price 50 with one A1 row of amount 10 prints 60.
                        lcprice = lcprice + lilabel_qty
                        Select Case mvLabelPrintType
                            Case "WINP35"
                                lfrmL90.WINP35(ldBillCnt, lcItemCode, lcprice, lcDeptCode, lcMenuNote, lsOrderNo, liLabelCnt, liLabelRow, lsTblNo)
                                ' The running offset grows by the item quantity, so the next
                                ' item's labels continue after this one's within the liLabelCnt
                                ' total.
                                liLabelRow += Val(ldBillCnt)
                            Case "WINP40"
                                lfrmL90.WINP40(ldBillCnt, lcItemCode, lcprice, lcDeptCode, lcMenuNote, lsOrderNo, liLabelCnt, liLabelRow, lsTblNo)
                                liLabelRow += Val(ldBillCnt)
                            Case "WINP35DT"
                                lfrmL90.WINP35DT(ldBillCnt, lcItemCode, lcprice, lcDeptCode, lcMenuNote, lsOrderNo, liLabelCnt, liLabelRow, lsTblNo)
                                liLabelRow += Val(ldBillCnt)
                            Case "XBTP40"
                                lfrmL90.XBTP40(ldBillCnt, lcItemCode, lcprice, lcDeptCode, lcMenuNote, lsOrderNo, liLabelCnt, liLabelRow, lsTblNo)
                                liLabelRow += Val(ldBillCnt)
                        End Select
                    End If
next_liRow:
                Next
            End If
        End If
Exit_PrintLabel:
        On Error Resume Next
        ' The document is ended and the form closed for the four printer types on every exit path.
        ' Errors here are ignored under On Error Resume Next, for example when StartDoc never ran.
        Select Case mvLabelPrintType
            Case "WINP35", "WINP35DT", "WINP40", "XBTP40"
                lfrmL90.vsp.EndDoc()
                lfrmL90.Close()
            Case Else
        End Select
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_PrintLabel")
        GoTo Exit_PrintLabel
        Resume Next
    End Sub

#Region "Designer"

#End Region
End Class
