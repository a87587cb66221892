' Function-key routines for the order-entry form. They void ticket lines, split a quantity into
' single rows and store a pager number. They also enter invoice data, list active promotions, hand
' over prepaid orders, query a payment status and turn trailing rows into set components. Most
' routines read the selected fgTmp row, check it, update tables through goFC and mirror the change
' in the grid before CalcTotal. Every routine passes errors to ErrorProc with its name and then
' leaves through Err_Exit.
Imports C1.Win.C1FlexGrid.Classic

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Voids a ticket line. It accepts only a selected row with code "988" in column 8, a quantity
    ''' above zero and a note that is not already the cancel marker. After confirmation it zeroes
    ''' quantity and amount in ORDERI and in the grid, recalculates totals and resaves the order
    ''' with SaveNewOrder.
    ''' </summary>
    Public Sub MILK_CancelT()
        On Error GoTo ErrorHandler
        Dim llRNo As Integer
        Dim liRow As Integer = fgTmp.Row
        Dim lsMsg As String
        ' Row 0 is the header row, so a Row below 1 means no line is selected.
        If liRow < 1 Then
            lsMsg = _T("請選擇票券沖正", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If
        ' RNo identifies the ORDERI record. ValFS turns the cell text into a number before CInt.
        llRNo = CInt(ValFS(fgTmp.Item(liRow, FGTMP_RNo)))

        ' Only code "988" falls through the empty Case. Every other code exits with a message.
        Select Case CStr(fgTmp.Item(liRow, 8))
            Case "988"
            Case Else
                lsMsg = _T("一般品項無法沖正", "")
                frmMsg.ShowMsg(lsMsg, "", False)
                Exit Sub
        End Select

        If fgTmp.Item(liRow, 3) <= 0 Then
            lsMsg = _T("品項數量小於1, 無法沖正", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If

        ' The note column doubles as the cancel marker, so a row that was voided once is refused a
        ' second time.
        If fgTmp.Item(liRow, FGTMP_ItemNote) = "操作取消" Then
            lsMsg = _T("已經被沖正過, 無法沖正", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If

        Dim lsCTKMemo As String
        ' The memo is read before the note is overwritten, so a declined confirmation is logged
        ' with the row's own memo.
        lsCTKMemo = CStr(fgTmp.Item(liRow, FGTMP_ItemNote))


        lsMsg = vbCrLf & _T("選擇的票券將從帳單刪除, 不會進行返還", "") & vbCrLf & vbCrLf
        lsMsg = lsMsg & _T("消費者的票券已經被使用", "") & vbCrLf & vbCrLf
        lsMsg = lsMsg & _T("請再次確認要從帳單刪除這張已經被核銷的票券", "")
        If Not frmSure.ShowMsg(lsMsg, "", True) Then
            WriteAPLog(App.EXEName, "沖正票券再次確認時取消", lsCTKMemo, Nothing)
            Exit Sub
        End If


        ' The OPDate IS NULL filter limits the update to records of an order that is not yet
        ' closed.
        vSQL = "UPDATE ORDERI set Remark = '操作取消'"
        vSQL = vSQL & ",Qty=0"
        vSQL = vSQL & ",Amt=0"
        vSQL = vSQL & " WHERE RNO =" & QuotStr(CStr(llRNo), False)
        vSQL = vSQL & " AND OPDate is NULL"
        goFC.Execute(vSQL)

        ' The grid mirrors the database update: quantity in column 3 and amount in column 4 become
        ' 0, and the note gets the marker tested above. CalcTotal then recomputes totals before
        ' the save.
        fgTmp.Item(liRow, 3) = 0
        fgTmp.Item(liRow, 4) = 0
        fgTmp.Item(liRow, FGTMP_ItemNote) = "操作取消"
        CalcTotal()
        ' A failed save is reported and logged. The ORDERI update above has already been executed
        ' and stays in place.
        If Not SaveNewOrder(gOPDate, miTblSeq, "", "") Then
            lsMsg = _T("沖正票券完成, 但是更新點單資料錯誤", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            WriteAPLog(App.EXEName, "沖正票券完成但是更新清單錯誤", "SaveNewOrder Error", Nothing)
            Exit Sub
        End If

Err_Exit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("MILK_CancelT")
        Resume Err_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Both function buttons pass their caption to Do_FuncAB. The action therefore follows the
    ''' button's current text, not which button was pressed.
    ''' </summary>
    Private Sub cmdFuncB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFuncB.Click
        On Error GoTo ErrorHandler
        Call Do_FuncAB(cmdFuncB.Text)
Err_Exit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdFuncB_Click")
        Resume Err_Exit
        Resume Next
    End Sub

    Private Sub cmdFuncA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFuncA.Click
        On Error GoTo ErrorHandler
        Call Do_FuncAB(cmdFuncA.Text)
Err_Exit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdFuncA_Click")
        Resume Err_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Compares the caption with the translated labels from _T. A caption matching neither label
    ''' does nothing.
    ''' </summary>
    Private Sub Do_FuncAB(ByVal psFuncDscp As String)
        On Error GoTo ErrorHandler
        Select Case psFuncDscp
            Case _T("拆單", "")
                Call DoSplitItem()
            Case _T("叫號器", "")
                Call DoCallNo()
        End Select
Err_Exit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("Do_FuncAB")
        Resume Err_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Handles invoice menu items chosen by name. It runs carrier entry through fmInvE when gvInvE
    ''' is "Y", or entry of an 8-digit business number into lblInvBNo.
    ''' </summary>
    Private Sub Do_InputInvInfo(ByVal psItemName As String)
        Dim lsMsg As String
        Dim lsNum As String
        On Error GoTo ErrorHandler
        Select Case psItemName
            Case _T("載具輸入", "")
                If gvInvE = "Y" Then
                    ' When the carrier form is cancelled, its carrier, love-code and amount fields
                    ' are cleared so values from an earlier entry are not reused.
                    If Not fmInvE.ShowForm() Then
                        lsMsg = "清除發票設定資料"
                        WriteLog(gPOSID & "_cmdmenuitem_Click_載具輸入:" & lsMsg)
                        fmInvE.txtCarrierCode.Text = ""
                        fmInvE.mvCarrierType = ""
                        fmInvE.txtLoveCode.Text = ""
                        fmInvE.txtInvAmt.Text = ""
                    End If
                    WriteLog(gPOSID & "_cmdmenuitem_Click_載具輸入:" & fmInvE.txtCarrierCode.Text & "/" & fmInvE.mvCarrierType)
                End If
            Case _T("統編輸入", "")
                If Not frmNumKey.ShowInput(lsNum, "", "") Then Exit Sub
                ' An empty entry clears lblInvBNo, which is how a business number is removed.
                If lsNum = "" Then
                    lblInvBNo.Text = lsNum
                    Exit Sub
                End If
                If lsNum.Length <> 8 Then
                    lsMsg = _T("必需輸入8碼數字", "")
                    frmMsg.ShowMsg(lsMsg, "", False)
                    Exit Sub
                End If
                ' The length test alone accepts any eight characters. The pattern then requires
                ' all eight to be digits: "1234567A" passes the length test but fails here.
                If Not System.Text.RegularExpressions.Regex.IsMatch(lsNum, "^[0-9]{8}$") Then
                    lsMsg = _T("必需輸入8碼數字", "")
                    frmMsg.ShowMsg(lsMsg, "", False)
                    Exit Sub
                End If
                If lsNum = "00000000" Then
                    lsMsg = _T("統編號檢查錯誤:" & lsNum, "")
                    frmMsg.ShowMsg(lsMsg, "", False)
                    Exit Sub
                End If
                ' A failed CheckBNo only shows a warning. The number is still stored in lblInvBNo
                ' below.
                If Not CheckBNo(lsNum) Then
                    lsMsg = _T("統編號檢查錯誤:" & lsNum, "") & vbCrLf
                    frmMsg.ShowMsg(lsMsg, "", False)
                End If
                lblInvBNo.Text = lsNum
        End Select
Err_Exit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("Do_InputInvInfo")
        Resume Err_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Lists PROMOL2 promotions active on gOPDate for an item and shows them in lblMsg. A promotion
    ''' matches on the item name or on the item's group, taken from Menuitem.CtrlFlag.
    ''' </summary>
    Private Sub ShowPromoName(ByVal psItemName As String)
        Dim lsMsg As String = ""
        Dim loRs As FitsRS
        Dim lsPromoName As String = ""
        Dim lsSQL As String
        Dim lsMbrType2 As String = ""
        Dim lsMatchGroup As String = ""
        Dim lsTmp As String

        On Error GoTo ErrorHandler

        lsSQL = "select * from Menuitem where itemname = " & QuotStr(psItemName, False)
        loRs = goFC.ExecuteSet(lsSQL)
        ' When the item is missing from Menuitem, lsMatchGroup stays empty and only the MatchItem
        ' test is used.
        If Not loRs.EOF Then
            lsMatchGroup = loRs("CtrlFlag") & ""
        End If

        lsSQL = "select * from PROMOL2"
        If lsMatchGroup <> "" Then
            lsSQL = lsSQL & " where (MatchItem = " & QuotStr(psItemName, False) & " or matchGroup = " & QuotStr(lsMatchGroup, False) & " )"
        Else
            lsSQL = lsSQL & " where MatchItem = " & QuotStr(psItemName, False)
        End If

        ' Both date bounds are inclusive, so a promotion is listed on its first and last day as
        ' well.
        lsSQL = lsSQL & " and PDateE >= " & QuotDate(gOPDate, "")
        lsSQL = lsSQL & " and PDateB <= " & QuotDate(gOPDate, "")
        lsSQL = lsSQL & " order by PDateB"
        loRs = goFC.ExecuteSet(lsSQL)
        Do While Not loRs.EOF
            lsTmp = loRs("PromoName") & ""
            ' Names are joined with a trailing slash, e.g. "A/B/". With no matching rows nothing
            ' is displayed and lblMsg keeps its previous text.
            lsPromoName = lsPromoName & lsTmp & "/"
            loRs.MoveNext()
        Loop
        If lsPromoName <> "" Then
            lsMsg = "促銷優惠:" & lsPromoName
            Call DisplblMsg(lblMsg, lsMsg, 0)
        End If

Err_Exit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_ShowPromoName")
        Resume Err_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Splits one unit off the selected row. A new row is appended at the end of the grid, carrying
    ''' every column's text and the row's RowData.
    ''' </summary>
    Private Sub DoSplitItem()
        Dim lsItemCode As String
        Dim lsNewRow As String
        Dim llQty As Decimal
        Dim llPrice As Decimal
        Dim liCol As Integer
        On Error GoTo ErrorHandler

        Dim liRow As Integer = fgTmp.Row
        If liRow < 1 Then
            GoTo Err_Exit
        End If
        ' CheckSendItem decides whether the row may be split. The row is left untouched when it
        ' returns False.
        If Not CheckSendItem(liRow) Then GoTo Err_Exit

        Dim loUDT As Object
        loUDT = fgTmp.RowData(liRow)
        llQty = CDec(fgTmp.Item(liRow, 3))
        llPrice = CDec(fgTmp.Item(liRow, 5))
        ' At least one unit must stay on each row. Fractional quantities above 1 also pass: 1.5
        ' leaves 0.5 on the original row.
        If llQty <= 1 Then
            vMsg = "數量不足拆單:" & llQty
            Call DisplblMsg(lblMsg, vMsg, 0)
            GoTo Err_Exit
        End If
        '======================================================
        lsItemCode = CStr(fgTmp.Cell(CellPropertySettings.flexcpText, liRow, 1, liRow, fgTmp.Cols - 1))
        lsNewRow = CStr(fgTmp.Rows)
        fgTmp.AddItem(lsNewRow)
        For liCol = 1 To fgTmp.Cols - 1
            lsItemCode = CStr(fgTmp.Cell(CellPropertySettings.flexcpText, liRow, liCol, liRow, liCol))
            ' Text is copied cell by cell starting at column 1, so column 0 keeps what AddItem put
            ' there.
            fgTmp.Cell(CellPropertySettings.flexcpText, fgTmp.Rows - 1, liCol, fgTmp.Rows - 1, liCol) = lsItemCode
        Next
        fgTmp.RowData(fgTmp.Rows - 1) = loUDT

        ' Example: quantity 3 at price 50 gives a new row of 1 and 50 and leaves the original at 2
        ' and 100. The combined amount stays 150.
        fgTmp.Item(fgTmp.Rows - 1, 3) = 1
        fgTmp.Item(fgTmp.Rows - 1, 4) = llPrice
        fgTmp.Item(liRow, 3) = llQty - 1
        fgTmp.Item(liRow, 4) = llPrice * (llQty - 1)

Err_Exit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("DoSplitItem")
        Resume Err_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Asks for a pager number from 1 to 999 and shows it in lblTitle, both Text and Tag. When a
    ''' table sequence exists, it also stores the number as the remark of the open ORDERH record.
    ''' </summary>
    Private Sub DoCallNo()
        Dim lsSQL As String
        Dim lsMsg As String
        Dim lsNum As String
        Dim lsOrderPID As String
        Dim lsCallNo As String = ""
        On Error GoTo ErrorHandler
        If Not frmNumKey.ShowInput(lsNum, _T("請輸入叫號器號碼", ""), "") Then Exit Sub
        If lsNum = "" Then GoTo Err_Exit
        lsCallNo = TrimFS(lsNum)
        ' 輸入的值必須大於 0, 且不能超過 999
        If ValFS(lsCallNo) <= 0 Or ValFS(lsCallNo) > 999 Then
            lsMsg = _T("輸入值錯誤", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            GoTo Err_Exit
        End If
        lblTitle.Text = lsCallNo
        lblTitle.Tag = lsCallNo
        ' Without a table sequence there is no order header to update, so the number lives only on
        ' lblTitle.
        If miTblSeq <= 0 Then
            GoTo Err_Exit
        End If
        ' OrderPID is the table name, a dash and the sequence, e.g. "A1-3" for msTblName "A1" and
        ' miTblSeq 3.
        lsOrderPID = msTblName & "-" & CStr(miTblSeq)
        vSQL = "UPDATE ORDERH SET Remark = " & QuotStr(lsCallNo, False)
        vSQL = vSQL & " WHERE OrderPID = " & QuotStr(lsOrderPID, False)
        vSQL = vSQL & "   AND OPDate IS NULL"
        goFC.Execute(vSQL, vRecAffected)
        ' Exactly one open header must match. Zero or several affected rows are reported as a
        ' failure, although lblTitle already shows the new number.
        If vRecAffected <> 1 Then
            lsMsg = _T("無法將備註寫入", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            GoTo Err_Exit
        End If

Err_Exit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("DoCallNo")
        Resume Err_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Marks a customer preorder as picked up without a sales transaction. It searches open PO_H
    ''' orders by a text fragment and lets the user pick one. Unpaid orders are refused; otherwise
    ''' the details are confirmed, status and ship date are set, and logs and a pickup text file are
    ''' written.
    ''' </summary>
    Private Sub PO_PICK_NoTxn()
        Dim lsMsg As String = ""
        Dim loRs As FitsRS
        Dim lsCustName As String
        Dim lsStatus As String
        Dim lsCustNo As String
        Dim lsOrderNo As String
        Dim lsPayType As String
        Dim lsDiscount As Object
        Dim lsRemark As Object
        Dim lsShipCustName As String
        Dim lsUBNo As String
        Dim lsTel1 As String
        Dim lsTel2 As String
        Dim liAmt As Decimal
        Dim liPayed As Decimal
        Dim liMiscAmt As Decimal
        Dim lsFind As String = ""

        On Error GoTo ErrorHandler
        lsMsg = _T("請輸入訂單查詢條件", "")
        If frmANumKey.ShowInput2(lsFind, lsMsg, "") = False Then
            Exit Sub
        End If
        If Len(lsFind) > 20 Then
            lsMsg = _T("最多輸入20碼", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If


        vSQL = "Select OrderNo, CustName, payedamt, Status, Tel1, Tel2 ,  Amt, PayType, ShipCustName, Remark  "
        vSQL = vSQL & " From PO_H"
        ' Lists orders due up to the later of gOPDate and now, plus orders with a blank or null
        ' ship date.
        If CVDate(gOPDate) > Now Then
            vSQL = vSQL & " Where ( ShipDate <= " & goFC.QuotDate(gOPDate)
            vSQL = vSQL & "    or shipdate = '' or shipdate is null ) "
        Else
            vSQL = vSQL & " Where ( ShipDate <= " & goFC.QuotDate(Now)
            vSQL = vSQL & "    or shipdate = '' or shipdate is null ) "
        End If

        ' Excludes OrderType '1', orders already picked up, cancelled or voided, and orders
        ' delivered in batches.
        vSQL = vSQL & "   And OrderType <> '1' "
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已取貨", ""), False)
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已取消", ""), False)
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("已作廢", ""), False)
        vSQL = vSQL & "   And Status <>  " & QuotStr(_T("取消", ""), False)
        vSQL = vSQL & "   And ShipTerm <>  " & QuotStr(_T("分批交貨", ""), False)

        ' The fragment is matched anywhere in the customer name, both phones, the receiver and the
        ' order number. An empty fragment lists every eligible order.
        If lsFind <> "" Then
            vSQL = vSQL & "   And ( CustName Like " & QuotStr("%" & lsFind & "%", False)
            vSQL = vSQL & "   or Tel1 Like " & QuotStr("%" & lsFind & "%", False)
            vSQL = vSQL & "   or Tel2 Like " & QuotStr("%" & lsFind & "%", False)
            vSQL = vSQL & "   or ShipCustName Like " & QuotStr("%" & lsFind & "%", False)
            vSQL = vSQL & "   or OrderNo Like " & QuotStr("%" & lsFind & "%", False) & ")"
        End If
        vSQL = vSQL & " Order By Status, OrderNo "

        loRs = goFC.Execute(vSQL)
        If loRs.EOF Then
            lsMsg = "沒有找到符合查詢條件(" & lsFind & ")的資料"
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If

        '==================================

        If Not frmSelect.PickRST(loRs, "編號|客戶|訂金|狀態|電話|手機|總金額|付款別|取貨人|備註", _T("請選擇訂單..", ""), False, 0) Then
            Exit Sub
        End If
        ' PickCode holds the order number of the chosen row. The order is read again because the
        ' list query lacks VIPNo, Discount, UBNo and MiscAmt.
        lsOrderNo = CStr(frmSelect.PickCode)
        DoEvents()

        vSQL = "Select OrderNo, CustName, VIPNo, ShipCustName, Status, Tel1, Tel2, PayType, payedamt , Amt, Discount, Remark, UBNo, MiscAmt "
        vSQL = vSQL & " From PO_H"
        vSQL = vSQL & " Where OrderNo = " & QuotStr(lsOrderNo, False)
        loRs = goFC.Execute(vSQL)
        lsCustName = loRs("CustName") & ""
        lsCustNo = loRs("VIPNo") & ""
        lsShipCustName = loRs("ShipCustName") & ""
        lsStatus = loRs("Status") & ""
        lsTel1 = loRs("Tel1") & ""
        lsTel2 = loRs("Tel2") & ""
        liPayed = ValFS(loRs("Payedamt") & "")
        liAmt = ValFS(loRs("Amt") & "")
        liMiscAmt = ValFS(loRs("MiscAmt") & "")
        lsDiscount = loRs("Discount") & ""
        lsPayType = loRs("PayType") & ""
        lsUBNo = loRs("UBNo") & ""
        ' Pickup needs the paid amount to cover the total: Amt 500 with Payedamt 300 is refused,
        ' while Amt 500 with Payedamt 500 passes.
        If Val(liAmt) > Val(liPayed) Then
            lsMsg = _T("本單尚未付清, 無法取貨", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If

        lsRemark = loRs("Remark") & ""

        lsMsg = ""
        lsMsg = lsMsg & "客戶:" & lsCustName & vbCrLf
        If lsShipCustName <> "" Then
            lsMsg = lsMsg & "收貨人:" & lsShipCustName & vbCrLf
        End If
        If lsCustNo <> "" Then
            lsMsg = lsMsg & "會員編號:" & lsCustNo & vbCrLf
        End If
        lsMsg = lsMsg & "電話:" & lsTel1 & vbCrLf
        lsMsg = lsMsg & "手機:" & lsTel2 & vbCrLf
        If liPayed <> 0 Then
            lsMsg = lsMsg & _T("訂金:", "") & liPayed & " " & lsStatus & vbCrLf
        End If
        If lsDiscount <> "" Then
            lsMsg = lsMsg & _T("折扣:", "") & lsDiscount & vbCrLf
        End If
        lsMsg = lsMsg & _T("金額:", "") & liAmt
        If lsPayType <> "" Then
            lsMsg = lsMsg & "[" & lsPayType & "]"
        End If
        If lsUBNo <> "" Then
            lsMsg = lsMsg & vbCrLf & _T("統編:", "") & lsUBNo
        End If

        If Not frmSure.ShowMsg(lsMsg, _T("訂單提貨確認", ""), True) Then Exit Sub

        ' ShipDate becomes the business date gOPDate, and UpdDate takes the date string supplied
        ' by goFC.
        vSQL = "Update PO_H set status = '已取貨' "
        vSQL = vSQL & " , ShipDate = " & QuotDate(gOPDate, "")
        vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
        vSQL = vSQL & " Where OrderNo = " & QuotStr(lsOrderNo, False)
        goFC.Execute(vSQL, vRecAffected)
        ' A row count other than one is only logged. The pickup log entries and the text file
        ' below are still written.
        If vRecAffected <> 1 Then
            lsMsg = "修改訂單的狀態錯誤:" & vSQL
            WriteLog(lsMsg)
        End If

        '=============================

        WriteAPLog(App.EXEName, _T("訂單提貨", ""), _T("訂單號:", "") & lsOrderNo, Nothing)
        ' The file name combines the order number and gStoreID, in the DAT folder one level above
        ' the application path.
        WriteText(_T("訂貨取貨", ""), App.Path & "\..\DAT\PT" & lsOrderNo & "_" & gStoreID & ".TXT", Nothing)
        WriteLog(_T("訂單提貨, 訂單號:", "") & lsOrderNo)

Err_Exit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_PO_PICK_NoTxn")
        Resume Err_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Queries a payment transaction through ProcCTK and returns True on the first successful call.
    ''' The request is the first comma-separated field of puData.RMSG.
    ''' </summary>
    Private Function QryLinePay(ByRef puData As UDT_CTK) As Boolean
        Dim lsMsg As String = ""
        Dim laData() As String
        Dim liCnt As Integer

        On Error GoTo ErrorHandler

        QryLinePay = False
        liCnt = 0
        ' When RMSG contains no comma, the whole string becomes the request.
        laData = Split(puData.RMSG, ",")
        Dim lsRequest As String = laData(0)
        ' Makes up to three attempts. Response code "TERR" stops retrying at once, while any other
        ' failure tries again. Because puData is ByRef, the caller sees the fields set by the last
        ' attempt.
        Do
            liCnt = liCnt + 1
            puData.TKAPID = "LPAY"
            puData.TxnType = "QRYTXN"
            puData.CTK_Request = lsRequest
            If ProcCTK(puData, False) Then
                QryLinePay = True
                Exit Do
            End If
            If puData.CTK_RCode = "TERR" Then
                Exit Do
            End If
        Loop While liCnt < 3

Err_Exit:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_fmAP03_QryLinePay")
        Resume Err_Exit
        Resume Next
    End Function

    Private Sub MakeSetS2()
        '==================================================================
        '將最近的 "S1" 項目之後的品項設定為 "S2"
        '==================================================================
        Dim liCnt As Integer
        Dim liSetRow As Integer
        Dim lsMsg As String

        On Error GoTo ErrorHandler
        If fgTmp.Rows <= 1 Then GoTo Err_Exit

        '==================================
        '找到 set 的位置
        liSetRow = -1
        ' Searches upward from the last row, so the lowest "S1" or "SN" row becomes the set head.
        ' "SN" counts as a head too.
        For liCnt = fgTmp.Rows - 1 To 1 Step -1
            Select Case fgTmp.Item(liCnt, 7)
                Case "S1", "SN"
                    liSetRow = liCnt
                    Exit For
            End Select
        Next

        If liSetRow < 1 Then
            lsMsg = "沒有找到套餐時價項"
            frmMsg.ShowMsg(lsMsg, "", False)
            GoTo Err_Exit
        End If

        ' Every row after the head becomes a zero-priced component. With Rows 7 and the head at
        ' row 4, rows 5 and 6 change.
        For liCnt = liSetRow + 1 To fgTmp.Rows - 1
            fgTmp.Item(liCnt, 7) = "S2"
            '選為S2 的項目其單價應為 0
            fgTmp.Item(liCnt, 5) = 0
            fgTmp.Item(liCnt, 4) = 0
        Next
        ' Selection moves back to the set head before totals are recalculated.
        fgTmp.Row = liSetRow
        CalcTotal()

Err_Exit:
        On Error Resume Next
        ' Focus returns to the grid on every exit, including after an error.
        fgTmp.Focus()
        Exit Sub
ErrorHandler:
        ErrorProc("MakeSetS2")
        Resume Err_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs only when the grid holds no item rows. It checks for picked-up TGV2 orders shipped on
    ''' gOPDate whose InvType is not 'F', then opens fmPOFinish.
    ''' </summary>
    Private Sub cmdPOFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPOFinish.Click
        Dim loRs As FitsRS
        Dim lsMsg As String
        On Error GoTo ErrorHandler

        If fgTmp.Rows > 1 Then Exit Sub

        vSQL = "Select OrderNo, Status, Amt, CustName, PayType, shiptime, Tel1, Remark  "
        vSQL = vSQL & " From PO_H"
        vSQL = vSQL & " Where ShipDate = " & goFC.QuotDate(gOPDate)
        vSQL = vSQL & "   And OrderType = 'TGV2' "
        vSQL = vSQL & "   And Status = '已取貨' "
        vSQL = vSQL & "   And (InvType is null or InvType <> 'F') "
        vSQL = vSQL & " Order By OrderNo "
        loRs = goFC.Execute(vSQL)
        ' An empty result only shows a message. fmPOFinish still opens afterwards, and the query's
        ' rows are not handed to it.
        If loRs.EOF Then
            lsMsg = "沒有找到待完成的訂單"
            frmMsg.ShowMsg(lsMsg, "", False)
        End If
        If Not fmPOFinish.ShowForm() Then Exit Sub
Err_Exit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdPOFinish_Click")
        Resume Err_Exit
        Resume Next
    End Sub


End Class
