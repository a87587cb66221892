Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when the vipquery call succeeds. On a failed call it shows the service
    ''' error, clears lblVipNo, still records "SV" plus the card number in pnlPayItem.Tag and
    ''' returns False; an exception goes to ErrorProc and also returns False.
    ''' </summary>
    Private Function HIQSVCCardNoCheck(ByVal piCardNo As String) As Boolean
        On Error GoTo ErrHandle
        Dim vCTK As New bmCTK.UDT_CTK
        Dim vArr() As String, vVIPNo As String
        HIQSVCCardNoCheck = False
        ' The card number is shown first and replaced with the VIP number, or cleared, once the
        ' call returns; if an exception is raised before that, the card number stays in the label.
        lblVipNo.Text = piCardNo
        vCTK.TKAPID = "S123"
        vCTK.TxnType = "vipquery"
        ' The request is the card number with ",S" appended, so card "1234" is sent as "1234,S".
        vCTK.TKNo = piCardNo & ",S" '發票載具類型
        If Not bmCTK.ProcCTK(vCTK, False) Then
            frmMsg.ShowMsg(vCTK.ErrorMsg, "", False)
            lblVipNo.Text = ""
            pnlPayItem.Tag = String.Concat("SV", piCardNo)
        Else
            ' The VIP number is the second comma field: an RMSG of "00,V88" shows "V88". A reply
            ' with no comma leaves the label empty, yet the function still returns True.
            vArr = Split(vCTK.RMSG, ",")
            If vArr.Length > 1 Then
                vVIPNo = vArr(1)
            Else
                vVIPNo = ""
            End If
            lblVipNo.Text = vVIPNo
            pnlPayItem.Tag = String.Concat("SV", piCardNo)
            HIQSVCCardNoCheck = True
        End If
ExitHandle:
        On Error Resume Next
        Exit Function
ErrHandle:
        ErrorProc("HIQSVCCardNoCheck")
        GoTo ExitHandle
    End Function

    ''' <summary>
    ''' Only a "振興券" payment larger than the check amount in lblCheckAmt.Tag adds a line; any other
    ''' description or amount leaves the order unchanged.
    ''' </summary>
    Private Sub adjustTax_TK(ByVal psPayDscp As String, ByVal pdPayAmt As Decimal)
        Dim uItem As OrderItem, vItemNote As String
        On Error GoTo ErrHandle
        If psPayDscp <> "振興券" Then Exit Sub
        If pdPayAmt <= lblCheckAmt.Tag Then Exit Sub
        ' The surplus becomes a one-unit line: a check of 450 paid with 500 adds "振興券餘額" at price
        ' and amount 50.
        Dim vChangeAmount As Decimal = pdPayAmt - lblCheckAmt.Tag
        uItem = New OrderItem
        uItem.ItemName = "振興券餘額"
        uItem.Price = vChangeAmount
        uItem.Amt = vChangeAmount
        uItem.Qty = 1
        uItem.ItemNote = ""
        AddFgTmp(uItem, 0)
        ' The cursor is moved to the row just added so the table-service save below works on it.
        fgTmp.Row = fgTmp.Rows - 1
        If gsTableService = "Y" Then
            If Not SaveNewOrder(gOPDate, miTblSeq, "", "") Then
                vItemNote = _T("寫入調整點單資料錯誤", "")
                frmMsg.ShowMsg(vItemNote, "", False)
                ' A failed save takes the added row back out of fgTmp and returns before CalcTotal
                ' and before the check amount changes.
                fgTmp.Rows = fgTmp.Rows - 1
                Exit Sub
            End If
        End If
        CalcTotal()
        ' The check amount is raised to the payment only after CalcTotal, so a second call with
        ' the same payment finds no surplus and returns at once.
        lblCheckAmt.Tag = pdPayAmt
        lblCheckAmt.Text = Format(pdPayAmt, gAmtFmt)
ExitHandle:
        On Error Resume Next
        Exit Sub
ErrHandle:
        ErrorProc("adjustTax_TK")
        GoTo ExitHandle
    End Sub

    ''' <summary>
    ''' Returns True only when the PayType row in xxCode has a Remark of exactly "CASH". A missing
    ''' row, any other remark or a query error gives False.
    ''' </summary>
    Public Function IsCashPayType(ByVal psPayType As String) As Boolean
        '檢查付款類別是否為現金
        On Error GoTo ErrHandle
        IsCashPayType = False
        Dim vRS As FitsRS
        Dim vRemark As String
        vSQL = " Select * From xxCode Where CodeType = 'PayType' "
        vSQL = vSQL & " And Code =  " & QuotStr(psPayType, False)
        vRS = FitsDB.goFC.Execute(vSQL, 0)
        If vRS.EOF Then Exit Function
        ' Appending "" turns a null Remark into an empty string before the comparison.
        vRemark = vRS!Remark & ""
        If vRemark = "CASH" Then
            IsCashPayType = True
        End If
ExitHandle:
        On Error Resume Next
        Exit Function
ErrHandle:
        ErrorProc("IsCashPayType")
        GoTo ExitHandle
    End Function

    ''' <summary>
    ''' Stores a delay in minutes in cmdKPDelay.Tag. Cancelling the prompt leaves any earlier
    ''' setting in place.
    ''' </summary>
    Private Sub cmdKPDelay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKPDelay.Click
        Dim vMsg As String, vInput As String
        On Error GoTo ErrHandle
        vMsg = _T("請輸入延單分鐘數", "")
        If Not frmNumKey.ShowInput(vInput, vMsg, "") Then Exit Sub
        ' A zero or negative value clears the setting.
        If ValFS(vInput) <= 0 Then
            cmdKPDelay.Tag = ""
            DisplblMsg(lblMsg, _T("延單設定清除", ""), 0)
        Else
            ' The tag holds "@" followed by the number, so 15 is stored as "@15".
            cmdKPDelay.Tag = "@" & ValFS(vInput)
            DisplblMsg(lblMsg, _T("延單設定", "") & cmdKPDelay.Tag, 0)
        End If
ExitHandle:
        On Error Resume Next
        Exit Sub
ErrHandle:
        ErrorProc("cmdServID_Click")
        GoTo ExitHandle
    End Sub

    ''' <summary>
    ''' Rewrites puItem for the OCBS item kinds and returns True when its branch finishes. Cancelled
    ''' prompts, empty VIP data and service errors return False with the item unchanged; an item
    ''' name that matches no branch is returned as True untouched.
    ''' </summary>
    Private Function ProcItem_OCBS(ByRef puItem As OrderItem)
        On Error GoTo ErrHandle
        ProcItem_OCBS = False
        Dim vMsg As String, vInput As String, vCardLog As VCardLog
        Dim vCTK As New bmCTK.UDT_CTK, vArr() As String, vOcbsTK As String, vCardNo As String

        ' lblVipNo is filled by HIQSVCCardNoCheck, so the VIP query has to run before any OCBS
        ' item is entered.
        If lblVipNo.Text = "" Then
            vMsg = "請先作VIP查詢"
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If
        ' The prefix is compared on its first eight characters, so any item name beginning with
        ' "OCBS點數抵扣" takes this branch. The If below is separate, so after this block the
        ' exact-name checks are still made.
        If Mid(puItem.ItemName, 1, 8) = "OCBS點數抵扣" Then
            vInput = ""
            vMsg = "請輸入點數條碼"
            If frmANumKey.ShowInput2(vInput, vMsg, "") = False Then Exit Function
            vMsg = "請輸入要抵扣張數"
            If Not frmNumKey.ShowInput(vOcbsTK, vMsg, "") Then Exit Function
            ' An empty barcode or a count of zero or less is only logged; the function returns
            ' False without calling the service.
            If vInput = "" Or ValFS(vOcbsTK) <= 0 Then
                vMsg = puItem.ItemName & "輸入錯誤"
                WriteLog(vMsg)
                Exit Function
            End If

            ' The reference is "CP" plus the current time down to the second, so two requests in
            ' the same second get the same reference.
            vCardNo = "CP" & FormatFS(Now(), "yyMMddhhmmss")
            vCTK.TKAPID = "OCBS"
            vCTK.TxnType = "REDEEM"
            ' REDEEM sends "barcode,count"; the reply is read as field 1 points used, 2 points
            ' left and 4 customer number.
            vCTK.CTK_Request = vInput & "," & vOcbsTK

            If Not bmCTK.ProcCTK(vCTK, False) Then
                vMsg = vCTK.ErrorMsg
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Function
            End If

            vArr = Split(vCTK.RMSG, ",")
            vMsg = _T("客戶號碼:", "") & vArr(4)
            vMsg = vMsg & vbCrLf & _T("交易點數:", "") & vArr(1)
            vMsg = vMsg & vbCrLf & _T("剩餘點數:", "") & vArr(2)
            frmMsg.ShowMsg(vMsg, "", False)
            vCardLog = New VCardLog
            vCardLog.TxnType = "點數抵扣"
            vCardLog.Remark = vCTK.TKAPID
            vCardLog.CardNo = vInput
            vCardLog.POSID = gPOSID
            vCardLog.TxnPoint = ValFS(vOcbsTK)
            vCardLog.RefCheckNo = gPOSID
            vCardLog.TxnDate = gOPDate
            vCardLog.TxnDept = gStoreID
            vCardLog.UserID = gUserID
            ' A failed log write is only logged; the item is still changed and the function still
            ' returns True.
            If Not vCardLog.AddNew(FitsDB.goFC) Then
                vMsg = puItem.ItemName & ": " & gPOSID & _T(" : 寫入VCardLog失敗", "")
                WriteLog(vMsg)
            End If
            ' mvLogRno keeps the first VCardLog row number of the transaction; later rows do not
            ' replace it.
            If mvLogRno = 0 Then
                mvLogRno = vCardLog.RNo
                vMsg = "VCardLog_RNo:" & vCardLog.RNo
                WriteLog(vMsg)
            End If
            ' For a point redemption the quantity becomes the number of tickets entered, and price
            ' and amount are left as they were.
            puItem.Qty = vOcbsTK
        End If
        If puItem.ItemName = "OCBS點數折抵" Then
            vMsg = "請輸入要抵扣金額"
            If Not frmNumKey.ShowInput(vOcbsTK, vMsg, "") Then Exit Function
            vCardNo = "CP" & FormatFS(Now(), "yyMMddhhmmss")
            vCTK.TKAPID = "OCBS"
            vCTK.TxnType = "CASHDIST"
            ' CASHDIST sends "reference,VIP number,amount"; the reply fields are points used,
            ' points left and amount discounted.
            vCTK.CTK_Request = vCardNo & "," & lblVipNo.Text & "," & vOcbsTK

            If Not bmCTK.ProcCTK(vCTK, False) Then
                vMsg = vCTK.ErrorMsg
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Function
            End If
            vArr = Split(vCTK.RMSG, ",")
            vMsg = "客戶號碼:" & lblVipNo.Text
            vMsg = vMsg & vbCrLf & "交易點數:" & vArr(0)
            vMsg = vMsg & vbCrLf & "剩餘點數:" & vArr(1)
            vMsg = vMsg & vbCrLf & "折抵金額:" & vArr(2)
            frmMsg.ShowMsg(vMsg, "", False)
            vCardLog = New VCardLog
            vCardLog.TxnType = "點數折抵"
            vCardLog.Remark = vCTK.TKAPID
            vCardLog.CardNo = vCardNo
            vCardLog.POSID = gPOSID
            vCardLog.TxnPoint = ValFS(vOcbsTK)
            vCardLog.RefCheckNo = gPOSID
            vCardLog.TxnDate = gOPDate
            vCardLog.TxnDept = gStoreID
            vCardLog.UserID = gUserID
            If Not vCardLog.AddNew(FitsDB.goFC) Then
                vMsg = _T("TK作業, ", "") & gPOSID & _T(" : 寫入VCardLog失敗", "")
                WriteLog(vMsg)
            End If
            If mvLogRno = 0 Then
                mvLogRno = vCardLog.RNo
                vMsg = "VCardLog_RNo:" & vCardLog.RNo
                WriteLog(vMsg)
            End If
            ' Discounts are entered as negative lines: an input of 100 gives amount and price of
            ' -100.
            puItem.Amt = ValFS(vOcbsTK) * -1
            puItem.Price = puItem.Amt
        ElseIf puItem.ItemName = "OCBS儲值折抵" Then
            vMsg = "請輸入要抵扣金額"
            If Not frmNumKey.ShowInput(vOcbsTK, vMsg, "") Then Exit Function
            vCardNo = "CP" & FormatFS(Now(), "yyMMddhhmmss")
            vCTK.TKAPID = "OCBS"
            vCTK.TxnType = "CASHDIST"
            ' The trailing ",1" is the only difference between this stored-value request and the
            ' point-discount request above.
            vCTK.CTK_Request = vCardNo & "," & lblVipNo.Text & "," & vOcbsTK & ",1"

            If Not bmCTK.ProcCTK(vCTK, False) Then
                vMsg = vCTK.ErrorMsg
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Function
            End If
            vArr = Split(vCTK.RMSG, ",")
            vMsg = "客戶號碼:" & lblVipNo.Text
            vMsg = vMsg & vbCrLf & "交易金額:" & vArr(0)
            vMsg = vMsg & vbCrLf & "剩餘金額:" & vArr(1)
            vMsg = vMsg & vbCrLf & "折抵金額:" & vArr(2)
            frmMsg.ShowMsg(vMsg, "", False)
            vCardLog = New VCardLog
            vCardLog.TxnType = "儲值折抵"
            vCardLog.Remark = vCTK.TKAPID
            vCardLog.CardNo = vCardNo
            vCardLog.POSID = gPOSID
            vCardLog.TxnPoint = ValFS(vOcbsTK)
            vCardLog.RefCheckNo = gPOSID
            vCardLog.TxnDate = gOPDate
            vCardLog.TxnDept = gStoreID
            vCardLog.UserID = gUserID
            If Not vCardLog.AddNew(FitsDB.goFC) Then
                vMsg = _T("TK作業, ", "") & gPOSID & _T(" : 寫入VCardLog失敗", "")
                WriteLog(vMsg)
            End If
            If mvLogRno = 0 Then
                mvLogRno = vCardLog.RNo
                vMsg = "VCardLog_RNo:" & vCardLog.RNo
                WriteLog(vMsg)
            End If
            puItem.Amt = ValFS(vOcbsTK) * -1
            puItem.Price = puItem.Amt
        ElseIf puItem.ItemName = _T("OCBS儲值累點", "") Then
            vMsg = "請輸入要儲值金額"
            If Not frmNumKey.ShowInput(vOcbsTK, vMsg, "") Then Exit Function
            vCardNo = "CP" & FormatFS(Now(), "yyMMddhhmmss")
            vCTK.TKAPID = "OCBS"
            vCTK.TxnType = "GETPOINT"
            ' GETPOINT sends "reference,VIP number,0,amount", and the reply gives points added and
            ' the new total.
            vCTK.CTK_Request = vCardNo & "," & lblVipNo.Text & ",0," & vOcbsTK
            If Not bmCTK.ProcCTK(vCTK, False) Then
                vMsg = vCTK.ErrorMsg
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Function
            End If
            vArr = Split(vCTK.RMSG, ",")
            vMsg = "客戶號碼:" & lblVipNo.Text
            vMsg = vMsg & vbCrLf & "本次新增點數:" & vArr(0)
            vMsg = vMsg & vbCrLf & "累計點數:" & vArr(1)
            frmMsg.ShowMsg(vMsg, "", False)
            vCardLog = New VCardLog
            vCardLog.TxnType = "儲值累點"
            vCardLog.Remark = vCTK.TKAPID
            vCardLog.CardNo = vCardNo
            vCardLog.POSID = gPOSID
            vCardLog.TxnPoint = ValFS(vOcbsTK)
            vCardLog.RefCheckNo = gPOSID
            vCardLog.TxnDate = gOPDate
            vCardLog.TxnDept = gStoreID
            vCardLog.UserID = gUserID
            If Not vCardLog.AddNew(FitsDB.goFC) Then
                vMsg = _T("TK作業, ", "") & gPOSID & _T(" : 寫入VCardLog失敗", "")
                WriteLog(vMsg)
            End If
            If mvLogRno = 0 Then
                mvLogRno = vCardLog.RNo
                vMsg = "VCardLog_RNo:" & vCardLog.RNo
                WriteLog(vMsg)
            End If
            ' A top-up is a positive line, so entering 500 adds 500 to the order.
            puItem.Amt = ValFS(vOcbsTK)
            puItem.Price = puItem.Amt
        End If
        ProcItem_OCBS = True
