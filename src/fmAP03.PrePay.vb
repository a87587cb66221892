' Pulls an open order from PO_H into the current order as a negative line that offsets the deposit
' already paid. Each lookup asks for a search term of up to 20 characters. It then lists orders
' due by the later of the operating date and now whose status is not picked up, cancelled or
' voided, rereads the picked order and shows it for confirmation. Both lookups pass the deposit to
' AddOrderPO_Item, which fills the line from MENUITEM, appends it to fgTmp, selects it and
' recalculates totals. Clicking the title label opens a KP_ERR text file when one exists.
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    Dim miUCardPay3_LogRNo As Integer = 0
    Dim msEDCSlipInfo As String = ""
    Dim msPoShipTime As String = ""
    Dim msPoVIPNo As String = ""
    Dim msPoCustName As String = ""
    Dim msPoTEL1 As String = ""
    Dim msPoTEL2 As String = ""
    Dim msPoShipAddr As String = ""
    Dim msPoRemark As String = ""
    Dim mvInvNoPrintAmt0 As String = ""
    Dim mvJoinItem As String = ""
    ''' <summary>
    ''' Resolved once, when the form is created, to RunMsg.txt in a DAT folder beside the
    ''' application folder.
    ''' </summary>
    Dim msRunMsgFile As String = App.Path & "\..\DAT\RunMsg.txt"
    Dim msEDC_TYPE As String = ""
    Dim msLINEPAYCode As String = ""
    Dim msCCardPayType As String = ""
    Dim msCUP_PayType As String = ""
    Dim msMenuFontName As String = ""   '2014/10/23 點貨頁面Font不要用新細明體
    Dim mvDefTblName As String = ""     '2014/11/27 指定桌名=>桌號對照處理
    Dim msInCode As String = ""
    ''' <summary>
    ''' Starts as Y, while the other text flags here start empty.
    ''' </summary>
    Dim mvPOS02HideS2Item As String = "Y"
    Dim msNoCalcChange As String = ""
    Dim mvKPbyArea As String = ""       '是否已開啟區域廚房
    Dim mvDiscountPassword As String = ""   '自訂折扣密碼
    Dim mvCountItem As String = ""          '紀錄累積熱銷排行榜
    Dim mvTblHold As String = ""        'Y:仍有位子坐, N:暫停點單
    Dim msOrderHSendTime As String = ""
    Dim mvCCARD_PAY As Object = 0
    Dim mvCashTypeAmt As Decimal = 0.0    '2017/8 營業登入的自訂付款的現金金額
    Dim mvPrintOrderCopy As String = ""   '2017/9 列印點餐單張數(以後要改到ISDN)
    Dim mvPrintPackCopy As String = ""    '2017/9 列印外帶單張數(以後要改到ISDN)
    Dim mvPrintCheckCopy As String = ""   '2017/9 列印結帳單張數(以後要改到ISDN)
    Dim mvInitCDtext As String = ""       '2017/7/11 起始投幣金額
    Dim mTypeButtonList As New List(Of Button)
    Dim mItemButtonList As New List(Of Button)
    Dim mNoteButtonList As New List(Of Button)
    Dim mPayItemList As New List(Of Button)
    Dim miTypeNo As Integer = 0
    Dim msTypeName As String = ""
    Dim mPayList As New List(Of Payment)

    Public Sub New()
        InitializeComponent()
        initForm()
    End Sub

    ''' <summary>
    ''' Lookup limited to deposit orders of type PP. The picked order's member number and tax ID go
    ''' to the labels, and its deposit becomes one negative line.
    ''' </summary>
    Private Sub AddOrderPrePay(ByVal piTypeNO As Integer, ByVal psItemName As String)
        On Error GoTo ErrHand
        Dim lrsPo As FitsRS
        Dim lvPhone As String = ""
        Dim lmTitle As String = ""
        lmTitle = bmBase._T("請輸入訂單查詢條件")
        If frmANumKey.ShowInput2(lvPhone, lmTitle) = False Then
            GoTo CloseProc
        End If
        ' Input over 20 characters is refused with a message rather than cut short. An empty input
        ' is allowed and lists every qualifying open order.
        If Len(lvPhone) > 20 Then
            lmTitle = bmBase._T("最多輸入20碼")
            frmMsg.ShowMsg(lmTitle)
            GoTo CloseProc
        End If
        vSQL = "Select OrderNo, CustName, payedamt, Status, Tel1, Tel2 , " & _
               " Amt, PayType, ShipCustName, Remark  "
        vSQL = vSQL & " From PO_H"
        ' The cutoff is the later of gOPDate and the current time. With an operating date one day
        ' ahead, orders shipping up to that day are included; otherwise orders due up to now are.
        ' Orders without a ship date always qualify.
        If CVDate(gOPDate) > Date.Now Then
            vSQL = vSQL & " Where ( ShipDate <= " & goFC.QuotDate(gOPDate)
        Else
            vSQL = vSQL & " Where ( ShipDate <= " & goFC.QuotDate(Date.Now)
        End If
        vSQL = vSQL & "    or shipdate = '' or shipdate is null ) "
        vSQL = vSQL & "   And OrderType = 'PP' "
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已取貨"))
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已取消"))
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已作廢"))
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("取消"))
        ' The term is wrapped in % so it matches anywhere in the customer name, either phone, the
        ' pickup name or the order number; for example 0912 finds every order whose mobile
        ' contains those digits.
        If lvPhone <> "" Then
            vSQL = vSQL & "   And ( CustName Like " & QuotStr("%" & lvPhone & "%")
            vSQL = vSQL & "   or Tel1 Like " & QuotStr("%" & lvPhone & "%")
            vSQL = vSQL & "   or Tel2 Like " & QuotStr("%" & lvPhone & "%")
            vSQL = vSQL & "   or ShipCustName Like " & QuotStr("%" & lvPhone & "%")
            vSQL = vSQL & "   or OrderNo Like " & QuotStr("%" & lvPhone & "%") & ")"
        End If
        ' Sorting on Status first keeps orders in the same state together in the picker.
        vSQL = vSQL & " Order By Status, OrderNo "
        lrsPo = goFC.Execute(vSQL)
        ' EOF straight after the query means nothing matched, and the message echoes the search
        ' term back.
        If lrsPo.EOF Then
            lmTitle = "沒有找到符合查詢條件(" & lvPhone & ")的資料"
            frmMsg.ShowMsg(lmTitle)
            GoTo CloseProc
        End If
        '顯示清單
        If frmSelect.PickRST(lrsPo, "編號|客戶|訂金|狀態|電話|手機|總金額|付款別|取貨人|備註", bmBase._T("請選擇訂單..")) = False Then
            ' Cancelling the picker ends the routine with nothing added.
            GoTo CloseProc
        End If
        '查詢訂單資料
        Dim lvPoCode As Object
        Dim lvCustName As String
        Dim lvVipNo As String
        Dim lvShipCustName As String
        Dim lvStatus As String
        Dim lvTel1 As String
        Dim lvTel2 As String
        Dim lvPayedAmt As Decimal
        Dim lvTotalAmt As Decimal
        Dim lvMiscAmt As Decimal
        Dim lvDiscount As Object
        Dim lvRemark As Object
        Dim lvPayType As String
        Dim lvInvCustName As String
        Dim lvUBNo As String
        ' The picked code is used as the OrderNo key to reread the order, because the list query
        ' did not select VIPNo, UBNo, Discount and the other fields needed here.
        lvPoCode = frmSelect.PickCode
        ' Lets pending window messages, such as the repaint after the picker closes, run before
        ' the next query.
        DoEvents()
        vSQL = "Select OrderNo, OrderType, CustName, VIPNo, ShipCustName, Status, Tel1, Tel2, PayType, payedamt , Amt, Discount, Remark, UBNo, MiscAmt, InvCustName "
        vSQL = vSQL & " From PO_H"
        vSQL = vSQL & " Where OrderNo = " & QuotStr(lvPoCode)
        lrsPo = goFC.Execute(vSQL)
        ' Each field is joined with an empty string so a Null column reads as empty text in the
        ' checks below.
        lvCustName = lrsPo("CustName") & ""
        lvVipNo = lrsPo("VIPNo") & ""
        lvShipCustName = lrsPo("ShipCustName") & ""
        lvStatus = lrsPo("Status") & ""
        lvTel1 = lrsPo("Tel1") & ""
        lvTel2 = lrsPo("Tel2") & ""
        lvPayedAmt = ValFS(lrsPo("Payedamt") & "")
        lvTotalAmt = ValFS(lrsPo("Amt") & "")
        lvMiscAmt = ValFS(lrsPo("MiscAmt") & "")
        lvDiscount = lrsPo("Discount") & ""
        lvPayType = lrsPo("PayType") & ""
        lvUBNo = lrsPo("UBNo") & ""
        lvInvCustName = lrsPo("InvCustName") & ""
        lvRemark = lrsPo("Remark") & ""
        lmTitle = ""
        ' The confirmation lists the customer, the member number when present and both phones. For
        ' a non-zero deposit it also shows the amount with the current status.
        lmTitle = lmTitle & "客戶:" & lvCustName & vbCrLf
        If lvVipNo <> "" Then lmTitle = lmTitle & "會員編號:" & lvVipNo & vbCrLf
        lmTitle = lmTitle & "電話:" & lvTel1 & vbCrLf
        lmTitle = lmTitle & "手機:" & lvTel2 & vbCrLf
        If lvPayedAmt <> 0 Then lmTitle = lmTitle & _T("訂金:") & lvPayedAmt & " " & lvStatus & vbCrLf
        ' Answering no leaves the labels and the order grid untouched.
        If frmSure.ShowMsg(lmTitle, bmBase._T("訂單確認"), True) = False Then
            GoTo CloseProc
        End If
        lblVipNo.Text = lvVipNo '讀取會員編號
        lblInvBNo.Text = lvUBNo   '統一編號
        '帶入訂金面額
        If lvPayedAmt >= 0 Then
            ' The deposit goes in with its sign flipped as both price and amount at quantity 1,
            ' tagged PO:<OrderNo>. A 500 deposit adds a -500 line and a zero deposit a 0 line; a
            ' negative deposit adds nothing.
            AddOrderPO_Item(piTypeNO, psItemName, 1, ((lvPayedAmt) * -1), ((lvPayedAmt) * -1), "PO:" & lvPoCode, "1", "", "", "")
        End If
CloseProc:
        On Error Resume Next
        Exit Sub
' Errors are logged with the POS id and routine name, then control jumps to CloseProc so the sub
' leaves by the same path as a normal exit.
ErrHand:
        Call bmBase.ErrorProc(gPOSID & "_fmAP03_AddOrderPrePay")
        GoTo CloseProc
        Resume Next
    End Sub

    ''' <summary>
    ''' Wider lookup than AddOrderPrePay. Any order type except 1 is listed, and a parameter can
    ''' skip the prompts. Besides the deposit line, the invoice carrier and the order remark are
    ''' carried over.
    ''' </summary>
    Private Sub AddOrderPO_I_CSCLUB(ByVal piTypeNO As Integer, ByVal psItemName As String)
        'VIP顧客直接帶入外帶小吃點餐單內容 2016/03/31
        On Error GoTo ErrHand
        Dim lrsPo As FitsRS
        Dim lvPhone As String = ""
        Dim lmTitle As String = ""
        Dim lvFstPick As String
        ' With POFastPick set to Y the search prompt and the confirmation are skipped, and all
        ' open orders are listed; the IXLATO build always prompts.
        If GetParamValue("POFastPick", lvFstPick) = False Then
            lvFstPick = ""
        Else
            lvFstPick = UCase(lvFstPick)
        End If
        If gvCustApp = "IXLATO" Then lvFstPick = ""
        If lvFstPick = "Y" Then GoTo SkipInput
        lmTitle = bmBase._T("請輸入訂單查詢條件")
        If frmANumKey.ShowInput2(lvPhone, lmTitle) = False Then
            GoTo CloseProc
        End If
        If Len(lvPhone) > 20 Then
            lmTitle = bmBase._T("最多輸入20碼")
            frmMsg.ShowMsg(lmTitle)
            GoTo CloseProc
        End If
