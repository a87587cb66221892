' Handles a tap on a payment-item button while a bill is being settled. It turns that tap into one
' or more rows on the bill grid fgTmp, or into an in-place change to it. The button caption and
' msPayTypeNo go to getMenuItem, which fills one OrderItem. A Select on the item name then picks a
' handler: waive all, member points or coins, ticket sale or redemption through ProcCTK, voids, or
' several external-program handlers. Any other item takes a generic path chosen by the first two
' letters of its CtrlFlag. Each path leaves through one of three labels: L_AddPayItem appends the
' item, L_CalcTotal only recalculates, and L_Exit changes nothing more. The grid, lblVipNo,
' lblCheckAmt and the table fields are shared across the steps.
Partial Public Class fmAP03
    Inherits Form

#Region "款項"

    ''' <summary>
    ''' The order of the labels below matters. Falling into L_AddPayItem appends aItem once. Jumping
    ''' to L_CalcTotal skips that append, so it is used by paths that added their own rows or edited
    ''' the grid in place. Jumping to L_Exit skips both the append and the recalculation.
    ''' </summary>
    Private Sub cmdPayItem_Click(sender As Object, e As EventArgs) Handles cmdPayItem.Click
        ' Any runtime error jumps to erh, which logs it and leaves. Nothing in this method undoes
        ' grid or database changes made before the error.
        On Error GoTo erh
        Dim paras() As String
        Dim gsMsg As String
        Dim sInput As String
        Dim sGoPayDeliver As String
        ' Set to True only when a stored-value deduction covers exactly the amount due. At the end
        ' it moves the screen out of payment mode.
        Dim StopCheck As Boolean

        Dim oBtn As Button
        ' The sender is used as the pay-item button. Its caption is the item name looked up below,
        ' and its Tag is the page number used for paging.
        oBtn = TryCast(sender, Button)
        Dim aItem As OrderItem
        aItem = New OrderItem

        ' The pay type number is passed to both getMenuItem and DoSVCPay.
        Dim iPayTypeNo As Integer = ValFS(msPayTypeNo)

        '付款方式
        Dim sItemName As String = oBtn.Text
        '重新顯示付款項目
        If oBtn.Text = _T("下一頁", "") Then
            '下一頁
            DispPayItem(msPayTypeNo, CStr(oBtn.Tag))
            ' Paging only redraws the buttons for the page stored in the button's Tag. The order
            ' is not touched.
            GoTo L_Exit
        End If

        If gvCustApp = "LANRAREL" Then
            ' For this customer app, the 員工點 item is refused unless CheckLANRAREL_ITEM_PD passes.
            If sItemName = "員工點" And CheckLANRAREL_ITEM_PD() = False Then
                GoTo L_Exit
            End If
        End If

        StopCheck = False

        ' getMenuItem fills aItem (name, price, type, CtrlFlag and so on) for this pay type and
        ' caption. False means there is no matching item, so the method leaves with nothing
        ' changed.
        Dim lRet As Boolean = getMenuItem(iPayTypeNo, sItemName, aItem)
        If lRet = False Then
            GoTo L_Exit
        End If

        CheckIDE()
        '結完帳的Table.序號, 會在這邊回填
        Dim sTblSeq As String = msTblName & "-" & miTblSeq
        Dim sItemName2 As String
        sItemName2 = aItem.ItemName
        ' "OCBS點數抵扣" is eight characters long, so any item name that starts with it is sent to the
        ' OCBS case. Only the key used to pick the case changes; aItem.ItemName keeps its full
        ' name.
        If Mid(sItemName2, 1, 8) = "OCBS點數抵扣" Then
            sItemName2 = "OCBS點數抵扣"
        End If

        '依項目處理
        Select Case sItemName2
            ' Waives every eligible saved row on the bill. The waive item itself is never added as
            ' a row.
            Case "全部招待"
                Dim bDataFound As Boolean
                Dim vFreeReason As String
                Dim sFreeReason As String
                Dim oRST As FitsRS
                '取出招待原因
                vSQL = "SELECT Code, Dscp "
                ' The reason list comes from xxCODE rows whose CodeType is 'FreeTypeCode', sorted
                ' by code.
                vSQL = vSQL & " From xxCODE "
                vSQL = vSQL & " Where CodeType = 'FreeTypeCode' "
                vSQL = vSQL & " ORDER BY CODE "
                oRST = goFC.ExecuteSet(vSQL)
                ' If no reason codes exist, no picker is shown. sFreeReason then stays unset, so
                ' no reason is appended to any note.
                If oRST.EOF = False Then
                    ' PickRST returns the chosen code in vFreeReason and its description in
                    ' sFreeReason. Only the description is written to the notes, and a cancel
                    ' clears it.
                    bDataFound = frmCombo.PickRST(oRST, vFreeReason, sFreeReason, "代碼", "招待原因")
                    If bDataFound = False Then
                        sFreeReason = ""
                    End If
                End If

                ' Row 0 is the grid header. The fixed columns are 2 = name, 3 = price, 4 = amount,
                ' 5 = quantity and 6 = price order.
                For I As Integer = 1 To fgTmp.Rows - 1
                    '固定方式, 不包含類別名稱..
                    Dim iPrice As Decimal = ValFS(CStr(fgTmp(I, 3)))
                    Dim iQty As Decimal = ValFS(CStr(fgTmp(I, 5)))
                    Dim iAmt As Decimal = ValFS(CStr(fgTmp(I, 4)))
                    Dim sPriceOdr As String = CStr(fgTmp(I, 6))
                    Dim sRowItemName As String = CStr(fgTmp(I, 2))
                    Dim sDelMark As String = CStr(fgTmp(I, FGTMP_DelMark))
                    Dim sItemNote As String = CStr(fgTmp(I, FGTMP_ItemNote))
                    Dim lRNo As Integer = ValFS(CStr(fgTmp(I, FGTMP_RNo)))

                    '基本條件
                    If iQty < 0 Then
                        Continue For
                    End If
                    ' A row with any DelMark is skipped, including one already marked "F" by an
                    ' earlier waive. Running the waive again therefore does not append the reason
                    ' twice.
                    If sDelMark <> "" Then
                        Continue For
                    End If
                    ' Rows with a zero or negative price are left as they are, such as payment and
                    ' deduction rows, which carry negative prices.
                    If iPrice <= 0 Then
                        Continue For
                    End If

                    ' Only rows that already have a database row number are changed, both in the
                    ' grid and in OrderI. Unsaved rows (RNo 0) keep their amount.
                    If lRNo > 0 Then
                        fgTmp(I, 4) = 0
                        fgTmp(I, FGTMP_DelMark) = "F"
                        If sFreeReason <> "" Then
                            If sItemNote <> "" Then
                                ' The reason is joined to an existing note with a dot; for example
                                ' note "X" and reason "Y" give "X.Y".
                                fgTmp(I, FGTMP_ItemNote) = sItemNote & "." & sFreeReason
                            Else
                                fgTmp(I, FGTMP_ItemNote) = sFreeReason
                            End If
                        End If
                        vSQL = "Update OrderI set Amt = 0 "
                        vSQL = vSQL & " , Remark = " & QuotStr(CStr(fgTmp(I, FGTMP_ItemNote)), False)
                        vSQL = vSQL & " , Delmark = " & QuotStr("F", False)
                        ' The update time comes from goFC.GetDateString and is joined into the SQL
                        ' without added quotes.
                        vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
                        vSQL = vSQL & " Where RNo = " & lRNo
                        goFC.Execute(vSQL, 0)
                    End If
                Next I

                ' CalcTotal recomputes the totals from the edited grid, and UpdateOrderHAmt writes
                ' the header totals for this table key. The jump then skips the append.
                Call CalcTotal()
                Call UpdateOrderHAmt(sTblSeq)
                GoTo L_CalcTotal

            Case "TH點數抵扣"
                ' With no member shown, the member lookup is opened. If the member number is still
                ' blank afterwards, the item is dropped.
                If lblVipNo.Text = "" Then
                    cmdVipNo.PerformClick()
                End If
                If lblVipNo.Text = "" Then
                    GoTo L_Exit
                End If
                Dim iCanRedeem As Integer
                ' TH_CalcCanDeduct gives the most this member may deduct. Zero or less means there
                ' is nothing to redeem.
                iCanRedeem = TH_CalcCanDeduct(lblVipNo.Text)
                If iCanRedeem <= 0 Then
                    GoTo L_Exit
                End If
                Dim iDeductedAmt As Integer
                ' TKPointDeduct returns the amount actually deducted in iDeductedAmt. Only that
                ' amount is placed on the row; the price stays as getMenuItem loaded it.
                Dim lRRRet As Boolean = TKPointDeduct(lblVipNo.Text, iCanRedeem, iDeductedAmt)
                If lRRRet = False Then
                    GoTo L_Exit
                End If
                aItem.Amt = iDeductedAmt
                aItem.RowData = "LK"

            Case "健康幣沖正"
                ' The reversal is done entirely inside DRADAVEX_PointCancel, and this path neither
                ' adds a row nor recalculates.
                DRADAVEX_PointCancel()
                GoTo L_Exit

            Case "健康幣抵扣"
                ' Only one coin deduction is allowed per bill. This scan reads the name from
                ' column 1, unlike the waive loop, which uses column 2.
                For iRow As Object = 1 To fgTmp.Rows - 1
                    Dim oItemName As String = CStr(fgTmp(CInt(iRow), 1))
                    Dim oPrice As Object = fgTmp(CInt(iRow), 3)
                    Dim oAmt As Object = fgTmp(CInt(iRow), 4)
                    ' A row with this name blocks a second deduction only if both its price and
                    ' its amount are nonzero. A row whose price or amount is 0 does not block.
                    If oItemName = "健康幣抵扣" And oPrice <> 0 And oAmt <> 0 Then
                        gsMsg = "已經有健康幣抵扣, 無法同帳單重複抵扣"
                        frmMsg.ShowMsg(gsMsg, "", False)
                        GoTo L_Exit
                    End If
                Next

                If lblVipNo.Text = "" Then
                    gsMsg = "請輸入會員資料查詢健康幣"
                    frmMsg.ShowMsg(gsMsg, "", False)
                End If
                ' The member lookup is opened even when a member is already shown. lblVipNo.Tag is
                ' then used below as the member's coin balance.
                cmdVipNo.PerformClick()
                If lblVipNo.Text = "" Then
                    GoTo L_Exit
                End If
                If lblVipNo.Tag <= 0 Then
                    gsMsg = "會員資料健康幣不足"
                    frmMsg.ShowMsg(gsMsg, "", False)
                    GoTo L_Exit
                End If
                Dim iCanRedeem As Integer
                ' calcDRADAVEX_VipDeduct returns the deduction ceiling for this bill in
                ' iCanRedeem.
                Call calcDRADAVEX_VipDeduct("Y", iCanRedeem)

                gsMsg = "本次可抵扣上限金額為:" & iCanRedeem & vbCrLf & vbCrLf
                gsMsg = gsMsg & "會員尚有健康幣:" & lblVipNo.Tag
                frmMsg.ShowMsg(gsMsg, "", False)

                Dim bOK As Boolean = frmNumKey.ShowInput(sInput, "請輸入抵扣金額", "")
                '要主動回復, 因為FORM並非真正關閉
                If bOK = False Then
                    GoTo L_Exit
                End If
                If ValFS(sInput) <= 0 Then
                    GoTo L_Exit
                End If
                Dim iRedeem As Integer
                ' CInt rounds any fraction in the input; for example "120.6" becomes 121.
                iRedeem = CInt(ValFS(sInput))
                ' Two limits are checked in turn, the ceiling and then the balance. For example,
                ' with a ceiling of 300 and a balance of 200, an input of 250 passes the first
                ' check and fails the second.
                If iRedeem > iCanRedeem Then
                    gsMsg = "超過可抵扣上限, 上限:" & iCanRedeem
                    frmMsg.ShowMsg(gsMsg, "", False)
                    GoTo L_Exit
                End If
                If iRedeem > ValFS(CStr(lblVipNo.Tag)) Then
                    gsMsg = "健康幣餘額不足, 上限:" & lblVipNo.Tag
                    frmMsg.ShowMsg(gsMsg, "", False)
                    GoTo L_Exit
                End If

                gsMsg = vbCrLf & " 健康幣抵扣 : " & iRedeem & vbCrLf & vbCrLf
                gsMsg = gsMsg & " 請確認是否繼續?"
                Dim bSure As Boolean = frmSure.ShowMsg(gsMsg, "", True)
                If bSure = False Then
                    GoTo L_Exit
                End If

                Dim oCTK As UDT_CTK
                Dim sRetCardID As String
                ' The redemption goes through DRADAVEX_PointRedeem, which returns the reply in
                ' oCTK and the card ID. If it fails, no row is added.
                If DRADAVEX_PointRedeem(lblVipNo.Text, "DRADAVEXPoint001", "normal", "point", CStr(iRedeem), "-", oCTK, sRetCardID) = False Then
                    GoTo L_Exit
                End If
                ' The reply message is comma-separated. Its fourth field is joined to the card ID
                ' with "~" to form the row note.
                paras = Split(oCTK.RMSG, ",")
                ' The deduction is stored as a negative price and amount with quantity 1; for
                ' example a 150 redemption gives a -150 row that lowers the total.
                aItem.Price = iRedeem * -1
                aItem.PriceType = "H"
                aItem.ItemNote = paras(3) & "~" & sRetCardID
                aItem.Amt = iRedeem * -1
                aItem.Qty = 1
            ' Loops over scanned tickets. Cancelling or leaving the barcode blank jumps to
            ' L_CalcTotal, so rows added in earlier passes stay on the bill.
            Case "墨攻禮券銷售", "墨攻餘額券補登", "墨攻餘額券補登[開]"
                Dim frmNK As New frmANumKey
                Dim sBarCode As String
                sBarCode = ""
                Do
                    If aItem.ItemName = "墨攻禮券銷售" Then
                        gsMsg = "請輸入禮券條碼"
                    Else
                        gsMsg = "請輸入餘額券條碼"
                    End If
                    Dim oRet As Object = frmNK.ShowInput2(sBarCode, gsMsg, "")
                    If oRet = False Then
                        GoTo L_CalcTotal
                    End If
                    If sBarCode = "" Then
                        GoTo L_CalcTotal
                    End If
                    ' Rejects a barcode already recorded under type "S" so the same ticket cannot
                    ' be entered twice.
                    Dim bHasData As Boolean = DRADAVEX_TK_Exists(sBarCode, "S")
                    If bHasData Then
                        gsMsg = "本票券重複入帳"
                        frmMsg.ShowMsg(gsMsg, "", False)
                        GoTo L_CalcTotal
                    End If

                    Dim oCTK As New UDT_CTK
                    oCTK.TKAPID = "HIQT"
                    oCTK.TxnType = "QUERYTK"
                    ' The query request is barcode, 0, then the type letter; for example barcode
                    ' "123" gives "123,0,S". The call times out after 30.
                    oCTK.CTK_Request = sBarCode & ",0" & ",S"
                    oCTK.CALL_TIME_OUT = 30
                    Dim bRet As Boolean = ProcCTK(oCTK, False)
                    If bRet = False Then
                        frmMsg.ShowMsg(oCTK.RMSG, "", False)
                        GoTo L_CalcTotal
                    End If
                    ' The query must both succeed and return code "0000". Otherwise its message is
                    ' shown and the loop ends.
                    If oCTK.CTK_RCode <> "0000" Then
                        frmMsg.ShowMsg(oCTK.RMSG, "", False)
                        GoTo L_CalcTotal
                    End If
                    ' The reply fields are, in order: item name, amount, ticket number, ticket
                    ' type and usage flag.
                    Dim sRet() As String = Split(oCTK.RMSG, ",")
                    Dim sItemName_Ret As String = sRet(0)
                    Dim iAmt_Ret As String = sRet(1)
                    Dim sTKNo_Ret As String = sRet(2)
                    Dim sTkType_Ret As String = sRet(3)
                    Dim sUseOr_Ret As String = sRet(4)

                    ' A sale requires the type field to equal the ticket number; a differing type
                    ' marks a balance ticket. The other two items need the opposite.
                    If aItem.ItemName = "墨攻禮券銷售" Then
                        If sTkType_Ret <> sTKNo_Ret Then
                            gsMsg = "票號：" & sTKNo_Ret & "是餘額券"
                            frmMsg.ShowMsg(gsMsg, "", False)
                            GoTo L_CalcTotal
                        End If
                    Else
                        If sTkType_Ret = sTKNo_Ret Then
                            gsMsg = "票號：" & sTKNo_Ret & "非餘額券"
                            frmMsg.ShowMsg(gsMsg, "", False)
                            GoTo L_Exit
                        End If
                    End If

                    aItem.ItemType = "IA"
                    Dim sServType As String
                    ' Only the first six characters of the returned name are kept. Names that
                    ' match a case are replaced by a local item name; any other name stays in its
                    ' shortened form.
                    sItemName_Ret = LeftFS(sItemName_Ret, 6)
                    Select Case sItemName_Ret
                        Case "Hi-Q健康"
                            sItemName_Ret = "Hi-Q健康銷售"
                        Case "Hi-Q厚道"
                            sItemName_Ret = "Hi-Q厚道銷售"
                        ' For this kind the cashier chooses between the two balance-ticket names.
                        ' The row becomes type "NS" instead of "IA" when the bill already has an
                        ' active row whose column-1 name starts with "振興券".
                        Case "Hi-Q禮券"
                            gsMsg = "是否為 健康餘額券?"
                            Dim bIsHealth As Boolean = frmSure.ShowMsg(gsMsg, "", True)
                            If bIsHealth = True Then
                                sItemName_Ret = "Hi-Q餘額券健康"
                            Else
                                sItemName_Ret = "Hi-Q餘額券厚道"
                            End If
                            For I As Object = 1 To fgTmp.Rows - 1
                                '固定方式, 不包含類別名稱..
                                Dim sItemName_Till As String
                                Dim _iPrice As Object = fgTmp(CInt(I), 3)
                                Dim iAmt As Object = fgTmp(CInt(I), 4)
                                sItemName_Till = Mid(CStr(fgTmp(CInt(I), 1)), 1, 3)
                                If sItemName_Till = "振興券" And _iPrice <> 0 And iAmt <> 0 Then
                                    aItem.ItemType = "NS"
                                End If
                            Next
                    End Select
                    ' An empty usage flag gives service type "T00N"; any value gives "T00Y".
                    If sUseOr_Ret = "" Then
                        sServType = "T00N"
                    Else
                        sServType = "T00Y"
                    End If
                    aItem.ServType = sServType
                    aItem.ItemName = sItemName_Ret
                    ' A sale carries a positive price and amount, unlike the redemption case
                    ' below, which negates them.
                    aItem.Price = ValFS(iAmt_Ret)
                    aItem.Amt = ValFS(iAmt_Ret)
                    aItem.Qty = CDec("1")
                    ' The note records the ticket number and type separated by "/".
                    aItem.ItemNote = sTKNo_Ret & "/" & sTkType_Ret
                    aItem.RowData = "LK"
                    ' The row is added here, inside the loop. That is why every exit from this
                    ' case jumps to L_CalcTotal rather than falling into L_AddPayItem, which would
                    ' add aItem a second time.
                    AddFgTmp(aItem, 0)
                    fgTmp.Row = fgTmp.Rows - 1

                    ' This compares the button caption, because aItem.ItemName has already been
                    ' overwritten with the ticket name. Only a sale goes round again for another
                    ' ticket.
                    If sItemName <> "墨攻禮券銷售" Then
                        Exit Do
                    End If
                Loop While getMenuItem(iPayTypeNo, sItemName, aItem)
                GoTo L_CalcTotal
            ' Redeems scanned tickets one after another until the cashier cancels or enters a
            ' blank barcode.
            Case "墨攻禮券抵扣"
                Dim frmNK As New frmANumKey
                Dim sBarCode As String
                sBarCode = ""
                Do
                    Dim oRet As Object = frmNK.ShowInput2(sBarCode, "請輸入禮券條碼", "")
                    If oRet = False Then
                        GoTo L_CalcTotal
                    End If
                    If sBarCode = "" Then
                        GoTo L_CalcTotal
                    End If
                    Dim bHasData As Boolean = DRADAVEX_TK_Exists(sBarCode, "U")
                    If bHasData Then
                        gsMsg = "本票券重複入帳"
                        frmMsg.ShowMsg(gsMsg, "", False)
                        GoTo L_CalcTotal
                    End If

                    Dim oCTK As New UDT_CTK
                    oCTK.TKAPID = "HIQT"
                    oCTK.TxnType = "QUERYTK"
                    ' The same query is made with type "U".
                    oCTK.CTK_Request = sBarCode & ",0" & ",U"
                    oCTK.CALL_TIME_OUT = 30
                    Dim bRet As Boolean = ProcCTK(oCTK, False)
                    If bRet = False Then
                        frmMsg.ShowMsg(oCTK.RMSG, "", False)
                        GoTo L_CalcTotal
                    End If
                    If oCTK.CTK_RCode <> "0000" Then
                        frmMsg.ShowMsg(oCTK.RMSG, "", False)
                        GoTo L_CalcTotal
                    End If
                    Dim sRet() As String = Split(oCTK.RMSG, ",")
                    Dim sItemName_Ret As String = sRet(0)
                    Dim iAmt_Ret As String = sRet(1)
                    Dim sTKNo_Ret As String = sRet(2)
                    Dim sTkType_Ret As String = sRet(3)
                    Dim sUseOr_Ret As String = sRet(4)

                    ' The check is run again on the ticket number returned by the query, because
                    ' it can differ from the scanned barcode.
                    bHasData = DRADAVEX_TK_Exists(sTKNo_Ret, "U")
                    If bHasData Then
                        gsMsg = "本票券重複入帳"
                        frmMsg.ShowMsg(gsMsg, "", False)
                        GoTo L_CalcTotal
                    End If

                    ' An empty usage flag gives service "T00N", type "IA" and the plain names.
                    ' Otherwise the row gets service "T00Y", type "NS" and the "[開]" names. Both
                    ' types later skip CalcForCheck.
                    If sUseOr_Ret = "" Then
                        aItem.ServType = "T00N"
                        aItem.ItemType = "IA"
                        sItemName_Ret = LeftFS(sItemName_Ret, 6)
                        Select Case sItemName_Ret
                            Case "Hi-Q健康"
                                sItemName_Ret = "Hi-Q健康抵扣"
                            Case "Hi-Q厚道"
                                sItemName_Ret = "Hi-Q厚道抵扣"
                            Case "Hi-Q禮券"
                                gsMsg = "是否為 健康餘額券?"
                                Dim bIsHealth As Boolean = frmSure.ShowMsg(gsMsg, "", True)
                                If bIsHealth = True Then
                                    sItemName_Ret = "Hi-Q餘額券健康抵扣"
                                Else
                                    sItemName_Ret = "Hi-Q餘額券厚道抵扣"
                                End If
                        End Select
                    Else
                        aItem.ServType = "T00Y"
                        aItem.ItemType = "NS"
                        sItemName_Ret = LeftFS(sItemName_Ret, 6)
                        Select Case sItemName_Ret
                            Case "Hi-Q健康"
                                sItemName_Ret = "Hi-Q健康抵扣[開]"
                            Case "Hi-Q厚道"
                                sItemName_Ret = "Hi-Q厚道抵扣[開]"
                            Case "Hi-Q禮券"
                                gsMsg = "是否為 健康餘額券?"
                                Dim bIsHealth As Boolean = frmSure.ShowMsg(gsMsg, "", True)
                                If bIsHealth = True Then
                                    sItemName_Ret = "Hi-Q餘額券健康抵扣[開]"
                                Else
                                    sItemName_Ret = "Hi-Q餘額券厚道抵扣[開]"
                                End If
                        End Select
                    End If

                    aItem.RowData = "LK"
                    aItem.ItemName = sItemName_Ret
                    ' Redemptions reduce the bill, so price and amount are negated.
                    aItem.Price = ValFS(iAmt_Ret) * -1
                    aItem.Amt = ValFS(iAmt_Ret) * -1
                    aItem.Qty = CDec("1")
                    aItem.ItemNote = sTKNo_Ret & "/" & sTkType_Ret
                    ' Unlike a sale, every redemption pass repeats. It continues until a cancel, a
                    ' blank barcode, a duplicate, a failed query or a failed menu reload.
                    AddFgTmp(aItem, 0)
                    fgTmp.Row = fgTmp.Rows - 1

                Loop While getMenuItem(iPayTypeNo, sItemName, aItem)
                GoTo L_CalcTotal

            Case "取消墨攻餘額券補登"
                ' No row is added here. Totals are recalculated after the call.
                void_HIQTU()
                GoTo L_CalcTotal
            Case "取消墨攻抵扣"
                void_HIQTD()
                GoTo L_CalcTotal

            Case "HIQ票券抵扣"
                ' These two items are refused on this screen with a message.
                gsMsg = vbCrLf & "票券抵扣請於點餐畫面使用"
                frmMsg.ShowMsg(gsMsg, "", False)
                GoTo L_Exit

            Case "HIQ票券沖正"
                gsMsg = vbCrLf & "票券沖正請於點餐畫面使用"
                frmMsg.ShowMsg(gsMsg, "", False)
                GoTo L_Exit

            Case "OCBS點數折抵", "OCBS儲值折抵", "OCBS儲值累點", "OCBS點數抵扣"
                ' These items use the OCBS handler only when mvTKAPID is "OCBS" or "OCBS2".
                ' Otherwise they are treated as ordinary items through L_OtherItem.
                Select Case mvTKAPID
                    Case "OCBS", "OCBS2"
                        If ProcItem_OCBS(aItem) = False Then
                            GoTo L_Exit
                        End If
                        aItem.RowData = "LK"
                    Case Else
                        GoTo L_OtherItem
                End Select

            Case "優惠券抵用"
                ' Only with mvTKAPID "TAOD" is this item handled by ProcItem_TAOD. Otherwise it
                ' goes the generic way.
                Select Case mvTKAPID
                    Case "TAOD"
                        If ProcItem_TAOD(aItem) = False Then
                            GoTo L_Exit
                        End If
                        aItem.RowData = "LK"
                    Case Else
                        GoTo L_OtherItem
                End Select

            Case "12CM票券"
                ' The ProcItem helpers fill aItem themselves. False drops the item.
                If ProcItem_12CM(aItem) = False Then
                    GoTo L_Exit
                End If
                aItem.RowData = "LK"

            Case "Line購好券"
                If ProcItem_LNTK(aItem) = False Then
                    GoTo L_Exit
                End If
                aItem.RowData = "LK"

            Case Else
' Reached either by falling through from unmatched items or by jumping from the two
' program-specific cases above.
L_OtherItem:
                '其他此類項目的處理
                Dim lCheckAmt As Decimal
                ' lblCheckAmt.Tag holds the amount still due on the bill.
                lCheckAmt = CDec(lblCheckAmt.Tag)
                ' When gvSVCTYPE is set, the two deduction captions take a stored-value path
                ' first. The match is on the button caption, not on aItem.ItemName.
                If gvSVCTYPE <> "" Then
                    '儲值金餘額 與 抵扣後剩餘 依規則計算
                    Select Case sItemName
                        Case "儲值抵扣", "點數抵扣"
                            Dim bOK As Boolean = frmNumKey.ShowInput(sInput, _T("請輸入抵扣金額", ""), "")
                            '要主動回復, 因為FORM並非真正關閉
                            If bOK = False Then
                                GoTo L_Exit
                            End If
                            ' A deduction larger than the amount due is refused; for example, with
                            ' 500 due an input of 600 is rejected.
                            If ValFS(sInput) > lCheckAmt Then
                                gsMsg = _T("抵扣金額不能大於結帳金額", "")
                                frmMsg.ShowMsg(gsMsg, "", False)
                                GoTo L_Exit
                            End If

                            Dim lDiscAmt As Decimal
                            lDiscAmt = ValFS(sInput)
                            ' When DoSVCPay succeeds, a negative row is added and the CtrlFlag
                            ' handling is skipped. When it fails, the code falls through to the
                            ' CtrlFlag handling below.
                            Dim bSetRedeemOK As Boolean = DoSVCPay(iPayTypeNo, sItemName, lDiscAmt)

                            If bSetRedeemOK Then
                                aItem.Price = lDiscAmt * -1
                                aItem.Amt = lDiscAmt * -1

                                ' Only an exact full deduction sets StopCheck; for example 500 due
                                ' and 500 deducted.
                                If lDiscAmt = lCheckAmt Then
                                    StopCheck = True
                                End If
                                GoTo L_AddPayItem
                            End If

                    End Select
                End If

                Dim sTblNo As String
                ' The member number shown on screen is the only input the "VD" case below checks.
                sTblNo = lblVipNo.Text

                Dim sTmp As String
                sGoPayDeliver = ""
                Dim sCtrlFlag As String
                ' The first two letters of CtrlFlag, uppercased, choose the handling. The "DI"
                ' case reads its rate from the characters after them.
                sCtrlFlag = UCase(LeftFS(aItem.CtrlFlag, 2))
                Dim sItemNote As String
                sItemNote = ""

                Select Case sCtrlFlag
                    Case ""
                        '直接顯示價錢, 要求輸入數量
                        If aItem.PriceCap <> _T("時價", "") Then
                            Dim b = frmNumKey.ShowInput(sInput, _T("請輸入數量", ""), "")
                            If b = False Then
                                GoTo L_Exit
                            End If
                            aItem.Qty = ValFS(sInput)
                            aItem.Amt = aItem.Qty * aItem.Price
                        End If

                    Case "TS"
                        '選票號的方式, 應該要選幾張的方式
                        Dim sTKNoS As String
                        Dim sTKNoE As String
                        Dim iTKQty As Integer = 0
                        sTKNoS = ""
                        sTKNoE = ""
                        ' The ticket form returns the count and the first and last ticket numbers.
                        ' False drops the item.
                        If fmTK2.ShowFormTS(sTblSeq, aItem.ItemName, aItem.Price, iTKQty, sTKNoS, sTKNoE) = False Then
                            GoTo L_Exit
                        End If
                        ' With "Y" (always for DRADAVEX, which also appends "~" to each note),
                        ' every ticket in the range gets its own row. Otherwise one row carries
                        ' the quantity and a "start-end" note.
                        sTmp = goFC.Param("TKSingleCount", "")
                        If gvCustApp = "DRADAVEX" Then
                            sTmp = "Y"
                            sItemNote = "~"
                        End If


                        If sTmp = "Y" Then
                            Dim I As Integer
                            ' The last five characters of each number are read as the counter, and
                            ' the prefix is taken from the start number. For example, "AB00012" to
                            ' "AB00014" gives three rows, AB00012, AB00013 and AB00014, each with
                            ' quantity 1 and amount equal to the price.
                            Dim iStart As Integer = CInt(ValFS(RightFS(sTKNoS, 5)))
                            Dim iEnd As Integer = CInt(ValFS(RightFS(sTKNoE, 5)))
                            For I = iStart To iEnd
                                Dim sTmp2 As String
                                If Len(sTKNoS) > 5 Then
                                    sTmp2 = Mid(sTKNoS, 1, Len(sTKNoS) - 5) & Format(I, "00000")
                                Else
                                    sTmp2 = Format(I, "00000")
                                End If
                                aItem.Qty = 1
                                aItem.Amt = aItem.Price
                                aItem.ItemNote = sTmp2 & sItemNote
                                aItem.RowData = "LK"
                                AddFgTmp(aItem, 0)
                                fgTmp.Row = fgTmp.Rows - 1
                            Next
                            ' The rows are already on the grid, so the append is skipped.
                            GoTo L_CalcTotal
                        Else
                            ' In single-row mode the note is "start-end", or just the start number
                            ' when there is no end number.
                            aItem.Qty = iTKQty
                            aItem.Amt = aItem.Price * aItem.Qty
                            sTmp = ""
                            If sTKNoS <> "" Then
                                sTmp = sTKNoS
                                If sTKNoE <> "" Then
                                    sTmp = sTmp & "-" & sTKNoE
                                End If
                                aItem.ItemNote = sTmp
                            End If
                            aItem.RowData = "LK"
                        End If

                    Case "TU"
                        '選票號的方式, 應該要選幾張的方式
                        Dim sTKNoS As String
                        Dim sTKNoE As String
                        Dim iTKQty As Integer = 0
                        sTKNoS = ""
                        sTKNoE = ""
                        If fmTK2.ShowFormTU(sTblSeq, aItem.ItemName, iTKQty, sTKNoS, sTKNoE) = False Then
                            GoTo L_Exit
                        End If
                        ' Works like "TS" but uses the TUSingleCount setting.
                        sTmp = goFC.Param("TUSingleCount", "")
                        If gvCustApp = "DRADAVEX" Then
                            sTmp = "Y"
                            sItemNote = "~"
                        End If


                        If sTmp = "Y" Then
                            Dim I As Integer
                            Dim iStart As Integer = CInt(ValFS(RightFS(sTKNoS, 5)))
                            Dim iEnd As Integer = CInt(ValFS(RightFS(sTKNoE, 5)))
                            ' Per-ticket mode here adds one row for each row of the ticket form's
                            ' grid whose column 2 is "OK", using column 1 as the serial. It does
                            ' not count through a numeric range.
                            For I = 1 To fmTK2.fgTK.Rows - 1
                                If fmTK2.fgTK(I, 2) = "OK" Then
                                    Dim sSN_O As String
                                    sSN_O = fmTK2.fgTK(I, 1)
                                    aItem.Qty = 1
                                    aItem.Amt = aItem.Price
                                    aItem.ItemNote = sSN_O & sItemNote
                                    aItem.RowData = "LK"
                                    AddFgTmp(aItem, 0)
                                    fgTmp.Row = fgTmp.Rows - 1
                                End If
                            Next
                            GoTo L_CalcTotal
                        Else
                            aItem.Qty = iTKQty
                            aItem.Amt = aItem.Price * aItem.Qty
                            sTmp = ""
                            If sTKNoS <> "" Then
                                sTmp = sTKNoS
                                If sTKNoE <> "" Then
                                    sTmp = sTmp & "-" & sTKNoE
                                End If
                                aItem.ItemNote = sTmp
                            End If
                            aItem.RowData = "LK"
                        End If
                    Case "TK", "TR"
                        ' ProcItem_TK fills aItem for both "TK" and "TR". False drops the item.
                        If ProcItem_TK(aItem) = False Then
                            GoTo L_Exit
                        End If
                        aItem.RowData = "LK"

                    Case "QQ"
                        If frmNumKey.ShowInput(sInput, "", "") Then
                            Dim iQQQ As Double = Val(sInput)
                            ' Only a positive quantity is applied, and the amount is rounded half
                            ' up to a whole number; for example 2.5 × 33 = 82.5 becomes 83. A
                            ' cancelled or non-positive entry leaves the loaded values, and the
                            ' row is still added.
                            If iQQQ > 0 Then
                                aItem.Qty = iQQQ
                                aItem.Amt = aItem.Qty * aItem.Price
                                aItem.Amt = Int(CDbl(aItem.Amt) + 0.5)
                            End If
                        End If

                    Case "P+", "P-"
                        ' An empty gsBatchKey selects VIP_PointProc; any other value selects
                        ' IC_PointProc. Either one fills aItem or drops the item.
                        If gsBatchKey = "" Then
                            '傳統換單會員系統
                            If VIP_PointProc(aItem) = False Then
                                GoTo L_Exit
                            End If
                        Else
                            '智冠IC會員系統
                            If IC_PointProc(aItem) = False Then
                                GoTo L_Exit
                            End If
                        End If
                        aItem.RowData = "LK"

                    Case "DI"
                        Dim iDiscRate As Decimal
                        ' The rate is read from after the first two letters; for example "DI85"
                        ' gives 85. A rate must be greater than 0 and at most 99.
                        iDiscRate = ValFS(Mid(aItem.CtrlFlag, 3))
                        If iDiscRate <= 0 Or iDiscRate > 99 Then
                            gsMsg = _T("折扣率設定錯誤", "")
                            frmMsg.ShowMsg(gsMsg, "", False)
                            GoTo L_Exit
                        End If
                        Dim lOrderAmt As Decimal
                        lOrderAmt = CDec(lblOrderAmt.Tag)
                        Dim sDiscRemark As String
                        sDiscRemark = ""
                        Dim lDiscAmt As Decimal
                        lDiscAmt = 0
                        Dim lServiceAmt As Decimal
                        lServiceAmt = CDec(lblService.Tag)
                        ' CalcDiscount03 works from the order amount, the service amount and the
                        ' grid. It returns the discount amount and a remark through its arguments.
                        If fmDiscountType.CalcDiscount03( _
                                                    msAreaNo, _
                                                    msTblName, _
                                                    miTblSeq, _
                                                    lOrderAmt, _
                                                    lServiceAmt, _
                                                    lDiscAmt, _
                                                    sDiscRemark, fgTmp, 0) = False Then
                            GoTo L_Exit
                        End If

                        ' The remark and amount are kept on cmdDiscount.Tag and lblDiscount.Tag.
                        ' The bill row then carries the discount as a negative price and amount.
                        cmdDiscount.Tag = sDiscRemark
                        lblDiscount.Tag = lDiscAmt

                        aItem.Price = lDiscAmt * -1
                        aItem.Amt = aItem.Price

                    Case "TU", "CU"
                        '輸入序號到訂單上的方式, 參考IC的作法來修改要求簽單的動作

                    Case "TM"
                        ' Added as it was loaded, with no prompt.
                        aItem.RowData = "LK"

                    Case "VD"
                        ' This deduction needs a member number first. The amount due is read again
                        ' and passed with the table key to VIP_DeductSendAmtProc, and the member
                        ' number becomes the row note.
                        If sTblNo = "" Then
                            gsMsg = "請先輸入會員編號"
                            frmMsg.ShowMsg(gsMsg, "", False)
                            GoTo L_Exit
                        End If
                        lCheckAmt = CDec(lblCheckAmt.Tag)
                        If VIP_DeductSendAmtProc(aItem, sTblSeq, sTblNo, lCheckAmt) = False Then
                            GoTo L_Exit
                        End If
                        aItem.ItemNote = sTblNo

                    Case "VA"
                        ' Top-ups are refused on this screen.
                        gsMsg = "加值操作請在點單畫面"
                        frmMsg.ShowMsg(gsMsg, "", False)
                        GoTo L_Exit

                    Case Else
                        ' Any other flag gets the same quantity prompt as an empty flag.
                        If aItem.PriceCap <> _T("時價", "") Then
                            Dim b = frmNumKey.ShowInput(sInput, _T("請輸入數量", ""), "")
                            If b = False Then
                                GoTo L_Exit
                            End If
                            aItem.Qty = ValFS(sInput)
                            aItem.Amt = aItem.Qty * aItem.Price
                        End If
                End Select
        End Select


' Reached by falling out of the Select or by the stored-value jump. aItem is appended exactly
' once, and the selection moves to the new last row.
L_AddPayItem:
        '付款方式及費用或費用, 要不要增加一個欄位以價計算出來的數量, 改成數量欄,
        'NS執行計價動作, SN是規格品項, SD是說明/輸入項目
        Select Case aItem.ItemType
            Case "S1", "SN", "SD"
                ' For spec and description types, fmSetAuto.ShowForm then adds that item's linked
                ' rows under it.
                AddFgTmp(aItem, 0)
                fgTmp.Row = fgTmp.Rows - 1
                '找出此項目的固定連帶規格選項(style=p), 及說明列, 都要顯示在訂單上(style=s)
                Call fmSetAuto.ShowForm(CStr(aItem.TypeNo), aItem.ItemName, aItem.ItemType, fgTmp)
            Case Else
                AddFgTmp(aItem, 0)
                fgTmp.Row = fgTmp.Rows - 1
        End Select

' Reached by falling through after an append, or by jumps from paths that added their own rows or
' changed the grid in place.
L_CalcTotal:
        Call CalcTotal()
        ' Rows of type "NS" or "IA" set sGoPayDeliver, and CalcForCheck is then skipped in both
        ' branches below.
        Select Case aItem.ItemType
            Case "NS"
                sGoPayDeliver = "Y"
            Case "IA"
                sGoPayDeliver = "Y"
        End Select

        If gsTableService = "Y" Then
            Dim bInsOK As Boolean
            ' In table-service mode the order is saved before any check calculation. A failed save
            ' shows a message and leaves without CalcCheckAmt.
            bInsOK = SaveNewOrder(gOPDate, miTblSeq, "", "")
            If bInsOK = False Then
                gsMsg = _T("點單資料錯誤", "")
                frmMsg.ShowMsg(gsMsg, "", False)
                GoTo L_Exit
            End If
            If sGoPayDeliver = "Y" Then
                '有餐廳單直接付,同時由收銀機插入的狀況
            Else
                Call CalcForCheck(sGoPayDeliver)
            End If
        Else
            If sGoPayDeliver = "Y" Then
                '有餐廳單直接付,同時由收銀機插入的狀況, 不重新計算帳單
            Else
                Call CalcForCheck("")
            End If
        End If
        ' Runs on every path that reaches L_CalcTotal and is not stopped by a failed save.
        Call CalcCheckAmt()
        ' After a full stored-value payment the screen leaves payment mode. Otherwise the grid
        ' scrolls so the newest row is visible.
        If StopCheck = True Then
            SetPayTypeCheck("")
            SetOrderMode()
        Else
            If fgTmp.RowIsVisible(fgTmp.Rows - 1) = False Then
                fgTmp.TopRow = fgTmp.Rows - 1
            End If
        End If

L_Exit:
        ' Errors are ignored from here, so leaving cannot re-enter the handler.
        On Error Resume Next
        Exit Sub

erh:
        ' The error is logged under the POS ID joined to the method name; for example ID "01"
        ' gives "01_cmdPayItem_Click". The method then leaves without recalculating.
        Call ErrorProc(gPOSID & "_" & "cmdPayItem_Click")
        GoTo L_Exit

        Resume Next

    End Sub

#End Region


End Class
