' Partial form code that checks, saves and partly reverses a table's pending order held in the
' fgTmp grid, and tests an item against its daily sellable quantity. CheckOrderData walks every
' grid row once. It sorts each row's amount into four ByRef totals by its item-note code, counts
' guests, and rejects the order when coupon-cancel value exceeds ordinary spending. cmdOK_Click
' saves the order through SaveNewOrder before clearing the table status and hiding the form.
' cmdItemReturn_Click passes a chain of guards and asks for a quantity and a reason. It records
' the return through fmQryOrder.ItemReturn first, and only then rewrites the grid row, adjusts the
' guest count, recalculates and prints.
Option Strict Off
Option Explicit On

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Column index into fgTmp for the item's daily sellable quantity. FGTMP_ServType is likewise
    ''' the column holding the main service type.
    ''' </summary>
    Private Const FGTMP_AvailQty As Integer = 13      'AvailQty 目前可售數量
    Private Const FGTMP_ServType As Integer = 22      '服務主類別

    '----------------------------------------------------------------
    'Purpose    檢查訂單
    'Returns   *服務費/自身折扣/未稅項目/稅外加小計 pvPayAdjustAmt
    '          *單服計算 pvAmtIA
    '          *完全不計服務費計算 pvNoServiceAmt
    '          *不計未稅項目計算 pvAmt_NP
    '----------------------------------------------------------------
    Private Function CheckOrderData(ByRef pvPayAdjustAmt As Decimal, ByRef pvAmtIA As Decimal, ByRef pvNoServiceAmt As Decimal, ByRef pvAmt_NP As Decimal) As Boolean
        ' Any runtime error is logged by ErrorProc, and execution then resumes at the statement
        ' after the one that failed.
        On Error GoTo ErrHand
        CheckOrderData = False
        Dim lvAmt As Decimal
        Dim lvTotalAmount As Decimal = 0
        Dim lvDisCount As Decimal       '相對折扣
        Dim lvNoService As Decimal

        Dim mvItemCode As String
        Dim mvItemNote As String
        Dim mvPLUCode As String
        Dim lvCustCount As Integer

        ' All four outputs are reset here so that each call starts from zero instead of adding to
        ' the caller's previous values.
        pvPayAdjustAmt = 0  'D2/PD/PF/NS/SP/MP 2012/02/27
        pvAmtIA = 0         'IA+VC+VP
        pvNoServiceAmt = 0  'H0/NI/NP/SX/SP/MP/DO
        pvAmt_NP = 0        'NP+ND
        '檢查優惠券是否符合規定
        Dim lvDailyHappyAmount As Decimal = 0       '當日歡樂時光累計優惠金額
        Dim lvHappyDiscount As Decimal = 0          '歡樂時光優惠金額
        Dim lvHappyCancelQty As Decimal = 0         '歡樂時光取消優惠數量
        Dim mvRcNo As Decimal

        Dim vStr As String, lvMenuRemark As String
        Dim vStr1 As String, vStr2 As String
        lvCustCount = 0
        Dim row As Integer
        ' Row 0 is not an order row, which is why cmdOK_Click treats Rows <= 1 as an empty order.
        For row = 1 To fgTmp.Rows - 1
            '檢驗消費金額
            mvItemCode = fgTmp(row, 1)
            mvItemNote = fgTmp(row, 7)
            mvPLUCode = fgTmp(row, Fgtmp_ItemCode)
            vStr1 = fgTmp(row, 6)
            lvDisCount = ValFS(fgTmp(row, 5))
            lvAmt = ValFS(fgTmp(row, 4))
            lvTotalAmount += lvAmt
            lvMenuRemark = fgTmp(row, FGTMP_MenuRemark)
            lvNoService = ValFS(fgTmp(row, 3))
            mvRcNo = lvNoService
            Dim lvAvailQty As Decimal = ValFS(fgTmp(row, FGTMP_AvailQty))      '當日可售數量
            vStr = fgTmp(row, FGTMP_DelMark) '刪除數量Grid隱藏欄
            vStr2 = fgTmp(row, 9)
            ' The guest count adds the row quantity from column 3 for staple rows. For example,
            ' staple rows with quantities 2 and 3 give 5 guests.
            If InStr(mvPLUCode, "主食") > 0 Then
                lvCustCount += mvRcNo  '2012/04/30
            End If

            ' Only NP and ND change a total here, adding to pvAmt_NP. The other listed codes fall
            ' through with no effect.
            Select Case mvItemNote
                Case "S1"       '開桌加價，不計算優惠
                Case "SN"       '開桌加價，不計算優惠
                Case "SD"       '開桌加價，不計算優惠
                Case "S2"       '管理費，要計算優惠
                Case "SX"       '服務費，不計算優惠
                Case "DO"       '服務費，不計算優惠
                Case "NP", "ND" '未稅項目
                    pvAmt_NP += lvAmt
            End Select
            Dim mvServType As String        '服務主類別
            mvServType = fgTmp(row, FGTMP_ServType)
            ' An item note containing 外帶 forces the service type to takeout, which the takeout
            ' no-service rule below relies on.
            If InStr(fgTmp(row, FGTMP_ItemNote), _T("外帶", "")) > 0 Then mvServType = _T("外帶", "")
            ' NI, NS, SN, SX and EV always count toward pvNoServiceAmt, and so does IA. PD rows
            ' count when their code contains (NS) or under the takeout rule. Every other row
            ' counts only under the takeout rule.
            Select Case mvItemNote
                Case "NI"       '服務費完全不計，不計入優惠
                    pvNoServiceAmt += lvAmt
                Case "PD"
                    '系統自動計算產生的優惠，不能再被折扣
                    If InStr(mvItemCode, "(NS)") > 0 Then pvNoServiceAmt += lvAmt       '2012/09/03
                    '當外帶品項不收服務費，餐廳"外帶"類品項的數量
                    If msTakeOutNS = "Y" Then
                        ' With msTakeOutNS set to Y, an area number of 90 or more or a table
                        ' number of 0 puts the row in the no-service total. Otherwise only takeout
                        ' rows go there.
                        If ValFS(msAreaNo) >= 90 Or ValFS(msTblNo) = 0 Then  '有日結或桌號=0不計
                            pvNoServiceAmt += lvAmt
                        Else
                            If mvServType = _T("外帶", "") Then
                                pvNoServiceAmt += lvAmt
                            End If
                        End If
                    End If
                Case "NS", "SN", "SX", "EV"
                    pvNoServiceAmt += lvAmt
                Case "IA"       '單點服務費，只計加價金額
                    pvNoServiceAmt += lvAmt     '2012/01/18 新增AmtIA寫入帳單資料
                    ' IA amounts are subtracted, so IA rows of 50 and 30 leave pvAmtIA at -80
                    ' while pvNoServiceAmt rises by 80.
                    pvAmtIA -= lvAmt
                Case Else
                    If msTakeOutNS = "Y" Then
                        If ValFS(msAreaNo) >= 90 Or ValFS(msTblNo) = 0 Then  '有日結或桌號=0不計
                            pvNoServiceAmt += lvAmt
                        Else
                            If mvServType = _T("外帶", "") Then
                                pvNoServiceAmt += lvAmt
                            End If
                        End If
                    End If
            End Select
            ' A negative value in column 5 marks a discount row, whose amount is subtracted from
            ' pvPayAdjustAmt. For a CD remark, the number after CD times the row quantity goes
            ' into the cancel total, so CD100 with quantity 2 adds 200.
            If lvDisCount < 0 Then    '相對折扣，區分服務費/稅外加
                pvPayAdjustAmt -= lvAmt

                If LeftFS(lvMenuRemark, 2) = "CD" Then
                    lvHappyDiscount = ValFS(Mid(lvMenuRemark, 3))
                    lvHappyCancelQty += lvHappyDiscount * mvRcNo
                End If
            Else        '消費金額
                ' Every non-discount row adds its amount to the spending total that the coupon
                ' check compares against.
                lvDailyHappyAmount += lvAmt
            End If
        Next

        ' The guest button is only overwritten when at least one staple row was found. Otherwise
        ' it keeps its previous value.
        If lvCustCount > 0 Then
            cmdCustTotal.Tag = lvCustCount
            cmdCustTotal.Text = cmdCustTotal.Tag & _T("人", "")
        End If
        ' For example, a cancel total of 200 against spending of 150 shows the message and returns
        ' False, while spending of 200 or more passes.
        If lvHappyCancelQty > 0 And lvHappyCancelQty > lvDailyHappyAmount Then
            Dim lvMsg As String
            lvMsg = _T("消費金額不足券抵規定金額", "")
            frmMsg.ShowMsg(lvMsg, "", False)
            CheckOrderData = False
        Else
            CheckOrderData = True
            ' DoEvents lets pending window messages run before control returns to the caller.
            DoEvents()

        End If
        Exit Function
