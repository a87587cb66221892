' Pulls an existing pre-order, held in PO_H headers and PO_I lines, into this form's fgTmp grid.
' AddOrderPayed adds one line carrying a chosen order's paid deposit. AddOrderPO_I searches for an
' order and asks for confirmation, then adds a negative deposit line, a negative discount line and
' a copy of every PO_I line. AddOrderPO_2fgTmp copies only the PO_I lines. The methods share the
' form's vSQL field and the goFC connection, add rows through AddFgTmp or AddOrderPO_Item, and
' call CalcTotal once their lines are in; any runtime error goes to ERR_PROC, which logs through
' ErrorProc and leaves by EXE_EXIT.
Imports C1.Win
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds a single line whose price is the selected order's payedamt and copies that order's UBNo
    ''' into lblInvBNo. The item's codes come from MENUITEM, matched on piTypeNO and psItemName.
    ''' </summary>
    Private Sub AddOrderPayed(piTypeNO As Integer, psItemName As String)
        On Error GoTo ERR_PROC
        Dim vTmp As String = ""
        Dim vPayed As String
        Dim nPayed As Decimal
        Dim oRs As FitsRS
        ' The last order saved under the AP601/LASTPO settings is offered only when ORDERNO is
        ' non-empty, ORDERDATE equals gvNoByDate and PAID parses above zero; for example, a PAID
        ' of "0" gives nPayed 0 and falls through to the search.
        Dim vOrderDate As String = GetSetting(appname:="AP601", section:="LASTPO", key:="ORDERDATE", [default]:="")
        Dim vOrderNo As String, LastPayedAmt As Object
        vOrderNo = GetSetting(appname:="AP601", section:="LASTPO", key:="ORDERNO", [default]:="")
        vPayed = GetSetting(appname:="AP601", section:="LASTPO", key:="PAID", [default]:="")
        nPayed = ValFS(vPayed)
        If vOrderNo <> "" And vOrderDate = gvNoByDate And nPayed > 0 Then
            vTmp = "是否帶入上一筆訂單資料?" & vbCrLf
            vTmp = vTmp & "訂單號:" & vOrderNo
            If frmSure.ShowMsg(vTmp, "", True) Then
                ' Clearing ORDERDATE and ORDERNO once the offer is accepted means the next call
                ' finds ORDERNO empty and does not offer the same order again.
                SaveSetting(appname:="AP601", section:="LASTPO", key:="ORDERDATE", setting:="")
                SaveSetting(appname:="AP601", section:="LASTPO", key:="ORDERNO", setting:="")
                ' Skips the search and the pick list and loads the saved order number directly.
                GoTo EXE_ORDERNO
            End If
        End If

        vSQL = "Select OrderNo, CustName, payedamt, Status, Tel1, Tel2 , Amt, ShipCustName, Remark "
        vSQL = vSQL & " From PO_H"
        If msTblName = "補帳" Then
            ' For the 補帳 table, the search runs from seven days ago up to, but not including, the
            ' operating date. Other tables see only today's and the operating date's
            ' orders.
            vSQL = vSQL & " Where ( OrderDate >= " & goFC.QuotDate(Format(DateAdd(DateInterval.Day, -7, Date.Now), "yyyy/MM/dd"))
            vSQL = vSQL & "    And  OrderDate < " & goFC.QuotDate(gOPDate) & " )"
        Else
            vSQL = vSQL & " Where ( OrderDate = " & goFC.QuotDate(Date.Now)
            vSQL = vSQL & "    OR  OrderDate = " & goFC.QuotDate(gOPDate) & " )"
        End If
        ' Orders shipping on or after the operating date, or with no ship date, qualify; picked-up
        ' orders, orders already carrying the '已付訂' status and OrderType '1' are left out.
        vSQL = vSQL & "   And ( ShipDate >= " & goFC.QuotDate(gOPDate)
        vSQL = vSQL & "   or shipdate = '' or shipdate is null ) "
        vSQL = vSQL & "   And Status <> '已取貨' "
        vSQL = vSQL & "   And OrderType <> '1' "
        vSQL = vSQL & "   And Status <> '已付訂' "
        vSQL = vSQL & " Order By Status, OrderNo "

        oRs = goFC.Execute(vSQL, 0)
        If oRs.EOF Then
            vTmp = _T("沒有找到符合當天訂單的資料", "")
            frmMsg.ShowMsg(vTmp, "", False)
            GoTo EXE_EXIT
        End If

        ' A False result from PickRST ends the method without adding anything; otherwise PickCode
        ' at the next step is taken as the order number.
        If Not frmSelect.PickRST(oRs, _T("編號|客戶|訂金|狀態|電話|手機|總金額|取貨人|備註", ""), "title..", False, 0) Then
            GoTo EXE_EXIT
        End If

        vOrderNo = frmSelect.PickCode
