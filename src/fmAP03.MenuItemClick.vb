' Handles a menu-item button on the order form, where the button's caption picks the action.
' Actions range from adding an ordinary row to fgTmp to issuing, redeeming or voiding coupons,
' order and deposit flows, invoice void mode, and IC or stored-value card steps. A pre-check first
' refuses the click when any "TGV2" row's order already has a PayType. Actions that finish on
' their own jump straight to EndSub; the rest reach ENDClick, where card steps, the SVC step and
' per-app rules act on fgTmp.Row, the row just added, and may delete it again. Every path,
' including the error handler, ends at EndSub, which shows the clicked button again.
Imports C1.Win.C1FlexGrid
Imports ADODB
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    Private Sub cmdMenuItem_Click(sender As Object, e As EventArgs) Handles cmdMenuItem.Click
        Dim ix As Integer
        Dim sAddItem As String
        Dim rs As FitsRS, Msg As String
        Dim vLogRno As Integer
        Dim sVoucherID As String
        Dim iIC As Decimal, iPoint As Decimal, iVchAmt1 As Decimal
        Dim vRtn As String, vRtnA() As String
        Dim btnSender As Button

        On Error GoTo errHandler

        ' Timer1 is stopped for the whole click, and this handler does not restart it on any path.
        Timer1.Enabled = False
        ' A negative miTypeNo skips all work and drops straight to EndSub, where btnSender is
        ' still unset.
        If miTypeNo >= 0 Then
            btnSender = TryCast(sender, Button)
            sAddItem = btnSender.Text
            ' The button stays hidden while its action runs and is shown again at EndSub.
            btnSender.Visible = False

            ' Row 0 is the grid header, so rows are scanned from 1. Any single "TGV2" row whose
            ' order is paid blocks the whole click.
            For ix = 1 To fgTmp.Rows - 1
                Select Case bmBase.LeftFS(fgTmp.Item(ix, 1), 4)
                    Case "TGV2" '電影票
                        Dim cCD As String
                        Dim xSQL As String
                        Dim vA As String
                        cCD = ""
                        ' The order number is taken from the row's note from the fourth character
                        ' onward, then quoted into the po_h lookup.
                        vA = Mid(fgTmp.Item(ix, FGTMP_ItemNote), 4)
                        xSQL = "select PayType from po_h"
                        xSQL = xSQL & " where orderno = " & bmBase.QuotStr(vA, False)
                        rs = FitsDB.goFC.Execute(xSQL, 0)
                        If Not rs.EOF Then
                            cCD = rs.Item("PayType") & ""
                        End If
                        ' An empty or missing PayType lets the click go on; any value means the
                        ' order was paid online and cannot be changed here.
                        If cCD <> "" Then
                            Msg = "該筆交易為線上點餐已付款,無法調整點單內容"
                            frmMsg.ShowMsg(Msg, "", False)
                            GoTo EndSub
                        End If
                End Select
            Next ix
            ' Coupon sale handling that only applies when gvCustApp is "DRADAVEX".
            If bmBK3.gvCustApp = "DRADAVEX" Then 'HIQ環境
                If sAddItem = "銷售票券沖正" Then
                    Call DRADAVEX_CanceCouponSend()
                    fgTmp.Focus()
                    GoTo EndSub
                End If
                ' When the order type is 120 and no member number is shown, the member entry is
                ' opened, and processing then carries on with the same caption.
                If miTypeNo = "120" And lblVipNo.Text = "" Then
                    Msg = "會員資料尚未輸入 , 請輸入會員資料"
                    frmMsg.ShowMsg(Msg, "", False)
                    Call cmdVipNo.PerformClick()
                End If
                If miTypeNo = "119" And sAddItem <> "HIQ清除會員號碼" Or sAddItem = "褐藻生活館商品抵用券面額500元" Then
                    Dim iQty As String
                    Dim btdNo As String, strNo As String
                    If sAddItem = "銷售票券沖正" Then GoTo ContinueSaleCoupons
                    ' Coupon captions are sent through HIQbm_CouponSend. Each returned code
                    ' becomes its own grid row via DRADAVEX_FGTMPADD, and the whole branch ends at
                    ' EndSub without the ENDClick steps.
                    Select Case sAddItem
                        '購共用連續發送票券作業
                        Case "厚道消費抵用券(500面額)10張", "HIQ禮物券(500面額)10張"
                            '第一次呼叫
                            If bmDRADAVEX.HIQbm_CouponSend(sAddItem, "10", btdNo, strNo, vRtn) = False Then
                                Msg = vbCrLf & "銷售票券失敗"
                                frmMsg.ShowMsg(Msg, "", False)
                            Else
                                ' The service returns the ten coupon codes in one "|"-separated
                                ' string. A row that fails to add is only logged, and the loop
                                ' goes on with the remaining codes.
                                vRtnA = Split(vRtn, "|")
                                For ip As Integer = 0 To 9
                                    If DRADAVEX_FGTMPADD(sAddItem, "1", vRtnA(ip), strNo) = False Then
                                        Call bmADODB.WriteAPLog(App.EXEName, _T("連續票券購買新增失敗", ""), sAddItem & "\" & btdNo & ":" & vRtnA(ip), Nothing)
                                    End If
                                Next
                            End If
                        Case "褐藻生活館商品抵用券面額500元" '一張 若有數量則詢問數量(最多9張)
                            Msg = vbCrLf & "請輸入要發送: " & sAddItem & " 票券的數量"
                            frmMsg.ShowMsg(Msg, "", False)
                            ' A cancelled entry or an empty quantity ends the click before
                            ' anything is sent.
                            If frmNumKey.ShowInput(iQty, _T("請輸入發放數量", ""), "") = False Then
                                Msg = vbCrLf
                                Msg = Msg & _T("並未輸入數量, 請重新操作", "")
                                frmMsg.ShowMsg(Msg, "", False)
                                GoTo EndSub
                            Else
                                If iQty = "" Then GoTo EndSub '離開
                                If bmDRADAVEX.HIQbm_CouponSend(sAddItem, iQty, btdNo, strNo, vRtn) = False Then
                                    Msg = vbCrLf & "發放票券失敗"
                                    frmMsg.ShowMsg(Msg, "", False)
                                Else
                                    Dim dCnt As Double
                                    vRtnA = Split(vRtn, "|")
                                    ' The typed quantity string is used as the loop bound. For
                                    ' example, "3" sends three coupons and reads codes 0 to 2 from
                                    ' the split result.
                                    For dCnt = 0 To iQty - 1
                                        If DRADAVEX_FGTMPADD(sAddItem, "1", vRtnA(dCnt), strNo) = False Then
                                            Call bmADODB.WriteAPLog(App.EXEName, _T("連續發送票券失敗", ""), sAddItem & "\" & btdNo & ":" & vRtnA(dCnt), Nothing)
                                        End If
                                    Next dCnt
                                End If
                            End If
                        Case Else
                            If bmDRADAVEX.HIQbm_CouponSend(sAddItem, "1", btdNo, strNo, vRtn) = False Then
                                Msg = vbCrLf & "銷售票券失敗"
                                frmMsg.ShowMsg(Msg, "", False)
                            Else
                                ' For a single coupon, the whole returned string is used as the
                                ' code, without splitting.
                                DRADAVEX_FGTMPADD(sAddItem, "1", vRtn, strNo)
                            End If
                    End Select
                    fgTmp.Focus()
                    GoTo EndSub
                End If
            End If
ContinueSaleCoupons:
            ' The dispatch by caption compares against _T-wrapped texts. Cases ending in GoTo
            ' EndSub skip the card, SVC and per-app steps after ENDClick; the others fall through
            ' to them.
            Select Case sAddItem
                Case _T("總公司禮券核銷", ""), _T("路易莎禮券銷售(單張)", ""), _T("青焰禮券銷售(單張)", "")
                    Call Redeem_Daldato_TK(sAddItem, msTblName)
                    GoTo EndSub
                Case _T("取消票券", "")
                    Call DALDATO_CancelT()
                    GoTo EndSub
                Case _T("墨攻TK票券核銷", "")
                    Call Redeem_DRADAVEX_Zalteza(sAddItem)
                    GoTo EndSub
                Case _T("取消墨攻TK票券核銷", "")
                    Call Void_DRADAVEX_Zalteza()
                    GoTo EndSub
                Case _T("墨攻銷售取消", "")
                    Call void_HIQT()
                    GoTo EndSub
                Case _T("取消墨攻抵扣", "")
                    Call void_HIQTD()
                    GoTo EndSub
                Case _T("取消墨攻餘額券補登", "")
                    Call void_HIQTU()
                    GoTo EndSub
                Case _T("HIQ票券抵扣", "")
                    ' Coupon redemption needs a member number first. Without one, only a message
                    ' is shown and the click still falls through to the later steps.
                    If lblVipNo.Text = "" Then
                        Msg = "請先輸入會員資料"
                        frmMsg.ShowMsg(Msg, "", False)
                    Else
                        Call DRADAVEX_RedemT()
                        fgTmp.Focus()
                    End If
                Case _T("HIQ厚道消費抵用券多張核銷", ""), _T("HIQ禮物券多張核銷", ""), _T("生活大使回饋禮物券多張核銷", ""), _T("生活大使鮮食餐廳禮物券多張核銷", ""), _T("生活大使Fresh禮物券多張核銷", ""), _T("生活大使Beauty禮物券多張核銷", ""), _T("褐藻生活館商品抵用券多張核銷", "")
                    If lblVipNo.Text = "" Then
                        Msg = "請先輸入會員資料"
                        frmMsg.ShowMsg(Msg, "", False)
                    Else
                        Call DRADAVEX_MultiRedeem(sAddItem)
                    End If
                Case _T("墨攻票券抵用券面額1元核銷", ""), _T("墨攻票券抵用券面額10元核銷", ""), _T("墨攻票券抵用券面額50元核銷", ""), _T("墨攻票券抵用券面額100元核銷", "")
                    If lblVipNo.Text = "" Then
                        Msg = "請先輸入會員資料"
                        frmMsg.ShowMsg(Msg, "", False)
                    Else
                        Call DRADAVEX_MultiRedeem(sAddItem)
                    End If
                Case _T("墨攻票券抵用券面額1元(厚道)核銷", ""), _T("墨攻票券抵用券面額10元(厚道)核銷", ""), _T("墨攻票券抵用券面額50元(厚道)核銷", ""), _T("墨攻票券抵用券面額100元(厚道)核銷", "")
                    If lblVipNo.Text = "" Then
                        Msg = "請先輸入會員資料"
                        frmMsg.ShowMsg(Msg, "", False)
                    Else
                        Call DRADAVEX_MultiRedeem(sAddItem)
                    End If
                Case _T("生活館MGM買菜金200元(限2025年02月使用)", ""), _T("生活館MGM買菜金200元(限2025年01月使用)", ""), _T("生活館MGM買菜金200元(限2024年12月使用)", ""), _T("生活館MGM買菜金200元(限2024年11月使用)", ""), _T("生活館MGM買菜金200元(限2024年10月使用)", ""), _T("生活館MGM買菜金200元(限2024年09月使用)", "")
                    If lblVipNo.Text = "" Then
                        Msg = "請先輸入會員資料"
                        frmMsg.ShowMsg(Msg, "", False)
                    Else
                        Call DRADAVEX_MultiRedeem(sAddItem)
                    End If
                Case _T("2025壽星生活館鮮食折抵券300元", "")
                    If lblVipNo.Text = "" Then
                        Msg = "請先輸入會員資料"
                        frmMsg.ShowMsg(Msg, "", False)
                    Else
                        Call DRADAVEX_MultiRedeem(sAddItem)
                    End If
                Case _T("HIQ票券沖正", "")
                    Call DRADAVEX_CancelT()
                    fgTmp.Focus()
                Case _T("HIQ清除會員號碼", "")
                    Msg = "即將清除會員號碼與會員標記, 是否要繼續 ?"
                    If frmSure.ShowMsg(Msg, "", True) Then          'Msg , Focus , reSet
                        ' The remark is cleared only on this table's order that has no OPDate, so
                        ' a finished order keeps its remark.
                        bmADODB.vSQL = "UPDATE ORDERH SET REMARK = ''"
                        bmADODB.vSQL = bmADODB.vSQL & " WHERE OrderPID = " & bmBase.QuotStr(cmdTbl.Text, False)
                        bmADODB.vSQL = bmADODB.vSQL & "   AND OPDate is NULL"
                        FitsDB.goFC.Execute(bmADODB.vSQL, 0)
                        ' The label and both tags are reset together with the grid items tagged
                        ' for this table, so no member marking is left on the open order.
                        lblVipNo.Text = ""
                        lblVipNo.Tag = 0
                        cmdVipNo.Tag = 0
                        Call DRADAVEX_ClearTagItem(cmdTbl.Text)
                        fgTmp.Focus()
                    End If
                Case _T("HIQ我的會員卡", "")
                    Dim Strvip As String
                    Dim sCvtype As String, sRead As String
                    ' A failed or cancelled scan ends the click. A scan that cannot be parsed
                    ' leaves the current member number unchanged.
                    If frmANumKey.ShowInput2(Strvip, _T("請掃描手機QRCODE", ""), "") = False Then
                        Msg = "手機QRCODE錯誤, 請重新掃描抵用券的二維條碼"
                        MsgBox(Msg)
                        GoTo EndSub
                    End If
                    If bmDRADAVEX.DRADAVEX_ParseJSON(Strvip, sCvtype, sRead) = False Then GoTo ENDHIQVip
                    lblVipNo.Text = sCvtype
ENDHIQVip:
                Case _T("促銷設定", "")
                    fmPromo.ShowForm()
                    GoTo EndSub
                Case _T("MPO點單", ""), _T("預點單", "")
                    Call AddOrder_MPO(miTypeNo, sAddItem)
                ' When InvVoidSet succeeds, the form switches into invoice void mode, shown by the
                ' coral title bar.
                Case _T("發票重開", ""), _T("退貨退款", "")
                    If InvVoidSet() = False Then GoTo EndSub
                    mbInvVoidMode = True
                    lblTitle.BackColor = Color.Coral
                Case _T("預付訂金", "")
                    Call PrePayToPO(miTypeNo, sAddItem)
                Case _T("訂金單", "")
                    Call AddOrderPrePay(miTypeNo, sAddItem)
                Case _T("訂單訂金", "")
                    ' The "IXLATO" and "BRANOBEX" apps share one deposit routine; every other app
                    ' uses AddOrderPayed.
                    Select Case bmBK3.gvCustApp
                        Case "IXLATO"
                            Call AddOrderPayedAmt_IXLATO(miTypeNo, sAddItem)
                        Case "BRANOBEX"
                            Call AddOrderPayedAmt_IXLATO(miTypeNo, sAddItem)
                        Case Else
                            Call AddOrderPayed(miTypeNo, sAddItem)
                    End Select
                Case _T("訂單提貨", ""), _T("訂單提領", "")
                    Call AddOrderPO_I(miTypeNo, sAddItem)
                Case _T("客訂單提領", "")
                    Call PO_PICK_NoTxn()
                Case _T("訂單新增", ""), _T("轉訂單", "")
                    Call CallToPO()
                Case _T("IC設定", "")
                    Call DoICCard("", msTblName, 0, 0, sVoucherID, vLogRno, 0)
                Case _T("IC查詢", "")
                    Call DoICCard("Query", msTblName, 0, 0, sVoucherID, vLogRno, 0)
                Case _T("悠遊卡設定", "")
                    Call fmUCardPay3.ShowForm()
                    GoTo EndSub
                Case _T("載具輸入", ""), _T("統編輸入", "")
                    Call Do_InputInvInfo(sAddItem)
                Case _T("會員系統", "")
                    Dim vHost As String
                    ' The member system opens only when a VIPHost parameter is set, as an http
                    ' address on port 3233 of that host.
                    vHost = FitsDB.goFC.get_Param("VIPHost", "")
                    If vHost <> "" Then
                        Msg = "http://" & vHost & ":3233"
                        Call StartDoc(Msg, 1)
                    End If
                Case _T("取消銷售票券", "")
                    Call void_SaleTK()
                    GoTo EndSub
                Case _T("取消使用票券", "")
                    Call void_UseTK()
                    GoTo EndSub
                Case _T("問卷網址", "")
                    Dim vTableNo As String
                    ' A QR code needs an open table. The table reference is the name and seat
                    ' number joined by a dash, for example "A1" with seq 3 gives "A1-3".
                    If miTblSeq > 0 Then
                        vTableNo = msTblName & "-" & miTblSeq
                        frmTM88.SCLink_PrintQRCode("", vTableNo, True)
                    Else
                        Msg = "請先開桌"
                        frmMsg.ShowMsg(Msg, "", False)
                    End If
                    GoTo EndSub
                Case _T("組合套餐", "")
                    Call MakeSetS2()
                Case Else
                    ' For SOLMETIA, a caption starting with "訂單提貨" creates a sub-order instead of
                    ' a normal row. It jumps past the normal add but still goes through the card
                    ' and SVC steps below.
                    If bmBK3.gvCustApp = "SOLMETIA" Then
                        ' Only captions whose first four characters are "訂單提貨" take this path, and
                        ' it skips the normal add below.
                        If bmBase.LeftFS(sAddItem, 4) = "訂單提貨" Then
                            '在此會新增子單號
                            Call AddOrderPO_I_SOLMETIA(miTypeNo, sAddItem)
                            GoTo ENDClick
                        End If
                    End If
                    '為了開桌輸入
                    If chkChangeItem.Checked Then
                        ' The change option applies to one item only and is cleared right after
                        ' use.
                        Call AddOrderChange(miTypeNo, sAddItem)
                        chkChangeItem.Checked = False
                    Else
                        Call AddOrderTmp(miTypeNo, sAddItem, "")
                    End If
            End Select
ENDClick:
            ' The IC steps run only when gsBatchKey is set. They choose their action from the
            ' first four characters of the caption and act on fgTmp.Row, the row just added.
            If bmBK3.gsBatchKey <> "" Then
                vLogRno = 0
                sVoucherID = ""
                iPoint = 0
                Select Case bmBase.LeftFS(sAddItem, 4)
                    Case _T("IC開卡", "")
                        If DoICCard("IsuCard", msTblName, 0, 0, sVoucherID, vLogRno, 0) = False Then
                            ' If opening the card fails, the new row is removed so the order does
                            ' not keep a card with no record.
                            Call DelItem(fgTmp.Row)
                            GoTo EndSub
                        End If
                    Case _T("IC抵扣", "")
                        ' The deduction is the row's column 4 amount with its sign flipped; if
                        ' that is zero, the order total in lblOrderAmt.Tag is used. For example, a
                        ' row of -100 asks the card for 100, and if the card returns 80, the row
                        ' becomes -80 and the totals are recalculated.
                        iIC = bmBase.ValFS(fgTmp(fgTmp.Row, 4)) * (-1)
                        If iIC = 0 Then
                            iIC = bmBase.ValFS(lblOrderAmt.Tag)
                        End If
                        If DoICCard("DAmt", msTblName, iIC, 0, sVoucherID, vLogRno, iVchAmt1) = False Then
                            Msg = _T("IC卡抵扣失敗", "")
                            frmMsg.ShowMsg(Msg, "", False)
                            Call DelItem(fgTmp.Row)
                            GoTo EndSub
                        End If
                        ' If the card deducted nothing, the row is removed rather than kept at
                        ' zero.
                        If iVchAmt1 = 0 Then
                            Call DelItem(fgTmp.Row)
                            GoTo EndSub
                        End If
                        fgTmp.Item(fgTmp.Row, 4) = iVchAmt1 * (-1)
                        CalcTotal()
                    Case _T("IC加值", "")
                        ' A top-up row is removed when gvICType is set, so the top-up only
                        ' proceeds when it is empty.
                        If bmBK3.gvICType <> "" Then
                            Call DelItem(fgTmp.Row)
                            GoTo EndSub

                        End If

                        ' The amount is read from the sixth character on. For "IC加值(500)", which
                        ' is nine characters long, Mid(s, 6, 3) gives "500" and the closing
                        ' bracket is dropped. If no amount can be read, the row's column 4 value
                        ' is used.
                        If bmBase.RightFS(sAddItem, 1) = ")" Then
                            iIC = bmBase.ValFS(Mid(sAddItem, 6, Len(sAddItem) - 6))
                        Else
                            iIC = bmBase.ValFS(Mid(sAddItem, 6))
                        End If
                        If iIC = 0 Then
                            iIC = bmBase.ValFS(Format(fgTmp.Item(fgTmp.Row, 4), ""))
                        End If
                        If DoICCard("AddAmt", msTblName, iIC, 0, sVoucherID, vLogRno, 0) = False Then
                            Call DelItem(fgTmp.Row)
                            Msg = _T("IC卡加值失敗", "")
                            frmMsg.ShowMsg(Msg, "", False)
                            GoTo EndSub
                        End If
                    Case _T("ICP+", "")
                        ' Point captions also carry their count from the sixth character. A count
                        ' of zero removes the row without touching the card.
                        iPoint = bmBase.ValFS(Mid(sAddItem, 6))
                        If iPoint = 0 Then
                            Call DelItem(fgTmp.Row)
                            GoTo EndSub
                        End If
                        If DoICCard("AddPoint", msTblName, 0, iPoint, sVoucherID, vLogRno, 0) = False Then
                            Msg = _T("IC卡加點失敗", "")
                            frmMsg.ShowMsg(Msg, "", False)
                            GoTo EndSub
                        End If
                    Case _T("ICP-", "")
                        iPoint = bmBase.ValFS(Mid(sAddItem, 6))
                        If iPoint = 0 Then
                            Call DelItem(fgTmp.Row)
                            GoTo EndSub
                        End If
                        If DoICCard("DPoint", msTblName, 0, iPoint, sVoucherID, vLogRno, 0) = False Then
                            Msg = _T("IC卡扣點失敗", "")
                            frmMsg.ShowMsg(Msg, "", False)
                            GoTo EndSub
                        End If
                    Case Else
                        ' A caption that is not an IC item ends the click here while gsBatchKey is
                        ' set, so the SVC, SYNOZO and held-table steps below are skipped.
                        GoTo EndSub
                End Select
                'IC完畢
                If sVoucherID <> "" Then
                    msICCardNo = sVoucherID
                    '增加記錄於備註內
                    fgTmp(fgTmp.Row, FGTMP_ItemNote) = sVoucherID
                    If mvLogRno = 0 Then mvLogRno = vLogRno
                End If
            End If
            If bmSVC.gvSVCTYPE <> "" Then
                vLogRno = 0
                ' When the stored-value step fails, the newly added row is removed. As with the IC
                ' steps, mvLogRno is only set while it is still zero.
                If DoSVCItem(miTypeNo, sAddItem, fgTmp.Row, vLogRno) = False Then
                    Call DelItem(fgTmp.Row)
                End If
                If mvLogRno = 0 And vLogRno > 0 Then mvLogRno = vLogRno
            End If
            If bmBase.LeftFS(bmBK3.gvCustApp, 3) = "SYNOZO" Then
                ' Items marked "A" in column 9 may appear only once as unsplit rows, meaning RNo
                ' is 0. A repeat is removed, and the message asks for the quantity to be changed
                ' on the existing row.
                If fgTmp(fgTmp.Row, 9) = "A" Then 'A餐下設定
                    Dim i As Integer
                    For i = 1 To fgTmp.Row - 1
                        If fgTmp(i, 1) = sAddItem And fgTmp(i, FGTMP_RNo) = 0 Then
                            Msg = vbCrLf & "本類型的品項無法重複點選" & vbCrLf
                            Msg = Msg & vbCrLf & "請在原本品項調整點餐數量"
                            frmMsg.ShowMsg(Msg, "", False)
                            Call DelItem(fgTmp.Row)
                            GoTo EndSub
                        End If
                    Next i
                    Select Case sAddItem
                        Case "高麗菜水餃子", "韭菜水餃子", "葫瓜水餃子"
                            ' These dumpling items are forced to a quantity of 5, and the amount
                            ' is 5 times column 5. For example, a price of 10 gives 50 before the
                            ' totals are recalculated.
                            fgTmp(fgTmp.Row, 3) = 5
                            fgTmp(fgTmp.Row, 4) = 5 * fgTmp(fgTmp.Row, 5)
                            Call CalcTotal()
                    End Select
                End If
            End If
            ' Held tables of type "P" refresh their count after each item.
            If mvTblHold = "P" Then
                Call LoadHPCount()
            End If


        End If
EndSub:
        ' Resume Next here lets the button reset run even when btnSender was never set.
        On Error Resume Next
        btnSender.Visible = True
        Exit Sub
errHandler:
        ' The error is reported with the POS ID and this routine's name, and then the normal exit
        ' path restores the button.
        ErrorProc(gPOSID & "_cmdMenuItem_Click")
        GoTo EndSub
        Resume Next
    End Sub
End Class
