Imports System.IO
Imports Xunit

' Pay items and card / e-payments at checkout, the parts that PayItemTests
' leaves: 全部招待, points, CRM top-up, OCBS/TAOD/12CM/LNTK, HIQ coupons, TS/TU tickets, credit card
' (fmEDC), EasyCard (fmUCardPay3), JKO, UPay, IPASS.
Public Class CardPayTests
    Implements IDisposable

    Public Sub New()
        Harness.Init()
    End Sub

    ' Each test ends with the order screen closed, so the next one starts on a new one.
    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
        Harness.Forms.fmAP03.Dispose()
        If msCardState IsNot Nothing Then File.WriteAllText(FSPath("D:\UDongle2\ICERAPI.state"), msCardState)
    End Sub

    Private msCardState As String

    ' Puts a card with this balance on the EasyCard reader; Dispose puts the old one back.
    Private Sub SetCard(ByVal piBalance As Integer)
        Dim lsFile = FSPath("D:\UDongle2\ICERAPI.state")
        msCardState = If(File.Exists(lsFile), File.ReadAllText(lsFile), "")
        File.WriteAllText(lsFile, msCardState & "CardNo=1000000000000G10" & vbCrLf & "Balance=" & piBalance & vbCrLf)
    End Sub

    ' With an EDC terminal (AP7\IP\EDC_Type), paying by 信用卡 charges the card on the
    ' terminal (fmEDC.ProcEDC_EXT), logs it in VCARDLOG and saves the check with PayAmt1.
    <Fact>
    Public Sub CreditCardThroughEDC()
        SaveSetting("AP7", "IP", "EDC_Type", "聯信電票")
        Dim liRNo As Integer = CInt(Harness.Scalar("SELECT COALESCE(MAX(RNo), 0) FROM VCARDLOG"))
        Dim lvForm = Harness.Checkout("牛肉麵")
        SaveSetting("AP7", "IP", "EDC_Type", "")
        PayWith(lvForm, lvForm.cmdPayAmt1)
        Assert.Equal(180D, CDec(Harness.LastCheck("PayAmt1")))
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = 'CREDIT' AND TxnAmt = 180 AND RNo > " & liRNo)))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ''' <summary>Pays the whole bill with the pay button and presses 收款, typing psBarCode into the
    ''' bar-code prompt of the payment when given.</summary>
    Private Sub PayWith(ByVal pvForm As fmAP03, ByVal pvButton As Button, Optional ByVal psBarCode As String = Nothing)
        pvButton.PerformClick()
        If psBarCode IsNot Nothing Then Harness.Key(psBarCode)
        pvForm.cmdCheck.PerformClick()
        Application.DoEvents()
    End Sub

    ' 街口支付 (JKO) charges the scanned code through CTK (JKOS/PAYMENT, store code JKOSID).
    <Fact>
    Public Sub JKOPayThroughCTK()
        Dim lsBar As String = Harness.NewKey("JK")
        Dim lvForm = Harness.Checkout("牛肉麵")
        PayWith(lvForm, lvForm.cmdPayAmt3, lsBar)
        Assert.Matches("JKOS/PAYMENT TKNo=" & lsBar & " Request=JK001,.*,180," & lsBar & ",.* => 0000", Harness.CTKState("CTK.log"))
        Assert.Equal(180D, CDec(Harness.LastCheck("PayAmt3")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 悠遊付 (UPayType Y) charges the scanned code through CTK (UPAY/ORDERPAY).
    <Fact>
    Public Sub UPayThroughCTK()
        Dim lsBar As String = Harness.NewKey("UP")
        Dim lvForm = Harness.Checkout("牛肉麵")
        PayWith(lvForm, lvForm.cmdPayAmt7, lsBar)
        Assert.Contains("UPAY/ORDERPAY", Harness.CTKState("CTK.log"))
        Assert.Equal("7", Harness.LastCheck("PayType"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' IPASS MONEY charges the scanned code through CTK (PASS/PAYMENT, store IPASS_StoreID).
    <Fact>
    Public Sub IPassThroughCTK()
        Dim lsBar As String = Harness.NewKey("IP")
        Dim lvForm = Harness.Checkout("牛肉麵")
        PayWith(lvForm, lvForm.cmdPayAmt8, lsBar)
        Assert.Matches("PASS/PAYMENT TKNo=" & lsBar & " Request=" & lsBar & ",180,.*IP001,.* => 0000", Harness.CTKState("CTK.log"))
        Assert.Equal("8", Harness.LastCheck("PayType"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 悠遊卡3 deducts the bill from the EasyCard on the reader (fmUCardPay3.UCard_Deduct,
    ' ICERAPI) and logs the deduction in UCARDLOG2; 悠遊卡設定 then works on the same form.
    <Fact>
    Public Sub EasyCardDeduct()
        SetCard(500)
        Dim lvForm = Harness.Checkout("牛肉麵")
        PayWith(lvForm, lvForm.cmdPayAmt6)
        Assert.Equal("6", Harness.LastCheck("PayType"))
        Assert.Equal(320D, CDec(Harness.Scalar("SELECT BalanceAmt FROM UCARDLOG2 WHERE CardID = '1000000000000G10' ORDER BY RNo DESC LIMIT 1")))
        ' then 悠遊卡設定 on the same form answers on its settings tab (其它作業)
        Dim liTab As Integer = -1, lbButtons As Boolean
        Harness.Reply(Of fmUCardPay3)("離開", pvFill:=Sub(f)
                                                        liTab = f.TabPage.SelectedIndex
                                                        lbButtons = f.cmdSignOn.Visible
                                                    End Sub)
        Harness.Forms.fmUCardPay3.ShowForm()
        Assert.Equal(1, liTab)
        Assert.True(lbButtons)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A card whose balance is below the bill is refused with the reader's answer 餘額不足
    ' and the check is not saved.
    <Fact>
    Public Sub EasyCardBalanceTooLow()
        SetCard(100)
        Dim liRNo As Integer = CInt(Harness.Scalar("SELECT COALESCE(MAX(RNo), 0) FROM OCHECK"))
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Reply(Of frmMsg)("確定")
        PayWith(lvForm, lvForm.cmdPayAmt6)
        Assert.Contains("餘額不足", Harness.Texts.Single())
        Assert.Equal(liRNo, CInt(Harness.Scalar("SELECT COALESCE(MAX(RNo), 0) FROM OCHECK")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' fgTmp columns: 1 item name, 4 amount, 10 the line note (fmAP03 FGTMP_ItemNote)
    Private Function LastRow(ByVal pvForm As fmAP03) As String
        Dim liRow As Integer = pvForm.fgTmp.Rows - 1
        Return pvForm.fgTmp(liRow, 1) & "|" & ValFS(pvForm.fgTmp(liRow, 4) & "") & "|" & pvForm.fgTmp(liRow, 10)
    End Function

    ' 全部招待 comps every sent line of the bill with the picked reason (OrderI Amt 0, F).
    <Fact>
    Public Sub AllFree()
        goFC.Execute("DELETE FROM ORDERI WHERE OrderPID = 'G10A-1'")
        goFC.Execute("DELETE FROM ORDERH WHERE OrderPID = 'G10A-1'")
        goFC.Execute("INSERT INTO ORDERH (OrderPID, TblName, TblSeq, OrderDate) VALUES ('G10A-1', 'G10A', 1, current_date)")
        goFC.Execute("INSERT INTO ORDERI (OrderPID, TblName, TblSeq, TypeNo, ItemName, Qty, Price, Amt, OrderDate, OrderTime, DelMark) VALUES ('G10A-1', 'G10A', 1, 1, '牛肉麵', 1, 180, 180, current_date, '12:00', '')")
        Dim lvForm = Harness.OrderScreen()
        lvForm.DispOrderI("G10A-1")
        lvForm.cmdShowCheck.PerformClick()
        Harness.Click(Of frmCombo)("OK")
        Harness.ClickButton(lvForm.pnlPayItem, "全部招待")
        Assert.Equal("0|F|招待", Harness.Scalar("SELECT concat_ws('|', Amt::int, DelMark, Remark) FROM ORDERI WHERE OrderPID = 'G10A-1'"))
        Assert.Equal(0D, CDec(lvForm.lblCheckAmt.Tag))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A P- item takes 10 member points a piece from CUST.TPoint (VIP_PointProc), logs them in
    ' VIPPOINTI and adds the line; more points than the member has get the code's message.
    <Fact>
    Public Sub MemberPoints()
        goFC.Execute("DELETE FROM CUST WHERE CustNo = 'G10VIP'")
        goFC.Execute("DELETE FROM VIPPOINTI WHERE VIPNo = 'G10VIP'")
        goFC.Execute("INSERT INTO CUST (CustNo, CustName, TPoint) VALUES ('G10VIP', '會員G10', 50)")
        Dim lvForm = Harness.Checkout("牛肉麵")
        lvForm.lblVipNo.Text = "G10VIP"
        Harness.Key("2")
        Harness.Click(Of frmSure)("是")
        Harness.ClickButton(lvForm.pnlPayItem, "會員點數")
        Assert.Equal("會員點數|-20|G10VIP", LastRow(lvForm))
        Assert.Equal("30|-20", Harness.Scalar("SELECT c.TPoint::int || '|' || p.Point::int FROM CUST c, VIPPOINTI p WHERE c.CustNo = 'G10VIP' AND p.VIPNo = c.CustNo"))
        Harness.Key("6")
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlPayItem, "會員點數")
        Assert.Contains("點數不足, 無法抵扣60點", Harness.Texts.Single())
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A VA item typed on the order screen tops the member up on FITSCRM (VIP_AddSendAmtProc:
    ' DWNPAY, VCARDLOG 會員加值); on the checkout panel the code refuses it with its message.
    <Fact>
    Public Sub MemberTopUp()
        Dim lvCRM = Harness.CRMMember("G10VIP", "會員G10")
        Dim lvForm = Harness.OrderScreen()
        lvForm.lblVipNo.Text = "G10VIP"
        Harness.Reply(Of frmMsg)("確定")
        Harness.TypeKeys(lvForm, "P014" & vbCr)
        Assert.Equal("會員加購完成:G10VIP", Harness.Texts(0).Trim)
        Assert.Equal("會員加值|500|G10VIP", LastRow(lvForm))
        Assert.Equal(500D, CDec(lvCRM.Execute("SELECT SUM(Amt) FROM DWNPAY WHERE CustNo = 'G10VIP'")(0)))
        Assert.Equal("500", Harness.Scalar("SELECT TxnAmt::int::text FROM VCARDLOG WHERE TxnType = '會員加值' AND CardNo = 'G10VIP' ORDER BY RNo DESC LIMIT 1"))
        lvCRM.Close()
        lvForm.cmdShowCheck.PerformClick()
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlPayItem, "會員加值")
        Assert.Equal("加值操作請在點單畫面", Harness.Texts(1).Trim)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' With TKAPID OCBS, OCBS點數折抵 spends the member's points on CTK (CASHDIST) for the typed
    ' amount; without a member the code asks for the member lookup first.
    <Fact>
    Public Sub OCBSPoints()
        Harness.Param("TKAPID", "OCBS")
Dim lsVIP As String = Harness.NewKey("OC")
        Harness.CTKMember(lsVIP, "會員G10", 100)
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlPayItem, "OCBS點數折抵")
        Assert.Equal("請先作VIP查詢", Harness.Texts(0).Trim)
        lvForm.lblVipNo.Text = lsVIP
        Harness.Key("30")
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlPayItem, "OCBS點數折抵")
        Assert.Contains("剩餘點數:70", Harness.Texts(1))
        Assert.Equal("OCBS點數折抵|-30|", LastRow(lvForm))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' With TKAPID TAOD, 優惠券抵用 gets the member's token and redeems the coupon on CTK
    ' (USEGIFT); the coupon's product becomes the line.
    <Fact>
    Public Sub TAODCoupon()
        Harness.Param("TKAPID", "TAOD")
Dim lsVIP As String = Harness.NewKey("TA"), lsTK As String = Harness.NewKey("TC")
        Harness.CTKMember(lsVIP, "會員G10", 0)
        Harness.CTKTicket(lsTK, "P003,100,sold,TAOD券")
        Dim lvForm = Harness.Checkout("牛肉麵")
        lvForm.lblVipNo.Text = lsVIP
        Harness.Key(lsTK)
        Harness.ClickButton(lvForm.pnlPayItem, "優惠券抵用")
        Assert.Equal("票券|-100|", LastRow(lvForm))
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '優惠券抵用' AND Remark = 'TAOD:" & lsTK & "'")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 12CM票券 looks the coupon up and redeems its batch on CTK; its product and count
    ' become the line.
    <Fact>
    Public Sub TwelveCMCoupon()
        Dim lsVIP As String = Harness.NewKey("CM"), lsTK As String = Harness.NewKey("12")
        Harness.CTKTicket(lsTK, "P003,1,sold,12CM券")
        Dim lvForm = Harness.Checkout("牛肉麵")
        lvForm.lblVipNo.Text = lsVIP
        Harness.Key(lsTK)
        Harness.ClickButton(lvForm.pnlPayItem, "12CM票券")
        Assert.Equal("票券|-100|" & lsTK, LastRow(lvForm))
        Assert.Equal(1, CInt(Harness.Scalar("SELECT TxnPoint FROM VCARDLOG WHERE TxnType = '12CM票券' AND CardNo = '" & lsVIP & "'")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Line購好券 redeems the typed coupon on CTK (LNTK/TKREDEEM); a coupon already used gets
    ' the service's refusal.
    <Fact>
    Public Sub LineCoupon()
        Dim lsTK As String = Harness.NewKey("LN")
        Harness.CTKTicket(lsTK, "P003,100,sold,Line券")
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key(lsTK)
        Harness.ClickButton(lvForm.pnlPayItem, "Line購好券")
        Assert.Equal("票券|-100|" & lsTK, LastRow(lvForm))
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = 'Line購券核銷' AND CardNo = '" & lsTK & "'")))
        Harness.Key(lsTK)
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlPayItem, "Line購好券")
        Assert.Equal("ticket " & lsTK & " is used", Harness.Texts.Single().Trim)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 墨攻禮券抵扣 looks each scanned voucher up on CTK (HIQT/QUERYTK) and adds it as a
    ' negative line; the same voucher scanned again gets 本票券重複入帳.
    <Fact>
    Public Sub HIQVoucher()
        Dim lsTK As String = Harness.NewKey("HQ")
        Harness.CTKTicket(lsTK, "P003,100,sold,Hi-Q健康禮券")
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key(lsTK)
        Harness.Key(lsTK)
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlPayItem, "墨攻禮券抵扣")
        Assert.Equal("Hi-Q健康抵扣|-100|" & lsTK & "/" & lsTK, LastRow(lvForm))
        Assert.Equal("本票券重複入帳", Harness.Texts.Single().Trim)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ''' <summary>Queues entering the range in fmTK2 and pressing 確認.</summary>
    Private Sub TicketRange(ByVal psFrom As String, ByVal psTo As String)
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmTK2 OrElse Not f.Visible Then Return False
                           Dim lvTK = CType(f, fmTK2)
                           lvTK.txtTKNoS.Text = psFrom
                           lvTK.txtTKNoE.Text = psTo
                           f.BeginInvoke(New Action(AddressOf lvTK.cmdOK.PerformClick))
                           Return True
                       End Function)
    End Sub

    ' A TS item sells a ticket range on the BHQ ticket database (fmTK2: tk_i rows, tk_h
    ' count), a line a ticket (TKSingleCount); a TU item then uses them (TUSingleCount), and a used
    ' ticket is refused with the code's message.
    <Fact>
    Public Sub TicketSaleAndUse()
        Dim lsPre As String = Harness.NewKey("G")
        Dim lvBHQ As New FitsConnection("DRIVER={PostgreSQL Unicode};DATABASE=BHQ;SERVER=" & goFC.Param("TKHost") & ";PORT=5432;UID=IDSA;")
        Dim lvForm = Harness.Checkout("牛肉麵")
        TicketRange(lsPre & "00001", lsPre & "00002")
        Harness.ClickButton(lvForm.pnlPayItem, "Hi-Q健康禮券")
        Assert.Equal("Hi-Q健康禮券|500|" & lsPre & "00002", LastRow(lvForm))
        Assert.Equal(2, CInt(lvBHQ.Execute("SELECT COUNT(*) FROM TK_I WHERE TKNo LIKE '" & lsPre & "%' AND TKType = 'H1' AND TKPrice = 500")(0)))
        TicketRange(lsPre & "00001", lsPre & "00002")
        Harness.ClickButton(lvForm.pnlPayItem, "Hi-Q健康禮券使用")
        Assert.Equal("Hi-Q健康禮券使用|-500|" & lsPre & "00002", LastRow(lvForm))
        Assert.Equal(2, CInt(lvBHQ.Execute("SELECT COUNT(*) FROM TK_I WHERE TKNo LIKE '" & lsPre & "%' AND UStoreID <> ''")(0)))
        TicketRange(lsPre & "00001", lsPre & "00001")
        Harness.Reply(Of frmMsg)("確定")
        Harness.Click(Of fmTK2)("離開")
        Harness.ClickButton(lvForm.pnlPayItem, "Hi-Q健康禮券使用")
        Assert.Equal("票號不可使用,請檢查", Harness.Texts.Single().Trim)
        lvBHQ.Execute("DELETE FROM TK_I WHERE TKNo LIKE '" & lsPre & "%'")
        lvBHQ.Close()
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
