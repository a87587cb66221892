' Handles the order items on this form's fgTmp grid that involve a ticket, an IC card or a member
' account. The ticket, IC card, deduction and point routines take an OrderItem by reference and
' either reject it by returning False or rewrite its price, amount and note for the caller. The IC
' card, deduction and point routines also tag the item with RowData "LK". The coupon and auto-note
' routines instead append rows to fgTmp themselves through AddFgTmp. lblVipNo holds the current
' member number, which several routines read as the default card and write back after success, and
' mvLogRno keeps a VCardLog row number. Runtime errors go through ErrorProc to each routine's
' normal exit, so functions then return False.
Partial Public Class fmAP03
    Inherits Form

    ' 票證識別碼(ex:MOHT) 
    ''' <summary>
    ''' A ticket item priced exactly at this value means a full discount of the selected row's
    ''' price, not one percent of it. With a selected price of 120, 0.01 gives -120, while 0.2 gives
    ''' -24.
    ''' </summary>
    Private Const C_ITEMPRICEOFF As Double = 0.01

    ''' <summary>
    ''' Adds one menu row for a redeemed coupon, recalculates the totals and saves the order. It
    ''' returns True only when a matching menu item was found and SaveNewOrder succeeded.
    ''' </summary>
    Private Function MILK_writecouponitem(ByVal pItemRemark As String, _
                                          ByVal psVipNo As String, _
                                          ByVal pItemName As String) As Boolean
        ' 輸入票券抵換的品項
        ' 傳入參數:
        ' pItemName -點選加入的品項
        ' pItemRemark -輸入之票券號

        On Error GoTo ErrorRtn

        Dim lvRS As FitsRS
        Dim lvMsg As String
        Dim lvNewItem As OrderItem
        Dim b As Boolean
        b = False ' 預設傳回為失敗
        Dim vWriteItem, vItemRemark As String

        vWriteItem = pItemName
        vItemRemark = pItemRemark

        bmADODB.vSQL = "SELECT * "
        bmADODB.vSQL = bmADODB.vSQL & "FROM MENUITEM "
        ' Single quotes in the item name are doubled so the literal stays closed. The trailing %
        ' makes this a prefix match on Remark within type 988, and only the first returned row is
        ' used.
        bmADODB.vSQL = bmADODB.vSQL & "WHERE TypeNO = 988 and Remark like '" & Replace(vWriteItem, "'", "''") & "%'"

        lvRS = goFC.Execute(bmADODB.vSQL, 0)

        ' With no matching menu row, no grid row is added, the totals are not recalculated and the
        ' function returns False.
        If lvRS.EOF Then
            lvMsg = _T("票券查詢錯誤, 請與資訊部門聯繫 : ", "") & vWriteItem
            frmMsg.ShowMsg(lvMsg, "", False)
            Call bmADODB.WriteAPLog(App.EXEName, _
                                    _T("連續核銷品項設定錯誤", ""), _
                                    vWriteItem, Nothing)
        Else
            If lvRS.EOF = False Then
                With lvNewItem
                    .TypeNo = lvRS("TypeNo") & ""
                    .ItemName = lvRS("itemName") & ""
                    .Price = bmBase.ValFS(lvRS("Price1") & "")
                    .Qty = 1
                    ' The quantity is fixed at 1, so the amount equals the menu Price1 value.
                    .Amt = .Price * .Qty
                    '寫入票券識別碼與須沖銷票號在備註欄位, 供票券取消時使用
                    '票券識別碼與票號須緊連, 中間不可以 TAB 或空白(X'09'長度01的First()就會抓到空白)
                    .ItemNote = "DD@" & vItemRemark
                    ' "LK" is the same RowData tag that the IC card and member routines below put
                    ' on their items.
                    .RowData = "LK"
                    .ItemType = lvRS("ItemType") & ""
                    .ItemCode = lvRS("ItemCode") & ""
                    .KPType = lvRS("KPtype") & ""
                    Call AddFgTmp(lvNewItem, 0)
                    ' The selection moves to the appended row. ProcItem_TK reads fgTmp.Row as the
                    ' row to discount, so a following percentage ticket would apply to this row
                    ' unless another row is chosen.
                    fgTmp.Row = fgTmp.Rows - 1
                End With
            Else
                lvMsg = _T("票券查詢錯誤, 請與資訊部門聯繫", "") & vWriteItem
                frmMsg.ShowMsg(lvMsg, "", False)
                Call bmADODB.WriteAPLog(App.EXEName, _
                                       _T("票券核銷完成,帶入品項失敗", ""), _
                                       vWriteItem & "\" & vItemRemark, Nothing)
            End If
            ' -----自動計算金額-----
            Call CalcTotal()

            ' The order is saved only after CalcTotal. If the save fails, the row stays on the
            ' grid but the function still returns False.
            If SaveNewOrder(gOPDate, miTblSeq, "", "") = False Then
                lvMsg = _T("沖正票券完成, 但是更新點單資料錯誤", "")
                frmMsg.ShowMsg(lvMsg, "", False)
                Call bmADODB.WriteAPLog(App.EXEName, _
                             "沖正票券完成但是更新清單錯誤", _
                             "SaveNewOrder Error", Nothing)
            Else
                b = True
            End If
        End If

' This is the only exit for both normal and error paths, and b is True only after a successful
' save.
ErrorHandler:
        On Error Resume Next
        MILK_writecouponitem = b
        Exit Function
ErrorRtn:
        ErrorProc("MILK_writecouponitem")
        Resume ErrorHandler
        Resume Next
    End Function

    ''' <summary>
    ''' Validates a ticket against the ticket service and turns puItem into the matching discount or
    ''' menu item. It returns True only after a non-query redemption succeeds. A plain query, a
    ''' cancelled prompt, a failed service call or a rejected grid row all return False.
    ''' </summary>
    Private Function ProcItem_TK(ByRef puItem As OrderItem)
        On Error GoTo ErrorRtn

        Const FUNC_NAME As String = "ProcItem_TK"

        Dim S As String
        Dim lvFlag As String
        Dim lvRS As FitsRS
        Dim vArr() As String
        Dim lvTK As bmCTK.UDT_CTK
        Dim lvVLog As VCardLog
        Dim lvKTNo As String
        Dim lvItemCode As String
        Dim lvTKItemCode As String
        Dim i As Integer

        ProcItem_TK = False
        ' fgTmp.Row is the row the cashier selected. A percentage ticket needs a row of 1 or more,
        ' so row 0 is refused.
        i = fgTmp.Row

        lvFlag = UCase(LeftFS(puItem.CtrlFlag, 2))
        S = ""

        ' Prices below 0 and exactly 0 are left untouched here. Only prices strictly between 0 and
        ' 1 are read as a fraction of the selected row's price. Prices of 1 or more pass straight
        ' on to the ticket prompt.
        Select Case puItem.Price
            Case Is < 0
            Case 0
                '固定金額折扣
            Case Is < 1
                ' 百分比折扣
                If i < 1 Then
                    lvItemCode = _T("請先在左邊品項區選擇要折扣的商品!", "")
                    frmMsg.ShowMsg(lvItemCode, "", False)
                    GoTo Exit_ProcItem_TK
                End If
                ' Column 1 of the selected row must equal the ticket's Remark. An empty Remark
                ' lets the discount apply to any row.
                lvTKItemCode = fgTmp(i, 1)
                If puItem.Remark <> "" Then
                    If lvTKItemCode <> puItem.Remark Then
                        lvItemCode = _T("所選品項不是票券設定的優惠品項!", "")
                        frmMsg.ShowMsg(lvItemCode, "", False)
                        GoTo Exit_ProcItem_TK
                    End If
                End If

                If CDbl(puItem.Price) = C_ITEMPRICEOFF Then
                    '0.01折扣
                    puItem.Price = ValFS(fgTmp(i, 5)) * (-1)
                Else
                    '非0.01的百分比折扣
                    puItem.Price = ValFS(fgTmp(i, 5)) * puItem.Price * (-1)
                End If
                ' The amount equals the price without any quantity factor.
                puItem.Amt = puItem.Price
        End Select

        ' If the prompt is cancelled or left empty, the function returns False, but a percentage
        ' price computed above has already been written into puItem.
        If frmANumKey.ShowInput2(S, _T("請輸入票券號碼", ""), "") = False Then GoTo Exit_ProcItem_TK
        If S = "" Then GoTo Exit_ProcItem_TK

        ' This note stays on puItem if the service call fails. On success it is replaced by the
        ' bare ticket number.
        puItem.ItemNote = "TK:" & S

        ' 進行票券段遊戲連線
        lblMsg.Text = "票券核銷連線作業中, 請稍候.."
        ' REDEEM is the default transaction and is switched to TKINFO only when the item name
        ' equals the translated query caption. The request string is the ticket number followed by
        ' ",1".
        lvTK = Nothing
        lvTK.TKAPID = "    "
        lvTK.TKNo = S
        lvTK.CTK_Request = lvTK.TKNo & ",1"
        lvTK.TxnType = "REDEEM"
        lvTK.CALL_TIME_OUT = 30
        If puItem.ItemName = _T("票券查詢", "") Then
            lvTK.TxnType = "TKINFO"
        End If

        ' The code afterwards reads TKAPID, RMSG, TKPrice, ErrorMsg and CTK_TxnID from lvTK to
        ' drive every later branch.
        If ProcCTK(lvTK, False) = False Then
            ' 失敗
            lblMsg.Text = ""
            frmMsg.ShowMsg(lvTK.ErrorMsg, "", False)
            GoTo Exit_ProcItem_TK
        Else
            ' 成功
            lblMsg.Text = ""
            ' A successful query only shows a message and returns False, so puItem gets no price
            ' or log changes.
            If lvTK.TxnType = "TKINFO" Then
                ' 僅查詢票券
                S = _T("查詢OK, 本票券可使用, 票號:", "") & lvTK.TKNo
                frmMsg.ShowMsg(S, "", False)
                GoTo Exit_ProcItem_TK
            End If

            'CDFLAG = 傳入的旗標 X-年月
            If lvTK.TKAPID = "MOHT" Then
                ' For MOHT the first comma field of RMSG is a menu item code. If that code has no
                ' menu row, the fields of puItem stay as they were.
                vArr = Split(lvTK.RMSG, ",")
                lvKTNo = vArr(0)

                bmADODB.vSQL = "Select itemname , typeno , price1 , kptype , itemtype , itemCode from menuitem "
                bmADODB.vSQL = bmADODB.vSQL & "  where  itemcode = " & QuotStr(lvKTNo, False)

                lvRS = goFC.Execute(bmADODB.vSQL, 0)
                If lvRS.EOF = False Then
                    puItem.TypeNo = lvRS("TypeNo") & ""
                    puItem.ItemName = lvRS("ItemName") & ""
                    puItem.Price = ValFS(lvRS("Price1") & "")
                    puItem.Amt = puItem.Price
                    puItem.KPType = lvRS("KPtype") & ""
                    puItem.ItemType = lvRS("ItemType") & ""
                    puItem.ItemCode = lvRS("ItemCode") & ""
                End If
            End If

            ' A positive TKPrice replaces the price with its negative, for example 50 gives -50.
            ' This runs after the MOHT lookup and so overrides it, but before the OCBS/TF_M lookup
            ' below, which can override this price in turn.
            If lvTK.TKPrice > 0 Then
                '==========================
                ' 票券逾時或不符合可抵用時, 以新的金額折抵
                S = _T("優惠券逾期,價格改為", "") & lvTK.TKPrice
                frmMsg.ShowMsg(S, "", False)
                puItem.Price = lvTK.TKPrice * (-1)
                puItem.Amt = puItem.Price
            End If

            ' The "TK:" prefix set above is dropped here, leaving only the ticket number.
            puItem.ItemNote = lvTK.TKNo
            ' 票券號碼包括在備註欄

            ' Add to VCardLog table
            lvVLog = New VCardLog
            ' Each redemption writes one VCardLog record with a point count of 1, keyed by the
            ' ticket number and tagged with the ticket's application ID.
            lvVLog.TxnType = _T("票券核銷", "")
            lvVLog.Remark = lvTK.TKAPID
            lvVLog.CardNo = lvTK.TKNo
            lvVLog.POSID = gPOSID
            lvVLog.TxnPoint = 1
            lvVLog.RefCheckNo = gPOSID
            lvVLog.TxnDate = bmBK3.gOPDate
            lvVLog.TxnDept = gStoreID
            ' MOHT records take the service's transaction ID as the user. All other ticket types
            ' take the logged-in user.
            If lvTK.TKAPID = "MOHT" Then
                lvVLog.UserID = lvTK.CTK_TxnID
            Else
                lvVLog.UserID = bmBase.gUserID
            End If

            ' A failed insert is only written to the log, and the redemption still counts as
            ' successful.
            If lvVLog.AddNew(goFC) = False Then
                ' 異動結果寫入 Log 檔
                S = _T("TK作業, ", "") & gPOSID & _
                _T(" : 寫入VCardLog失敗", "")
                WriteLog(S)
            End If

            ' mvLogRno is filled only while it is still 0, so the first log row number is kept
            ' across several tickets.
            If Me.mvLogRno = 0 Then
                Me.mvLogRno = lvVLog.RNo
                S = "VCardLog_RNo:" & lvVLog.RNo
                WriteLog(S)
            End If

            ' Process OCBS
            '    頂讀會員 One Card By Seal
            '==========================
            ' 頂讀會員卡若以折扣方式處理並於優惠劵 REMARK, 則以 REMARK 之折 X%
            '==========================
            If lvTK.TKAPID = "OCBS" Or lvTK.TKAPID = "TF_M" Then
                ' As OCBS
                vArr = Split(lvTK.RMSG, ",")
                WriteLog(lvTK.RMSG)
                ' For OCBS and TF_M, RMSG is read by position. Field 0 is the item code, 1 is the
                ' transaction points, 2 is the remaining points, 3 is the member number and 4 is
                ' the customer number, so "A,10,90,V1,C1" would show V1 as the member.
                lvKTNo = vArr(0)

                ' When the control flag starts with TR, the menu lookup is skipped and puItem
                ' keeps its current item.
                If lvFlag <> "TR" Then
                    bmADODB.vSQL = "Select itemname , typeno , price1 , kptype , itemtype , itemCode from menuitem "
                    bmADODB.vSQL = bmADODB.vSQL & " where itemcode = " & QuotStr(lvKTNo, False)

                    lvRS = goFC.Execute(bmADODB.vSQL, 0)
                    If lvRS.EOF = False Then
                        puItem.TypeNo = lvRS("TypeNo") & ""
                        puItem.ItemName = lvRS("ItemName") & ""
                        puItem.Price = ValFS(lvRS("Price1") & "")
                        puItem.Amt = puItem.Price
                        puItem.KPType = lvRS("KPtype") & ""
                        puItem.ItemType = lvRS("ItemType") & ""
                        puItem.ItemCode = lvRS("ItemCode") & ""
                    End If
                End If
                ' RMSG needs at least four fields here. With fewer, the index error leads to a
                ' False return even though the VCardLog row has already been written.
                lblVipNo.Text = vArr(3)
                ' This test reads the form field mvTKAPID, not the application ID just returned in
                ' lvTK.
                If LeftFS(mvTKAPID, 4) = "OCBS" Then
                    S = _T("客戶號碼:", "") & vArr(4)
                    S = S & vbCrLf & _T("交易點數:", "") & vArr(1)
                    S = S & vbCrLf & _T("剩餘點數:", "") & vArr(2)
                    frmMsg.ShowMsg(S, "", False)
                End If
            End If

            ProcItem_TK = True
        End If