SkipInput:
        vSQL = "Select OrderNo, CustName, payedamt, Status, Tel1, Tel2 , " & _
               " Amt, PayType, ShipCustName, Remark  "
        vSQL = vSQL & " From PO_H"
        If CVDate(gOPDate) > Date.Now Then
            vSQL = vSQL & " Where ( ShipDate <= " & goFC.QuotDate(gOPDate)
        Else
            vSQL = vSQL & " Where ( ShipDate <= " & goFC.QuotDate(Date.Now)
        End If
        vSQL = vSQL & "    or shipdate = '' or shipdate is null ) "
        ' Unlike AddOrderPrePay, every order type other than 1 qualifies, not only PP.
        vSQL = vSQL & "   And OrderType <> '1' "
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已取貨"))
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已取消"))
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已作廢"))
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("取消"))
        If lvPhone <> "" Then
            vSQL = vSQL & "   And ( CustName Like " & QuotStr("%" & lvPhone & "%")
            vSQL = vSQL & "   or Tel1 Like " & QuotStr("%" & lvPhone & "%")
            vSQL = vSQL & "   or Tel2 Like " & QuotStr("%" & lvPhone & "%")
            vSQL = vSQL & "   or ShipCustName Like " & QuotStr("%" & lvPhone & "%")
            vSQL = vSQL & "   or OrderNo Like " & QuotStr("%" & lvPhone & "%") & ")"
        End If
        vSQL = vSQL & " Order By Status, OrderNo "

        lrsPo = goFC.Execute(vSQL)
        If lrsPo.EOF Then
            lmTitle = "沒有找到符合查詢條件(" & lvPhone & ")的資料"
            frmMsg.ShowMsg(lmTitle)
            GoTo CloseProc
        End If
        '顯示清單
        If frmSelect.PickRST(lrsPo, "編號|客戶|訂金|狀態|電話|手機|總金額|付款別|取貨人|備註", bmBase._T("請選擇訂單..")) = False Then
            GoTo CloseProc
        End If
        '查詢訂單資料
        Dim lvPoCode As Object
        Dim lvCustName As String
        Dim lvVipNo As String
        Dim lvShipCustName As String
        Dim lvStatus As String
        Dim lvTel1 As String
        Dim lvTel2 As String
        Dim lvPayedAmt As Decimal
        Dim lvTotalAmt As Decimal
        Dim lvOrderType As String
        Dim lvMiscAmt As Decimal
        Dim lvDiscount As Object
        Dim lvRemark As Object
        Dim lvPayType As String
        Dim lvInvCustName As String
        Dim lvUBNo As String
        lvPoCode = frmSelect.PickCode
        DoEvents()
        vSQL = "Select OrderNo, OrderType, CustName, VIPNo, ShipCustName, Status, Tel1, Tel2, PayType, payedamt , Amt, Discount, Remark, UBNo, MiscAmt, InvCustName "
        vSQL = vSQL & " From PO_H"
        vSQL = vSQL & " Where OrderNo = " & QuotStr(lvPoCode)
        lrsPo = goFC.Execute(vSQL)
        lvCustName = lrsPo("CustName") & ""
        lvVipNo = lrsPo("VIPNo") & ""
        lvShipCustName = lrsPo("ShipCustName") & ""
        lvStatus = lrsPo("Status") & ""
        lvTel1 = lrsPo("Tel1") & ""
        lvTel2 = lrsPo("Tel2") & ""
        lvPayedAmt = ValFS(lrsPo("Payedamt") & "")
        lvTotalAmt = ValFS(lrsPo("Amt") & "")
        lvMiscAmt = ValFS(lrsPo("MiscAmt") & "")
        lvDiscount = lrsPo("Discount") & ""
        lvPayType = lrsPo("PayType") & ""
        lvUBNo = lrsPo("UBNo") & ""
        lvInvCustName = lrsPo("InvCustName") & ""
        lvOrderType = lrsPo("OrderType") & ""
        ' For 外帶自取 orders a member number longer than 20 characters is dropped, so it is neither
        ' shown nor written to lblVipNo.
        If lvOrderType = "外帶自取" And Len(lvVipNo) > 20 Then lvVipNo = ""
        lvOrderType = lrsPo("OrderType") & ""
        ' An invoice name starting with / is taken as the carrier, so an invoice name of /ABC1234
        ' sets the form field to 0:/ABC1234, and the value is logged.
        If lvOrderType = "外帶自取" And LeftFS(lvInvCustName, 1) = "/" Then
            '帶入發票載具資料
            mvMPOCarrierCode = "0:" & lvInvCustName  '載具類別0:手機條碼
            WriteLog("mvMPOCarrierCode=" & mvMPOCarrierCode)
        End If

        lvRemark = lrsPo("Remark") & ""
        lmTitle = ""
        ' This confirmation adds the pickup name, discount, total amount, pay type in brackets
        ' and, on its own line, the tax ID.
        lmTitle = lmTitle & "客戶:" & lvCustName & vbCrLf
        If lvShipCustName <> "" Then lmTitle = lmTitle & "收貨人:" & lvShipCustName & vbCrLf
        If lvVipNo <> "" Then lmTitle = lmTitle & "會員編號:" & lvVipNo & vbCrLf
        lmTitle = lmTitle & "電話:" & lvTel1 & vbCrLf
        lmTitle = lmTitle & "手機:" & lvTel2 & vbCrLf
        If lvPayedAmt <> 0 Then lmTitle = lmTitle & _T("訂金:") & lvPayedAmt & " " & lvStatus & vbCrLf
        If lvDiscount <> "" Then lmTitle = lmTitle & _T("折扣:") & lvDiscount & vbCrLf
        lmTitle = lmTitle & _T("金額:") & lvTotalAmt
        If lvPayType <> "" Then lmTitle = lmTitle & "[" & lvPayType & "]"
        If lvUBNo <> "" Then lmTitle = lmTitle & vbCrLf & _T("統編:") & lvUBNo
        ' With fast pick on, the confirmation is skipped as well and the chosen order is applied
        ' at once.
        If lvFstPick = "Y" Then
            'go select item
        ElseIf frmSure.ShowMsg(lmTitle, bmBase._T("訂單確認"), True) = False Then
            GoTo CloseProc
        End If
        lblVipNo.Text = lvVipNo '讀取會員編號
        lblInvBNo.Text = lvUBNo   '統一編號
        Dim lvTotalItemAmt As Object
        ' Sums the PO_I amounts of the order. When the order has no items the total comes out as 0
        ' on either branch.
        vSQL = "Select sum(Amt) as SumAmt from PO_I "
        vSQL = vSQL & " Where OrderNo = " & QuotStr(lvPoCode)
        lrsPo = goFC.Execute(vSQL)
        If lrsPo.EOF Then
            lvTotalItemAmt = 0
        Else
            '計算應微項目的金額加總
            lvTotalItemAmt = Val(lrsPo("SumAmt") & "")
        End If
        If lvPayedAmt >= 0 Then
            '2013/08/02 未付金額改為帶出已付金額
            AddOrderPO_Item(piTypeNO, psItemName, 1, ((lvPayedAmt) * -1), ((lvPayedAmt) * -1), "PO:" & lvPoCode, "1", "", "", "")
        End If
        ' The remark is logged together with the current table sequence before it is applied.
        If lvRemark <> "" Then
            lmTitle = "帶入桌次備註:" & lvRemark & "=>" & miTblSeq
            WriteLog(lmTitle)
            '將訂單內的備註寫入到Orderh.remark 欄位
            If miTblSeq > 0 Then
                vSQL = "UPDATE ORDERH SET Remark = " & QuotStr(lvRemark)
                vSQL = vSQL & " WHERE OrderPID = " & QuotStr(cmdTbl.Text)
                vSQL = vSQL & "   AND OPDate IS NULL"
                goFC.Execute(vSQL, vRecAffected)
                If vRecAffected <> 1 Then
                    lmTitle = "無法將備註寫入"
                    DisplblMsg(lblMsg, lmTitle)
                    WriteLog(lmTitle)
                End If
                lblTitle.Text = lvRemark
            Else
                ' Without a table the remark only goes to lblTitle and its Tag. A tax ID, when
                ' present, replaces it in both.
                lblTitle.Text = lvRemark
                lblTitle.Tag = lvRemark
                If lvUBNo <> "" Then
                    lblTitle.Text = lvUBNo
                    lblTitle.Tag = lvUBNo
                End If
            End If
        End If