ErrHand:
        ErrorProc(gPOSID & "_fmAP03_CheckOrderData")
        Resume Next
    End Function

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        On Error GoTo ErrHand
        Dim lvMsg, lvTime As String

        lvMsg = ""
        lvTime = ""
        ' A grid with only row 0 has nothing ordered, so only a message is shown.
        If fgTmp.Rows <= 1 Then
            lvMsg = _T("請先點單...", "")
            frmMsg.ShowMsg(lvMsg, "", False)
        Else
            ' With table service on, the customer number is saved before the invoice-mode check
            ' and before the order itself.
            If gsTableService = "Y" Then
                SaveCustNo()
            End If
            ' In invoice reopen mode the handler leaves before anything is saved.
            If mbInvVoidMode Then
                lvMsg = _T("發票重開模式不下能執行", "")
                frmMsg.ShowMsg(lvMsg, "", False)
                Exit Sub '2013/08/02 Added
            End If
            ' On a failed save the form stays open with the grid unchanged, and the failure is
            ' written to the application log.
            If Not SaveNewOrder(gOPDate, miTblSeq, "", "") Then
                lvMsg = _T("點單資料錯誤", "")
                frmMsg.ShowMsg(lvMsg, "", False)
                '錯誤回存
                WriteAPLog(App.EXEName, "cmdOK_Click", "SaveNewOrder Error", Nothing)
                Exit Sub
            End If

            ' These steps run only after a successful save: the table status code is cleared, the
            ' timer stops and the form hides.
            fmTblInfo.ClearTblStatus(msTblName)    '清除桌次狀態代號
            Timer1.Enabled = False
            Me.Hide()
        End If
        Exit Sub