Exit_ProcItem_TK:
        On Error Resume Next
        Exit Function

ErrorRtn:
        ErrorProc(gPOSID & "_" & FUNC_NAME)
        Resume Exit_ProcItem_TK
        Resume Next ' for debug
    End Function

    ''' <summary>
    ''' Splits puItem's note on "." and appends one zero-priced row with quantity 1 per non-empty
    ''' piece. Each row takes TypeNo and KPType from puItem and gets ItemType "A1".
    ''' </summary>
    Private Sub ProcAutoNoteItem(puItem As OrderItem)
        ' 依按下的自動輸入備註的品項, 自動增加數個品項處理
        ' 每項備註為一筆

        On Error GoTo ErrorRtn

        Const FUNC_NAME As String = "ProcAutoNoteItem"

        Dim i As Integer
        Dim vNoteAry() As String
        Dim lvNoteItemName As String
        Dim lvNewItem As OrderItem
        Dim S As String

        lvNewItem = New OrderItem

        ' 取自動輸入的品項的備註, 以 . 分隔為各項備註
        lvNoteItemName = puItem.ItemNote
        S = lvNoteItemName
        ' For example, "A..B." splits into "A", "", "B" and "", and only A and B become rows. An
        ' empty note produces no rows.
        vNoteAry = S.Split(".")

        ' Every field except ItemName is set once. The same lvNewItem is passed to AddFgTmp for
        ' each piece, with only the name changed between calls.
        With lvNewItem
            .TypeNo = puItem.TypeNo
            .Remark = ""
            .ItemCode = ""
            .CtrlFlag = ""
            .KPType = puItem.KPType
            .ItemType = "A1"
            .Price1 = 0.0
            .Price2 = 0.0
            .Price3 = 0.0
            .Price1Cap = ""
            .Price2Cap = ""
            .Price3Cap = ""
            .DelMark = ""
            .Price = 0.0
            .PriceCap = ""
            .PriceType = "1"
            .Qty = 1.0

            For i = 0 To UBound(vNoteAry)
                If vNoteAry(i) <> "" Then
                    .ItemName = vNoteAry(i)
                    Call AddFgTmp(lvNewItem, 0)
                End If
            Next
        End With

