' Handles a POS order form's actions for paying part of a bill by IC card, marking an item as
' take-out, setting invoice options, and applying percentage discounts to order lines. Each action
' works on the fgTmp grid, where column 2 holds the price-type text, 4 the amount, 5 the unit
' price, 6 the price cap, 7 the discount cap and 8 the type number, and then recalculates totals
' through CalcCheckAmt or CalcTotal. Both discount paths mark what they touch so that neither
' discounts the same line twice: the multi-discount writes D into column 6 and skips lines whose
' column 2 contains ND, while SendItemDO writes an ND-prefixed value into column 2. SendItemDO
' also stores that value in the ORDERI row for a line already sent, then appends a negative
' discount line. Errors go to bmBase.ErrorProc, and Resume Next carries on with the next statement
' rather than leaving the handler.
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    Private Sub cmdICDeduct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdICDeduct.Click
        'Adjust IC Card Price old = DAmt
        On Error GoTo ErrHandler
        Dim vlDAmt, vlOrderAmt, vlSubTotal As Decimal
        Dim viLogRno As Integer
        Dim vsICCardNo As String
        Dim vsDAmt As Decimal
        Dim vbRet As Boolean
        Dim vsItemCode As String
        Dim oItem As OrderItem
        Dim vMsg As String = ""
        Dim vSql As String
        Dim vsTmp As String = ""

        'Checkcode 不可使用IC卡
        If msTblName = bmBase._T("補帳", "") Then
            vMsg = bmBase._T("補帳作業不能使用IC卡收款", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitSub
        End If

        'Normal Check Process

        Me.Enabled = False
        cmdICDeduct.Visible = False
        bmBase.Pause(0.1)

        'Init
        vsICCardNo = ""
        viLogRno = 0
        ' The amount still due is read from lblCheckAmt.Tag, which CalcCheckAmt keeps up to date.
        vlDAmt = CDec(lblCheckAmt.Tag)
        vMsg = bmBase._T("結帳IC抵扣, 結帳金額", "") & CStr(vlDAmt)
        bmBase.WriteLog(vMsg)

        'ok, IC Card Pick Amt if Return DAmt=0
        vbRet = DoICCard("DAmt", msTblName, vlDAmt, 0, vsICCardNo, viLogRno, vsDAmt)
        If vbRet = False Then
            vMsg = bmBase._T("結帳IC抵扣, IC卡作業失敗", "") & CStr(vsDAmt)
            bmBase.WriteLog(vMsg)
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitSub
        End If
        If vsDAmt <> 0 Then
            'Return Price not equal CheckItem Price then Continue, else return OrderItem
            vlDAmt = vsDAmt
        Else
            vMsg = bmBase._T("結帳IC抵扣, 抵扣金額:", "") & CStr(vsDAmt)
            bmBase.WriteLog(vMsg)
            GoTo ExitSub
        End If

        'ok, add new ICCard Deduct item
        msICCardNo = vsICCardNo
        ' Only the first card transaction's log number is kept for the order; later deductions
        ' leave mvLogRno unchanged.
        If mvLogRno = 0 Then mvLogRno = viLogRno

        oItem = New OrderItem
        oItem.ItemCode = ""
        oItem.CtrlFlag = ""
        oItem.KPType = ""
        oItem.ItemType = "NS"
        oItem.ItemName = bmBase._T("IC抵扣", "")
        oItem.TypeNo = 0
        oItem.Remark = ""
        oItem.ItemNote = msICCardNo
        ' Placeholder prices of 0.01 are stored on the line; the real value is the negative Price
        ' set below.
        oItem.Price1 = 0.01D
        oItem.Price2 = 0.01D
        oItem.Price3 = 0.01D
        oItem.Price1Cap = ""
        oItem.Price2Cap = ""
        oItem.Price3Cap = ""
        ' Negative price and amount make the line reduce the bill, for example a deduction of 300
        ' gives Price = Amt = -300.
        oItem.Price = vlDAmt * -1
        oItem.PriceCap = ""
        oItem.PriceType = "1"
        oItem.Qty = 1
        oItem.Amt = oItem.Price
        ' If a menu item with the translated card-deduction name exists, its type number and item
        ' code are copied onto the line; otherwise they stay 0 and empty.
        vSql = "Select * From MenuItem Where ItemName = " & bmBase.QuotStr(bmBase._T("IC抵扣", ""), False)
        Dim rs As FitsRS
        rs = FitsDB.goFC.Execute(vSql, 0)
        If Not rs.EOF Then
            oItem.TypeNo = CInt(rs("TypeNO") & "")
            oItem.ItemCode = CStr(rs("ItemCode") & "")
        End If
        AddFgTmp(oItem, 0)
        fgTmp.Row = fgTmp.Rows - 1

        'Update MISSION AMT, SUBTOTAL, CHECK ALL
        vlOrderAmt = bmBase.ValFS(CStr(lblOrderAmt.Tag))
        ' Order amount minus deduction, for example 500 - 300 = 200, becomes both the order amount
        ' and the subtotal before the amount due is recalculated.
        vlSubTotal = vlOrderAmt - vsDAmt
        lblOrderAmt.Tag = vlSubTotal
        lblOrderAmt.Text = Format(vlSubTotal, bmBase.gAmtFmt)
        lblSubTotal.Text = Format(vlSubTotal, bmBase.gAmtFmt)
        CalcCheckAmt()
        bmBase.DoEvents()
        vMsg = bmBase._T("結帳IC抵扣, 完成重新計算:", "") & lblCheckAmt.Tag
        bmBase.WriteLog(vMsg)

        'ok, Save Bill if Check Item >0, default toward user to end check.
        If gsTableService = "Y" Then
            If SaveNewOrder(gOPDate, miTblSeq, "", "") = False Then
                vMsg = bmBase._T("存入點單資料錯誤", "")
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo ExitSub
            End If

            vMsg = bmBase._T("結帳IC抵扣完成. 抵扣:", "") & CStr(vsDAmt)
            bmBase.WriteLog(vMsg)

            'If Check All Amt then do Check End
            If lblCheckAmt.Tag = 0 Then
                cmdCheck.PerformClick()
            Else
                vMsg = bmBase._T("結帳IC抵扣, 未抵扣全額:", "") & lblCheckAmt.Tag
                bmBase.WriteLog(vMsg)
            End If
        End If

ExitSub:
        On Error Resume Next
        cmdICDeduct.Visible = True
        Me.Enabled = True
        Exit Sub

ErrHandler:
        bmBase.ErrorProc(gPOSID & "_cmdICDeduct_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Toggles a take-out marker at the front of the selected line's item note: the first press
    ''' adds it and a second press removes it.
    ''' </summary>
    Private Sub cmdTakeOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTakeOut.Click
        On Error GoTo ErrHandler
        Dim vRow
        Dim vMemo As String = ""
        Dim vClearRemark As String = ""
        Dim vTmp
        vRow = fgTmp.Row
        If vRow < 1 Then GoTo ExitSub
        If Not CheckSendItem(vRow) Then GoTo ExitSub
        If CheckLockItem(vRow) Then GoTo ExitSub
        ' For these customer app codes, lines whose column 8 type is 998 cannot be marked
        ' take-out.
        If gvCustApp = "LY9Y" Or gvCustApp = "LY9T" Or gvCustApp = "LYST" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then
            If fgTmp(vRow, 8) = "998" Then
                vMemo = "本品項不可外帶"
                frmMsg.ShowMsg(vMemo, "", False)
                GoTo ExitSub
            End If
        End If
        Dim vRemark As Object = fgTmp.Item(fgTmp.Row, 7)
        vTmp = fgTmp(fgTmp.Row, FGTMP_ItemNote)

        ' Removal trace: a note of marker plus slash plus text loses its first three characters,
        ' leaving the text. Under LY9T the marker is one character longer, so four or five
        ' characters are dropped. With no slash, only the two-character marker is removed.
        If bmBase.LeftFS(vTmp, 2) = bmBase._T("外帶", "") Then
            If Mid(vTmp, 3, 1) = "/" Then 'ex.外帶/泡麵
                vTmp = Mid(vTmp, 4)
            ElseIf gvCustApp = "LY9T" Then
                If Mid(vTmp, 4, 1) = "/" Then
                    vTmp = Mid(vTmp, 5)
                Else
                    vTmp = Mid(vTmp, 4)
                End If
            Else
                vTmp = Mid(vTmp, 3)
            End If
            fgTmp(fgTmp.Row, FGTMP_ItemNote) = vTmp
        Else
            ' An existing note keeps its text behind the marker and a slash; an empty note gets
            ' the marker alone. LY9T uses its longer marker text.
            If Len(vTmp) > 0 Then
                If gvCustApp = "LY9T" Then
                    vTmp = bmBase._T("外帶盒/", "") & vTmp
                Else
                    vTmp = bmBase._T("外帶/", "") & vTmp
                End If
            Else
                If gvCustApp = "LY9T" Then
                    vTmp = bmBase._T("外帶盒", "")
                Else
                    vTmp = bmBase._T("外帶", "")
                End If
            End If
            fgTmp(fgTmp.Row, FGTMP_ItemNote) = vTmp
        End If

ExitSub:
        On Error Resume Next
        Exit Sub

ErrHandler:
        bmBase.ErrorProc(gPOSID & "_cmdTakeOut_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the electronic-invoice dialog when gvInvE is Y, otherwise the plain invoice dialog;
    ''' cancelling either one clears the values it had collected.
    ''' </summary>
    Private Sub cmdInvSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdInvSet.Click
        On Error GoTo ErrHandler
        Dim vsMsg As String = ""
        Dim vsTmp As String = ""

        If gvInvE = "Y" Then
            If fmInvE.ShowForm() = False Then
                vsMsg = "清除發票設定資料"
                bmBase.WriteLog(gPOSID & ":" & vsMsg)

                fmInvE.txtCarrierCode.Text = ""
                fmInvE.mvCarrierType = ""
                fmInvE.txtLoveCode.Text = ""
                fmInvE.txtInvAmt.Text = ""
            End If
            bmBase.WriteLog("cmdInvSet_Click:" & fmInvE.txtCarrierCode.Text & "/" & fmInvE.mvCarrierType)
        Else
            If fmInvSet.ShowForm() = False Then
                fmInvSet.txtInvAmt.Text = ""
            End If
        End If

        On Error Resume Next
        Exit Sub

ErrHandler:
        bmBase.ErrorProc(gPOSID & "_cmdInvSet_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Applies one picked percentage discount to every eligible line that has not yet been sent;
    ''' sent lines are left for SendItemDO.
    ''' </summary>
    Private Sub cmdMultiDiscount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMultiDiscount.Click
        On Error GoTo ErrHandler
        Dim vsResult As String
        Dim vlOrgPrice, vlOrgAmt, vlPrice, vlAmt, vlQty As Decimal
        Dim vlDiscount As Decimal
        Dim vlNo As Integer
        Dim vlDisc As Integer
        Dim vRNo As Integer
        Dim vsTmp As String
        Dim vsNo As String
        Dim vsItemName As String
        Dim vsTypeNo As String
        Dim vsFgPriceCap As String
        Dim vsDiscountStr As String
        Dim vsFgPriceType As String
        Dim vsFgDiscCap As String
        Dim vMsg As String
        Dim vsFgDelMark As String

        'Init
        If fgTmp.Rows <= 1 Then GoTo ExitSub

        'Row Check
        vlNo = fgTmp.Row
        If vlNo < 1 Then GoTo ExitSub

        'CheckCode or CheckFinished ItemNo, Locked 
        If CheckLockItem(vlNo) Then GoTo ExitSub

        'Ok, Request DiscountPassword if Set custid.ini DiscountPassword
        If mvDiscountPassword <> "" Then
            If frmANumKey.ShowInput(vsResult, "") = False Then GoTo ExitSub
            If vsResult <> mvDiscountPassword Then
                vMsg = bmBase._T("折扣密碼錯誤", "") & "(DiscountPassword)"
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo ExitSub
            End If
        End If

        lblMsg.Text = ""
        If pnlCheck.Visible = True Then pnlCheck.Visible = False : pnlMenu.Visible = True

        'ok, run all init data success, then Pick Discount Item
        bmADODB.vSQL = "Select Code, Dscp"
        bmADODB.vSQL = bmADODB.vSQL & " From xxCODE"
        bmADODB.vSQL = bmADODB.vSQL & " WHERE CodeType = 'Discount' "
        bmADODB.vSQL = bmADODB.vSQL & " Order By Code Desc"
        vsTmp = ""
        If frmCombo.PickItem(bmADODB.vSQL, vsTmp, "", "", "") = False Then GoTo ExitSub

        ' Code S means a discount by amount, which needs an amount per line, so it is refused
        ' here.
        If vsTmp = "S" Then
            vMsg = bmBase._T("多項折扣無法直接變價", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitSub
        End If

        'Ok, Multi Update Discount Item Price
        Me.Enabled = False
        cmdMultiDiscount.Visible = False
        bmBase.Pause(0.1)

        ' The ExitFor label sits before Next, so jumping to it skips only the current row and the
        ' loop continues.
        For vlNo = 1 To fgTmp.Rows - 1
            vRNo = bmBase.ValFS(fgTmp.Item(vlNo, FGTMP_RNo))
            ' A positive RNo marks a line already saved to ORDERI.
            If vRNo > 0 Then GoTo ExitFor
            vsTypeNo = fgTmp.Item(vlNo, 8)
            vsItemName = fgTmp.Item(vlNo, 1)
            vlQty = CDec(Val(fgTmp.Item(vlNo, 3)))
            vlOrgPrice = CDec(Val(fgTmp.Item(vlNo, 5)))
            vlOrgAmt = CDec(Val(fgTmp.Item(vlNo, 4)))
            vsFgPriceCap = fgTmp.Item(vlNo, 6)
            vsFgPriceType = fgTmp.Item(vlNo, 2)
            vsFgDiscCap = fgTmp.Item(vlNo, 7)
            If vlOrgPrice <= 0 Then GoTo ExitFor
            If Val(vsTypeNo) >= 100 Then GoTo ExitFor
            '基底品項無法折扣
            If UCase(vsFgDiscCap) = "ND" Then GoTo ExitFor
            '過濾已折扣項目
            If Mid(vsFgPriceCap, 1, 1) = "D" Then GoTo ExitFor
            '過濾特殊品項(訂金,ND...) 
            If bmBase.RightFS(vsItemName, 3) = "*ND" Then GoTo ExitFor
            vsFgDelMark = fgTmp.Item(vlNo, FGTMP_DelMark)
            ' Because And binds tighter than Or, this skips a row that has a positive price but
            ' zero amount, or a row whose delete mark is F.
            If vlOrgPrice > 0 And vlOrgAmt = 0 Or UCase(vsFgDelMark) = "F" Then GoTo ExitFor
            '選擇已傳品項跳出
            '3/10優惠券搭贈品項特別處理(單項)
            If vlQty < 0 Then GoTo ExitFor
            '過濾非法金額項目
            If InStr(1, vsFgPriceType, "ND") <> 0 Then GoTo ExitFor

            ' The code is treated as the percentage to pay, with any % sign dropped.
            vsDiscountStr = Replace(vsTmp, "%", "")
            vlDisc = bmBase.ValFS(vsDiscountStr)

            '計算折扣項目
            'Get Discount Percent Price
            '金額計算
            vlDiscount = vlOrgPrice * vlDisc / 100
            '四捨五入
            vlDiscount = RoundDiscount(vlDiscount, mvDiscountRound)
            vlAmt = vlDiscount * vlQty
            fgTmp(vlNo, 5) = vlDiscount
            fgTmp(vlNo, 6) = "D"
            ' The discount code is appended to the price type, so the line's text keeps a record
            ' of the discount applied.
            fgTmp(vlNo, 2) = vsFgPriceType & vsTmp
            fgTmp(vlNo, 4) = vlAmt

ExitFor:
        Next

        'Total Change Recal Final Amt
        CalcTotal()

ExitSub:
        On Error Resume Next
        Me.Enabled = True
        cmdMultiDiscount.Visible = True
        fgTmp.Focus()
        Exit Sub
ErrHandler:
        bmBase.ErrorProc(gPOSID & "_cmdMultiDiscount_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Discounts a line that has already been sent, identified by grid row piRow and ORDERI row
    ''' piRNo. The original line is left unchanged except for its price cap, and a separate negative
    ''' line is added for the reduction over a chosen number of portions.
    ''' </summary>
    Private Sub SendItemDO(ByVal piRow As Integer, ByVal piRNo As Integer)
        On Error GoTo ErrHandler
        Dim vlPrice, vlDiscount, vlOrgPrice, vlQty, vsQty As Decimal
        Dim vlPNo As Integer
        Dim vDisc As Integer
        Dim vRow As Integer
        Dim vsDiscountStr As String
        Dim vsTmp, vsNo, vsMsg, vsItemCode As String
        Dim vsItemName, vsTypeNo, vsFgPriceCap As String
        Dim vsPriceCap As String
        Dim vRemark As String
        Dim vFgDelMark As Decimal
        Dim oItem As OrderItem
        Dim vInStr As Integer
        Dim vsFgPriceType As String
        Dim vsFgDiscCap As String
        Dim vsTmp1 As String

        'Row Check
        vRow = piRow
        vlPNo = Val(fgTmp(vRow, FGTMP_RNo))

        'Init
        vsTypeNo = fgTmp.Item(vRow, 8)
        vsItemName = fgTmp.Item(vRow, 1)
        vlQty = CDec(Val(fgTmp.Item(vRow, 3)))
        vlOrgPrice = CDec(Val(fgTmp.Item(vRow, 5)))
        vsFgPriceCap = fgTmp.Item(vRow, 6)
        vsNo = fgTmp.Item(vRow, 2)

        'Check Active
        'Check ItemNo
        vFgDelMark = bmBase.ValFS(fgTmp.Item(vRow, FGTMP_DelMark))
        vsItemCode = fgTmp.Item(vRow, Fgtmp_ItemCode)
        vsFgDiscCap = fgTmp(vRow, 7)

        ' For discount caps S1, SN and SD with a zero price, the price is taken from the item name
        ' after its first asterisk, for example a name ending in *150 gives 150. The asterisk must
        ' not be the first character.
        vInStr = InStr(1, vsItemName, "*", CompareMethod.Binary)
        Select Case vsFgDiscCap
            Case "S1", "SN", "SD"
                If vInStr > 1 And vlOrgPrice = 0 Then
                    vlOrgPrice = Val(Mid(vsItemName, vInStr + 1))
                End If
        End Select

        '過濾非法金額項目
        If vlOrgPrice <= 0 Then
            vsMsg = bmBase._T("單價為負, 無法折價", "")
            frmMsg.ShowMsg(vsMsg, "", False)
            GoTo ExitSub
        End If
        If vlQty <= 0 Then
            vsMsg = bmBase._T("數量為負, 無法折價", "")
            frmMsg.ShowMsg(vsMsg, "", False)
            GoTo ExitSub
        End If
        '過濾已折扣項目
        If Mid(vsFgPriceCap, 1, 1) = "D" Then
            vsMsg = bmBase._T("本品項已折扣過.", "")
            frmMsg.ShowMsg(vsMsg, "", False)
            GoTo ExitSub
        End If

        'Ok, select Discount 
        ' Base items, meaning those with type 100 or above or with the ND discount cap, are
        ' refused unless discounting ND items is enabled.
        If Val(vsTypeNo) >= 100 Or vsFgDiscCap = "ND" Then
            '基底品項無法折扣
            If mvDiscountNDItem <> "Y" Then
                vsMsg = bmBase._T("本品項已設定不能折扣", "")
                frmMsg.ShowMsg(vsMsg, "", False)
                GoTo ExitSub
            End If
        End If

        '輸入按<折價該項目>被按時，即要求輸入所要折價数量
        '當該項目數量為一，自動，不進行輸入
        '當數量大於一，即詢問未款折價數量，至少一個， 
        If vlQty = 1 Then
            vsQty = vlQty
        Else
            vsMsg = bmBase._T("輸入要折價的份數", "")
            vsTmp = vlQty
            If frmNumKey.ShowInput(vsTmp, vsMsg, "") = False Then GoTo ExitSub
            vsQty = bmBase.ValFS(vsTmp)
            If vsQty <= 0 Then
                vsMsg = bmBase._T("輸入份數需大於0", "")
                frmMsg.ShowMsg(vsMsg, "", False)
                GoTo ExitSub
            End If
            If vsQty > vlQty Then
                vsMsg = bmBase._T("輸入份數大於>原點數量", "")
                frmMsg.ShowMsg(vsMsg, "", False)
                GoTo ExitSub
            End If
        End If

        'Pick Discount Item
        bmADODB.vSQL = "Select Code, Dscp"
        bmADODB.vSQL = bmADODB.vSQL & " From xxCODE"
        bmADODB.vSQL = bmADODB.vSQL & " WHERE CodeType = 'Discount' "
        'add Code Sort Desc
        If GetSetting("AP7", "WS", "chkCodeSortDesc", "") = "Y" Then
            bmADODB.vSQL = bmADODB.vSQL & " Order By Code Desc "
        End If
        vsDiscountStr = ""
        ' PickItem fills vsDiscountStr with the picked code and vsTmp1 with text that is later
        ' added to the name of the discount line.
        If frmCombo.PickItem(bmADODB.vSQL, vsDiscountStr, vsTmp1, "", "") = False Then GoTo ExitSub

        'Get Discount % from Code OR Dscp as Discount %
        '4.Code, Dscp變更為一般狀態 
        'ex. Dscp:三折,  Code:30, ->Price1, Price1Cap = 30代入
        If vsDiscountStr = "S" Then
            'by price
            If frmNumKey.ShowInput(vsTmp, bmBase._T("輸入要折價的金額(每份)", ""), "") = False Then GoTo ExitSub
            vlDiscount = bmBase.ValFS(vsTmp)
            If vlDiscount <= 0 Or vlDiscount > vlOrgPrice Then GoTo ExitSub
        Else
            vsDiscountStr = Replace(vsDiscountStr, "%", "")
            vDisc = Val(vsDiscountStr)
            'Discount Percent Price
            vlPrice = vlOrgPrice * vDisc / 100
            '折扣項目
            vlPrice = RoundDiscount(vlPrice, mvDiscountRound)
            '折扣後
            vlDiscount = vlOrgPrice - vlPrice
        End If

        ' Prefixing ND once marks the original line as discounted, both in ORDERI and in grid
        ' column 2; the multi-discount path checks for this mark.
        If InStr(vsNo, "ND") > 0 Then
            vsPriceCap = vsNo
        Else
            vsPriceCap = "ND" & vsNo
        End If
        '更新Item,給計算用
        bmADODB.vSQL = "UPDATE ORDERI SET PriceCap = " & bmBase.QuotStr(vsPriceCap, False)
        bmADODB.vSQL = bmADODB.vSQL & " , UpdDate = " & FitsDB.goFC.GetDateString
        bmADODB.vSQL = bmADODB.vSQL & " Where RNo = " & piRNo
        Call FitsDB.goFC.Execute(bmADODB.vSQL, 0)
        fgTmp(vRow, 2) = vsPriceCap
        '負項目
        oItem = New OrderItem
        oItem.ItemName = vsItemName & "-" & vsTmp1
        oItem.TypeNo = vsTypeNo
        oItem.KPType = "DO"
        oItem.ItemType = "NS"
        ' For SMY, when the picked text equals this specific label, the line keeps a blank item
        ' type and the original item code.
        If gvCustApp = "SMY" And vsTmp1 = "招待" Then
            oItem.ItemType = ""    '如果是招待則
            oItem.ItemCode = vsItemCode
        End If
        ' The negative line carries the per-portion reduction times the chosen portions, for
        ' example -84 × 2 = -168. Its PriceCap of ND stops the line from being discounted again.
        oItem.Price = vlDiscount * -1
        oItem.Qty = vsQty
        oItem.Amt = oItem.Price * oItem.Qty
        oItem.PriceType = "D"
        oItem.PriceCap = "ND"
        AddFgTmp(oItem, 0)

        CalcTotal()

ExitSub:
        On Error Resume Next
        Exit Sub
ErrHandler:
        bmBase.ErrorProc(gPOSID & "_SendItemDO")
        Resume Next
    End Sub

End Class
