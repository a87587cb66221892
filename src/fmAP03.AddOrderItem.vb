' Adds one menu item to the pending-order grid fgTmp. AddOrderTmp reads the MENUITEM row joined to
' its MENUTYPE and fills an OrderItem from it. It then sets the price: it checks availability
' times, applies the type discount, falls back across the three price tiers (0.01 marks a tier
' with no price), takes a typed price for open-price items, applies the takeout tier and applies
' barcode weight. Next it branches on the CtrlFlag prefix, ItemType and item name for tickets,
' points, scales and vouchers. Some of those branches add their own rows and return early.
' Otherwise the row is appended or inserted, CalcTotal runs and the grid scrolls to the newest
' row.
Imports System.Math
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports ADODB
Imports C1.C1Excel
Imports QRCode

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' piTypeNo and psItemName together select exactly one MENUITEM row. psBarCode is read only by
    ''' the weight branch for one gvCustApp value. The method returns nothing; its effect is rows
    ''' added to fgTmp. Each early Exit Sub before the final add leaves the grid as it was, except
    ''' where a ticket or voucher loop has already added rows.
    ''' </summary>
    Private Sub AddOrderTmp(ByVal piTypeNo As Integer, ByVal psItemName As String, ByVal psBarCode As String)
        '新增點單資料 到Temp, 先依傳入參數piTypeNo 及 psItemName, 新增依此, 確認可正常 Insert 後 審查與追加 psBarcode, ,AddOrderTmp(piTypeNo, psItemName,psBarCode

        On Error GoTo ErrorHandler
        Dim liRow As Integer, loRs As FitsRS, lsName As String, lsMsg As String = ""
        Dim lsOpenCode As String, lsCtrlFlag As String, liDiscount As Integer, lsShowPromoName As String
        ' lsQty is reused for different inputs: a typed open price, a bargained quantity and the
        ' extra amount returned by the note form.
        Dim loFGRow As fmAP03.OrderItem, lsQty As String = ""
        Dim lsItemNote As String, lsTimeServ As String
        Dim lsNewCode As String, lsTitle As String, lsTblSeq As String
        Dim liStart As Integer, liEnd As Integer, lsNote As String
        Dim liFoodNo As Integer, lbItemTypeAN As Boolean
        Dim liQty As Integer, lsTKSingleCount As String
        Dim liTUNo As Integer, lsTUNo As String, lsTUS As String, lsTUSingleCount As String
        Dim lsServType As String
        Dim ldGRAMS As Decimal, lsWTUnit As String, lsItemWTUnit As String
        Dim lfrmNumberKey As frmANumKey, lsFuncCode As String, lsAuthCode As String, lsInvoNo As String, lsTKCode As String
        Dim lsRemark As String, lsItemType As String
        Dim lstrArr() As String
        Dim lvTemp2 As Object, lvTemp3 As Object, lsPrefix As String
        ' Request and reply record for the voucher query; a fresh one is built on each pass of the
        ' voucher loop.
        Dim loCTK As New bmCTK.UDT_CTK

        ' A new OrderItem on every call keeps values from an earlier item from leaking into this
        ' one. Clearing lblMsg drops the previous item's message.
        loFGRow = New fmAP03.OrderItem : lblMsg.Text = ""
        '檢查是否時段性品項
        goFC.SQL = "SELECT t.TypeName, t.Price1Cap,t.Price2Cap,t.Price3Cap, t.Discount, i.*  From MENUITEM i LEFT JOIN MENUTYPE t " & _
            "On  i.TypeNo = t.TypeNo  WHERE i.TypeNo = " & piTypeNo & " and i.Itemname = " & QuotStr(psItemName)

        ' The query is keyed by type number and quoted item name; i.* supplies every MENUITEM
        ' column read below.
        loRs = goFC.Execute()

        ' No row means the item vanished from the menu after the screen was loaded. The SQL is
        ' logged for tracing before the user is told to re-enter.
        If loRs.EOF Then
            lsMsg = _T("本品項已經被刪除了,請跳出POS收銀作業,重新進入!")
            WriteLog("AddOrderTmp Fail:" & goFC.SQL)
            frmMsg.ShowMsg(lsMsg)
            Exit Sub
        End If

        ' The promotion name is shown only when both msCalcPromo and the ShowPromoName parameter
        ' are "Y".
        lsShowPromoName = goFC.Param("ShowPromoName")
        'Promo活動中,又審查折扣身份
        If msCalcPromo = "Y" And lsShowPromoName = "Y" Then
            ShowPromoName(psItemName)
        End If

        lsTimeServ = loRs!AvailTime
        lsOpenCode = UCase(loRs!OpenCode)
        liDiscount = Val(loRs!Discount)
        loFGRow.ItemName = loRs!ItemName '傳參與資料庫取值一致
        loFGRow.TypeNo = loRs!TypeNo
        loFGRow.Remark = loRs!Remark
        loFGRow.ItemCode = loRs!ItemCode
        loFGRow.CtrlFlag = loRs!CtrlFlag
        loFGRow.KPType = loRs!KPtype
        loFGRow.ItemType = loRs!ItemType
        loFGRow.Price1 = loRs!Price1
        loFGRow.Price2 = loRs!Price2
        loFGRow.Price3 = loRs!Price3
        loFGRow.Price1Cap = loRs!Price1Cap
        loFGRow.Price2Cap = loRs!Price2Cap
        loFGRow.Price3Cap = loRs!Price3Cap
        loFGRow.DelMark = ""

        ' Tier 1 is the default. PriceType records which tier was chosen so later code can tell
        ' tier, open ("N") and takeout prices apart.
        loFGRow.Price = loFGRow.Price1
        loFGRow.PriceCap = loFGRow.Price1Cap
        loFGRow.PriceType = "1"
        loFGRow.Qty = 1
        ' AvailQty goes through ValFS before the Int32 conversion, so a non-numeric column value
        ' does not reach Convert directly.
        loFGRow.AvailQty = Convert.ToInt32(ValFS(loRs!AvailQty))
        '檢查時段, 時段價
        If lsTimeServ.Length > 4 Then
            If OrderTimeCheck(lsTimeServ) = False Then
                Exit Sub
            End If
        End If

        ' A Remark starting with "[DC]" is a second time-window rule, checked with the whole
        ' Remark string.
        Select Case LeftFS(loFGRow.Remark, 4)
            Case "[DC]"
                If OrderTimeCheck(loFGRow.Remark) = False Then
                    Exit Sub
                End If
        End Select

        ' A leading "-" in KPType marks the item as suspended from sale.
        If Mid(loFGRow.KPType, 1, 1) = "-" Then
            lsMsg = _T("本品項已暫停出售...")
            frmMsg.ShowMsg(lsMsg)
            Exit Sub
        End If

        ' A type discount of 1 to 99 percent scales each real tier and rounds half up with Int(x +
        ' 0.5). For example, 95 at 85 gives 80.75 + 0.5 = 81.25, stored as 81. Tiers holding 0.01
        ' are skipped so the "no price" marker survives for the fallback below.
        If liDiscount > 0 And liDiscount < 100 Then
            If loFGRow.Price1 <> 0.01D Then
                loFGRow.Price1 = Int(loFGRow.Price1 * (liDiscount / 100) + 0.5)
                loFGRow.Price = loFGRow.Price1
            End If
            If loFGRow.Price2 <> 0.01D Then loFGRow.Price2 = Int(loFGRow.Price2 * (liDiscount / 100) + 0.5)
            If loFGRow.Price3 <> 0.01D Then loFGRow.Price3 = Int(loFGRow.Price3 * (liDiscount / 100) + 0.5)
        End If

        ' When tier 1 has no price, tier 2 is used, then tier 3. If all three hold 0.01, Price
        ' stays 0.01 with PriceType "1".
        If loFGRow.Price1 = 0.01D Then
            If loFGRow.Price2 <> 0.01D Then
                loFGRow.Price = loFGRow.Price2
                loFGRow.PriceType = "2"
                loFGRow.PriceCap = loFGRow.Price2Cap
            Else
                If loFGRow.Price3 <> 0.01D Then
                    loFGRow.Price = loFGRow.Price3
                    loFGRow.PriceType = "3"
                    loFGRow.PriceCap = loFGRow.Price3Cap
                End If
            End If
        End If
        '手輸入售價
        If lsOpenCode = "Y" Then
            '新增項目,數量自動帶出1
            If loFGRow.Price < 0 Then
                lsMsg = _T("請輸入抵扣金額")
            Else
                lsMsg = _T("請輸入價格")
            End If

            ' Cancelling the keypad abandons the item. A negative configured price makes the typed
            ' figure a deduction: entering 50 gives Price -50 (see the sign handling below).
            If frmNumKey.ShowInput(lsQty, lsMsg) = False Then
                Exit Sub
            Else
                ' For one gvCustApp value, items whose name starts with the three-character prefix
                ' must be a multiple of 100 and at most 6000. For example, 250 fails on 250 Mod
                ' 100 = 50, and 6100 fails the limit.
                If gvCustApp = "CYT" Then
                    '面額必須為100的倍數, 且必須小於等於 6000
                    If Mid(loFGRow.ItemName, 1, 3) = "加值金" Then
                        If ValFS(lsQty) Mod 100 > 0 Then
                            lsMsg = "金額必須為100的倍數"
                            frmMsg.ShowMsg(lsMsg)
                            Exit Sub
                        End If

                        If ValFS(lsQty) > 6000 Then
                            lsMsg = "金額必須小於6000"
                            frmMsg.ShowMsg(lsMsg)
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' The sign of the configured price decides the sign of the typed amount; the typed
            ' figure itself is always entered as a positive number.
            If loFGRow.Price < 0 Then
                loFGRow.Price = Val(lsQty) * -1
            Else
                loFGRow.Price = Val(lsQty)
            End If

            loFGRow.Amt = loFGRow.Price
            ' PriceType "N" and the caption mark an open price, which keeps the takeout tier
            ' switch below from replacing it.
            loFGRow.PriceType = "N"
            loFGRow.PriceCap = _T("時價")
        End If

        ' This runs after open-price entry. For takeout or delivery, a configured tier 2 or 3
        ' price replaces the tier price chosen above. A price typed for an open-price item is kept.
        Select Case mvTblGroup
            Case _T("外帶"), _T("外送")
                Select Case msTakeOutPriceType
                    Case "2"
                        ' A tier is used for takeout only when its caption is not empty and its
                        ' price is not the 0.01 marker. Any other msTakeOutPriceType value leaves
                        ' the price unchanged.
                        If lsOpenCode <> "Y" And loFGRow.Price2Cap <> "" And loFGRow.Price2 <> 0.01D Then
                            loFGRow.Price = loFGRow.Price2
                            loFGRow.PriceType = "2"
                            loFGRow.PriceCap = loFGRow.Price2Cap
                        End If
                    Case "3"
                        If lsOpenCode <> "Y" And loFGRow.Price3Cap <> "" And loFGRow.Price3 <> 0.01D Then
                            loFGRow.Price = loFGRow.Price3
                            loFGRow.PriceType = "3"
                            loFGRow.PriceCap = loFGRow.Price3Cap
                        End If
                End Select
        End Select

        ' Amt is reset from Price because the takeout tier may have changed Price after Amt was
        ' first set; Qty is still 1 here.
        loFGRow.Amt = loFGRow.Price
        '找出第一層次, 課程代碼 或 品號,
        If psBarCode <> "" Then
            '代入條碼電子秤重資料
            '格式 價格  可以是(000007 075 000) 代表7G, 7.5元, 共5元 
            '格式 價格  可以是(0000055 075 000) 代表55斤, 7.5元, 共412.5元
            '格式 價格  可以是(1110001 0005 0000)
            '格式 價格  可以是(0000500 0056 0000)
            Select Case gvCustApp
                Case "YLERP"
                    '約定台斤為單位
                    ldGRAMS = ValFS(Mid(psBarCode, FGTMP_Price3Cap)) / 1000
                    loFGRow.Amt = Int(loFGRow.Price * ldGRAMS + 0.5)
                    loFGRow.ItemNote = psBarCode
            End Select

        End If

        ' The table name and sequence are joined to identify the order for the ticket forms.
        lsTblSeq = msTblName & "-" & miTblSeq
        ' Only the first two characters of CtrlFlag, upper-cased, choose the branch, so "ts1" and
        ' "TS9" both take the TS path.
        lsCtrlFlag = UCase(LeftFS(loFGRow.CtrlFlag, 2))
        lsNewCode = ""
        Select Case lsCtrlFlag
            Case "TS"
                liQty = 0 : lsName = "" : lsNote = ""
                ' The ticket form fills the quantity and two strings whose last five characters
                ' the split mode reads as the first and last ticket numbers. Cancelling drops the
                ' item.
                If fmTK2.ShowFormTS(lsTblSeq, loFGRow.ItemName, loFGRow.Price, liQty, lsName, lsNote) = False Then
                    Exit Sub
                End If
                '一般仍票票卷屬性是 TK1,TK2,...TK9,但有些不一樣必須拆單, 且要重新給予票務服務    
                lsTKSingleCount = goFC.Param("TKSingleCount")
                ' For one gvCustApp value, split mode is forced and "~" is appended to each
                ' ticket's note.
                If gvCustApp = "DRADAVEX" Then
                    lsTKSingleCount = "Y" : lsNewCode = "~"
                End If

                ' Split mode adds one row per number in the range, each with Qty 1. For example,
                ' "AB00012" to "AB00014" adds AB00012, AB00013 and AB00014. If the start is above
                ' the end, no row is added.
                If lsTKSingleCount = "Y" Then
                    liStart = Convert.ToInt32(ValFS(RightFS(lsName, 5)))
                    liEnd = Convert.ToInt32(ValFS(RightFS(lsNote, 5)))

                    For liFoodNo = liStart To liEnd
                        If Len(lsName) > 5 Then
                            lsTitle = Mid(lsName, 1, Len(lsName) - 5) & Format(liFoodNo, "00000")
                        Else
                            lsTitle = Format(liFoodNo, "00000")
                        End If
                        loFGRow.Qty = 1
                        loFGRow.Amt = loFGRow.Price
                        loFGRow.ItemNote = lsTitle & lsNewCode
                        loFGRow.RowData = "LK"
                        AddFgTmp(loFGRow)
                        ' The current row follows each new row so the selection always ends on the
                        ' last ticket added.
                        fgTmp.Row = fgTmp.Rows - 1
                    Next

                    ' The order is auto-saved only when table service and msTKAutoSaveOrder are
                    ' both "Y". CalcTotal runs first so the saved totals include the new rows.
                    ' Split mode then returns without the CalcTotal at the end of the method.
                    If gsTableService = "Y" Then
                        If msTKAutoSaveOrder = "Y" Then
                            CalcTotal()
                            If SaveNewOrder(gOPDate, miTblSeq) = False Then
                                lsMsg = _T("新增票券_點單資料錯誤")
                                frmMsg.ShowMsg(lsMsg)
                                bmADODB.WriteAPLog(App.EXEName, "TS_銷售票券", "SaveNewOrder Error")
                                Exit Sub
                            End If
                        End If

                    End If
                    Exit Sub
                End If
                '不拆單
                loFGRow.Qty = liQty
                ' Without splitting, one row carries the whole quantity, and ItemNote shows
                ' "first-last", or only the first number when there is no last.
                loFGRow.Amt = loFGRow.Price * loFGRow.Qty
                lsItemNote = ""
                If lsName <> "" Then
                    lsItemNote = lsName

                    If lsNote <> "" Then lsItemNote = lsItemNote & "-" & lsNote
                    loFGRow.ItemNote = lsItemNote
                End If

                loFGRow.RowData = "LK"
            Case "TU"
                liTUNo = 0 : lsTUNo = "" : lsTUS = ""
                ' The TU form returns a count, a first number and a last number; cancelling drops
                ' the item.
                If fmTK2.ShowFormTU(lsTblSeq, loFGRow.ItemName, liTUNo, lsTUNo, lsTUS) = False Then
                    Exit Sub
                End If
                lsTUSingleCount = goFC.Param("TUSingleCount")
                If gvCustApp = "DRADAVEX" Then
                    lsTUSingleCount = "Y" : lsNewCode = "~"
                End If

                ' In TU split mode the rows come from the form's fgTK grid, not from a numeric
                ' range. Each grid row whose column 2 is "OK" adds one row, with column 1 as its
                ' note.
                If lsTUSingleCount = "Y" Then
                    liStart = Convert.ToInt32(ValFS(RightFS(lsTUNo, 5)))
                    liEnd = Convert.ToInt32(ValFS(RightFS(lsTUS, 5)))

                    For liFoodNo = 1 To fmTK2.fgTK.Rows - 1
                        If fmTK2.fgTK(liFoodNo, 2) = "OK" Then
                            lsTitle = fmTK2.fgTK(liFoodNo, 1)
                            loFGRow.Qty = 1
                            loFGRow.Amt = loFGRow.Price
                            loFGRow.ItemNote = lsTitle & lsNewCode
                            loFGRow.RowData = "LK"
                            AddFgTmp(loFGRow)
                            fgTmp.Row = fgTmp.Rows - 1
                        End If
                    Next

                    If gsTableService = "Y" Then
                        If msTKAutoSaveOrder = "Y" Then
                            CalcTotal()
                            If SaveNewOrder(gOPDate, miTblSeq) = False Then
                                lsMsg = _T("新增票券_點單資料錯誤")
                                frmMsg.ShowMsg(lsMsg)
                                bmADODB.WriteAPLog(App.EXEName, "TS_銷售票券", "SaveNewOrder Error")
                                Exit Sub
                            End If

                        End If

                    End If
                    Exit Sub
                End If
                '一般票券
                loFGRow.Qty = liTUNo
                ' Without splitting, the count from the form becomes the quantity and ItemNote
                ' shows "first-last".
                loFGRow.Amt = loFGRow.Price * loFGRow.Qty
                lsItemNote = ""
                If lsTUNo <> "" Then
                    lsItemNote = lsTUNo

                    If lsTUS <> "" Then lsItemNote = lsItemNote & "-" & lsTUS
                    loFGRow.ItemNote = lsItemNote
                End If

                loFGRow.RowData = "LK"
            Case "TK", "TR" '人工(原為只有搖獎)

                ' ProcItem_TK may change loFGRow before it is added; False cancels the item.
                If ProcItem_TK(loFGRow) = False Then Exit Sub
                loFGRow.RowData = "LK"
            Case "QQ" '議價商品
                '一般
                If frmNumKey.ShowInput(lsQty) = True Then
                    ' Quantities of zero or less, and non-numeric input, keep Qty 1. The amount is
                    ' rounded half up: 2.5 × 30 gives 75. Cancelling the keypad still adds the
                    ' item at Qty 1.
                    If Val(lsQty) > 0 Then
                        loFGRow.Qty = Val(lsQty)
                        loFGRow.Amt = loFGRow.Qty * loFGRow.Price
                        loFGRow.Amt = Int(loFGRow.Amt + 0.5)
                    End If

                    ' For one gvCustCheckType value, a points-deduction row with a member number
                    ' shown is checked against lblVipNo.Tag, the available points. With a Tag of
                    ' 100, a quantity of 150 is refused; a Tag of 0 or less skips the check.
                    If gvCustCheckType = "TFM" Then
                        WriteLog(loFGRow.ItemName & ":" & lblVipNo.Text)
                        If loFGRow.ItemName = "點數抵扣" And lblVipNo.Text <> "" Then '被抵扣人為非會員 只有會員卡  不再需檢查usePoint及可用點數
                            If lblVipNo.Tag > 0 And loFGRow.Qty > lblVipNo.Tag Then
                                lsMsg = "點數抵扣錯誤, 可用點數為:" & lblVipNo.Tag
                                '可用點數不足
                                frmMsg.ShowMsg(lsMsg)
                                Exit Sub
                            End If
                        End If
                    End If
                End If

            Case "P+", "P-"
                ' An empty gsBatchKey sends the points item to VIP_PointProc; any other value
                ' sends it to IC_PointProc. Either returning False cancels the item.
                If gsBatchKey = "" Then
                    If VIP_PointProc(loFGRow) = False Then
                        Exit Sub
                    End If
                Else
                    If IC_PointProc(loFGRow) = False Then
                        Exit Sub
                    End If
                End If

                loFGRow.RowData = "LK"
            Case "VA"
                ' After VIP_AddSendAmtProc accepts, the row's note records the member number from
                ' lblVipNo.
                If VIP_AddSendAmtProc(loFGRow) = False Then
                    Exit Sub
                End If
                loFGRow.ItemNote = lblVipNo.Text
                loFGRow.RowData = "LK"
            Case "VD"
                '會員抵扣視同付款不再加入Order中
                lsMsg = "會員抵扣金請在結帳畫面操作"
                ' This control flag is never added as an order row; the user is sent to the
                ' checkout screen.
                frmMsg.ShowMsg(lsMsg)
                Exit Sub
            Case "WS", "WI" '電子秤內外帶
                ' The weight unit comes from the last two characters of the item name; other names
                ' leave lsWTUnit unset. A positive weight becomes Qty, and ldPrice as it stands
                ' after getWeightScale becomes Amt. A zero weight sets Price and Amt to that value
                ' and keeps Qty at 1.
                Dim ldPrice As Decimal = 0, ldQty1 As Decimal = 0
                ldPrice = loFGRow.Price
                Select Case RightFS(loFGRow.ItemName, 2)
                    Case "台斤" : lsWTUnit = "斤"
                    Case "公斤" : lsWTUnit = "公斤"
                    Case Else
                End Select

                If getWeightScale(ldPrice, loFGRow.ItemNote, ldQty1, lsWTUnit) = False Then
                    DisplblMsg(lblMsg, _T("讀取秤重機失敗"))
                    Exit Sub
                Else
                    If ldQty1 > 0 Then
                        loFGRow.Qty = ldQty1 : loFGRow.Amt = ldPrice

                        If lsWTUnit <> "" Then
                            loFGRow.PriceCap = lsWTUnit
                        End If

                    Else
                        loFGRow.Price = ldPrice : loFGRow.Amt = ldPrice
                    End If
                End If
            ' BR, TM and unlisted flags add nothing here and go on to the ItemType and Remark
            ' handling below.
            Case "BR"
                '綁定品項
                '加入到Cart
            Case "TM"
                '票單與收據局確認需使用人工輸入,故用到自動取號
                loFGRow.RowData = "LK"
            Case Else

        End Select

        ' This scale read depends on ItemType, not CtrlFlag, so an item that is WS or WI in both
        ' fields reads the scale twice.
        Select Case loFGRow.ItemType
            Case "WS", "WI" '電子秤內外帶原秤重轉型了
                Dim ldPrice As Decimal = 0, ldQty1 As Decimal = 0
                ldPrice = loFGRow.Price
                If getWeightScale(ldPrice, loFGRow.ItemNote, ldQty1, lsItemWTUnit) = False Then
                    DisplblMsg(lblMsg, _T("讀取秤重機失敗"))
                    Exit Sub
                End If

                If ldQty1 > 0 Then
                    loFGRow.Qty = ldQty1 : loFGRow.Amt = ldPrice

                    If lsItemWTUnit <> "" Then
                        loFGRow.PriceCap = lsItemWTUnit
                    End If

                Else
                    loFGRow.Price = ldPrice : loFGRow.Amt = ldPrice
                End If
            Case Else
        End Select

        ' A Remark of "TO" or the takeout word marks the row as takeout in its note.
        Select Case loFGRow.Remark
            Case "TO", _T("外帶")
                loFGRow.ItemNote = _T("外帶")
        End Select

        lbItemTypeAN = False

        ' Unlike the branch above, CtrlFlag must equal "AN" exactly here. A Remark of "AN", or one
        ' starting with "AN/", also opens the note form.
        If loFGRow.CtrlFlag = "AN" Then
            lbItemTypeAN = True
        ElseIf loFGRow.Remark = "AN" Then
            lbItemTypeAN = True
        ElseIf Mid(loFGRow.Remark, 1, 3) = "AN/" Then
            lbItemTypeAN = True
        End If

        If lbItemTypeAN = True Then
            ' Type 1001 in MENUNOTE holds notes for specific items, matched on Remark equal to the
            ' item name. When such notes exist that list is shown; otherwise the notes of the
            ' item's own TypeNo are shown.
            vSQL = "SELECT ItemNote, '' as Remark "
            vSQL = vSQL & " From MENUNOTE"
            vSQL = vSQL & " Where TypeNo = 1001 "
            vSQL = vSQL & "   And Remark = " & bmBase.QuotStr(loFGRow.ItemName)
            vSQL = vSQL & " ORDER BY ListNo"

            loRs = goFC.Execute(vSQL)

            If loRs.EOF = False Then
                If fmItemNote.ShowForm("1001", lsRemark, lsQty, loFGRow.ItemName) Then
                    loFGRow.ItemNote = lsRemark
                    ' The extra amount returned with the note is added to the unit price. For
                    ' example, price 80 plus 10 at Qty 1 gives Amt 90.
                    loFGRow.Price = loFGRow.Price + ValFS(lsQty)
                    loFGRow.Amt = loFGRow.Price * loFGRow.Qty
                End If
            Else
                If fmItemNote.ShowForm(loFGRow.TypeNo, lsRemark, lsQty) Then
                    loFGRow.ItemNote = lsRemark
                    loFGRow.Price = loFGRow.Price + ValFS(lsQty)
                    loFGRow.Amt = loFGRow.Price * loFGRow.Qty
                End If
            End If
            '200720-自動加入其他品項
            If goFC.Param("AutoNoteItem") = "Y" Then
                ' With AutoNoteItem on, ProcAutoNoteItem turns the chosen notes into items, and
                ' the note is cleared from this row.
                ProcAutoNoteItem(loFGRow)
                loFGRow.ItemNote = ""
            End If
        End If
        '*****儲值等阻擋,要線報用
        If gvCustApp = "DRADAVEX" Then
            ' For one gvCustApp value, these deduction items are refused here and must be entered
            ' on the checkout screen.
            If loFGRow.ItemName = "墨攻禮券抵扣" Then
                lsMsg = "墨攻禮券抵扣請至結帳畫面右下方抵扣"
                frmMsg.ShowMsg(lsMsg)
                Exit Sub
            ElseIf loFGRow.ItemName = "健康幣抵扣" Or loFGRow.ItemName = "健康幣沖正" Then
                lsMsg = "健康幣抵扣作業請至結帳畫面右下方抵扣"
                frmMsg.ShowMsg(lsMsg)
                Exit Sub
            End If
        End If

        '超商 條碼物飛物品绑点数种类
        lsItemType = loFGRow.ItemName

        ' Any name starting with this eight-character prefix is folded to the prefix so one Case
        ' catches every suffix.
        If Mid(lsItemType, 1, 8) = "OCBS點數抵扣" Then
            lsItemType = "OCBS點數抵扣"
        End If
        Select Case lsItemType
            Case "OCBS點數折抵", "OCBS儲值折抵", "OCBS儲值累點", "OCBS點數抵扣"
                ' These names get their own processing only for the two listed mvTKAPID values;
                ' under any other value they are added as ordinary items.
                Select Case mvTKAPID
                    Case "OCBS", "OCBS2"
                        If ProcItem_OCBS(loFGRow) = False Then
                            Exit Sub
                        End If
                        loFGRow.RowData = "LK"
                    Case Else
                End Select
            Case "墨攻禮券銷售", "墨攻餘額券補登", "墨攻餘額券補登[開]"
                ' Each pass asks for a voucher code, rejects codes already recorded, and queries
                ' the code with a 30-second timeout. Success needs both ProcCTK True and reply
                ' code "0000". An empty code or a cancel ends the method.
                lfrmNumberKey = New frmANumKey : lsTKCode = ""
                Do
                    If loFGRow.ItemName = "墨攻禮券銷售" Then
                        lsMsg = "請輸入禮券條碼"
                    Else
                        lsMsg = "請輸入餘額券條碼"
                    End If

                    If lfrmNumberKey.ShowInput2(lsTKCode, lsMsg) = False Then
                        Exit Sub
                    End If

                    If lsTKCode = "" Then
                        Exit Sub
                    End If

                    If DRADAVEX_TK_Exists(lsTKCode) Then
                        lsMsg = "本票券重複入帳"
                        frmMsg.ShowMsg(lsMsg)
                        Exit Sub
                    End If

                    loCTK = New bmCTK.UDT_CTK
                    loCTK.TKAPID = "HIQT"
                    loCTK.TxnType = "QUERYTK"
                    loCTK.CTK_Request = lsTKCode & ",0,S"
                    loCTK.CALL_TIME_OUT = 30

                    If ProcCTK(loCTK) = False Then
                        frmMsg.ShowMsg(loCTK.RMSG)
                        Exit Sub
                    End If

                    If loCTK.CTK_RCode <> "0000" Then
                        frmMsg.ShowMsg(loCTK.RMSG)
                        Exit Sub
                    End If

                    ' The reply must split on commas into at least five fields: name, amount, auth
                    ' code, invoice number and function code.
                    lstrArr = Split(loCTK.RMSG, ",")
                    lsName = lstrArr(0)
                    lsRemark = lstrArr(1)
                    lsAuthCode = lstrArr(2)
                    lsInvoNo = lstrArr(3)
                    lsFuncCode = lstrArr(4)

                    ' The sale item accepts only codes whose invoice number equals the auth code;
                    ' the other two items accept only codes where they differ.
                    If loFGRow.ItemName = "墨攻禮券銷售" Then
                        If lsInvoNo <> lsAuthCode Then
                            lsMsg = "票號：" & lsAuthCode & "是餘額券"
                            frmMsg.ShowMsg(lsMsg)
                            Exit Sub
                        End If
                    Else
                        If lsInvoNo = lsAuthCode Then
                            lsMsg = "票號：" & lsAuthCode & "非餘額券"
                            frmMsg.ShowMsg(lsMsg)
                            Exit Sub
                        End If
                    End If

                    loFGRow.ItemType = "IA"

                    ' The first six characters of the returned name choose the row name. For the
                    ' third case the user picks between two names.
                    lsName = LeftFS(lsName, 6)
                    Select Case lsName
                        Case "Hi-Q健康"
                            lsName = "Hi-Q健康銷售"
                        Case "Hi-Q厚道"
                            lsName = "Hi-Q厚道銷售"
                        Case "Hi-Q禮券"
                            lsMsg = "是否為 健康餘額券?"

                            If frmSure.ShowMsg(lsMsg) Then
                                lsName = "Hi-Q餘額券健康"
                            Else
                                lsName = "Hi-Q餘額券厚道"
                            End If
                            '******以免有購買 振興卷,造成誤會有找零金額
                            For liStart = 1 To fgTmp.Rows - 1
                                ' If the grid already holds a row starting with the
                                ' three-character prefix that has a non-zero quantity and amount,
                                ' the voucher row is typed "NS" instead of "IA".
                                lsPrefix = Mid(fgTmp(liStart, 1), 1, 3)
                                lvTemp2 = fgTmp(liStart, 3)
                                lvTemp3 = fgTmp(liStart, 4)
                                If lsPrefix = "振興券" And lvTemp2 <> 0 And lvTemp3 <> 0 Then
                                    '數量不等於0 , 金額不等於0
                                    loFGRow.ItemType = "NS"
                                End If
                            Next
                    End Select

                    ' An empty function code gives service type T00N; any other value gives T00Y.
                    If lsFuncCode = "" Then
                        lsServType = "T00N"
                    Else
                        lsServType = "T00Y"
                    End If

                    loFGRow.ServType = lsServType
                    loFGRow.ItemName = lsName
                    loFGRow.Price = ValFS(lsRemark)
                    ' Price and Amt both take the voucher amount from the reply, and ItemNote
                    ' keeps "auth/invoice".
                    loFGRow.Amt = ValFS(lsRemark)
                    loFGRow.Qty = "1"
                    loFGRow.ItemNote = lsAuthCode & "/" & lsInvoNo
                    loFGRow.RowData = "LK"
                    AddFgTmp(loFGRow)
                    fgTmp.Row = fgTmp.Rows - 1

                    ' Only the sale item loops. Continue Do jumps to the condition, where
                    ' getMenuItem reloads loFGRow for the next voucher; the loop ends when it
                    ' returns False. The other two items stop after one voucher.
                    If psItemName = "墨攻禮券銷售" Then
                        Continue Do
                    End If

                    '新增第二筆(禮券銷售時才新增,因為第一筆是為了禮券銷售取號)
                    Exit Sub
                Loop While getMenuItem(piTypeNo, psItemName, loFGRow)

                Exit Sub
            Case Else
        End Select

        Select Case loFGRow.ItemType
            ' The single-key item is added first, then fmSetAuto receives the grid so it can add
            ' the set's parts after it.
            Case "S1", "SN" '單鍵商品
                AddFgTmp(loFGRow) : fgTmp.Row = fgTmp.Rows - 1
                fmSetAuto.ShowForm(loFGRow.TypeNo, loFGRow.ItemName, loFGRow.ItemType, fgTmp)
            Case "A1", "T1", "S2" '加點資料不允許被刪除
                ' fgTmp.Tag holds the count of rows already sent. A selected row at or below that
                ' count is a sent row and cannot take an add-on; with a Tag of 3, selecting row 2
                ' is refused.
                liRow = fgTmp.Row
                '不允許選取到已送單品項,
                If liRow > 0 And ValFS(fgTmp.Tag) >= liRow Then
                    lsMsg = _T("左邊點單區所選品項是已送點單, 請重新選取")
                    frmMsg.ShowMsg(lsMsg)
                    Exit Sub
                End If

                ' With no selection, or with the last row selected, the add-on is appended.
                ' Otherwise it is inserted after the selection, and column 0 is renumbered from
                ' there as row minus Tag. For example, with a Tag of 2 and an insert at row 5,
                ' rows 5, 6 and 7 become 3, 4 and 5.
                If liRow = fgTmp.Rows - 1 Or liRow < 1 Then '尚未選取行之前或是新增第一筆時
                    AddFgTmp(loFGRow) : fgTmp.Row = fgTmp.Rows - 1
                    fgTmp.Cell(CellPropertySettings.flexcpAlignment, fgTmp.Row, 1) = AlignmentSettings.flexAlignRightCenter
                Else '選中行之後, 插入行為選中加1
                    AddFgTmp(loFGRow, liRow + 1) : fgTmp.Row = fgTmp.Rows - 1

                    For liFoodNo = liRow + 1 To fgTmp.Rows - 1
                        fgTmp(liFoodNo, 0) = liFoodNo - ValFS(fgTmp.Tag)
                    Next liFoodNo

                    ' The selection moves to the inserted row so its alignment marks it as an
                    ' add-on of the row above.
                    fgTmp.Row = liRow + 1

                    fgTmp.Cell(CellPropertySettings.flexcpAlignment, fgTmp.Row, 1) = AlignmentSettings.flexAlignRightCenter
                End If

            Case "MM" '設定自動組合資料, 插入行為選中加1
                ' No row is added here; fmSetAuto builds the combination rows in fgTmp itself.
                fmSetAuto.ShowForm(loFGRow.TypeNo, loFGRow.ItemName, loFGRow.ItemType, fgTmp)
            Case Else
                AddFgTmp(loFGRow) : fgTmp.Row = fgTmp.Rows - 1   '新增到fgtmp
        End Select
        '計算折扣
        CalcTotal() 'Edit時比較不用重覆計算

        ' AdjustPriceButton runs only when the current row is the first row of the order.
        If fgTmp.Row = 1 Then
            AdjustPriceButton()
        End If

        '自動到Visibale Row
        If fgTmp.RowIsVisible(fgTmp.Rows - 1) = False Then
            ' Scrolling the last row to the top keeps the newest item in view once the grid fills.
            fgTmp.TopRow = fgTmp.Rows - 1
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        ' After ErrorProc logs an error the method stops, so no row is added from the partial
        ' state loFGRow holds.
        ErrorProc(gPOSID & "_AddOrderTmp") : Exit Sub
    End Sub

End Class