Exit_ProcAutoNoteItem:
        On Error Resume Next
        Exit Sub

ErrorRtn:
        ErrorProc(gPOSID & "_" & FUNC_NAME)
        Resume Exit_ProcAutoNoteItem
        Resume Next

    End Sub

    ''' <summary>
    ''' Adds points to or deducts points from an IC card through DoICCard, then records the card
    ''' data and quantity on puOrderItem. It returns True only after the card operation succeeds.
    ''' </summary>
    Private Function IC_PointProc(ByRef puOrderItem As OrderItem) As Boolean
        '888操作
        '累積
        ' -----功能說明------
        ' 累積依據 puOrderItem 之 CtrlFlag 中之 IC+ , 其後之數值為作業點數。以作業點數乘以數量為新增點數。作業點數為 0 之錯誤。
        ' 餐飲業不支援其它 CtrlFlag 之直接輸入。

        Const FUNC_NAME As String = "IC_PointProc"

        Dim lvRNo As Long  ' 處理傳回的 VCardLog.RNo
        Dim lvData As String  ' 處理傳回的 IC Card divece message

        On Error GoTo ErrorHandler

        IC_PointProc = False
        ' 取得作業點數
        Dim lvPoint As Integer
        ' The points are read from the third character of CtrlFlag onward. "P+5" gives 5, and with
        ' a quantity of 3 the card operation uses 15. A value of 0 or below stops the function
        ' with a message.
        lvPoint = ValFS(Mid(puOrderItem.CtrlFlag, 3))
        ' 數值為作業點數
        '處理數量
        Dim vMsg, lvQtyAns As String
        Dim lvQty As Integer

        If lvPoint <= 0 Then
            vMsg = _T("未設定作業點數", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo Exit_IC_PointProc
        End If

        ' A Remark of "FQ" fixes the quantity at 1. Otherwise a cancelled prompt or a quantity of
        ' 0 or below returns False.
        If puOrderItem.Remark = "FQ" Then
            'Ok, only one
            lvQty = 1
        Else
            ' 輸入數量
            If frmNumKey.ShowInput(lvQtyAns, _T("請輸入數量", ""), "") = False Then
                GoTo Exit_IC_PointProc
            End If
            lvQty = ValFS(lvQtyAns)
            If lvQty <= 0 Then
                GoTo Exit_IC_PointProc
            End If
        End If

        ' 以點數乘數量得新增之點數
        lvPoint = lvPoint * Val(lvQty)

        ' Only a CtrlFlag beginning with "P+" adds points. Any other prefix deducts them.
        If LeftFS(puOrderItem.CtrlFlag, 2) = "P+" Then
            ' 增加點數
            If DoICCard("AddPoint", msTblName, 0, lvPoint, lvData, lvRNo, 0) = False Then
                vMsg = _T("IC卡作業失敗", "")
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo Exit_IC_PointProc
            End If
        Else
            '抵扣
            If DoICCard("DPoint", msTblName, 0, lvPoint, lvData, lvRNo, 0) = False Then
                vMsg = _T("IC卡作業失敗", "")
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo Exit_IC_PointProc
            End If
        End If

        ' ---改寫 puOrderItem 的數值---
        ' 因為是每次加 1 新增的方式, 所以每筆的 ItemNote 應該寫入其 IC Card No
        Me.msICCardNo = lvData
        ' Unlike the ticket routine, this overwrites mvLogRno with the row number DoICCard
        ' returned, every time.
        Me.mvLogRno = lvRNo
        ' The card data returned by DoICCard goes into both msICCardNo and the item note, so each
        ' added row carries its own card data.
        puOrderItem.ItemNote = lvData
        puOrderItem.Qty = lvQty
        ' 金額為每項的單價金額 X 數量
        puOrderItem.Amt = lvQty * puOrderItem.Price
        ' 新增時要註明是用等待 IC 卡輸入之 Item
        puOrderItem.RowData = "LK"

        IC_PointProc = True

Exit_IC_PointProc:
        On Error Resume Next
        Exit Function

ErrorHandler:
        ErrorProc(gPOSID & "_" & FUNC_NAME)
        Resume Exit_IC_PointProc
        Resume Next

    End Function

    ''' <summary>
    ''' Tops up a member's stored value for the item's amount and, for a CSCLUB install, may add a
    ''' bonus amount as a second top-up. It then logs the transaction and returns True.
    ''' </summary>
    Private Function VIP_AddSendAmtProc(ByVal puOrderItem As OrderItem) As Boolean
        ' 999儲值
        Const FUNC_NAME = "VIP_AddSendAmtProc"

        On Error GoTo ErrorHandler

        Dim SendAmt As Decimal, lvAmt As Decimal
        Dim lvCardNo As String, vMsg As String, lvItem As String
        Dim lvVLog As VCardLog
        Dim h As Boolean
        h = False
        lvAmt = puOrderItem.Amt

        Dim vItemName As String
        ' An item name ending in the four-character "no invoice" suffix selects the uninvoiced
        ' transaction label. Every other name is treated as invoiced.
        If RightFS(puOrderItem.ItemName, 4) = "不開發票" Then
            vItemName = "未開發票"
        Else
            vItemName = "已開發票"
        End If

        ' Amounts of 0 or below are refused before any member is asked for.
        If lvAmt <= 0 Then
            vMsg = _T("金額需大於0", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo Exit_VIP_AddSendAmtProc
        End If

        ' The member shown in lblVipNo is used if present. Otherwise the cashier is prompted, and
        ' cancelling returns False.
        lvCardNo = lblVipNo.Text
        If lvCardNo = "" Then
            If frmANumKey.ShowInput2(lvCardNo, _T("請輸入會員編號", ""), "") = False Then
                GoTo Exit_VIP_AddSendAmtProc
            End If
        End If

        '不同贈送方式依儲值金額判斷加送金額
        '若一不成功 收二 二不成功返還失敗的金額
        Dim SendItemNameAmt As String      'vip 贈送的金額
        SendAmt = 0

        ' With CSCLUB, only exactly 150000, 300000 and 500000 earn bonuses of 15000, 45000 and
        ' 100000. Any other amount, such as 150001, gets only the main top-up.
        If gvCustApp = "CSCLUB" Then

            ' The bonus shares the invoiced label when the main top-up is invoiced, and otherwise
            ' uses the gift label.
            If vItemName = "已開發票" Then
                SendItemNameAmt = "已開發票"
            Else
                SendItemNameAmt = "贈送"
            End If

            Select Case lvAmt '依照不同系統作設定
                Case 150000
                    SendAmt = 15000
                    '設定送1.5萬
                    If bmFitsCRM.VIPAddAmt(lvCardNo, vItemName, lvAmt, Me.msTblName) = False Then GoTo Exit_VIP_AddSendAmtProc
                    bmBase.DoEvents()
                    ' The main top-up has completed before this half-second pause and the bonus
                    ' call that follows.
                    bmBase.Pause(0.5)

                    If bmFitsCRM.VIPAddAmt(lvCardNo, SendItemNameAmt, SendAmt, Me.msTblName) = False Then
                        ' If the bonus fails, the already completed main top-up is voided and the
                        ' function returns False.
                        Call bmFitsCRM.VIPDwnPay_Void(lvCardNo, Me.msTblName, gOPDate, lvAmt, vItemName)
                        GoTo Exit_VIP_AddSendAmtProc
                    End If
                Case 300000 '設定送4.5萬
                    SendAmt = 45000
                    If bmFitsCRM.VIPAddAmt(lvCardNo, vItemName, lvAmt, Me.msTblName) = False Then GoTo Exit_VIP_AddSendAmtProc
                    bmBase.DoEvents()
                    bmBase.Pause(0.5)

                    If bmFitsCRM.VIPAddAmt(lvCardNo, SendItemNameAmt, SendAmt, Me.msTblName) = False Then
                        Call bmFitsCRM.VIPDwnPay_Void(lvCardNo, Me.msTblName, gOPDate, lvAmt, vItemName)
                        GoTo Exit_VIP_AddSendAmtProc
                    End If
                Case 500000
                    SendAmt = 100000
                    '設定送10萬
                    If bmFitsCRM.VIPAddAmt(lvCardNo, vItemName, lvAmt, Me.msTblName) = False Then GoTo Exit_VIP_AddSendAmtProc
                    bmBase.DoEvents()
                    bmBase.Pause(0.5)

                    If bmFitsCRM.VIPAddAmt(lvCardNo, SendItemNameAmt, SendAmt, Me.msTblName) = False Then
                        Call bmFitsCRM.VIPDwnPay_Void(lvCardNo, Me.msTblName, gOPDate, lvAmt, vItemName)
                        GoTo Exit_VIP_AddSendAmtProc
                    End If
                Case Else
                    If bmFitsCRM.VIPAddAmt(lvCardNo, vItemName, lvAmt, Me.msTblName) = False Then GoTo Exit_VIP_AddSendAmtProc
            End Select

        Else

            If bmFitsCRM.VIPAddAmt(lvCardNo, vItemName, lvAmt, Me.msTblName) = False Then GoTo Exit_VIP_AddSendAmtProc
        End If

        ' The card is written back so later member routines use it without prompting.
        Me.lblVipNo.Text = lvCardNo

        vMsg = _T("會員加購完成:", "") & lvCardNo
        frmMsg.ShowMsg(vMsg, "", False)

        WriteLog(gPOSID & "_OrderPid:" & lvItem & "/" & vMsg)

        ' Add to VCardLog table
        lvVLog = New VCardLog
        lvVLog.TxnType = "會員加值"
        lvVLog.Remark = puOrderItem.ItemName
        lvVLog.CardNo = lvCardNo
        lvVLog.POSID = gPOSID
        ' TxnPoint records the top-up plus the bonus while TxnAmt keeps the paid amount, so 300000
        ' under CSCLUB logs 345000 and 300000.
        lvVLog.TxnPoint = ValFS(lvAmt + SendAmt)
        lvVLog.TxnAmt = lvAmt
        lvVLog.RefCheckNo = gPOSID
        lvVLog.TxnDate = bmBK3.gOPDate
        lvVLog.TxnDept = gStoreID
        lvVLog.UserID = gUserID

        ' A failed log insert is only written to the log file, and the function still returns
        ' True.
        If lvVLog.AddNew(goFC) = False Then
            ' 異動結果寫入 Log 檔
            vMsg = "會員加值作業, " & gPOSID & " : 寫入VCardLog失敗"
            WriteLog(vMsg, gLOGFile)

        Else
            Me.mvLogRno = lvVLog.RNo
        End If
        h = True
Exit_VIP_AddSendAmtProc:
        On Error Resume Next

        VIP_AddSendAmtProc = h

        Exit Function

ErrorHandler:
        ErrorProc(gPOSID & "_" & FUNC_NAME)
        Resume Exit_VIP_AddSendAmtProc
        Resume Next
    End Function
    ''' <summary>
    ''' Deducts from a member's stored value through fmDeductVIP and turns puOrderItem into a
    ''' negative line for the deducted amount. It returns True when that dialog succeeds.
    ''' </summary>
    Private Function VIP_DeductSendAmtProc(ByRef puOrderItem As OrderItem, pvOrderPid As String,
                                           pvCustNo As String, pdCheckAmt As Decimal) As Boolean
        ' VIP 抵扣

        Const FUNC_NAME = "VIP_DeductSendAmtProc"

        On Error GoTo ErrorHandler

        Dim DeductAmt As Decimal
        Dim lvAmt As Decimal
        Dim lvCardNo As String  '卡號
        Dim vOrderPid As String
        Dim vMsg As String, lvItem As String
        Dim lvVLog As VCardLog
        Dim h As Boolean

        h = False
        lvCardNo = pvCustNo
        vOrderPid = pvOrderPid
        lvItem = puOrderItem.ItemName
        lvAmt = pdCheckAmt

        Dim vItemName As String
        ' The transaction label comes from the last two characters of the item name, with a third
        ' label used when neither suffix matches.
        If RightFS(lvItem, 2) = "不開" Then
            vItemName = "已開發票"
        ElseIf RightFS(lvItem, 2) = "指定" Then
            vItemName = "贈送"
        Else
            vItemName = "未開發票"
        End If

        ' The dialog works from the order ID, card number and check amount, and supplies
        ' DeductAmt, which the code below reads back.
        If fmDeductVIP.DoVIPDownPay(vItemName, vOrderPid, lvCardNo, DeductAmt, lvAmt) = False Then
            GoTo Exit_VIP_DeductSendAmtProc
        Else
            ' The deducted amount becomes a negative price and amount, so a deduction of 500 adds
            ' a -500 line to the order.
            puOrderItem.Price = DeductAmt * (-1)
            puOrderItem.Amt = DeductAmt * (-1)
            puOrderItem.RowData = "LK"

            vMsg = _T("會員抵扣完成:", "") & lvCardNo
            frmMsg.ShowMsg(vMsg, "", False)

            WriteLog(gPOSID & "_OrderPid:" & vOrderPid & "/" & vMsg)

            ' Add to VCardLog table
            lvVLog = New VCardLog
            lvVLog.TxnType = "會員抵扣"
            lvVLog.Remark = puOrderItem.ItemName
            lvVLog.CardNo = lvCardNo
            lvVLog.POSID = gPOSID
            lvVLog.TxnAmt = DeductAmt
            lvVLog.RefCheckNo = gPOSID
            lvVLog.TxnDate = bmBK3.gOPDate
            lvVLog.TxnDept = gStoreID
            lvVLog.UserID = gUserID

            ' As with top-ups, a failed log insert is only logged and the deduction still returns
            ' True.
            If lvVLog.AddNew(goFC) = False Then
                ' 異動結果寫入 Log 檔
                vMsg = "會員抵扣作業, " & gPOSID & " : 寫入VCardLog失敗"
                WriteLog(vMsg, gLOGFile)

            Else
                Me.mvLogRno = lvVLog.RNo
            End If
            h = True
        End If


Exit_VIP_DeductSendAmtProc:
        On Error Resume Next
        VIP_DeductSendAmtProc = h
        Exit Function

ErrorHandler:
        ErrorProc(gPOSID & "_" & FUNC_NAME)
        Resume Exit_VIP_DeductSendAmtProc
        Resume Next
    End Function

    ''' <summary>
    ''' Adds points to or deducts points from a member's balance in the Cust table after the cashier
    ''' confirms. It records the change in VIPPointI and stores the card number in puOrderItem's
    ''' note.
    ''' </summary>
    Private Function VIP_PointProc(ByRef puOrderItem As OrderItem) As Boolean
        '001	累積
        '==================
        '002	扣除
        ' -----功能說明------
        ' VIP 使用 puOrderItem 之 CtrlFlag 中之 VP+ 及 VP- , 其後之數值為作業點數。
        ' 若數值為 0 , 則置入數量欄位(以數量為傳入之點數)。為零則進入輸入畫面, 以人工輸入作業點數。
        ' VP- 點數不可小於 0。

        Const FUNC_NAME As String = "VIP_PointProc"

        On Error GoTo ErrorHandler

        Dim vMsg, lvQtyAns As String, lvCardNo As String
        Dim lvQty As Integer, lvPoint As Integer
        Dim vPoint As Integer, lvRS As FitsRS, lvNewPoint As Integer
        Dim lvVipPointI As VIPPointI
        Dim vItemType As String

        VIP_PointProc = False
        ' 取得作業點數

        lvPoint = ValFS(Mid(puOrderItem.CtrlFlag, 3))
        ' The points come from the third character of CtrlFlag onward, as in IC_PointProc, and are
        ' multiplied by the quantity further down.
        If lvPoint <= 0 Then
            vMsg = _T("未設定作業點數", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo Exit_VIP_PointProc
        End If

        ' A Remark of "FQ" fixes the quantity at 1. Otherwise a cancelled prompt or a quantity of
        ' 0 or below returns False.
        If puOrderItem.Remark = "FQ" Then
            'FQ only one
            lvQty = 1
        Else
            ' 輸入數量
            If frmNumKey.ShowInput(lvQtyAns, _T("請輸入數量", ""), "") = False Then
                GoTo Exit_VIP_PointProc
            End If
            lvQty = ValFS(lvQtyAns)
            If lvQty <= 0 Then
                GoTo Exit_VIP_PointProc
            End If
        End If

        ' 以點數乘數量得新增之點數
        lvPoint = lvPoint * Val(lvQty)

        ' 輸入會員卡號
        lvCardNo = lblVipNo.Text
        ' An empty lblVipNo triggers a prompt for the member number, and cancelling the prompt
        ' returns False.
        If lvCardNo = "" Then
            If frmANumKey.ShowInput2(lvCardNo, _T("請輸入會員編號", ""), "") = False Then
                GoTo Exit_VIP_PointProc
            End If
        End If

        ' 讀取客戶 Table 取現有之點數
        bmADODB.vSQL = "Select TPoint , custname from Cust "
        bmADODB.vSQL = bmADODB.vSQL & " Where CustNo = " & QuotStr(lvCardNo, False)

        lvRS = goFC.Execute(bmADODB.vSQL, 0)
        ' An unknown member number stops the function before anything is written.
        If lvRS.EOF Then
            ' 未找到相同之會員
            vMsg = _T("客戶檔內無此客戶編號:" & lvCardNo, "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo Exit_VIP_PointProc
        End If

        ' 檢查是否足夠扣 或超過儲存量
        vPoint = ValFS(lvRS("TPoint") & "")

        ' 確認是作業行為
        vMsg = _T("會員編號: ", "") & lvCardNo & " " & lvRS("CustName")
        vMsg = vMsg & vbCrLf & _T("現有點數:", "") & lvRS("TPoint")

        ' Only "P+" accumulates points. Any other prefix deducts them, and a deduction larger than
        ' the current balance is refused.
        If LeftFS(puOrderItem.CtrlFlag, 2) = "P+" Then
            '累積
            vItemType = _T("點數新增", "")
            vMsg = vMsg & vbCrLf & _T("確定要新增", "") & lvPoint & _T("點?", "")
            lvNewPoint = vPoint + lvPoint
        Else
            vItemType = _T("點數抵扣", "")
            ' 檢查是否不夠扣
            If lvPoint > vPoint Then
                vMsg = vMsg & vbCrLf & "點數不足, 無法抵扣" & lvPoint & _T("點", "")
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo Exit_VIP_PointProc
            Else
                '抵扣
                vMsg = vMsg & vbCrLf & _T("確定要抵扣", "") & lvPoint & _T("點?", "")
                lvNewPoint = vPoint - lvPoint
                ' With a balance of 100 and "P-30" at quantity 2, the new balance is 40 and
                ' VIPPointI records -60.
                lvPoint = lvPoint * (-1)
            End If
        End If

        ' The cashier sees the member, the current points and the resulting balance, and declining
        ' here returns False with nothing written.
        vMsg = vMsg & vbCrLf & _T("作業後點數餘額:", "") & lvNewPoint
        ' 顯示異動後的數量, 等收銀員確認後作更新
        If frmSure.ShowMsg(vMsg, "", True) = False Then
            GoTo Exit_VIP_PointProc
        End If

        ' 起始異動程序
        '新增
        ' Add to VIPPointI table
        lvVipPointI = New VIPPointI
        ' The ledger row stores the signed change, with the store ID as its remark.
        lvVipPointI.VIPNo = lvCardNo
        lvVipPointI.ItemType = vItemType
        lvVipPointI.Remark = gStoreID
        lvVipPointI.TransDate = bmBK3.gOPDate
        lvVipPointI.VIPName = lvRS("CustName") & ""
        lvVipPointI.Point = lvPoint

        ' A failed ledger insert is logged, but the balance update below still runs.
        If lvVipPointI.AddNew(goFC) = False Then
            vMsg = _T("會員號碼:", "") & lvVipPointI.VIPNo & "-" & _T("異動點數:", "") & lvVipPointI.Point
            WriteLog(vItemType & ": VIPPointI新增失敗" & vMsg)
            Call bmADODB.WriteAPLog(App.EXEName, vItemType, "VIPPointI新增失敗" & vMsg, Nothing)
        End If

        ' 更新點數於 cust table
        bmADODB.vSQL = "Update Cust Set TPoint = " & lvNewPoint

        bmADODB.vSQL = bmADODB.vSQL & " , PointValidDate = " & goFC.QuotDate(gOPDate)
        bmADODB.vSQL = bmADODB.vSQL & " , UpdDate = " & goFC.GetDateString
        bmADODB.vSQL = bmADODB.vSQL & " Where CustNo = " & QuotStr(lvCardNo, False)
        ' TPoint is set to the balance computed from the value read above rather than incremented.
        ' PointValidDate is set to the operating date, and the result of this update is not
        ' checked.
        goFC.Execute(bmADODB.vSQL, 0)

        ' 必須將 itemNote 寫入 VIP CardNo 供寫客戶消費時添入
        ' 會員卡號放入 Item 備註欄
        puOrderItem.ItemNote = lvCardNo
        ' Quantity and amount are applied only after both writes have been issued, and the amount
        ' is quantity times the item price.
        Me.lblVipNo.Text = lvCardNo

        puOrderItem.Qty = lvQty
        ' 金額為每項的單價金額 X 數量
        puOrderItem.Amt = lvQty * puOrderItem.Price
        ' 新增時要註明是用等待 VIP 卡查詢的 Item
        puOrderItem.RowData = "LK"

        VIP_PointProc = True

Exit_VIP_PointProc:
        On Error Resume Next
        Exit Function

ErrorHandler:
        ErrorProc(gPOSID & "_" & FUNC_NAME)
        Resume Exit_VIP_PointProc
        Resume Next
    End Function

End Class