EXE_ORDERNO:
        vSQL = "Select OrderNo, CustName,ShipCustName, Tel1, Tel2, payedamt , Amt, remark, UBNo "
        vSQL = vSQL & " From PO_H"
        ' Both routes reload the header by OrderNo, so the deposit comes from the database, not
        ' from the saved PAID setting.
        vSQL = vSQL & " Where OrderNo = " & QuotStr(vOrderNo, False)
        oRs = goFC.Execute(vSQL, 0)
        LastPayedAmt = Val(oRs("Payedamt") & "")
        Dim vUniNo = oRs("UBNo") & ""
        Dim vRemark = oRs("Remark") & ""
        ' A zero or negative deposit stops the method with a message, and no row is added.
        If LastPayedAmt <= 0 Then
            vTmp = "訂金金額小於0無法作業"
            frmMsg.ShowMsg(vTmp, "", False)
            GoTo EXE_EXIT
        End If
        '
        Dim oItem As OrderItem
        oItem = Nothing
        ' ''帶入訂金金額
        'Find Menuitem
        vSQL = "SELECT i.*"
        vSQL = vSQL & " FROM MENUITEM i "
        vSQL = vSQL & " WHERE i.TypeNo = " & piTypeNO
        vSQL = vSQL & "   AND i.ItemName = " & QuotStr(psItemName, False)
        oRs = goFC.Execute(vSQL, 0)
        ' When no menu item matches, the line is still added with blank codes and KPType "NI".
        If oRs.EOF Then
            oItem.ItemCode = ""
            oItem.CtrlFlag = ""
            oItem.KPType = "NI"
            oItem.ItemType = ""
        Else
            oItem.ItemCode = oRs("ItemCode")
            oItem.CtrlFlag = oRs("CtrlFlag")
            oItem.KPType = oRs("KPtype")
            oItem.ItemType = oRs("ItemType")
        End If

        oItem.ItemName = psItemName
        oItem.TypeNo = piTypeNO
        oItem.Remark = ""
        oItem.ItemNote = "PO:" & vOrderNo
        ' Price1 to Price3 hold a token 0.01 while Price carries the deposit; with Qty 1, a
        ' deposit of 500 gives Price 500 and Amt 500. ItemNote "PO:" plus the order number ties
        ' the line to its order.
        oItem.Price1 = 0.01
        oItem.Price2 = 0.01
        oItem.Price3 = 0.01
        oItem.Price1Cap = ""
        oItem.Price2Cap = ""
        oItem.Price3Cap = ""
        oItem.Price = LastPayedAmt
        oItem.PriceCap = ""
        oItem.PriceType = "1"
        oItem.Qty = 1
        oItem.Amt = oItem.Price
        AddFgTmp(oItem, 0)
        ' Moves the grid's current row to the row just appended.
        fgTmp.Row = fgTmp.Rows - 1
        lblInvBNo.Text = vUniNo

        CalcTotal()
EXE_EXIT:
        ' Disables the error handler so that leaving the method cannot jump back into ERR_PROC.
        On Error Resume Next
        Exit Sub
