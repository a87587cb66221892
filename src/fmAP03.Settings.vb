' Loads the point-of-sale form's configuration in one pass. Values come from the database
' parameter store (FitsDB.goFC and bmADODB) and from local registry settings under "AP7". Each
' value goes into a form or global field, and several also set the visibility or checked state of
' buttons and check boxes. Most keys follow one pattern: if the lookup fails, the field gets a
' per-key default (either "" or "N"); if it succeeds, the value is usually upper-cased. The order
' of reads matters: a few local registry values override database values, and the printer check
' boxes rely on the *OFF flags having been read earlier.
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads every setting in a fixed sequence. Any runtime error (for example, CVDate on an
    ''' unparsable date or CInt overflow) jumps to ErrHandle, which logs the error and exits. Fields
    ''' after the failing step are then not assigned in this call and keep their previous values.
    ''' </summary>
    Sub initParamReg()
        On Error GoTo ErrHandle
        Dim vS As String

        '實際登入時間
        lblDate.Text = gOPDate

        '指定營業日
        If FitsDB.goFC.GetParamValue("OPDate", vS) Then
            ' Compares the stored OPDate parameter with gOPDate as dates, not as text. If they
            ' differ, the user sees a message and End stops the whole application at once, so
            ' nothing after this point runs.
            If CVDate(vS) <> CVDate(gOPDate) Then
                Dim vMsg As String
                vMsg = _T("營業日已調整, 需重新啟動程式")
                frmMsg.ShowMsg(vMsg)
                End
            End If
        End If

        '客製化快捷
        vS = FitsDB.goFC.Param("FuncA")
        ' An empty value leaves the button exactly as the designer set it. A non-empty value
        ' becomes its caption and shows it. Captions longer than two characters, such as "ABC"
        ' (length 3), switch the button to a 10-point font so the text fits.
        If vS <> "" Then
            cmdFuncA.Text = vS
            cmdFuncA.Visible = True
            If Len(vS) > 2 Then
                cmdFuncA.Font = New Font("新細明體", 10)
            End If
        End If
        vS = FitsDB.goFC.Param("FuncB")
        If vS <> "" Then
            cmdFuncB.Text = vS
            cmdFuncB.Visible = True
            If Len(vS) > 2 Then
                cmdFuncB.Font = New Font("新細明體", 10)
            End If
        End If

        '沒設營業日可離開
        If Not FitsDB.goFC.GetParamValue("NoCheckShipDate", msNoCheckShipDate) Then
            ' This key is stored as read, without upper-casing, unlike most keys below.
            msNoCheckShipDate = ""
        End If

        '顯示選項
        If Not FitsDB.goFC.GetParamValue("PromoTK", msPromoTK) Then
            msPromoTK = ""
        End If


        '讀 PARAM
        '顯示輸入卡號, 會員卡號, 會員卡種, "幣別", "匯率" 設定
        If Not FitsDB.goFC.GetParamValue("InputCardNo", gvInputCardNo) Then
            ' A missing key gives an empty string. A found key is upper-cased, so a stored "y"
            ' becomes "Y".
            gvInputCardNo = ""
        Else
            gvInputCardNo = UCase(gvInputCardNo)
        End If
        If Not FitsDB.goFC.GetParamValue("InputCardType", gvInputCardType) Then
            gvInputCardType = ""
        Else
            gvInputCardType = UCase(gvInputCardType)
        End If
        '直接結帳時自動單據存檔
        If Not FitsDB.goFC.GetParamValue("TKAutoSaveOrder", msTKAutoSaveOrder) Then
            msTKAutoSaveOrder = ""
        Else
            msTKAutoSaveOrder = UCase(msTKAutoSaveOrder)

        End If

        ' The default differs from key to key: this one and several later ones fall back to "N",
        ' while others fall back to "". Keep each key's own default when adding or changing one.
        If Not FitsDB.goFC.GetParamValue("UsePayExt", msUsePayExt) Then
            msUsePayExt = "N"
        Else
            msUsePayExt = UCase(msUsePayExt)
        End If

        '1.發票減項存檔時,如有負項需Verify主管密碼
        If Not FitsDB.goFC.GetParamValue("SendCheckD", mvSendCheckD) Then
            mvSendCheckD = ""
        Else
            mvSendCheckD = UCase(mvSendCheckD)
        End If

        '2.發票金額 比較  作帳後續 現金或發票 給予警告或阻止訊息
        If Not FitsDB.goFC.GetParamValue("CheckAmtCheck", mvCheckAmtCheck) Then
            mvCheckAmtCheck = "N"
        Else
            mvCheckAmtCheck = UCase(mvCheckAmtCheck)
        End If

        If Not FitsDB.goFC.GetParamValue("PrintOrderNoNeg", msPrintOrderNoNeg) Then
            msPrintOrderNoNeg = "N"
        Else
            msPrintOrderNoNeg = UCase(msPrintOrderNoNeg)
        End If

        If Not FitsDB.goFC.GetParamValue("PrintOrderOpenCode", msPrintOrderOpenCode) Then
            msPrintOrderOpenCode = "N"
        Else
            msPrintOrderOpenCode = UCase(msPrintOrderOpenCode)
        End If

        If Not FitsDB.goFC.GetParamValue("PrintCheckSCLink", msPrintCheckSCLink) Then
            msPrintCheckSCLink = "N"
        Else
            msPrintCheckSCLink = UCase(msPrintCheckSCLink)
        End If

        If Not FitsDB.goFC.GetParamValue("ShowItemJPG", msShowItemJPG) Then
            msShowItemJPG = ""
        Else
            msShowItemJPG = UCase(msShowItemJPG)
        End If

        '20120316
        If Not FitsDB.goFC.GetParamValue("TblHoldPrint", mvTblHoldPrint) Then
            mvTblHoldPrint = ""
        Else
            mvTblHoldPrint = UCase(mvTblHoldPrint)
        End If

        '20120825
        If Not FitsDB.goFC.GetParamValue("POS02Mode", msPOS02Mode) Then
            msPOS02Mode = ""
        Else
            msPOS02Mode = UCase(msPOS02Mode)
        End If
        ' The local registry value LocalPOS02Mode can only force POS02 mode on. "Y" overrides
        ' whatever the database said, and any other local value leaves the database value in
        ' place.
        vS = GetSetting("AP7", "WS", "LocalPOS02Mode", "")
        If vS = "Y" Then
            msPOS02Mode = "Y"
        End If

        '20111228
        If Not FitsDB.goFC.GetParamValue("JoinItem", mvJoinItem) Then
            mvJoinItem = ""
        Else
            ' Appending "" leaves the upper-cased string unchanged.
            mvJoinItem = UCase(mvJoinItem) & ""
        End If

        '20120615
        If Not FitsDB.goFC.GetParamValue("KPbyArea", mvKPbyArea) Then
            mvKPbyArea = "N"
        Else
            mvKPbyArea = UCase(mvKPbyArea) & ""
        End If

        '不計算找零
        If Not FitsDB.goFC.GetParamValue("NoCalcChange", msNoCalcChange) Then
            msNoCalcChange = ""
        Else
            msNoCalcChange = UCase(msNoCalcChange) & ""
        End If
        '【整批折扣】=Y, 則直接折扣金額, 但POSDiscount記錄折數
        If Not FitsDB.goFC.GetParamValue("CalcPromo", msCalcPromo) Then
            msCalcPromo = ""
        Else
            msCalcPromo = UCase(msCalcPromo) & ""
        End If

        If Not FitsDB.goFC.GetParamValue("CheckMode", msCheckMode) Then
            msCheckMode = ""
        Else
            msCheckMode = UCase(msCheckMode) & ""
            ' CheckMode is written to the log only when the key exists; the empty default is not
            ' logged.
            Call WriteLog("CheckMode=" & msCheckMode)
        End If

        If Not FitsDB.goFC.GetParamValue("UseChangeItem", vS) Then
            vS = ""
        Else
            vS = UCase(vS)
        End If
        ' Visibility is set in both branches. Only a value equal to "Y" after upper-casing shows
        ' the check box, and every other value, including a missing key, hides it.
        If vS = "Y" Then
            chkChangeItem.Visible = True
        Else
            chkChangeItem.Visible = False
        End If

        If Not FitsDB.goFC.GetParamValue("UseDrawLine", vS) Then
            vS = ""
        Else
            vS = UCase(vS)
        End If
        If vS = "Y" Then
            cmdLine.Visible = True
        Else
            cmdLine.Visible = False
        End If

        '20150921
        If Not FitsDB.goFC.GetParamValue("UseItemUpDn", vS) Then
            vS = ""
        Else
            vS = UCase(vS)
        End If
        ' One flag controls both the up and down buttons, so they are always shown or hidden
        ' together.
        If vS = "Y" Then
            cmdItemUp.Visible = True
            cmdItemDown.Visible = True
        Else
            cmdItemUp.Visible = False
            cmdItemDown.Visible = False
        End If
        '20150921
        If Not FitsDB.goFC.GetParamValue("UseItemDiscount", vS) Then
            vS = ""
        Else
            vS = UCase(vS)
        End If
        If vS = "Y" Then
            cmdItemDiscount.Visible = True
        Else
            cmdItemDiscount.Visible = False
        End If

        '20160804
        If Not FitsDB.goFC.GetParamValue("UseMultiDiscount", vS) Then
            vS = ""
        Else
            vS = UCase(vS)
        End If
        If vS = "Y" Then
            cmdMultiDiscount.Visible = True
        Else
            cmdMultiDiscount.Visible = False
        End If

        '【項目折讓】 20151230 必須按2次才會從tblmenu更新金額
        If Not FitsDB.goFC.GetParamValue("UseItemDO", vS) Then
            vS = ""
        Else
            vS = UCase(vS)
        End If
        If vS = "Y" Then
            cmdItemDO.Visible = True
        Else
            cmdItemDO.Visible = False
        End If

        If Not FitsDB.goFC.GetParamValue("InputCustCheck", gvInputCustCheck) Then
            gvInputCustCheck = ""
        Else
            gvInputCustCheck = UCase(gvInputCustCheck)
        End If
        ' This only ever shows cmdCustTotal. When the flag is not "Y", the button keeps its
        ' designer visibility.
        If gvInputCustCheck = "Y" Then cmdCustTotal.Visible = True

        '【點菜小計】(新功能還原)
        If Not FitsDB.goFC.GetParamValue("CountItem", mvCountItem) Then
            mvCountItem = ""
        Else
            mvCountItem = UCase(mvCountItem)
        End If
        ' On every load, the registry key chkCountItem is rewritten from the database flag ("Y" or
        ' ""), so the local copy always follows the database. When the flag is on, lblMode also
        ' gets a light yellow background.
        If mvCountItem = "Y" Then
            lblMode.BackColor = Color.FromArgb(255, 255, 192)
            SaveSetting("AP7", "WS", "chkCountItem", "Y")
        Else
            SaveSetting("AP7", "WS", "chkCountItem", "")
        End If

        mvCashDrawerType = GetSetting("AP7", "WS", "DrawerType", "")
        mvCashDrawerPort = GetSetting("AP7", "WS", "DrawerPort", "")
        ' The cash drawer button is hidden when either the drawer type or the port is empty. This
        ' code never makes the button visible.
        If mvCashDrawerType = "" Then
            cmdCashDrawer.Visible = False
        End If
        If mvCashDrawerPort = "" Then
            cmdCashDrawer.Visible = False
        End If
        If Not FitsDB.goFC.GetParamValue("CashDrawerOpen", mvCashDrawerOpen) Then
            mvCashDrawerOpen = ""
        Else
            mvCashDrawerOpen = UCase(mvCashDrawerOpen)
        End If
        '20120424 (menu type "D", Discountx100, say -100)
        If Not FitsDB.goFC.GetParamValue("DiscountNDItem", mvDiscountNDItem) Then
            mvDiscountNDItem = ""
        Else
            mvDiscountNDItem = UCase(mvDiscountNDItem)
        End If
        '20130822
        If Not FitsDB.goFC.GetParamValue("DispItemByNo", mvDispItemByNo) Then
            mvDispItemByNo = "N"
        Else
            mvDispItemByNo = UCase(mvDispItemByNo)
        End If

        If Not FitsDB.goFC.GetParamValue("MenuButtonSpace", vS) Then
            miMenuButtonSpace = 5
        Else
            ' A missing key gives a button spacing of 5. A found value is converted through ValFS
            ' and CInt, and a value too large for Integer raises an error that goes to the
            ' handler.
            miMenuButtonSpace = CInt(ValFS(vS))
        End If
        If Not FitsDB.goFC.GetParamValue("MenuTypeFontSize", vS) Then
            mvMenuTypeFontSize = FGTMP_MenuRemark
        Else
            mvMenuTypeFontSize = ValFS(vS)
        End If
        ' Font sizes below 7 or above FGTMP_Price2Cap fall back to the same default used when the
        ' key is missing. For example, a stored 5 is replaced by FGTMP_MenuRemark.
        If mvMenuTypeFontSize > FGTMP_Price2Cap Or mvMenuTypeFontSize < 7 Then mvMenuTypeFontSize = FGTMP_MenuRemark
        If Not FitsDB.goFC.GetParamValue("MenuItemFontSize", vS) Then
            mvMenuItemFontSize = FGTMP_DelMark
        Else
            mvMenuItemFontSize = ValFS(vS)
        End If
        ' Uses the same range check as the menu-type size, but falls back to FGTMP_DelMark.
        If mvMenuItemFontSize > FGTMP_Price2Cap Or mvMenuItemFontSize < 7 Then mvMenuItemFontSize = FGTMP_DelMark
        If Not FitsDB.goFC.GetParamValue("ItemNoteFontSize", vS) Then
            mvItemNoteFontSize = FGTMP_DelMark
        Else
            mvItemNoteFontSize = ValFS(vS)
        End If
        ' The item note size shares the 7-to-FGTMP_Price2Cap range and the FGTMP_DelMark fallback.
        If mvItemNoteFontSize > FGTMP_Price2Cap Or mvItemNoteFontSize < 7 Then mvItemNoteFontSize = FGTMP_DelMark
        If Not FitsDB.goFC.GetParamValue("POS02LeftFormat", mvPOS02LeftFormat) Then
            mvPOS02LeftFormat = ""
        End If

        '20140415 [D][按地區分類顯示]
        If Not FitsDB.goFC.GetParamValue("DispMENUByArea", mvDispMENUByArea) Then
            mvDispMENUByArea = ""
        Else
            mvDispMENUByArea = UCase(mvDispMENUByArea)
        End If
        '20541004 不要從tblinfodef找桌號
        If Not FitsDB.goFC.GetParamValue("POSDefTblNo", mvDefTblNo) Then
            mvDefTblNo = ""
        End If

        '範例 : Y  [結帳折扣金額 將 百位數+1]
        If Not FitsDB.goFC.GetParamValue("DiscountRound", mvDiscountRound) Then
            mvDiscountRound = ""
        Else
            mvDiscountRound = UCase(mvDiscountRound)
        End If


        If Not FitsDB.goFC.GetParamValue("VIPDiscount", vS) Then
            miVIPDiscount = 0
        Else
            miVIPDiscount = CInt(ValFS(vS))
        End If
        ' The VIP discount is kept only in the range 1 to 99. For example, 100 or -5 becomes 0,
        ' the same value a missing key gives.
        If miVIPDiscount > 99 Or miVIPDiscount < 1 Then miVIPDiscount = 0

        '關班警告金額
        If Not FitsDB.goFC.GetParamValue("CheckAlertAmt", vS) Then
            mvCheckAlertAmt = 0
        Else
            mvCheckAlertAmt = ValFS(vS)
        End If
        '關班警告金額-含儲值
        If Not FitsDB.goFC.GetParamValue("CheckAlertAmtA", vS) Then
            mvCheckAlertAmtA = 0
        Else
            mvCheckAlertAmtA = ValFS(vS)
        End If

        '現金警告金額
        If Not FitsDB.goFC.GetParamValue("CashAlertAmt", vS) Then
            mvCashAlertAmt = 0
        Else
            mvCashAlertAmt = ValFS(vS)
        End If

        If Not FitsDB.goFC.GetParamValue("PrintPackCopy", mvPrintPackCopy) Then
            mvPrintPackCopy = "N"
        Else
            mvPrintPackCopy = UCase(mvPrintPackCopy)
        End If
        If Not FitsDB.goFC.GetParamValue("PrintOrderCopy", mvPrintOrderCopy) Then
            mvPrintOrderCopy = "N"
        Else
            mvPrintOrderCopy = UCase(mvPrintOrderCopy)
        End If
        If Not FitsDB.goFC.GetParamValue("ConfirmClearTbl", mvConfirmClearTbl) Then
            mvConfirmClearTbl = "N"
        Else
            mvConfirmClearTbl = UCase(mvConfirmClearTbl)
        End If
        If Not FitsDB.goFC.GetParamValue("PrintCheckCopy", mvPrintCheckCopy) Then
            mvPrintCheckCopy = "N"
        Else
            mvPrintCheckCopy = UCase(mvPrintCheckCopy)
        End If

        '20140829
        If Not FitsDB.goFC.GetParamValue("DiscountPassword", mvDiscountPassword) Then
            mvDiscountPassword = ""
        Else
            ' The password is trimmed of surrounding spaces but not upper-cased, so its letter
            ' case is preserved.
            mvDiscountPassword = Trim(mvDiscountPassword)
        End If

        'Printer
        If Not FitsDB.goFC.GetParamValue("PrintOrderIN", mvPrintOrderIN) Then
            mvPrintOrderIN = ""
        Else
            mvPrintOrderIN = UCase(mvPrintOrderIN)
        End If

        '標籤紙沒有外送、外帶 ... [O][外帶]
        If Not FitsDB.goFC.GetParamValue("PrintLabelTakeOut", mvPrintLabelTakeOut) Then
            mvPrintLabelTakeOut = "N"
        Else
            mvPrintLabelTakeOut = UCase(mvPrintLabelTakeOut)
        End If
        If Not FitsDB.goFC.GetParamValue("PrintLabel_K", msPrintLabel_K) Then
            msPrintLabel_K = ""
        Else
            msPrintLabel_K = UCase(msPrintLabel_K)
        End If
        If Not FitsDB.goFC.GetParamValue("PrintLabelDept", msPrintLabelDept) Then
            msPrintLabelDept = "/"
        Else
            ' The result always ends with "/": a missing key gives "/", and a stored "ab" gives
            ' "AB/".
            msPrintLabelDept = UCase(msPrintLabelDept) & "/"
        End If

        'Service
        If Not FitsDB.goFC.GetParamValue("CalcService", msCalcService) Then
            msCalcService = "N"
        Else
            msCalcService = UCase(msCalcService)
        End If
        ' When service charge is on, this shows the service label and button. It never hides them,
        ' so when the flag is off they keep their designer state.
        If msCalcService = "Y" Then
            lblService.Visible = True
            cmdService.Visible = True
        End If
        '【不計算服務費】=Y 折扣率 70, 而不是 折扣7折  [Service]
        If Not FitsDB.goFC.GetParamValue("ServiceNoAdjust", msServiceNoAdjust) Then
            msServiceNoAdjust = "N"
        Else
            msServiceNoAdjust = UCase(msServiceNoAdjust)
        End If
        If Not FitsDB.goFC.GetParamValue("ServiceRate", mvServiceRate) Then
            ' The service rate stays as text; a missing key gives "10%", and a found value is kept
            ' exactly as stored.
            mvServiceRate = "10%"
        End If
        If Not FitsDB.goFC.GetParamValue("DiscountNoService", msDiscountNoService) Then
            msDiscountNoService = "N"
        Else
            msDiscountNoService = UCase(msDiscountNoService)
        End If
        If Not FitsDB.goFC.GetParamValue("PrintCheckOFF", mvPrintCheckOFF) Then
            mvPrintCheckOFF = "N"
        End If
        ' The local registry key LocalPrintCheckOFF = "Y" forces check printing off. This must run
        ' before the bill-printer block below, which reads mvPrintCheckOFF.
        vS = GetSetting("AP7", "WS", "LocalPrintCheckOFF", "")
        If vS = "Y" Then
            mvPrintCheckOFF = "Y"
        End If
        ' mvPrintOrderOFF has to be set here, before the order-printer block, which decides
        ' chkPrintOrder's checked state from it.
        If Not FitsDB.goFC.GetParamValue("PrintOrderOFF", mvPrintOrderOFF) Then
            mvPrintOrderOFF = "N"
        End If
        If Not FitsDB.goFC.GetParamValue("PickTblHoldLabelOff", msPickTblHoldLabelOff) Then
            msPickTblHoldLabelOff = "N"
        End If

        If Not FitsDB.goFC.GetParamValue("PrintLabelOFF", mvPrintLabelOFF) Then
            mvPrintLabelOFF = "N"
        End If
        If Not FitsDB.goFC.GetParamValue("TKAPID", mvTKAPID) Then
            mvTKAPID = ""
        Else
            mvTKAPID = UCase(mvTKAPID)
        End If
        '2010 0701
        '第一筆點單按【結帳】自動整單【存檔】(WS:TblHold 以及KP 訂單列印)
        If Not FitsDB.goFC.GetParamValue("TblHold", mvTblHold) Then
            mvTblHold = ""
        Else
            mvTblHold = UCase(mvTblHold)
        End If

        '2010 0528
        '預支消費功能   0
        '(沒有這Cardtype, 設定[依單號退菜作廢、依單號領用兌現], 有這Cardtype 則設定相對的項目.....)
        '墊支消費功能
        '這Cardtype是否為0,1
        '有這Cardtype
        '這Cardtype Menu設定
        If Not FitsDB.goFC.GetParamValue("SVCTYPE", gvSVCTYPE) Then
            gvSVCTYPE = ""
        Else
            gvSVCTYPE = UCase(gvSVCTYPE)
        End If
        '預支消費設定儲值卡,壓入那個碼
        If Not FitsDB.goFC.GetParamValue("SVC_DIR", SVC_DIR) Then
            SVC_DIR = ""
        Else
            SVC_DIR = UCase(SVC_DIR)
        End If


        ' The card amount ID and coupon ID are required only when SVCTYPE is set. If a lookup
        ' fails, the empty branch leaves the field's previous value. Whenever a field ends up
        ' empty, the problem is logged and shown to the user, but loading continues.
        If gvSVCTYPE <> "" Then
            If Not FitsDB.goFC.GetParamValue("SVC_CardAmtID", gvSVC_CardAmtID) Then
            Else
                gvSVC_CardAmtID = Trim(gvSVC_CardAmtID)
            End If
            Dim vMsg As String
            If gvSVC_CardAmtID = "" Then
                vMsg = "儲值卡SVC_CardAmtID尚未設定"
                WriteLog(vMsg)
                frmMsg.ShowMsg(vMsg)
            End If
            If Not FitsDB.goFC.GetParamValue("SVC_CouponID", gvSVC_CouponID) Then
            Else
                gvSVC_CouponID = Trim(gvSVC_CouponID)
            End If
            If gvSVC_CouponID = "" Then
                vMsg = "儲值卡gvSVC_CouponID尚未設定"
                WriteLog(vMsg)
                frmMsg.ShowMsg(vMsg)
            End If
        End If


        ' Param returns the value directly with no found flag. Only an exact "Y" enlarges the
        ' check and cash amount labels to 22-point bold Tahoma.
        msChangeMsgLF = FitsDB.goFC.Param("ChangeMsgLF")
        If msChangeMsgLF = "Y" Then
            lblCheckAmt.Font = New Font("Tahoma", 22, FontStyle.Bold)
            lblCashAmt.Font = New Font("Tahoma", 22, FontStyle.Bold)
        End If

        msInvE_NoList2 = FitsDB.goFC.Param("InvE_NoList2")

        ' Only TblHold = "P" changes the hold button's caption; any other value leaves the
        ' designer caption.
        Select Case mvTblHold
            Case "P" : Me.cmdHold.Text = _T("預點單")
        End Select


        '廚區印標籤機 (貼Menu)
        msLabelPrinter = GetSetting("AP7", "KP", "LabelPrinter", "")
        ' With no label printer configured, both label controls are hidden and unchecked. With one
        ' configured, they are shown and checked, and an empty PrintLabel type defaults to
        ' "WINP35".
        Select Case msLabelPrinter '取名【[A]印標籤】
            Case "" : chkPrintLabel.Visible = False : chkPrintLabel.Checked = False : cmdPrintLabel.Visible = False
            Case Else
                '(畫面有2個地方設定印標籤機)
                chkPrintLabel.Visible = True : chkPrintLabel.Checked = True : cmdPrintLabel.Visible = True
                mvLabelPrintType = GetSetting("AP7", "KP", "PrintLabel", "")
                If mvLabelPrintType = "" Then
                    mvLabelPrintType = "WINP35"
                End If
        End Select

        '印訂單用的, 取名【[E]印訂單】
        msOrderPrinter = GetSetting("AP7", "KP", "OrderPrinter", "")
        ' With no order printer, the check box is hidden and unchecked. With one, it is shown, and
        ' it is checked unless PrintOrderOFF was exactly "Y".
        If msOrderPrinter = "" Then
            chkPrintOrder.Checked = False : chkPrintOrder.Visible = False
        Else
            chkPrintOrder.Visible = True
            '20101219
            If mvPrintOrderOFF = "Y" Then
                chkPrintOrder.Checked = False
            Else
                chkPrintOrder.Checked = True
            End If
        End If
        mvPrintOrderByArea = GetSetting("AP7", "KP", "PrintOrderByArea", "")


        '結帳時, 印客單 [PrtCheck]


        msBillPrinter = GetSetting("AP7", "KP", "BillPrinter", "")
        If msBillPrinter = "" Then
            chkPrintCheck.Checked = False : chkPrintCheck.Visible = False
        Else
            ' The first assignment sets a default; the If below decides the final checked state
            ' from mvPrintCheckOFF, which already includes the local override.
            chkPrintCheck.Checked = True
            If mvPrintCheckOFF = "Y" Then
                chkPrintCheck.Checked = False
            Else
                chkPrintCheck.Checked = True
            End If
        End If

        ' The local NoBillCheck = "Y" hides the checkout button. No branch here shows it again.
        If GetSetting("AP7", "WS", "NoBillCheck", "") = "Y" Then
            cmdCheck.Visible = False
        End If


        '外帶最低消費
        If Not FitsDB.goFC.GetParamValue("MinAmtCust", vS) Then
            miMinAmtCust = 0
        Else
            miMinAmtCust = CInt(ValFS(vS))
            ' Negative minimum amounts are clamped to 0, so 0 always means there is no minimum.
            If miMinAmtCust < 0 Then
                miMinAmtCust = 0
            End If
        End If
        If Not FitsDB.goFC.GetParamValue("MinAmtCust2", vS) Then
            miMinAmtCust2 = 0
        Else
            miMinAmtCust2 = CInt(ValFS(vS))
            If miMinAmtCust2 < 0 Then
                miMinAmtCust2 = 0
            End If
        End If
        ' Minimum-charge calculation is enabled by a positive MinAmtCust alone, or otherwise by
        ' the table query below. MinAmtCust2 plays no part in this decision.
        mbCalcMinAmt = False
        If miMinAmtCust > 0 Then
            mbCalcMinAmt = True
        Else
            Dim liRecs As Integer
            Dim oRS As FitsRS
            liRecs = 0
            ' Counts TBLINFO rows with RoomPrice above 0 and Remark not 'X'. For example, with
            ' MinAmtCust 0 and three such rows, the count is 3 and mbCalcMinAmt becomes True.
            vSQL = "Select Count(*) as CountTBL From TBLINFO"
            vSQL = vSQL & " WHERE RoomPrice > 0 "
            vSQL = vSQL & "   AND Remark <> 'X' "
            oRS = FitsDB.goFC.Execute(vSQL, 0)
            If Not oRS.EOF Then
                ' Appending "" turns a null column into an empty string before it is converted to
                ' a number.
                liRecs = CInt(ValFS(oRS("CountTBL") & ""))
            End If
            If liRecs > 0 Then
                mbCalcMinAmt = True
            End If
        End If


        '20110124
        If Not FitsDB.goFC.GetParamValue("MinAmtTimeB", msMinAmtTimeB) Then
            msMinAmtTimeB = ""
        End If
        '20110329 TakeOut, 計算人數時, 以計算服務費之,之前人數為準
        If Not FitsDB.goFC.GetParamValue("MinAmtCalcService", msMinAmtCalcService) Then
            msMinAmtCalcService = ""
        Else
            msMinAmtCalcService = UCase(msMinAmtCalcService)
        End If
        '20101221
        If Not FitsDB.goFC.GetParamValue("TakeOutPriceType", msTakeOutPriceType) Then
            msTakeOutPriceType = "1"
        Else
            ' Only "2" and "3" are kept; any other found value, including an empty one, becomes
            ' "1", the same as a missing key.
            Select Case msTakeOutPriceType
                Case "2", "3"
                Case Else : msTakeOutPriceType = "1"
            End Select
        End If
        '20130828
        If Not FitsDB.goFC.GetParamValue("TakeOutNS", msTakeOutNS) Then
            msTakeOutNS = ""
        Else
            msTakeOutNS = UCase(msTakeOutNS)
        End If


        ' These two keys are read through bmADODB with Nothing as the third argument, not through
        ' FitsDB.goFC, but they follow the same default and upper-case pattern.
        If Not bmADODB.GetParamValue("OCARDTYPE", mvOCARDTYPE, Nothing) Then
            mvOCARDTYPE = ""
        Else
            mvOCARDTYPE = UCase(mvOCARDTYPE)
        End If


        '(按【結帳】,【退菜】,【換菜】來送出KPOrder, 但按【商品折讓】後, 不送出) [FastBkc]
        If Not bmADODB.GetParamValue("NoInputSendTime", msNoInputSendTime, Nothing) Then
            msNoInputSendTime = ""
        Else
            msNoInputSendTime = UCase(msNoInputSendTime)
        End If

        ' When gvCustApp is "IXLATO", NoInputSendTime is forced to "Y" whatever the parameter
        ' said.
        If gvCustApp = "IXLATO" Then
            msNoInputSendTime = "Y"
        End If

exitsub:
        ' The normal path and the error path both end here. Errors are ignored from this point so
        ' that exiting cannot trigger the handler again.
        On Error Resume Next
        Exit Sub
ErrHandle:
        ' Logs the error under gPOSID plus the method name, then leaves through exitsub. Settings
        ' not reached before the error stay unassigned.
        Call ErrorProc(gPOSID & "_initParamReg")
        GoTo exitsub
        Resume Next
    End Sub
End Class
