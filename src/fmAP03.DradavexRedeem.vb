' Handles coupon and health-coin (健康幣) redemption and reversal for the order held in the fgTmp
' grid, using the external CTK calls (ProcCTK, DRADAVEX_CouponProcess, HIQbm_PointADD), the
' VCardLog table and MENUITEM lookups through goFC. Redemption validates scanned input, calls the
' external service, then turns the reply into a menu item. That item either fills the caller's
' OrderItem or is appended to the grid. Reversal reads the selected grid row, finds the original
' VCardLog record and calls the service again to undo it. It then zeroes the OrderI row and the
' grid row. Each grid change ends with CalcTotal followed by SaveNewOrder, and the "~"-joined
' ItemNote written at redemption is what the reversal routines split apart later.
Partial Public Class fmAP03
    Inherits Form

#Region "票券相關"

    'Line購好券
    Private Function ProcItem_LNTK(ByRef puItem As OrderItem) As Object
        ' Any runtime error jumps to ErrorHand, and the function then returns whatever result it
        ' already holds, which is False unless the last step was reached.
        On Error GoTo ErrorHand
        Dim arrTmp() As String
        ' The result starts as False, so every early Exit Function below reports failure to the
        ' caller.
        ProcItem_LNTK = False
        Dim pbRS As FitsRS
        Dim psErr As String = "ERROR"
        Dim vvKeyin As String = ""
        Dim vUDT_CTK As New bmCTK.UDT_CTK

        vvKeyin = ""
        psErr = "請輸入優惠券條碼"
        ' A False result from ShowInput2 means the cashier cancelled the input, so the function
        ' exits; the empty Then branch is the path that continues.
        If Not frmANumKey.ShowInput2(vvKeyin, psErr, "") = False Then

        Else
            Exit Function
        End If
        If vvKeyin = "" Then
            psErr = puItem.ItemName & "輸入錯誤"
            WriteLog(psErr)
            Exit Function
        End If

        Dim vstxnDate As String
        Dim vTKNo As String
        ' The 12-digit timestamp is prefixed to the barcode, so barcode ABC scanned at 10:15:30
        ' becomes the yyMMdd digits, then 101530, then ABC; this value also goes into the log
        ' Remark.
        vTKNo = FormatFS(Now(), "yyMMddHHmmss") & vvKeyin
        vstxnDate = FormatFS(gOPDate, "yyyyMMdd")
        vUDT_CTK.TKAPID = "LNTK"
        vUDT_CTK.TxnType = "TKREDEEM"
        ' The ticket string holds five comma-separated fields: business date, generated ticket
        ' number, barcode, quantity 1 and an empty last field.
        vUDT_CTK.TKNo = vstxnDate & "," & vTKNo & "," & vvKeyin & ",1,"
        ' ErrorMsg and RMSG are read back from the same structure after this call, so the reply is
        ' carried in vUDT_CTK.
        If Not ProcCTK(vUDT_CTK, False) Then
            psErr = vUDT_CTK.ErrorMsg
            frmMsg.ShowMsg(psErr, "", False)
            Exit Function
        End If
        WriteLog("Line購好券核銷:" & vvKeyin)

        Dim vCardNo As String
        ' The first comma field of the reply is used as a MENUITEM item code further down.
        arrTmp = Split(vUDT_CTK.RMSG, ",")
        Dim vLog As New VCardLog
        With vLog
            vCardNo = arrTmp(0)
            .TxnType = "Line購券核銷"
            .Remark = vUDT_CTK.TKAPID & ":" & vvKeyin & ",1," & vTKNo
            .CardNo = vvKeyin
            .POSID = gPOSID
            .TxnPoint = 1
            .RefCheckNo = gPOSID
            .TxnDate = gOPDate
            .TxnDept = gStoreID
            .UserID = gUserID
            ' A failed VCardLog insert is only written to the log; the function goes on and can
            ' still return True.
            If Not .AddNew(goFC) Then
                psErr = puItem.ItemName & ": " & gPOSID & _T(" : 寫入VCardLog失敗", "")
                WriteLog(psErr)
            End If
            ' mvLogRno keeps the RNo of the first VCardLog row written while it is still zero;
            ' later redemptions leave it unchanged.
            If mvLogRno = 0 Then
                mvLogRno = .RNo
                psErr = "VCardLog_RNo:" & .RNo
                WriteLog(psErr)
            End If
        End With
        ' When the reply gives no item code, puItem keeps the values the caller passed in.
        If Not vCardNo = "" Then
            vSQL = "Select itemname , typeno , price1 , kptype , itemtype , itemCode from menuitem "
            vSQL = vSQL & " where itemcode = " + QuotStr(vCardNo, False)
            pbRS = goFC.Execute(vSQL, 0)
            ' A matching menu item replaces puItem's type, name, price and codes; Amt is set equal
            ' to Price for a single unit, and ItemNote keeps the scanned barcode.
            If Not pbRS.EOF Then
                puItem.TypeNo = pbRS("TypeNo") & ""
                puItem.ItemName = pbRS("ItemName") & ""
                puItem.Price = ValFS(pbRS("Price1") & "")
                puItem.Amt = puItem.Price
                puItem.KPType = pbRS("KPtype") & ""
                puItem.ItemType = pbRS("ItemType") & ""
                puItem.ItemCode = pbRS("ItemCode") & ""
                puItem.ItemNote = vvKeyin
            End If
        End If

        ProcItem_LNTK = True

        Exit Function