ExitHandle:
        On Error Resume Next
        Exit Function
ErrHandle:
        ErrorProc(gPOSID & "_ProcItem_OCBS")
        GoTo ExitHandle
    End Function

    ''' <summary>
    ''' Uses one TAOD coupon for the VIP in lblVipNo: it gets a token and key for the card, redeems
    ''' the scanned code, logs the use and, when the reply names a product, turns puItem into that
    ''' menu item.
    ''' </summary>
    Private Function ProcItem_TAOD(ByRef puItem As OrderItem)
        On Error GoTo ErrHandle
        ProcItem_TAOD = False
        Dim vMsg As String, vInput As String, vCardLog As VCardLog
        Dim vCTK As New bmCTK.UDT_CTK, vArr() As String, vCardNo As String
        Dim vToken As String, vSecretKey As String, vPrdNO As String
        Dim vRS As FitsRS

        If lblVipNo.Text = "" Then
            vMsg = "請先作VIP查詢"
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If
        vCardNo = lblVipNo.Text
        vInput = ""
        vMsg = "請輸入優惠券條碼"
        If frmANumKey.ShowInput2(vInput, vMsg, "") = False Then Exit Function
        If vInput = "" Then
            vMsg = puItem.ItemName & "輸入錯誤"
            WriteLog(vMsg)
            Exit Function
        End If

        '1. 取得Token
        If Not VIPToken_TAOD(vCardNo, vToken, vSecretKey) Then
            Exit Function
        End If

        '2. BCTK + use coupon
        vCTK.TKAPID = "TAOD"
        vCTK.TxnType = "USEGIFT"
        ' The coupon request is "token,key,coupon code" built from the VIPToken_TAOD results.
        vCTK.TKNo = vToken & "," & vSecretKey & "," & vInput
        If Not bmCTK.ProcCTK(vCTK, False) Then
            '檢核碼錯誤、優惠券已使用、優惠券不存在..
            vMsg = vCTK.ErrorMsg
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If

        '3. 取得商品鍵
        vPrdNO = "" '可能會回傳空值
        ' The first reply field is the product code; an empty field keeps puItem as it is, though
        ' the coupon has already been used.
        vArr = Split(vCTK.RMSG, ",")
        If vArr(0) <> "" Then
            vPrdNO = vArr(0)
        End If

        '4. update VCardLog
        vCardLog = New VCardLog
        vCardLog.TxnType = "優惠券抵用"
        vCardLog.Remark = "TAOD:" & vInput
        vCardLog.CardNo = vCardNo
        vCardLog.POSID = gPOSID
        ' A coupon use is logged as one point, with the coupon code kept in Remark after "TAOD:".
        vCardLog.TxnPoint = 1
        vCardLog.RefCheckNo = gPOSID
        vCardLog.TxnDate = gOPDate
        vCardLog.TxnDept = gStoreID
        vCardLog.UserID = gUserID
        If Not vCardLog.AddNew(FitsDB.goFC) Then
            vMsg = puItem.ItemName & ": " & gPOSID & _T(" : 寫入VCardLog失敗", "")
            WriteLog(vMsg)
        End If
        If mvLogRno = 0 Then
            mvLogRno = vCardLog.RNo
            vMsg = "VCardLog_RNo:" & vCardLog.RNo
            WriteLog(vMsg)
        End If

        '5. 設定Item
        If vPrdNO <> "" Then
            vSQL = "Select itemname , typeno , price1 , kptype , itemtype , itemCode from menuitem "
            vSQL = vSQL & " where itemcode = " & QuotStr(vPrdNO, False)
            vRS = FitsDB.goFC.Execute(vSQL, 0)
            If Not vRS.EOF Then
                puItem.TypeNo = vRS!TypeNo & ""
                puItem.ItemName = vRS!ItemName & ""
                puItem.Price = ValFS(vRS!Price1 & "")
                ' The line's amount is the menu's Price1 for a single unit.
                puItem.Amt = puItem.Price
                puItem.KPType = vRS!KPtype & ""
                puItem.ItemType = vRS!ItemType & ""
                puItem.ItemCode = vRS!ItemCode & ""
            End If
        End If
        ProcItem_TAOD = True
ExitHandle:
        On Error Resume Next
        Exit Function
ErrHandle:
        ErrorProc(gPOSID & "_ProcItem_TAOD")
        GoTo ExitHandle
    End Function


    ''' <summary>
    ''' Redeems a 12CM ticket in two calls: QUERYTK turns the scanned code into a batch id and
    ''' REDEEMTK redeems that batch. The result is logged to VCardLog and puItem is set to the
    ''' returned product.
    ''' </summary>
    Private Function ProcItem_12CM(ByRef puItem As OrderItem)
        On Error GoTo ErrHandle
        ProcItem_12CM = False
        Dim vMsg As String, vInput As String, vCardLog As VCardLog
        Dim vCTK As New bmCTK.UDT_CTK, vArr() As String, vCardNo As String
        Dim vRS As FitsRS

        Dim vPOSID As String
        Dim vPRODUCT_CODE As String
        Dim vAVAIL_DISCOUNT_AMOUNT As Integer
        Dim vHashId As String
        Dim vTmp1() As String
        Dim vBatchTK As String

        If lblVipNo.Text = "" Then
            vMsg = "請先作VIP查詢"
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If
        vCardNo = lblVipNo.Text
        vInput = ""
        vMsg = "請輸入優惠券條碼"
        If frmANumKey.ShowInput2(vInput, vMsg, "") = False Then Exit Function
        If vInput = "" Then
            vMsg = puItem.ItemName & "輸入錯誤"
            WriteLog(vMsg)
            Exit Function
        End If

        vCTK.TKAPID = "12CM"
        vCTK.TxnType = "QUERYTK"
        vCTK.CTK_Request = vInput
        ' The code goes in both CTK_Request and TKNo; vCTK is reused, so these fields are still
        ' set on the REDEEMTK call.
        vCTK.TKNo = vInput
        If Not bmCTK.ProcCTK(vCTK, False) Then
            vMsg = vCTK.ErrorMsg
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If
        'BATCH_UUID
        vBatchTK = vCTK.RMSG
        vCTK.TKAPID = "12CM"
        vCTK.TxnType = "REDEEMTK"
        vCTK.CTK_Request = vBatchTK
        WriteLog("12cm票券核銷Batch_uuid=" & vBatchTK)
        If Not bmCTK.ProcCTK(vCTK, False) Then
            vMsg = vCTK.ErrorMsg
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If
        vArr = Split(vCTK.RMSG, ",")

        vCardLog = New VCardLog
        If vArr.Length > 0 Then
            ' The first reply field holds four parts split by "@": product code, hash id, POS id
            ' and available amount, e.g. "A01@h9@P2@3".
            vTmp1 = Split(vArr(0), "@")
            vPRODUCT_CODE = vTmp1(0)
            vHashId = vTmp1(1)
            vPOSID = vTmp1(2)
            ' Val takes the leading number of the fourth part, and the result is stored in an
            ' Integer.
            vAVAIL_DISCOUNT_AMOUNT = Val(vTmp1(3))
            WriteLog("12cm票券核銷成功HashID=" & vHashId)
        End If
        vCardLog.TxnType = "12CM票券"
        ' Remark keeps card number, reply POS id, hash id and amount, comma-separated, so the
        ' redemption can be matched later.
        vCardLog.Remark = vCardNo & "," & vPOSID & "," & vHashId & "," & vAVAIL_DISCOUNT_AMOUNT
        vCardLog.CardNo = vCardNo
        vCardLog.POSID = gPOSID
        vCardLog.TxnPoint = vAVAIL_DISCOUNT_AMOUNT
        vCardLog.RefCheckNo = gPOSID
        vCardLog.TxnDate = gOPDate
        vCardLog.TxnDept = gStoreID
        vCardLog.UserID = gUserID
        If Not vCardLog.AddNew(FitsDB.goFC) Then
            vMsg = puItem.ItemName & ": " & gPOSID & _T(" : 寫入VCardLog失敗", "")
            WriteLog(vMsg)
        End If
        If mvLogRno = 0 Then
            mvLogRno = vCardLog.RNo
            vMsg = "VCardLog_RNo:" & vCardLog.RNo
            WriteLog(vMsg)
        End If

        If vPRODUCT_CODE <> "" Then
            vSQL = "Select itemname , typeno , price1 , kptype , itemtype , itemCode from menuitem "
            vSQL = vSQL & " where itemcode = " & QuotStr(vPRODUCT_CODE, False)
            vRS = FitsDB.goFC.Execute(vSQL, 0)
            If Not vRS.EOF Then
                puItem.TypeNo = vRS!TypeNo & ""
                puItem.ItemName = vRS!ItemName & ""
                puItem.Price = ValFS(vRS!Price1 & "")
                ' The available amount becomes the quantity: with Price1 40 and an amount of 3 the
                ' line is 3 × 40 = 120.
                puItem.Qty = vAVAIL_DISCOUNT_AMOUNT
                puItem.Amt = puItem.Qty * puItem.Price
                puItem.KPType = vRS!KPtype & ""
                puItem.ItemType = vRS!ItemType & ""
                puItem.ItemCode = vRS!ItemCode & ""
                ' The scanned ticket code is kept as the item note on the order line.
                puItem.ItemNote = vInput
            End If
        End If

        ProcItem_12CM = True
ExitHandle:
        On Error Resume Next
        Exit Function
ErrHandle:
        ErrorProc(gPOSID & "_ProcItem_12CM")
        GoTo ExitHandle
    End Function

End Class