ErrHand:
        ErrorProc(gPOSID & "_cmdOK_Click")
        Resume Next
    End Sub


    Private Sub cmdItemReturn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdItemReturn.Click
        On Error GoTo ErrHand

        Dim mvTimeS, lvTimeS As String
        Dim lvInput, mvItemCode As String
        Dim lvReturnReason, lvMsg, vStr, vStr1 As String
        Dim lvCount As Decimal
        Dim rs As FitsRS
        Dim lvPrint, lvNoPrintOrder As Boolean
        Dim lvAmt, lvDisAmt As Decimal
        Dim mvDelMark As Decimal
        Dim mvKDID, mvCtrlFlag, mvServType As String
        Dim lvReturnQty As Decimal
        Dim mvRcNo As Integer

        Dim lvRow As Integer
        ' The currently selected grid row is the one returned. A row below 1 means no order row is
        ' selected.
        lvRow = fgTmp.Row
        If lvRow < 1 Then
            lvMsg = _T("請選品項退單", "")
            frmMsg.ShowMsg(lvMsg, "", False)
            Exit Sub
        End If
        ' Column FGTMP_RNo holds the item's number. A value below 1 marks an item not yet sent,
        ' which cannot be returned.
        mvRcNo = ValFS(fgTmp(lvRow, FGTMP_RNo))
        If mvRcNo < 1 Then
            lvMsg = _T("新點品項無法退單", "")
            DisplblMsg(lblMsg, lvMsg, 0)
            Exit Sub
        End If
        '檢查是否有同單號的"展示或食用完畢區"
        '若有展示或食用完畢資料就不可以刪除與退單功能
        Dim i As Integer
        Dim lvPayType As String
        ' Every grid row is scanned, not just the selected one. Any TGV2 item whose order number
        ' (item note from the fourth character) has a non-empty PayType in po_h blocks returns for
        ' the whole table.
        For i = 1 To fgTmp.Rows - 1
            mvItemCode = LeftFS(fgTmp(i, 1), 4)
            Select Case mvItemCode
                Case "TGV2"
                    mvCtrlFlag = ""
                    vStr = Mid(fgTmp(i, FGTMP_ItemNote), 4)      '訂單編號
                    lvPayType = "select PayType from po_h"
                    lvPayType = lvPayType & " where orderno = " & QuotStr(vStr, False)
                    rs = goFC.Execute(lvPayType, 0)
                    If Not rs.EOF Then
                        mvCtrlFlag = rs("PayType") & ""
                    End If
                    If mvCtrlFlag <> "" Then
                        lvMsg = "該筆交易為線上點餐已付款,無法調整點單內容"
                        frmMsg.ShowMsg(lvMsg, "", False)
                        Exit Sub
                    End If
            End Select
        Next

        '2012/09/02 Added
        If gvCustApp = "LY9Y" Or gvCustApp = "LY9T" Or gvCustApp = "LYST" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then
            ' For these customer app codes, locked rows and rows with 998 in column 8 must be
            ' cancelled as tickets instead.
            If CheckLockItem(lvRow) Then
                lvMsg = "本品項不可使用退單功能, 如果要取消請用 [取消票券]"
                frmMsg.ShowMsg(lvMsg, "", False)
                Exit Sub
            Else
                If fgTmp(lvRow, 8) = "998" Then
                    lvMsg = "本品項不可使用退單功能, 如果要取消請用 [取消票券]"
                    frmMsg.ShowMsg(lvMsg, "", False)
                    Exit Sub
                End If
            End If
        End If

        ' Under DRADAVEX, a locked row leaves silently, and the listed item name and column-8
        ' codes are refused with a message.
        If gvCustApp = "DRADAVEX" Then   'Add 點單結帳無法調整, 單據重開可調整
            If CheckLockItem(lvRow) Then Exit Sub
            If (fgTmp(lvRow, 1) = "健康幣抵扣" Or _
                fgTmp(lvRow, 8) = "988" Or fgTmp(lvRow, 8) = "989" Or _
                fgTmp(lvRow, 8) = "98" Or fgTmp(lvRow, 8) = "97" Or _
                fgTmp(lvRow, 8) = "800" Or fgTmp(lvRow, 8) = "119") Then    '97/98為卡片外加手續費
                lvMsg = _T("品項 [", "") & fgTmp(lvRow, 1) & _T("] 不可使用退單功能", "")
                frmMsg.ShowMsg(lvMsg, "", False)
                Exit Sub
            End If
        End If

        ' With auto-save on, locked rows also leave silently with no message.
        If msTKAutoSaveOrder = "Y" Then
            If CheckLockItem(lvRow) Then Exit Sub
        End If

        '加入密碼判斷
        If gvReturnPassword <> "" Then
            ' The password prompt appears only when a return password is configured. Cancelling
            ' the prompt or entering a wrong password stops the return.
            If frmANumKey.EnterPWD(lvInput, "") = False Then Exit Sub
            If lvInput <> gvReturnPassword Then
                lvMsg = _T("退單密碼錯誤", "")
                frmMsg.ShowMsg(lvMsg, "", False)
                Exit Sub
            End If
        End If

        ' Column 3 is the remaining quantity and column 5 the per-unit value used below to
        ' recompute the amount. The FGTMP_DelMark column holds the quantity already returned.
        lvCount = ValFS(fgTmp(lvRow, 3))
        lvDisAmt = ValFS(fgTmp(lvRow, 5))       '相對折扣
        lvAmt = ValFS(fgTmp(lvRow, 4))
        mvDelMark = ValFS(fgTmp(lvRow, FGTMP_DelMark))
        vStr1 = fgTmp(lvRow, 6)
        mvTimeS = fgTmp(lvRow, 2)
        mvServType = fgTmp(lvRow, 7)
        mvItemCode = fgTmp(lvRow, 1)    'Add 2011/11/03
        If lvCount <= 0 Then
            lvMsg = _T(" 無法再退!", "")
            frmMsg.ShowMsg(lvMsg, "", False)
            Exit Sub
        End If

        '檢查是否為已儲值品項
        vStr = fgTmp(lvRow, Fgtmp_CtrlFlag)
        ' Stored-value rows (VA/VD) need explicit confirmation, and the return is written to the
        ' log.
        If vStr = "VA" Or vStr = "VD" Then
            lvMsg = _T("會員儲值品項,手動調整會造成錯帳,確認是否退單?", "")
            If frmSure.ShowMsg(lvMsg, "", True) = False Then
                Exit Sub
            End If
            WriteLog(gPOSID & "_退單:" & mvItemCode & "/桌次:" & msTblName & "-" & miTblSeq)   'Add 2011/06/30
        End If


        'Add 2012/02/27
        If mvServType = "PD" Then
            lvMsg = _T("這是促銷自動產生的折價項, 手動調整會造成錯帳", "")
            frmMsg.ShowMsg(lvMsg, "", False)
            Exit Sub
        End If
        vStr = fgTmp(lvRow, FGTMP_ItemNote)
        If vStr = "PD" Then
            lvMsg = _T("這是促銷自動產生的折價項, 手動調整會造成錯帳", "")
            frmMsg.ShowMsg(lvMsg, "", False)
            Exit Sub
        End If

        '輸入退單數量
        Dim lvRetrunCnt As String
        ' The quantity prompt is prefilled with 1 only when exactly one unit remains.
        If lvCount = 1 Then
            lvRetrunCnt = "1"
        Else
            lvRetrunCnt = ""
        End If
        If frmNumKey.ShowInput(lvInput, _T("請確認退單量", "") & " - " & mvItemCode, lvRetrunCnt) = False Then Exit Sub    '2012/05/28  Add mvItemCode
        lvReturnQty = 0
        lvReturnQty = ValFS(lvInput)   '欲退的數量
        ' A zero or negative entry cancels silently, and an entry above the remaining quantity is
        ' refused.
        If lvReturnQty <= 0 Then Exit Sub '2013/02/06 Added
        If lvReturnQty > lvCount Then
            lvMsg = _T("退單數量超過原點數量!", "")
            frmMsg.ShowMsg(lvMsg, "", False)
            Exit Sub
        End If

        '記錄退單原因
        vSQL = "SELECT Code, Dscp "
        vSQL = vSQL & " From xxCODE "
        vSQL = vSQL & " Where CodeType = 'RETURNCODE' "
        vSQL = vSQL & " ORDER BY CODE "
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            If frmCombo.PickRST(rs, lvInput, lvReturnReason, _T("代碼", ""), _T("退菜原因", "")) = False Then Exit Sub
        End If

        ' The same time string is passed to ItemReturn and ItemReturn_Print, tying the recorded
        ' return to its printout.
        lvTimeS = DateTime.Now.ToString("HH:mm:ss")
        lvPrint = False
        If chkNoPrintKB.Checked Then lvPrint = True
        ' The return is recorded before the grid is touched. If recording fails, the item and its
        ' number are logged and the row stays unchanged.
        If fmQryOrder.ItemReturn(mvRcNo, lvReturnQty, lvTimeS, lvReturnReason, lvPrint) = False Then
            lvMsg = mvItemCode & "/" & CStr(mvRcNo)
            WriteAPLog(App.EXEName, _T("單項退單", ""), lvMsg, Nothing)
            Exit Sub
        End If
        ' For example, a row with quantity 3, unit value 120 and DelMark 0, returning 1, becomes
        ' quantity 2, amount 240 and DelMark 1.
        mvDelMark = mvDelMark + lvReturnQty
        lvCount = lvCount - lvReturnQty

        ' A row with a positive column-5 value but a zero amount stays at zero instead of being
        ' recomputed.
        If lvDisAmt > 0 And lvAmt = 0 Then
            lvAmt = 0
        Else
            lvAmt = lvCount * lvDisAmt
        End If

        fgTmp(lvRow, 3) = lvCount
        fgTmp(lvRow, 4) = lvAmt
        fgTmp(lvRow, FGTMP_DelMark) = mvDelMark

        ' The table name and sequence form the OrderPID key for the open ORDERH row, meaning the
        ' row whose OPDate is null.
        mvKDID = msTblName & "-" & miTblSeq
        ' Returning a guest-count item lowers CustTotal in the database and on the guest button by
        ' the returned quantity.
        If mvServType = "HC" Then
            vSQL = "UPDATE ORDERH SET CustTotal = CustTotal - " & Val(lvReturnQty)
            vSQL = vSQL & " WHERE OrderPID = " & QuotStr(mvKDID, False)
            vSQL = vSQL & "   AND OPDate IS NULL"
            goFC.Execute(vSQL, vRecAffected)
            cmdCustTotal.Tag = Val(cmdCustTotal.Tag) - lvReturnQty
            cmdCustTotal.Text = cmdCustTotal.Tag & _T("人", "")
        End If
        ' Per-person S1, SN and SD charges likewise reduce the guest count by the returned
        ' quantity.
        If mvTimeS = "(人)" Then
            If mvServType = "S1" Or mvServType = "SN" Or mvServType = "SD" Then       '最低低消、開桌費、內用開桌費
                vSQL = "UPDATE ORDERH SET CustTotal = CustTotal - " & Val(lvReturnQty)
                vSQL = vSQL & " WHERE OrderPID = " & QuotStr(mvKDID, False)
                vSQL = vSQL & "   AND OPDate IS NULL"
                goFC.Execute(vSQL, vRecAffected)
                cmdCustTotal.Tag = Val(cmdCustTotal.Tag) - lvReturnQty
                cmdCustTotal.Text = cmdCustTotal.Tag & _T("人", "")
            End If
        End If
        ' Totals are recalculated before printing. Column 4 has already been updated, so the
        ' recalculation sees the new amount.
        Call CalcTotal()
        lvNoPrintOrder = False
        If Not chkPrintOrder.Checked Then lvNoPrintOrder = True
        fmQryOrder.ItemReturn_Print(mvKDID, lvTimeS, lvPrint, lvNoPrintOrder)
        Exit Sub