ERR_PROC:
        ErrorProc(gPOSID & "_fmAP03_AddOrderPayed")
        GoTo EXE_EXIT
        Resume Next
    End Sub

    ''' <summary>
    ''' copy po_i to fgTmp
    ''' </summary>
    Private Function AddOrderPO_2fgTmp(psOrderNo As String, Optional pbTakeOut As Boolean = False) As Boolean
        ' Returns True only when psOrderNo has at least one PO_I line and the loop finishes. An
        ' order with no lines returns False and skips CalcTotal. When pbTakeOut is set under
        ' gvCustApp "LYSL", each remark gets the prefix "外帶包裝.".
        On Error GoTo ERR_PROC
        Dim bRet As Boolean = False

        Dim oRs As FitsRS
        Dim vCode As String
        Dim vKPType As String, vItemType As String, vDelMark As String
        Dim vName As String, vPriceCap As String
        Dim nQty As Decimal, nAmt As Decimal, nPrice As Decimal
        Dim vPriceType As String, vRemark As String

        vSQL = "Select * from PO_I "
        vSQL = vSQL & " Where OrderNo = " & QuotStr(psOrderNo, False)
        vSQL = vSQL & " Order by ListNo "
        oRs = goFC.Execute(vSQL, 0)
        If oRs.EOF Then
            GoTo EXE_EXIT
        End If
        vPriceCap = ""
        vKPType = ""
        vDelMark = ""
        vItemType = ""
        vCode = ""
        Do While Not oRs.EOF
            Dim vTypeNo = oRs("TypeNo") & ""
            vName = oRs("ItemName") & ""
            nQty = ValFS(oRs("Qty") & "")
            nPrice = ValFS(oRs("Price") & "")
            nAmt = ValFS(oRs("Amt") & "")
            vRemark = oRs("Remark") & ""
            If gvCustApp = "LYSL" And pbTakeOut Then
                vRemark = "外帶包裝." & vRemark
            End If
            ' The 40-character cut is applied after the prefix, so the prefix can push the end of
            ' the original remark past the limit.
            If Len(vRemark) > 40 Then
                vRemark = Mid(vRemark, 1, 40)
            End If
            vPriceType = oRs("PriceType") & ""
            vPriceCap = oRs("PriceCap") & ""
            vCode = oRs("ItemCode") & ""
            vKPType = oRs("KPType") & ""
            vItemType = oRs("ItemType") & ""

            ' Amt is treated as authoritative. A zero Qty counts as 1. Qty 3, Price 0, Amt 150
            ' gives Price 50, and Qty 3, Price 40, Amt 150 also gives 50 because 120 differs from
            ' 150. Here the second check also runs when Amt is 0, so Qty 2, Price 30, Amt 0 gives
            ' Price 0.
            If nQty = 0 Then nQty = 1
            If nPrice = 0 And nAmt <> 0 Then
                nPrice = nAmt / nQty
            End If
            If nPrice * nQty <> nAmt Then
                nPrice = nAmt / nQty
            End If
            AddOrderPO_Item(vTypeNo, vName, nQty, nPrice, nAmt, vRemark, vPriceType, vPriceCap, vKPType, vItemType, vCode, "")

            oRs.MoveNext()
        Loop
        CalcTotal()
        bRet = True
EXE_EXIT:
        On Error Resume Next
        Return bRet
ERR_PROC:
        ErrorProc(gPOSID & "_AddOrderPO_2fgTmp")
        GoTo EXE_EXIT
        Resume Next
        Return bRet
    End Function

    ''' <summary>
    ''' Lets the user find an open pre-order, confirm it and load it as a deposit credit, a discount
    ''' credit and its item lines. It then fills the VIP and invoice-number labels and sends the
    ''' order remark to the table's ORDERH row or to the title label.
    ''' </summary>
    Private Sub AddOrderPO_I(piTypeNO As Integer, psItemName As String)
        On Error GoTo ERR_PROC
        Dim vTmp As String = ""
        Dim vTitle As String = ""
        Dim oRs As FitsRS
        Dim vCode As String
        Dim vKPType As String, vItemType As String, vDelMark As String
        Dim vName As String, vPriceCap As String
        Dim nQty As Decimal, nPrice As Decimal
        Dim vPriceType As String, vRemark As String

        Dim vWhere As String = ""
        Dim vFastPick As String
        ' A POFastPick value of "Y", in any case, skips both the condition prompt and the
        ' confirmation dialog and lists every qualifying order; gvCustApp "IXLATO" always takes
        ' the prompting path.
        If Not bmADODB.GetParamValue("POFastPick", vFastPick, Nothing) Then
            vFastPick = ""
        Else
            vFastPick = UCase(vFastPick)
        End If
        If gvCustApp = "IXLATO" Then
            vFastPick = ""
        End If
        If vFastPick = "Y" Then
        Else

            vTmp = _T("請輸入訂單查詢條件", "")
            If frmANumKey.ShowInput2(vWhere, vTmp, "") = False Then
                GoTo EXE_EXIT
            End If
            ' Input longer than FGTMP_Price2Cap characters is refused with a message before any
            ' query runs.
            If Len(vWhere) > FGTMP_Price2Cap Then
                vTmp = _T("最多輸入20碼", "")
                frmMsg.ShowMsg(vTmp, "", False)
                GoTo EXE_EXIT
            End If
        End If

        vSQL = "Select OrderNo, CustName, payedamt, Status, Tel1, Tel2 ,  Amt, PayType, ShipCustName, Remark  "
        vSQL = vSQL & " From PO_H"
        ' Ship-date window: when the operating date is in the future, orders shipping up to that
        ' date qualify. Otherwise "訂單提領" looks from the operating date onward and other items look
        ' up to today. Orders with a blank ship date are included in every case.
        If CVDate(gOPDate) > Date.Now Then
            vSQL = vSQL & " Where ( ShipDate <= " & goFC.QuotDate(gOPDate)
            vSQL = vSQL & "    or shipdate = '' or shipdate is null ) "
        Else
            If psItemName = "訂單提領" Then
                vSQL = vSQL & " Where ( ShipDate >= " & goFC.QuotDate(gOPDate)
                vSQL = vSQL & "    or shipdate = '' or shipdate is null ) "
            Else
                vSQL = vSQL & " Where ( ShipDate <= " & goFC.QuotDate(Date.Now)
                vSQL = vSQL & "    or shipdate = '' or shipdate is null ) "
            End If
        End If

        vSQL = vSQL & "   And OrderType <> '1' "
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已取貨", ""), False)
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已取消", ""), False)
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已作廢", ""), False)
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("取消", ""), False)

        ' The typed text is matched as a substring in five columns; when it is empty, as on the
        ' fast-pick path, no text filter is added.
        If vWhere <> "" Then
            vSQL = vSQL & "   And ( CustName Like " & QuotStr("%" & vWhere & "%", False)
            vSQL = vSQL & "   or Tel1 Like " & QuotStr("%" & vWhere & "%", False)
            vSQL = vSQL & "   or Tel2 Like " & QuotStr("%" & vWhere & "%", False)
            vSQL = vSQL & "   or ShipCustName Like " & QuotStr("%" & vWhere & "%", False)
            vSQL = vSQL & "   or OrderNo Like " & QuotStr("%" & vWhere & "%", False) & ")"
        End If
        vSQL = vSQL & " Order By Status, OrderNo "

        oRs = goFC.Execute(vSQL, 0)
        If oRs.EOF Then
            vTmp = "沒有找到符合查詢條件(" & vWhere & ")的資料"
            frmMsg.ShowMsg(vTmp, "", False)
            GoTo EXE_EXIT
        End If
        Dim vOrderNo
        If Not frmSelect.PickRST(oRs, "編號|客戶|訂金|狀態|電話|手機|總金額|付款別|取貨人|備註", _T("請選擇訂單..", ""), False, 0) Then
            GoTo EXE_EXIT
        End If
        vOrderNo = frmSelect.PickCode
        ' Processes pending window messages after the pick dialog closes, before the next queries
        ' run.
        DoEvents()

        Dim vCust, vShipCustName As String
        Dim vTel1, vTel2, vVip As String
        Dim nPayed, nAmt, nMiscAmt As Decimal
        Dim vDisCount
        Dim vPayType, vStatus, vNote, vInvNo As String
        vSQL = "Select OrderNo, OrderType, CustName, VIPNo, ShipCustName, Status, Tel1, Tel2, PayType, payedamt , Amt, Discount, Remark, UBNo, MiscAmt, InvCustName "
        vSQL = vSQL & " From PO_H"
        vSQL = vSQL & " Where OrderNo = " & QuotStr(vOrderNo, False)
        oRs = goFC.Execute(vSQL, 0)
        vCust = oRs("CustName") & ""
        vVip = oRs("VIPNo") & ""
        vShipCustName = oRs("ShipCustName") & ""
        vStatus = oRs("Status") & ""
        vTel1 = oRs("Tel1") & ""
        vTel2 = oRs("Tel2") & ""
        nPayed = ValFS(oRs("Payedamt") & "")
        nAmt = ValFS(oRs("Amt") & "")
        nMiscAmt = ValFS(oRs("MiscAmt") & "")

        vDisCount = oRs("Discount") & ""
        vPayType = oRs("PayType") & ""
        vInvNo = oRs("UBNo") & ""
        vTitle = oRs("InvCustName") & ""
        Dim vOrderType As String
        vOrderType = oRs("OrderType") & ""
        ' Applies only to "外帶自取" orders: a VIPNo longer than FGTMP_Price2Cap is dropped, and an
        ' InvCustName that starts with "/" is kept as mvMPOCarrierCode with a "0:" prefix, so
        ' "/ABC" becomes "0:/ABC".
        If vOrderType = "外帶自取" And Len(vVip) > FGTMP_Price2Cap Then
            vVip = ""
        End If
        If vOrderType = "外帶自取" And LeftFS(vTitle, 1) = "/" Then
            mvMPOCarrierCode = "0:" & vTitle
            WriteLog("mvMPOCarrierCode=" & mvMPOCarrierCode)
        End If
        vNote = oRs("Remark") & ""
        ' vNote is the order remark, except that a "CYT" "MP" order blanks it and type "U"
        ' replaces it with "PO:" plus the order number. B1 then records whether the note starts
        ' with "外帶", which later drives the "LYSL" remark prefix.
        If gvCustApp = "CYT" And vOrderType = "MP" Then
            vNote = ""
        End If

        If vOrderType = "U" Then
            vNote = "PO:" & vOrderNo
        End If
        Dim B1 As Boolean = False
        If LeftFS(vNote, 2) = "外帶" Then
            B1 = True
        End If

        vTmp = ""
        vTmp = vTmp & "客戶:" & vCust & vbCrLf
        If vShipCustName <> "" Then
            vTmp = vTmp & "收貨人:" & vShipCustName & vbCrLf
        End If
        If vVip <> "" Then
            vTmp = vTmp & "會員編號:" & vVip & vbCrLf
        End If
        vTmp = vTmp & "電話:" & vTel1 & vbCrLf
        vTmp = vTmp & "手機:" & vTel2 & vbCrLf
        If nPayed <> 0 Then
            vTmp = vTmp & _T("訂金:", "") & nPayed & " " & vStatus & vbCrLf
        End If
        If vDisCount <> "" Then
            vTmp = vTmp & _T("折扣:", "") & vDisCount & vbCrLf
        End If
        vTmp = vTmp & _T("金額:", "") & nAmt
        If vPayType <> "" Then
            vTmp = vTmp & "[" & vPayType & "]"
        End If
        If vInvNo <> "" Then
            vTmp = vTmp & vbCrLf & _T("統編:", "") & vInvNo
        End If

        If vFastPick = "Y" Then

        ElseIf frmSure.ShowMsg(vTmp, _T("訂單確認", ""), True) = False Then
            GoTo EXE_EXIT
        End If
        ' An existing member number on the form is kept, while lblInvBNo is always overwritten
        ' with the order's UBNo, even when that is blank.
        If lblVipNo.Text = "" Then
            lblVipNo.Text = vVip
        End If
        lblInvBNo.Text = vInvNo
        ' SumAmt is the total of the order's lines; a null sum becomes "" and so 0 through Val.
        vSQL = "Select sum(Amt) as SumAmt from PO_I "
        vSQL = vSQL & " Where OrderNo = " & QuotStr(vOrderNo, False)
        oRs = goFC.Execute(vSQL, 0)
        Dim oSumAmt As Object
        Dim oDisCountAmt As Object
        If oRs.EOF Then
            oSumAmt = 0
        Else
            oSumAmt = Val(oRs("SumAmt") & "")
        End If
        ' The deposit goes in as a credit: 300 paid gives Qty 1, Price -300, Amt -300. A deposit
        ' of 0 still adds a zero line because the test is >= 0.
        If nPayed >= 0 Then
            AddOrderPO_Item(piTypeNO, psItemName, 1, nPayed * -1, nPayed * -1, "PO:" & vOrderNo, "1", "", "", "", "", "")
        End If

        oDisCountAmt = oSumAmt - (nAmt - nMiscAmt)
        If oDisCountAmt <> 0 Then
            AddOrderPO_Item(piTypeNO, _T("訂單折扣", ""), 1, oDisCountAmt * -1, oDisCountAmt * -1, "PO:" & vOrderNo, "1", "", "", "", "", "")
        End If

        vSQL = "Select * from PO_I "
        vSQL = vSQL & " Where OrderNo = " & QuotStr(vOrderNo, False)
        vSQL = vSQL & " Order by ListNo "
        oRs = goFC.Execute(vSQL, 0)
        ' An order with no lines still gets CalcTotal and the note handling.
        If oRs.EOF Then
            GoTo EXE_CALC
        End If
        vPriceCap = ""
        vItemType = ""
        vKPType = ""
        vDelMark = ""
        vCode = ""
        Do While Not oRs.EOF
            Dim vTypeNo = oRs("TypeNo") & ""
            vName = oRs("ItemName") & ""
            nQty = ValFS(oRs("Qty") & "")
            nPrice = ValFS(oRs("Price") & "")
            nAmt = ValFS(oRs("Amt") & "")
            vRemark = oRs("Remark") & ""
            If gvCustApp = "LYSL" And B1 Then
                vRemark = "外帶包裝." & vRemark
            End If

            If Len(vRemark) > 40 Then
                vRemark = Mid(vRemark, 1, 40)
            End If
            vPriceType = oRs("PriceType") & ""
            vPriceCap = oRs("PriceCap") & ""
            vKPType = oRs("KPType") & ""
            ' A leading "-" is stripped from a longer KPType, so "-K1" becomes "K1", while a lone
            ' "-" is kept.
            If Mid(vKPType, 1, 1) = "-" And Len(vKPType) > 1 Then
                vKPType = Mid(vKPType, 2)
            End If
            vItemType = oRs("ItemType") & ""
            vCode = oRs("ItemCode") & ""
            vDelMark = oRs("DelMark") & ""

            If nQty = 0 Then nQty = 1
            If nPrice = 0 And nAmt <> 0 Then
                nPrice = nAmt / nQty
            End If
            ' Unlike AddOrderPO_2fgTmp, a zero Amt keeps the stored price, and the DelMark read
            ' below is passed through rather than "".
            If nAmt <> 0 Then
                If nPrice * nQty <> nAmt Then
                    nPrice = nAmt / nQty
                End If
            End If
            AddOrderPO_Item(vTypeNo, vName, nQty, nPrice, nAmt, vRemark, vPriceType, vPriceCap, vKPType, vItemType, vCode, vDelMark)

            oRs.MoveNext()
        Loop