CloseProc:
        On Error Resume Next
        Exit Sub
ErrHand:
        Call bmBase.ErrorProc(gPOSID & "_fmAP03_AddOrderPO_I_CSCLUB")
        GoTo CloseProc
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds one OrderItem from the arguments and fills in menu details and a second price. It
    ''' appends the item to fgTmp, moves the grid cursor to it and recalculates totals. The lookups
    ''' above pass the negative deposit as both price and amount.
    ''' </summary>
    Private Sub AddOrderPO_Item(ByVal piTypeNo As Integer, ByVal psItemName As String, _
                                ByVal pvQty As Decimal, ByVal pvPrice As Decimal, _
                                ByVal pvAmt As Decimal, ByVal psItemNote As String, _
                                Optional ByVal psPriceType As String = "1", _
                                Optional ByVal psPriceCap As String = "", _
                                Optional ByVal psKPType As String = "", _
                                Optional ByVal psItemType As String = "", _
                                Optional ByVal psItemCode As String = "", _
                                Optional ByVal psDelMark As String = "")
        '2016/09/12 讀取售價2
        On Error GoTo ErrHand
        Dim lrs As FitsRS
        Dim lvRow As OrderItem
        Dim lvPrice2No As Integer
        Dim lvPrice2 As Decimal
        Dim lvPrice2NoAbility As String
        lvRow = New OrderItem
        lvRow.CtrlFlag = ""
        lvRow.ItemCode = psItemCode
        lvRow.KPType = psKPType
        lvRow.ItemType = psItemType
        lvRow.PriceType = psPriceType
        lvRow.PriceCap = psPriceCap
        ' A numeric delete mark is replaced by F; any other text, including the empty default, is
        ' kept as given.
        If IsNumeric(psDelMark) Then
            lvRow.DelMark = "F"
        Else
            lvRow.DelMark = psDelMark
        End If
        '先取得項目的其他資料
        vSQL = "SELECT i.*"
        vSQL = vSQL & " FROM MENUITEM i "
        vSQL = vSQL & " WHERE i.TypeNo = " & piTypeNo
        vSQL = vSQL & "   AND i.ItemName = " & QuotStr(psItemName)
        lrs = goFC.Execute(vSQL)
        ' When type and name match a menu item, ItemCode, CtrlFlag and KPType come from the menu
        ' whatever the arguments were. ItemType is filled from the menu only if the caller gave
        ' none. With no match the caller's values stand.
        If lrs.EOF = False Then
            lvRow.ItemCode = lrs("ItemCode")
            lvRow.CtrlFlag = lrs("CtrlFlag")
            lvRow.KPType = lrs("KPtype")
            If psItemType = "" Then lvRow.ItemType = lrs("ItemType")
            If psItemCode = "" Then lvRow.ItemCode = lrs("ItemCode")
        End If
        '取得售價2
        lvPrice2 = 0
        ' MPOS2AddPriceTypeNo names the menu type holding second prices. A missing or non-numeric
        ' setting gives 0, which turns the lookup off.
        If goFC.GetParamValue("MPOS2AddPriceTypeNo", lvPrice2NoAbility) = False Then
            lvPrice2No = 0
        Else
            lvPrice2No = Val(lvPrice2NoAbility)
        End If
        ' Tested on the caller's psItemType, not the type read from the menu. Only S2, SX and A1
        ' items with a setting of 900 or more look up Price1 of the same-named item in that type.
        ' For a setting of 905 and an S2 item, type 905's Price1 becomes Price2.
        Select Case psItemType
            Case "S2", "SX", "A1"
                If lvPrice2No >= 900 Then
                    vSQL = "SELECT i.*"
                    vSQL = vSQL & " FROM MENUITEM i "
                    vSQL = vSQL & " WHERE i.TypeNo = " & lvPrice2No
                    vSQL = vSQL & "   AND i.ItemName = " & QuotStr(psItemName)
                    lrs = goFC.Execute(vSQL)
                    If lrs.EOF = False Then
                        lvPrice2 = CDec(lrs("Price1"))
                    End If
                End If
        End Select
        lvRow.ItemName = psItemName
        lvRow.TypeNo = piTypeNo
        lvRow.Price = pvPrice
        lvRow.Qty = pvQty
        lvRow.Amt = pvAmt
        lvRow.ItemNote = psItemNote
        ' Price1 and Price3 are always 0.01, and Price2 is too unless a positive second price was
        ' found.
        lvRow.Price1 = 0.01
        lvRow.Price2 = 0.01
        If lvPrice2 > 0 Then lvRow.Price2 = lvPrice2
        lvRow.Price3 = 0.01
        lvRow.Price1Cap = ""
        lvRow.Price2Cap = ""
        lvRow.Price3Cap = ""
        lvRow.Remark = ""
        ' The row is added first, so the last grid row is this new line when the cursor moves
        ' there, and CalcTotal then includes it.
        AddFgTmp(lvRow)
        fgTmp.Row = fgTmp.Rows - 1
        CalcTotal()
CloseProc:
        On Error Resume Next
        Exit Sub
ErrHand:
        Call bmBase.ErrorProc(gPOSID & "_fmAP03_AddOrderPO_Item")
        GoTo CloseProc
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the KP_ERR text file named by gvNoByDate in gBK35EXEPATH when it exists; otherwise the
    ''' click does nothing.
    ''' </summary>
    Private Sub lblTitle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblTitle.Click
        On Error GoTo ErrHand
        Dim lvErrFileName As String
        bmBase.CheckIDE()
        ' The file name joins the folder, the KP_ERR_ prefix, gvNoByDate and .TXT.
        lvErrFileName = gBK35EXEPATH & "\KP_ERR_" & gvNoByDate & ".TXT"
        If bmBase.FileExists(lvErrFileName) Then
            bmBase.OpenTxtFile(lvErrFileName)
            Exit Sub
        End If
CloseProc:
        On Error Resume Next
        Exit Sub
ErrHand:
        Call bmBase.ErrorProc(gPOSID & "_lblTitle_Click")
        GoTo CloseProc
        Resume Next
    End Sub
End Class