ErrHand:
        ErrorProc(gPOSID & "_fmAP03_cmdItemReturn_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sums Qty across every open OrderI row with this item name, from all tables, and adds the
    ''' requested quantity. For example, a limit of 10 with 7 open lets 3 pass but rejects 4 with a
    ''' message.
    ''' </summary>
    Public Function CheckAvailQty(ByVal pvTypeNo As String, ByVal pvItemName As String, ByVal pvAvailQty As Decimal, ByVal pvQty As Decimal) As Boolean
        On Error GoTo ErrHand

        CheckAvailQty = False
        Dim rs As FitsRS
        Dim lvMsg As String
        Dim lvPointQty As Decimal = 0       '已點數量
        Dim vSQL As String

        vSQL = "Select Sum(Qty) as SumQty "
        vSQL = vSQL & " From OrderI"
        vSQL = vSQL & " Where Opdate is NULL"
        vSQL = vSQL & "  and ItemName = " & QuotStr(pvItemName, False)
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            lvPointQty = ValFS(rs("SumQTy") & "")   '已點數量
        End If
        If pvQty + lvPointQty > pvAvailQty Then
            lvMsg = ""
            lvMsg = pvItemName & _T(" 可售數量(", "") & pvAvailQty & ")" & vbCrLf
            lvMsg = lvMsg & _T("當日已點:", "") & lvPointQty & vbCrLf
            lvMsg = lvMsg & _T("本次要點:", "") & pvQty & vbCrLf
            lvMsg = lvMsg & vbCrLf
            lvMsg = lvMsg & _T("  !!超過可售數量!!", "")
            frmMsg.ShowMsg(lvMsg, "", False)
            CheckAvailQty = False
        Else
            CheckAvailQty = True
        End If
        Exit Function
ErrHand:
        ErrorProc(gPOSID & "_CheckAvailQty")
        Resume Next
    End Function

End Class