EXE_CALC:
        CalcTotal()

        ' With a table open (miTblSeq > 0), the note is written to the ORDERH row whose OrderPID
        ' is cmdTbl.Text and whose OPDate is null. Any affected count other than 1 is shown and
        ' logged, but the title is still set. Without a table, the title text and tag take the
        ' note, or the UBNo when one exists.
        If vNote <> "" Then
            vTmp = "帶入桌次備註:" & vNote & "=>" & miTblSeq
            WriteLog(vTmp)
            If miTblSeq > 0 Then
                vSQL = "UPDATE ORDERH SET Remark = " & QuotStr(vNote, False)
                vSQL = vSQL & " WHERE OrderPID = " & QuotStr(cmdTbl.Text, False)
                vSQL = vSQL & "   AND OPDate IS NULL"
                goFC.Execute(vSQL, bmADODB.vRecAffected)
                If bmADODB.vRecAffected <> 1 Then
                    vTmp = "無法將備註寫入"
                    DisplblMsg(lblMsg, vTmp, 0)
                    WriteLog(vTmp)
                End If
                lblTitle.Text = vNote
            Else
                lblTitle.Text = vNote
                lblTitle.Tag = vNote
                If vInvNo <> "" Then
                    lblTitle.Text = vInvNo
                    lblTitle.Tag = vInvNo
                End If
            End If
        End If
EXE_EXIT:
        On Error Resume Next
        Exit Sub
ERR_PROC:
        ErrorProc(gPOSID & "_fmAP03_AddOrderPO_I")
        GoTo EXE_EXIT
        Resume Next
    End Sub

End Class
