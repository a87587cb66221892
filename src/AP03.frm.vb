' Runs when the cashier asks for the checkout screen and prepares the current order for payment. A
' table named "預開發票" takes a separate path that only issues invoices and returns; every other
' order is validated, optionally repriced by promotions, saved and totalled. The pay type, invoice
' carrier code and business number are then read from OCHECK, the order's PO_H record and special
' grid rows. The checkout panel then opens, or with msCheckMode "2" the payment runs at once. The
' routine hides cmdShowCheck while it works, and every exit goes through chkExit, which shows the
' button again.
Imports ADODB
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    Private Sub cmdShowCheck_Click(sender As Object, e As EventArgs) Handles cmdShowCheck.Click
        'cmdShowCheck 顯示結帳畫面
        '按下 顯示結帳畫面 後,作一些檢查和確認事項,再開啟結帳畫面
        Dim lsPayType As String
        Dim lsPayTypeDscp As String
        Dim lsCheck As Object
        Dim bNext As Boolean
        Dim lsNoShowPromoAmt As Object
        Dim lrRS As FitsRS
        Dim ls As String
        Dim lsFileDate As String, ldDiscount As Decimal
        Dim lsUpdDate As String
        Dim ldOrderAmt As Decimal, ldService As Decimal
        Dim ldTax As Decimal, ldCheckAmt As Decimal
        On Error GoTo chkErr

        Dim lc As FitsConnection, lsGroupCode As String, lsCode As String

        lc = goFC
        lsGroupCode = "CashNotPrintTaxInv"
        ' When parameter CashNotPrintTaxInv is "y" or "Y" (UCase makes the test case-insensitive),
        ' the print-invoice box is unticked and hidden so it cannot be turned back on here.
        If lc.GetParamValue(lsGroupCode, lsCheck) Then
            If UCase(lsCheck) = "Y" Then
                chkPrintInv.Checked = False
                chkPrintInv.Visible = False
            End If
        End If

        ' Pre-invoice path: grid row 0 is the header, so more than two rows means more than one
        ' item and is refused. The single item's name and quantity come from row 1, and the user
        ' must confirm. genInvoiceTxnS then runs once per unit, so a quantity of "3" makes three
        ' calls, and the loop stops at the first failure. The work data is then cleared and table
        ' selection reopens unless table service or a default table is set.
        If msTblName = "預開發票" Then
            If fgTmp.Rows > 2 Then
                ls = _T("預開發票只能點選單一品項..", "")
                frmMsg.ShowMsg(ls, "", False)
                GoTo chkExit
            End If
            Dim lnRow As Integer, liLoop As Integer, lsItemName As String, lsQty As String

            lnRow = 1
            lsQty = fgTmp(lnRow, 3)
            lsItemName = fgTmp(lnRow, 1)
            ls = "請確認要預開" & lsQty & "張發票,"
            ls = ls & Chr(13) & Chr(10) & "品項: " & lsItemName
            If frmSure.ShowMsg(ls, "", True) = False Then
                GoTo chkExit
            End If
            For liLoop = 1 To ValFS(lsQty)
                If genInvoiceTxnS() = False Then
                    GoTo chkExit
                End If
            Next
            ClearWorkData()
            If gsTableService = "Y" Then
            ElseIf mvDefTblName = "" Then
                SelectTable()
            End If
            fgTmp.Focus()
            GoTo chkExit
        End If

        If CheckInputData() = False Then
            GoTo chkExit
        End If
        Dim lsForceEnter As String
        lsForceEnter = FitsDB.goFC.Param("InputVIPNoForce", "")
        ' With InputVIPNoForce set to "Y" and no member number, this only shows a message; the
        ' flow carries on.
        If lsForceEnter = "Y" And lblVipNo.Text = "" Then
            ls = "未輸入會員編號,請確認!"
            frmMsg.ShowMsg(ls, "", False)
        End If
        ' The button stays hidden until chkExit, so it cannot be pressed again while this runs;
        ' DoEvents lets the form repaint first.
        cmdShowCheck.Visible = False
        DoEvents()

        If gsTableService = "Y" Then
            If Not fmTblInfo.CheckTblStatus(msTblName, "C") Then '檢查清潔中狀態
                GoTo chkExit
            End If

            '判斷是否為家族卡
            If gvCustApp = "CYT" And lblVipNo.Text = "" Then
                ls = "是否為家族卡?"
                If frmSure.ShowMsg(ls, "", True) Then
                    lblVipNo.Text = "VIP888"
                End If
            End If
        End If

        Timer1.Enabled = False

        '在桌邊發單時，表示自助下單後的結帳，故需檢查餐桌明細使否已計算促銷內容
        If gsTableService = "Y" And cmdCheck.Tag <> "" Then
            vSQL = "Select * From OCHECK"
            vSQL = vSQL & " WHERE CheckNo = " & QuotStr(cmdCheck.Tag, False)
            lrRS = goFC.Execute(vSQL, 0)
            If lrRS.EOF = False Then
                lsUpdDate = lrRS("UpdDate") & ""
                If lsUpdDate <> "" Then
                    lsFileDate = lsUpdDate
                Else
                    lsFileDate = lrRS("FileDate") & ""
                End If

                If IsOCheckDataOK(lsFileDate, cmdCheck.Tag) Then
                    ChkNoPromo.Checked = True
                End If
            End If
        End If
        '員工餐不計算促銷折扣
        If gvCustApp = "IXLATO" And msTblName = "員工餐" Then
            ChkNoPromo.Checked = True
        End If

        '按下 顯示結帳畫面 後,才要作 計算促銷
        If msCalcPromo = "Y" And ChkNoPromo.Checked = False Then
            Dim lbRet As Boolean, lnRow As Integer, lsKey As String
            Dim ldPromo As Decimal
            If goFC.GetParamValue("NoShowPromoAmt", lsNoShowPromoAmt) = False Then
                lsNoShowPromoAmt = ""
            End If
            If cmdCheck.Tag <> "" Then
                lsKey = cmdCheck.Tag
            Else
                If miTblSeq > 0 Then
                    lsKey = msTblName & "-" & miTblSeq
                Else
                    lsKey = gPOSID
                End If
            End If
            lbRet = fmPromo.CalcPromo(fgTmp, bNext, lblVipNo.Text, lsKey)
            If lbRet Then
                fgTmp.Row = fgTmp.Rows - 1
                ' ldPromo holds the order amount from before CalcTotal. If it was 1000 and
                ' CalcTotal leaves 900, the promotion line shows -100. The message appears only
                ' when CalcPromo sets bNext and the amount changed. NoShowPromoAmt "Y" leaves out
                ' the discount line but still shows the new total.
                ldPromo = lblOrderAmt.Tag
                ls = _T("原消費額", "") & ": " & lblOrderAmt.Text
                WriteLog("CalcPromo_ShowCheck:" & lblOrderAmt.Tag)
                CalcTotal()
                If bNext And (lblOrderAmt.Tag - ldPromo <> 0) Then
                    WriteLog("CalcPromo => " & lblOrderAmt.Tag)
                    If lsNoShowPromoAmt = "Y" Then
                    Else
                        ls = ls & vbCrLf & _T("促銷折價", "") & ": " & lblOrderAmt.Tag - ldPromo
                    End If
                    ls = ls & vbCrLf & _T("優惠金額", "") & ": " & lblOrderAmt.Text
                    frmMsg.ShowMsg(ls, "", False)
                End If
            End If
        End If

        ' For this customer setting, grid rows with type "800", positive quantity and negative
        ' amount are treated as earlier coupon discounts. Each is set to zero quantity and amount
        ' in ORDERI, only while OPDate is still null, and in the grid. The order is saved after
        ' each row, so the coupon total below is rebuilt without the earlier discount lines.
        If gvCustApp = "DRADAVEX" Then '銷售折扣卷運用
            Dim liLoop As Integer, ldPrice As String, lbYN As Boolean, lsRemark As String
            Dim lsItemName As String
            HIQbm_DiscountItemCheck()
            For liLoop = 1 To fgTmp.Rows - 1
                If fgTmp(liLoop, 8) = "800" And fgTmp(liLoop, 3) > 0 And fgTmp(liLoop, 4) < 0 Then
                    vSQL = "UPDATE ORDERI set Remark = '重新計算'"
                    vSQL = vSQL & ",Qty=0"
                    vSQL = vSQL & ",Amt=0"
                    vSQL = vSQL & " WHERE RNO =" & QuotStr(fgTmp(liLoop, FGTMP_RNo), False)
                    vSQL = vSQL & " AND OPDate is NULL"
                    goFC.Execute(vSQL, 0)
                    fgTmp(liLoop, 3) = 0
                    fgTmp(liLoop, 4) = 0
                    fgTmp(liLoop, FGTMP_ItemNote) = "操作取消"
                    CalcTotal()
                    If Not SaveNewOrder(gOPDate, miTblSeq, "", "") Then
                        ls = _T("沖正票券完成, 但是更新點單資料錯誤", "")
                        frmMsg.ShowMsg(ls, "", False)
                        WriteAPLog(App.EXEName, "沖正票券完成但是更新清單錯誤", "SaveNewOrder Error", Nothing)
                        GoTo chkExit
                    End If
                End If
            Next

            ' When HIQbm_TotalDiscountCoupon returns True, its name, price and remark become one
            ' new type "800" line with quantity 1. With table service the order is then saved and
            ' recalculated straight away.
            lbYN = HIQbm_TotalDiscountCoupon(lsItemName, ldPrice, lsRemark)
            If lbYN Then
                Dim oo As New OrderItem
                oo.ItemName = lsItemName & "折扣金額"
                oo.Price = ldPrice
                oo.PriceType = "H"
                oo.ItemNote = lsRemark
                oo.TypeNo = "800"
                oo.Amt = ldPrice
                oo.ItemType = "NS"
                oo.Qty = 1
                AddFgTmp(oo, 0)
                fgTmp.Row = fgTmp.Rows - 1 '秀出新增明細行
                CalcTotal()
                If gsTableService = "Y" Then '桌邊發單時
                    If Not SaveNewOrder(gOPDate, miTblSeq, "", "") Then
                        ls = _T("點單資料錯誤", "")
                        frmMsg.ShowMsg(ls, "", False)
                        GoTo chkExit
                    End If
                    CalcForCheck("")
                End If
            End If
        End If

        ' The minimum charge is applied before the save and final calculation below, so both
        ' include it.
        If mbCalcMinAmt Then '計算最低消費
            CheckMinAmt()
        End If
        ' With table service the order is saved before CalcForCheck; otherwise CalcForCheck runs
        ' on the grid alone.
        If gsTableService = "Y" Then '桌邊點單立即計算
            If SaveNewOrder(gOPDate, miTblSeq, "", "") = False Then
                ls = _T("點單資料錯誤", "")
                frmMsg.ShowMsg(ls, "", False)
                GoTo chkExit
            End If
            If CalcForCheck("") = False Then
                GoTo chkExit
            End If
            If cmdCheck.Tag <> "" Then
                vSQL = "Select * From OCHECK"
                vSQL = vSQL & " WHERE CheckNo = " & QuotStr(cmdCheck.Tag, False)
                Dim lpRS As FitsRS
                lpRS = goFC.Execute(vSQL, 0)
                If lpRS.EOF = False Then
                    ldOrderAmt = lpRS("OrderAmt")
                    ldService = lpRS("Service")
                    ldDiscount = lpRS("Discount")
                    ldTax = lpRS("Tax")
                    ldCheckAmt = lpRS("CheckAmt")
                    lsUpdDate = lpRS("UpdDate") & ""
                    If lsUpdDate <> "" Then
                        lsFileDate = lsUpdDate
                    Else
                        lsFileDate = lpRS("FileDate") & ""
                    End If
                    ' If OCHECK's OrderAmt differs from the screen total, the difference is only
                    ' logged. If the totals match but the service charge differs and the stored
                    ' data passes IsOCheckDataOK, the stored discount, its remark and the service
                    ' charge replace the screen values.
                    If ldOrderAmt <> lblOrderAmt.Tag Then
                        WriteLog("Order Changed:" & lblOrderAmt.Tag & "=>" & ldOrderAmt)
                    ElseIf ldService <> lblService.Tag Then
                        '只要服務費不同時,直接使用OCheck資料
                        '防止因促銷改變時,造成結帳時比餐桌明細上的資料大
                        If IsOCheckDataOK(lsFileDate, cmdCheck.Tag) Then
                            lblDiscount.Tag = ldDiscount
                            lblDiscount.Text = Format(ldDiscount, gAmtFmt)
                            cmdDiscount.Tag = lpRS("Remark")
                            lblService.Tag = ldService
                            lblService.Text = Format(ldService, gAmtFmt)
                        End If
                    End If
                End If
            End If
        Else
            If CalcForCheck("") = False Then
                GoTo chkExit
            End If
        End If

        '允許少收,60元內
        If gvCustApp = "DRADAVEX" Then
            Dim lbRtn As Boolean, lsAutoCalc As String, liAddRemain As Integer
            Dim liOrderAmt As Integer, liDis As Integer
            Dim liService As Integer
            lsAutoCalc = "N"
            liOrderAmt = lblOrderAmt.Tag
            liDis = lblDiscount.Tag
            liService = lblService.Tag
            liAddRemain = liOrderAmt - liDis + liService
            If liAddRemain < 0 Then
                lbRtn = DRADAVEX_MGAddRemain(liAddRemain, lsAutoCalc)
                If lbRtn Then
                    If lsAutoCalc = "Y" Then
                        GoTo chkExit
                    End If
                Else
                    If lsAutoCalc = "Y" Then
                        GoTo chkExit
                    End If
                End If
            End If
        End If

        CalcCheckAmt()
        ' Both customer-display types write the C:\Image\POS.ON file and show the total with a
        ' thank-you line; both branches make the same call.
        Select Case gvCDType
            Case "SCREENFS", "SCREEN2"
                WriteText("S", "C:\Image\POS.ON", Nothing)
                Dim lsCode1 As String, lsMenu As String, lsMsg As String
                lsCode1 = "" : lsMenu = "" : lsMsg = ""
                lsCode1 = _T("合計", "") & ":" & lblCheckAmt.Text
                lsMenu = ""
                lsMsg = _T("Thank_U", "")
                If gvCDType = "SCREEN2" Then
                    fmCustDisp.ShowForm(lsCode1, lsMenu, lsMsg)
                Else
                    fmCustDisp.ShowForm(lsCode1, lsMenu, lsMsg)
                End If
        End Select

        ' A title of exactly eight digits is taken as a business number for the invoice.
        If lblTitle.Text.Length = 8 And IsNumeric(lblTitle.Text) Then
            lblInvBNo.Text = lblTitle.Text '若是客戶資料,統編號自動填入 
        End If
        If mvMPOCarrierCode <> "" Then
            ' A carrier value starting "0:/" is cut from character 3, which keeps the slash:
            ' "0:/ABC1234" becomes "/ABC1234", and the carrier type is set to "0".
            If Mid(mvMPOCarrierCode, 1, 3) = "0:/" Then
                fmInvE.txtCarrierCode.Text = Mid(mvMPOCarrierCode, 3)
                fmInvE.mvCarrierType = "0"
                WriteLog(gPOSID & "_使用MPOTOGO載具號碼:" & Mid(mvMPOCarrierCode, 3))
            End If
        End If
        If gsTableService <> "Y" Then
            ' Without table service, a pay type chosen during ordering replaces cash, and the cash
            ' amount is cleared.
            If fmPOControl.PayType <> "" Then  '外帶時,付款方式已在打單時選擇
                lblPayExt.Tag = fmPOControl.PayType
                lblPayExt.Text = fmPOControl.PayTypeDscp
                lblCashAmt.Text = ""
                lblCashAmt.Tag = 0
            End If
        End If

        '當下單時有選擇付款方式,因有存檔則顯示付款方式,顯示時不可被更改
        vSQL = "Select * From OCHECK"
        vSQL = vSQL & " WHERE CheckNo = " & QuotStr(cmdCheck.Tag, False)
        Dim lrs As FitsRS
        Dim lsPayByOtherPOS As String
        lrs = goFC.Execute(vSQL, 0)
        If lrs.EOF = False Then
            lsPayType = lrs("Paytype") : lsPayTypeDscp = goFC.CodeDscp("PayType", lsPayType)
        End If
        Select Case lsPayType
            Case "L", "E", "D"
                lblPayExt.Tag = lsPayType
                lblPayExt.Text = lsPayTypeDscp
                lblCashAmt.Text = ""
                lblCashAmt.Tag = 0
        End Select
        Select Case gvCustApp
            Case "LY9Y", "LY9T"
                Select Case lsPayType
                    Case "L", "E", "N", "D", "N1", "N2", "N3"
                        lblPayExt.Tag = lsPayType
                        lblPayExt.Text = lsPayTypeDscp
                        lblCashAmt.Text = ""
                        lblCashAmt.Tag = 0
                        cmdCheckAmt.Enabled = False
                        ls = "該筆交易已線上付款,請直接按下收款開立發票"
                        frmMsg.ShowMsg(ls, "", False)
                End Select
        End Select

        If lsPayType <> "" Then
            CheckInvPrint_TGV2(lsPayType)
        End If


        Dim lsItemNo As String, lsCtrlFlag As String
        Dim lsOrderNo As String, lsUBNo As String
        Dim i As Integer, lbExitLoopY As Boolean, lsTel2 As String, lsShipTerm As String
        Dim lsShipAddr As String, lsItemNote As String, lsCarrierCode As String

        lsItemNo = "" : lsCtrlFlag = "" : lsOrderNo = "" : lsItemNote = ""
        lsUBNo = "" : lsShipTerm = "" : lsShipAddr = ""
        Dim lsTKItemNoService As Object
        lsTKItemNoService = goFC.Param("TKItemNoService", "")
        ' Grid rows whose item name starts with a three-character prefix (half-width or full-width
        ' colon) carry extra data. "載具" carries a carrier code, which must start with "/" and be 8
        ' characters, as in "/ABC1234"; other codes are rejected with a message. "統編" carries the
        ' business number. "付款" carries a pay description, mapped through goFC.Code unless it is
        ' "取餐付款".
        For i = 1 To fgTmp.Rows - 1
            lsItemNo = fgTmp(i, 1)
            lsCtrlFlag = fgTmp(i, Fgtmp_CtrlFlag)
            lsItemNote = fgTmp(i, FGTMP_ItemNote)
            Select Case LeftFS(lsItemNo, 3)
                Case "載具:", "載具："
                    lsCarrierCode = Mid(lsItemNo, 4)
                    If LeftFS(lsCarrierCode, 1) <> "/" OrElse Len(lsCarrierCode) <> 8 Then
                        ls = "載具號碼(" & lsCarrierCode & ")檢查錯誤,收款時不會存入!" & vbCrLf
                        ls = ls & "如需存入載具請跟客人確認後,進入發票設定手動輸入載具號碼!"
                        frmMsg.ShowMsg(ls, "", False)
                    Else
                        fmInvE.txtCarrierCode.Text = lsCarrierCode
                        fmInvE.mvCarrierType = "0"
                        WriteLog(gPOSID & "_使用TGV2載具號碼:" & lsCarrierCode)
                    End If
                Case "統編:", "統編："
                    lblInvBNo.Text = Mid(lsItemNo, 4)
                    WriteLog(gPOSID & "_使用TGV2統編:" & Mid(lsItemNo, 4))
                Case "付款:", "付款："
                    lsPayByOtherPOS = Mid(lsItemNo, 4)
                    lsPayType = ""
                    If lsPayByOtherPOS <> "取餐付款" Then
                        lsPayType = goFC.Code("PayType", lsPayByOtherPOS)
                    End If
                    If lsPayType <> "" Then
                        lblPayExt.Tag = lsPayType
                        lblPayExt.Text = lsPayByOtherPOS
                        lblCashAmt.Text = ""
                        lblCashAmt.Tag = 0
                    End If
            End Select
            ' For this customer setting, a VA row ending in "不開發票" turns off invoice printing. Any
            ' VA or VD row without a member number stops the checkout.
            If gvCustApp = "CSCLUB" Then
                If lsCtrlFlag = "VA" Then
                    If RightFS(lsItemNo, 4) = "不開發票" Then
                        chkPrintInv.Checked = False
                    End If
                End If
                If lsCtrlFlag = "VA" Or lsCtrlFlag = "VD" Then
                    '有儲值品項時
                    If lblVipNo.Text = "" Then
                        ls = "點單中有會員儲值品項,請輸入會員編號再進行結帳收款!"
                        frmMsg.ShowMsg(ls, "", False)
                        GoTo chkExit
                    End If
                End If
            End If
            ' For these two item names, characters 4 onward of the item note are used as the PO_H
            ' order number. The order's business number fills the invoice field, and Tel2 is
            ' tested with the same slash-and-8-character rule as a carrier code. A bad code is
            ' always logged but shown only for "ND點單", and delivery orders show the address.
            If lsItemNo = "ND點單" Or lsItemNo = "訂單提貨" Then
                lsTel2 = ""
                lsOrderNo = Mid(lsItemNote, 4)
                vSQL = "Select * From PO_H"
                vSQL = vSQL & " WHERE OrderNo = " & QuotStr(lsOrderNo, False)
                Dim lpRS As FitsRS
                lpRS = goFC.Execute(vSQL, 0)
                If lpRS.EOF = False Then
                    lsUBNo = lpRS("UBNo")
                    lsShipTerm = lpRS("ShipTerm")
                    lsShipAddr = lpRS("ShipAddr")
                    lsTel2 = lpRS("Tel2")
                End If
                If lsUBNo <> "" Then
                    lblInvBNo.Text = lsUBNo
                    WriteLog(gPOSID & "_使用平台統編:" & lsUBNo)
                End If
                If lsTel2 <> "" Then
                    If LeftFS(lsTel2, 1) <> "/" OrElse Len(lsTel2) <> 8 Then
                        ls = "載具號碼(" & lsTel2 & ")檢查錯誤,收款時不會存入!" & vbCrLf
                        ls = ls & "如需存入載具請跟客人確認後,進入發票設定手動輸入載具號碼!"
                        If lsItemNo = "ND點單" Then
                            frmMsg.ShowMsg(ls, "", False)
                        End If
                        WriteLog(gPOSID & "_平台載具號碼錯誤:" & lsTel2 & "/訂單編號:" & lsOrderNo)
                    Else
                        fmInvE.txtCarrierCode.Text = lsTel2
                        fmInvE.mvCarrierType = "0"
                        WriteLog(gPOSID & "_使用平台載具號碼:" & lsTel2 & "/訂單編號:" & lsOrderNo)
                    End If
                End If
                If lsShipTerm = "外送" Then
                    ls = "外送單!" & vbCrLf
                    ls = ls & "地址:" & lsShipAddr
                    frmMsg.ShowMsg(ls, "", False)
                End If
            End If

            '收款畫面會秀出 優惠折價 ,所以要先把 優惠折價的 服務費加回
            If lsTKItemNoService = "Y" Then
                If lsItemNo = "青焰禮券(核銷)" Then
                    lblService.Tag = 0 : lblService.Text = ""
                    CalcCheckAmt()
                End If
            End If
        Next
        '如未開導入發票時,因發票品項需要在這裡帶出存檔給收款時使用
        If gvUseInvE = "Y" Then
            Dim lscurinvNo, lsMaxInvNo As String
            lscurinvNo = GetSetting("BK3", "IP", "NextInvNo")
            lsMaxInvNo = GetSetting("BK3", "IP", "MaxInvNo")
            ls = "下一張發票號碼:" & lscurinvNo
            ls = ls & " 本批剩餘張數:" & ValFS(Mid(lsMaxInvNo, 3)) - ValFS(Mid(lscurinvNo, 3)) + 1
            DisplblMsg(lblMsg, ls, 0)
        End If
        ' Mode "2" skips the panel and calls cmdCheck_Click directly when GetCheck returns True;
        ' other modes show the checkout panel on top.
        If msCheckMode = "2" Then
            If GetCheck() = True Then
                cmdCheck_Click(sender, New System.EventArgs)
            End If
        Else
            pnlCheck.Visible = True
            pnlCheck.BringToFront()
            fgTmp.Focus()
        End If
' Every exit path, including errors, passes here so the button hidden earlier becomes visible
' again.
chkExit:
        On Error Resume Next
        cmdShowCheck.Visible = True
        Exit Sub
chkErr:
        ' Errors are reported with the POS id and handler name, then routed to chkExit.
        ErrorProc(gPOSID & "_cmdShowCheck_Click")
        GoTo chkExit
        Resume Next
    End Sub

End Class