ErrorHand:
        ErrorProc(gPOSID & "_ProcItem_LNTK")
    End Function


    '健康幣沖正作業
    Public Function DRADAVEX_PointCancel()
        On Error GoTo ErrorHand
        Dim CTPO As bmCTK.UDT_CTK
        Dim vpsErr As String = "ERROR"
        Dim vvCardNo, vvPoint, vvRefCheckNo, vvRMM_STR, vvTxnDept As String
        Dim vvNowRow As Integer
        ' The reversal always acts on the row currently selected in the grid.
        vvNowRow = fgTmp.Row
        ' Rows with RNo below 1 have not been saved yet, and the message below refuses to reverse
        ' newly ordered items.
        Dim vvRNO As Integer = ValFS(fgTmp(vvNowRow, FGTMP_RNo))
        Dim pbrs As FitsRS
        If vvNowRow < 1 Then
            vpsErr = _T("請選擇票券沖正", "")
            frmMsg.ShowMsg(vpsErr, "", False)
            Exit Function
        End If
        If vvRNO < 1 Then
            vpsErr = _T("新點品項無法沖正", "")
            frmMsg.ShowMsg(vpsErr, "", False)
            Exit Function
        End If

        Dim vvItemCode As String = fgTmp(vvNowRow, 8)
        ' Only rows whose name column reads 健康幣抵扣 can be reversed here; every other row is
        ' rejected.
        If fgTmp(vvNowRow, 1) = "健康幣抵扣" Then
        Else
            vpsErr = _T("一般品項無法沖正", "")
            frmMsg.ShowMsg(vpsErr, "", False)
            Exit Function
        End If

        ' The ItemNote is split on "~": the first part is used as the original transaction
        ' department and the second as the original reference check number.
        Dim vvItemNote As String = fgTmp(vvNowRow, FGTMP_ItemNote)
        Dim vParam() As String = Split(vvItemNote, "~")
        Dim vvTxnDept_Old As String = vParam(0)
        Dim vvRefCheck_Old As String = vParam(1)
        vpsErr = vbCrLf & _T("健康幣將進行自動沖正作業", "") & vbCrLf & vbCrLf
        vpsErr = vpsErr & _T("沖正後無法復原, 請再次確認", "")
        ' Nothing has been changed before this confirmation, so cancelling here only writes an
        ' application log entry.
        If Not frmSure.ShowMsg(vpsErr, "", True) Then
            WriteAPLog(App.EXEName, "沖正健康幣再次確認時取消", vvItemNote, Nothing)
            Exit Function
        End If

        ' The original deduction is found by department, reference number and the 健康幣抵扣
        ' transaction type; the first matching row supplies card, points and Remark.
        vSQL = "SELECT * "
        vSQL = vSQL & "FROM VCARDLOG "
        vSQL = vSQL & "WHERE TxnDept = " & QuotStr(vvTxnDept_Old, False)
        vSQL = vSQL & " AND RefCheckNo = " & QuotStr(vvRefCheck_Old, False)
        vSQL = vSQL & " AND TxnType = '健康幣抵扣'"

        pbrs = goFC.Execute(vSQL, 0)
        If Not pbrs.EOF Then
            vvRMM_STR = pbrs("Remark") & ""
            vvCardNo = pbrs("Cardno") & ""
            vvPoint = pbrs("TxnPoint")
            ' The current 12-digit timestamp becomes the new reference and is passed as both
            ' reference arguments of the reversal call.
            vvRefCheckNo = Format(Now, "yyMMddHHmmss")
            vvTxnDept = pbrs("TxnDept") & ""
        Else
            vpsErr = _T("無對應沖正健康幣交易資料: VCardLog, 請與資訊部門聯繫 : ", "") & vvCardNo
            frmMsg.ShowMsg(vpsErr, "", False)
            WriteAPLog(App.EXEName, _T("沖正健康幣無對應vCardLog", ""), vvCardNo & "\" & vvRMM_STR, Nothing)
            Exit Function
        End If
        ' If HIQbm_PointADD reports failure the function exits here, before OrderI or the grid is
        ' touched.
        If Not HIQbm_PointADD(vvRMM_STR, vvRefCheckNo, "DradaVexPoint001", vvPoint, "2026/12/31 23:59:59", vvRefCheckNo, CTPO, "-", "沖正", vvTxnDept) Then Exit Function

        WriteAPLog(App.EXEName, _T("票券沖正完成", ""), vvRefCheck_Old & "\" & vvRMM_STR, Nothing)
        '寫入orderI數量改為0
        vSQL = "UPDATE ORDERI set Remark = '操作取消'"
        vSQL = vSQL & ",Qty=0"
        vSQL = vSQL & ",Amt=0"
        ' The OPDate IS NULL condition limits the update to an OrderI row that still has no
        ' business date recorded.
        vSQL = vSQL & " WHERE RNO =" & QuotStr(vvRNO, False)
        vSQL = vSQL & " AND OPDate is NULL"
        goFC.Execute(vSQL, 0)

        ' Columns 3 and 4 mirror the Qty=0 and Amt=0 just written. The 操作取消 note is what
        ' DRADAVEX_CancelT checks before refusing a second reversal.
        fgTmp(vvNowRow, 3) = 0
        fgTmp(vvNowRow, 4) = 0
        fgTmp(vvNowRow, FGTMP_ItemNote) = "操作取消"
        ' Totals are recalculated from the zeroed row before the order is saved; a save failure is
        ' reported after the points were already reversed.
        CalcTotal()
        If Not SaveNewOrder(gOPDate, miTblSeq, "", "") Then
            vpsErr = _T("健康幣沖正完成, 但是更新點單資料錯誤", "")
            frmMsg.ShowMsg(vpsErr, "", False)
            WriteAPLog(App.EXEName, "健康幣沖正完成但是更新清單錯誤", "SaveNewOrder Error", Nothing)
        End If

        Exit Function
ErrorHand:
        ErrorProc("DRADAVEX_PointCancel")
    End Function

    '票券沖正作業
    Public Function DRADAVEX_CancelT()
        ' Reverses a redeemed coupon on the selected grid row through DRADAVEX_CouponProcess in
        ' "cancel" mode, then zeroes the OrderI row and the grid row and saves the order.
        On Error GoTo ErrorHand
        Dim pbrs As FitsRS
        Dim vpsErr As String = "ERROR"
        Dim CTGC As bmCTK.UDT_CTK
        Dim vvCardNo, vvRMM_STR, vvRefCheckNo, vvTxnDept, vvPoint As String
        Dim vvNowRow As Integer
        vvNowRow = fgTmp.Row
        ' The row and RNo checks below match those in DRADAVEX_PointCancel.
        Dim vvRNO As Integer = ValFS(fgTmp(vvNowRow, FGTMP_RNo))

        If vvNowRow < 1 Then
            vpsErr = _T("請選擇票券沖正", "")
            frmMsg.ShowMsg(vpsErr, "", False)
            Exit Function
        End If
        If vvRNO < 1 Then
            vpsErr = _T("新點品項無法沖正", "")
            frmMsg.ShowMsg(vpsErr, "", False)
            Exit Function
        End If

        Dim vvItemCode As String = fgTmp(vvNowRow, 8) '取得券的typeno
        ' These are the same four type numbers that DRADAVEX_RedemT searches when it adds a coupon
        ' item.
        If vvItemCode = "988" Or vvItemCode = "989" Or vvItemCode = "98" Or vvItemCode = "97" Then
        Else
            vpsErr = _T("一般品項無法沖正", "")
            frmMsg.ShowMsg(vpsErr, "", False)
            Exit Function
        End If
        ' A row whose quantity column is zero or negative is refused, so a row already zeroed by a
        ' reversal cannot be reversed again.
        If fgTmp(vvNowRow, 3) <= 0 Then
            vpsErr = _T("品項數量小於1, 無法沖正", "")
            frmMsg.ShowMsg(vpsErr, "", False)
            Exit Function
        End If
        ' The 操作取消 ItemNote written after a reversal also blocks repeat reversal, independently of
        ' the quantity check.
        If fgTmp(vvNowRow, FGTMP_ItemNote) = "操作取消" Then
            vpsErr = _T("已經被沖正過, 無法沖正", "")
            frmMsg.ShowMsg(vpsErr, "", False)
            Exit Function
        End If

        Dim vvItemNote As String = fgTmp(vvNowRow, FGTMP_ItemNote)
        Dim vParam() As String = Split(vvItemNote, "~")

        ' The first "~" part is used as the card number and the second as the department when
        ' looking up VCardLog.
        Dim vvCardNo_Old As String = vParam(0)

        vvTxnDept = vParam(1)

        vpsErr = vbCrLf & _T("選擇的票券將進行自動沖正作業", "") & vbCrLf & vbCrLf
        vpsErr = vpsErr & _T("沖正後無法復原, 請再次確認", "")
        If Not frmSure.ShowMsg(vpsErr, "", True) Then
            WriteAPLog(App.EXEName, "沖正票券再次確認時取消", vvItemNote, Nothing)
            Exit Function
        End If

        ' The lookup matches card number, department and the 票券核銷 transaction type, and the first
        ' matching row supplies the original Remark and points.
        vSQL = "SELECT * "
        vSQL = vSQL & "FROM VCARDLOG "
        vSQL = vSQL & "WHERE CardNo = " & QuotStr(vvCardNo_Old, False)
        vSQL = vSQL & " AND TxnDept = " & QuotStr(vvTxnDept, False)
        vSQL = vSQL & " AND TxnType = '票券核銷'"

        pbrs = goFC.Execute(vSQL, 0) 'CouponID
        If Not pbrs.EOF Then
            vvRMM_STR = pbrs("Remark") & ""
            vvCardNo = pbrs("Cardno") & ""
            vvPoint = pbrs("TxnPoint")
            vvRefCheckNo = Format(Now(), "yyMMddHHmmss")

            ' The coupon call runs in "cancel" mode with the original Remark, card and points; on
            ' failure the order is left untouched.
            If Not DRADAVEX_CouponProcess(vvRMM_STR, vvCardNo, vvPoint, vvRefCheckNo, "cancel", CTGC, vvTxnDept) Then
                WriteAPLog(App.EXEName, "沖正票券發動CTK錯誤", vvCardNo & "\" & vvRMM_STR, Nothing)
                Exit Function
            End If
        Else
            ' vvCardNo and vvRefCheckNo are only assigned when a VCardLog row is found, so on this
            ' branch they hold their initial values.
            vpsErr = _T("無對應沖正票券資料, 請與資訊部門聯繫 : ", "") & vvCardNo
            frmMsg.ShowMsg(vpsErr, "", False)
            vpsErr = _T("票券沖正作業, ", "") & vvRefCheckNo & ": Coupon_id:" & vvCardNo & _T(" : VCardLog 無對應資料", "")
            WriteLog(vpsErr)
            WriteAPLog(App.EXEName, _T("沖正票券無對應vCardLog", ""), vvCardNo & "\" & vvRMM_STR, Nothing)
            Exit Function
        End If
        '寫入orderI數量改為0
        vSQL = "UPDATE ORDERI set Remark = '操作取消'"
        vSQL = vSQL & ",Qty=0"
        vSQL = vSQL & ",Amt=0"
        ' As in the health-coin reversal, only an OrderI row with no OPDate is updated.
        vSQL = vSQL & " WHERE RNO =" & QuotStr(vvRNO, False)
        vSQL = vSQL & " AND OPDate is NULL"
        goFC.Execute(vSQL, 0)

        fgTmp(vvNowRow, 3) = 0
        fgTmp(vvNowRow, 4) = 0
        fgTmp(vvNowRow, FGTMP_ItemNote) = "操作取消"
        CalcTotal()
        If Not SaveNewOrder(gOPDate, miTblSeq, "", "") Then
            vpsErr = _T("沖正票券完成, 但是更新點單資料錯誤", "")
            frmMsg.ShowMsg(vpsErr, "", False)
            WriteAPLog(App.EXEName, "沖正票券完成但是更新清單錯誤", "SaveNewOrder Error", Nothing)
        End If

        Exit Function
ErrorHand:
        ErrorProc("DRADAVEX_CancelT")
    End Function

    '票券抵扣作業
    Public Function DRADAVEX_RedemT()
        On Error GoTo ErrorHand
        Dim ctco As bmCTK.UDT_CTK
        Dim pbrs As FitsRS
        Dim vMsg As String
        Dim vvQRCODEINFO As String = ""
        Dim strTmp() As String
        Dim strTmp2() As String
        Dim udtOI As OrderItem
        Dim vvResult() As String
        Dim udtCTK As bmCTK.UDT_CTK
        ' A False input result shows a rescan message, while an empty scan exits silently; only
        ' non-empty input reaches the parsing branch.
        If frmANumKey.ShowInput2(vvQRCODEINFO, _T("請掃描手機QRCODE", ""), "") = False Then
            vMsg = _T("手機QRCODE錯誤, 請重新掃描抵用券的二維條碼", "")
            MsgBox(vMsg)
        ElseIf vvQRCODEINFO = "" Then
            Exit Function
        Else
            Dim RMM_TID, RMM_STR As String
            ' DRADAVEX_ParseJSON fills RMM_STR and RMM_TID from the scanned JSON; when parsing
            ' fails nothing is sent.
            If Not DRADAVEX_ParseJSON(vvQRCODEINFO, RMM_STR, RMM_TID) Then Exit Function '解析票券json取得rmmtid, rmmstr
            ' This first ProcCTK call uses Quantity 0 and a 30-second timeout and happens before
            ' any quantity is asked for; its reply supplies the coupon name and limits.
            ctco.TKAPID = "DRADAVEX2"
            ctco.TxnType = "COUPSGQY"
            ctco.TKNo = RMM_STR
            ctco.CALL_TIME_OUT = 30
            ctco.TKType = "C"
            ctco.LINE_CardNo = RMM_TID
            ctco.Quantity = 0 'ctco.TKNo是健康券的info資訊

            If ProcCTK(ctco, False) Then
                strTmp2 = Split(ctco.RMSG, ",")
                ' The fourth comma field of the reply is split on "|" into name, quantity and
                ' maximum quantity, so "X|1|3" yields name X with up to 3 redeemable.
                strTmp = Split(strTmp2(3), "|")
                Dim vvItemName As String = strTmp(0)
                ' Only the two named coupons are checked for a repeat: if the grid already holds a
                ' row with that name and nonzero quantity the scan is refused, while other coupons
                ' skip the check.
                Select Case vvItemName
                    Case "藍光全效精華乳補充瓶260元折抵券", "基礎系列七折回購券(門市限定)"
                        For vRow As Integer = 1 To fgTmp.Rows - 1
                            If fgTmp(vRow, 1) = vvItemName And fgTmp(vRow, 3) <> 0 Then
                                vMsg = vbCrLf & _T("本帳單已經核銷了 : ", "") & vbCrLf & vbCrLf & vvItemName & vbCrLf & vbCrLf
                                vMsg = vMsg & _T("無法核銷重複核銷本券", "")
                                frmMsg.ShowMsg(vMsg, "", False)
                                Exit Function
                            End If
                        Next
                End Select

            Else
                frmMsg.ShowMsg(ctco.ErrorMsg, "", False)
                Exit Function
            End If

            Dim vvItemremark As String = strTmp(0)
            Dim vvQty As String = strTmp(1)
            Dim vvMaxQty As String = strTmp(2)
            ' Single quotes in the coupon name are doubled so the name can sit inside the SQL
            ' string literal.
            Dim vvRemarkSql As String = Replace(vvItemremark, "'", "''")

            ' The menu item is found by a Remark beginning with the coupon name followed by "/",
            ' within type numbers 988, 989, 98 and 97.
            vSQL = "SELECT * "
            vSQL = vSQL & "FROM MENUITEM "
            vSQL = vSQL & "WHERE TypeNO = 988 and Remark like '" & vvRemarkSql & "/%'"
            vSQL = vSQL & " or TypeNo = 989 and Remark like '" & vvRemarkSql & "/%'"
            vSQL = vSQL & " or TypeNo = 98 and Remark like '" & vvRemarkSql & "/%'"
            vSQL = vSQL & " or TypeNo = 97 and Remark like '" & vvRemarkSql & "/%'"

            pbrs = goFC.Execute(vSQL, 0)
            ' No matching menu item means the coupon is not configured at this POS; nothing has
            ' been redeemed yet at this point.
            If pbrs.EOF Then
                vMsg = vbCrLf
                vMsg = vMsg & _T("票券名稱:", "") & vvItemremark & vbCrLf & vbCrLf
                vMsg = vMsg & _T("POS尚未設定, 請與資訊連繫", "") & vbCrLf & vbCrLf
                frmMsg.ShowMsg(vMsg, "", False)
                WriteAPLog(App.EXEName, _T("檢查票券名稱失敗", ""), vvItemremark & "\" & RMM_TID, Nothing)
            Else
                Dim vRedemQty As String
                vMsg = vbCrLf
                vMsg = vMsg & _T("票券名稱:", "") & vvItemremark & vbCrLf & vbCrLf
                vMsg = vMsg & _T("可抵扣數量:", "") & vvMaxQty & vbCrLf & vbCrLf
                vMsg = vMsg & _T("請輸入抵扣數量", "")
                frmMsg.ShowMsg(vMsg, "", False)
                If Not frmNumKey.ShowInput(vRedemQty, _T("請輸入抵扣數量", ""), "") Then
                    vMsg = vbCrLf
                    vMsg = vMsg & _T("並未輸入數量, 請重新操作", "")
                    frmMsg.ShowMsg(vMsg, "", False)
                Else
                    ' The entered quantity must be above zero and not above the maximum: with a
                    ' maximum of 3, an entry of 0 or 4 is refused and 2 goes ahead.
                    If ValFS(vRedemQty) <= 0 Then
                        vMsg = vbCrLf
                        vMsg = vMsg & _T("並未輸入數量, 請重新操作", "")
                        frmMsg.ShowMsg(vMsg, "", False)
                    ElseIf ValFS(vRedemQty) > ValFS(vvMaxQty) Then
                        vMsg = vbCrLf
                        vMsg = vMsg & _T("數量輸入超過可抵扣數量, 請重新操作", "")
                        frmMsg.ShowMsg(vMsg, "", False)
                    Else
                        Dim vSiclCodeAt As String = Format(Now(), "yyMMddHHmmss")
                        ' The "normal" mode call performs the actual redemption, and a grid row is
                        ' added only after it succeeds.
                        If Not DRADAVEX_CouponProcess(RMM_STR, RMM_TID, vRedemQty, vSiclCodeAt, "normal", udtCTK, "") Then
                            WriteAPLog(App.EXEName, "核銷票券發動CTK錯誤", "SaveNewOrder Error", Nothing)
                        Else
                            ' The fourth comma field of this reply becomes the second "~" part of
                            ' ItemNote, after RMM_TID.
                            vvResult = Split(udtCTK.RMSG, ",")
                            Dim vvItemCode As String = vvResult(3)
                            vSQL = "SELECT * "
                            vSQL = vSQL & "FROM MENUITEM "
                            vSQL = vSQL & "WHERE TypeNO = 988 and Remark like '" & vvRemarkSql & "/%'"
                            vSQL = vSQL & " or TypeNo = 989 and Remark like '" & vvRemarkSql & "/%'"
                            vSQL = vSQL & " or TypeNo = 98 and Remark like '" & vvRemarkSql & "/%'"
                            vSQL = vSQL & " or TypeNo = 97 and Remark like '" & vvRemarkSql & "/%'"

                            pbrs = goFC.Execute(vSQL, 0)
                            ' The amount is unit price times redeemed quantity, so a price of 100
                            ' with quantity 2 gives 200.
                            If Not pbrs.EOF Then
                                udtOI.TypeNo = pbrs("TypeNo") & ""
                                udtOI.ItemName = pbrs("itemName") & ""
                                udtOI.Price = ValFS(pbrs("Price1") & "")
                                udtOI.Qty = ValFS(vRedemQty & "")
                                udtOI.Amt = udtOI.Price * udtOI.Qty
                                udtOI.ItemNote = RMM_TID & "~" & vvItemCode
                                udtOI.RowData = "LK"
                                udtOI.ItemType = pbrs("ItemType") & ""
                                udtOI.ItemCode = pbrs("ItemCode") & ""
                                udtOI.KPType = pbrs("KPtype") & ""
                                AddFgTmp(udtOI, 0)
                                ' Selecting the new last row leaves it current, so the cancel
                                ' routines can act on it without another click.
                                fgTmp.Row = fgTmp.Rows - 1
                            Else
                                ' This branch is reached after the coupon was already redeemed, so
                                ' the message and log are the only record that no grid row was
                                ' added.
                                vMsg = _T("票券查詢錯誤, 請與資訊部門聯繫", "") & vvItemremark
                                frmMsg.ShowMsg(vMsg, "", False)
                                WriteAPLog(App.EXEName, _T("票券核銷完成,帶入品項失敗", ""), vvItemremark & "\" & RMM_TID, Nothing)
                            End If
                            ' Totals are recalculated and the order saved even when no row was
                            ' added.
                            CalcTotal()
                            If Not SaveNewOrder(gOPDate, miTblSeq, "", "") Then
                                vMsg = _T("點單資料錯誤", "")
                                frmMsg.ShowMsg(vMsg, "", False)
                                WriteAPLog(App.EXEName, "DRADAVEX_RedemT", "SaveNewOrder Error", Nothing)
                                Exit Function
                            End If

                        End If
                    End If
                End If
            End If
        End If


        Exit Function
ErrorHand:
        ErrorProc("DRADAVEX_RedemT")
    End Function
    '加入票券品項
    Public Function DRADAVEX_FGTMPADD(ByVal psItemName As String, ByVal psItemQTY As String, ByVal psCardNO As String, ByVal psRMM_TID As String) As Boolean
        On Error GoTo ErrorHand
        Dim pbRS As FitsRS
        Dim udtOI As OrderItem
        Dim vvMsg As String

        ' The result becomes True only when SaveNewOrder succeeds, including the case where no
        ' menu item matched and no row was added.
        DRADAVEX_FGTMPADD = False
        vSQL = "SELECT * "
        vSQL = vSQL & "FROM MENUITEM "
        ' The item must match exactly by name within type number 119, unlike the Remark prefix
        ' search used for redeemed coupons.
        vSQL = vSQL & "WHERE TypeNO = 119 and ItemName = " & QuotStr(psItemName, False)
        pbRS = goFC.Execute(vSQL, 0)

        If Not pbRS.EOF Then
            udtOI.TypeNo = pbRS("TypeNo") & ""
            udtOI.ItemName = pbRS("itemName") & ""
            udtOI.Price = ValFS(pbRS("Price1") & "")
            udtOI.Qty = ValFS(psItemQTY & "")
            udtOI.Amt = udtOI.Price * udtOI.Qty
            ' ItemNote joins the card number and RMM_TID with "~", the same separator the reversal
            ' routines split on.
            udtOI.ItemNote = psCardNO & "~" & psRMM_TID
            udtOI.RowData = "LK"
            udtOI.ItemType = pbRS("ItemType") & ""
            udtOI.ItemCode = pbRS("ItemCode") & ""
            udtOI.KPType = pbRS("KPtype") & ""
            AddFgTmp(udtOI, 0)
            fgTmp.Row = fgTmp.Rows - 1
        Else
            ' The message tells staff that the coupon is already in the member app but has not
            ' been charged at the POS.
            vvMsg = _T("票券查詢錯誤, 無法新增 : ", "") & psItemName & vbCrLf & vbCrLf
            vvMsg = vvMsg & _T("本票券已經加入會員APP中", "") & vbCrLf & vbCrLf
            vvMsg = vvMsg & _T("尚未收款, 請與資訊單位聯繫", "")
            frmMsg.ShowMsg(vvMsg, "", False)
            WriteAPLog(App.EXEName, _T("票券增加APP後,帶入品項失敗", ""), psItemName & "\" & psRMM_TID, Nothing)


        End If
        CalcTotal()
        ' The order is saved whether or not a row was added, and the return value follows this
        ' save alone.
        If Not SaveNewOrder(gOPDate, miTblSeq, "", "") Then
            vvMsg = _T("新增票券_點單資料錯誤", "")
            frmMsg.ShowMsg(vvMsg, "", False)
            WriteAPLog(App.EXEName, "DRADAVEX_FGTMPADD", "SaveNewOrder Error", Nothing)
        Else
            DRADAVEX_FGTMPADD = True
        End If

        Exit Function
ErrorHand:
        ErrorProc("DRADAVEX_FGTMPADD")
    End Function

#End Region

End Class
