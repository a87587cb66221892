Imports Xunit

' With CustApp and CustCheckType DRADAVEX (HIQ): the member's health coins (健康幣), the void of a
' member's bill, 墨攻TK tickets and the member menu items.
Public Class DradavexMemberTests
    Implements IDisposable

    Private ReadOnly msCustApp As String = gvCustApp
    Private ReadOnly msCustCheckType As String = gvCustCheckType

    Public Sub New()
        Harness.Init()
        gvCustApp = "DRADAVEX"
        gvCustCheckType = "DRADAVEX"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
        Harness.Forms.fmAP03.Dispose()
        gvCustApp = msCustApp
        gvCustCheckType = msCustCheckType
    End Sub

    ' A C01 member of the CTK stand-in whose points are its coins; its number.
    Private Function Member(ByVal piCoins As Integer) As String
        Dim lsVIP = Harness.NewKey("DV"), lsMobile = "09" & (Now.Ticks Mod 100000000L).ToString("00000000")
        Harness.CTKMember(lsVIP, "林健康", piCoins, ",C01,12500,正常," & lsMobile & ",1990/01/02,C02,20000,健康幣,")
        Return lsVIP
    End Function

    ' The member's coins in the stand-in's CTK.members.
    Private Function Coins(ByVal psVIP As String) As Integer
        Return CInt(Harness.CTKState("CTK.members").Split({vbCrLf, vbLf}, StringSplitOptions.None).Last(Function(s) s.StartsWith(psVIP & "=")).Split(","c)(1))
    End Function

    ' Queues the member box that the member on screen gets (DRADAVEX2 VIPQUERY), left once the
    ' taskkill it starts has run.
    Private Sub MemberBox()
        Harness.Reply(Of frmSure)("離開", "點數餘額", Sub(f) Harness.TaskkillDone())
    End Sub

    ' Queues 確定 on the next message boxes, each holding its text.
    Private Sub Ok(ParamArray psTexts() As String)
        For Each lsText In psTexts
            Harness.Reply(Of frmMsg)("確定", lsText)
        Next
    End Sub

    ' Queues the dialogs of a coupon sale to the member on screen: the member box, the sale confirmed, its answer.
    Private Sub SaleDialogs()
        MemberBox()
        Harness.Reply(Of frmSure)("是", "將發動連續發送票券")
        Ok("購買成功")
    End Sub

    ' Pays the rest of the bill, psCash, in cash (結帳 on the checkout panel, the member's sale uploaded);
    ' the check's number.
    Private Function CashCheck(ByVal pvForm As fmAP03, ByVal psVIP As String, ByVal psCash As String) As String
        Harness.Key(psCash)
        Ok("現收:" & psCash)
        Harness.Reply(Of frmMsg)("確定", "將以一般會員方式上傳交易明細", Sub(f) Harness.TaskkillDone())
        Ok("CTK上傳會員交易明細成功")
        pvForm.cmdCashCheck.PerformClick()
        Return Harness.Scalar("select CheckNo from OCHECK where VIPNo = '" & psVIP & "'") & ""
    End Function

    ' 帳單作廢 of the check on the after-sale screen, confirmed, with 確定 on the messages holding psTexts.
    Private Sub VoidBill(ByVal psCheck As String, ParamArray psTexts() As String)
        Dim lvQuery = Harness.QueryScreen()
        Try
            Harness.SelectRow(lvQuery.fg1, psCheck, 3)
            Harness.Reply(Of frmSure)("是", "即將發動自動沖正與作廢")
            Ok(psTexts)
            lvQuery.cmdDelete.PerformClick()
        Finally
            lvQuery.Dispose()
        End Try
    End Sub

    ' Queues 健康幣抵扣 of piCoins (asked after the member box and the cap).
    Private Sub RedeemCoins(ByVal piCoins As Integer)
        MemberBox()
        Ok("本次可抵扣上限金額為")
        Harness.Key(CStr(piCoins))
        Harness.Reply(Of frmSure)("是", "健康幣抵扣 : " & piCoins)
        Ok("健康幣抵扣成功")
    End Sub

    ' The member's card log rows other than the member box's, "TxnType:POSID" in order.
    Private Function CardLog(ByVal psVIP As String) As String
        Return Harness.Scalar("select string_agg(TxnType || ':' || POSID, ',' order by RNo) from VCARDLOG where Remark = '" & psVIP & "' and TxnType <> '中介會員'") & ""
    End Function

    ' At a table (which saves each pay line): 健康幣抵扣 refuses 50 coins of a member's 40, takes 30
    ' (POINTRED) at -30; 健康幣沖正 gives them back (POINTADD), marks the log row and zeroes the line.
    <Fact>
    Public Sub CoinsRedeemedAndReversed()
        Dim lsVIP = Member(40)
        Dim lvForm = Harness.TableOrder("HC1", "93")
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        lvForm.lblVipNo.Text = lsVIP
        lvForm.cmdShowCheck.PerformClick()
        MemberBox()
        Ok("本次可抵扣上限金額為:54")
        Harness.Key("50")
        Ok("健康幣餘額不足, 上限:40")
        Harness.PayItem(lvForm, "健康幣抵扣")
        RedeemCoins(30)
        Harness.PayItem(lvForm, "健康幣抵扣")
        Dim liRow = lvForm.fgTmp.Rows - 1
        Dim lsLine As String = lvForm.fgTmp(liRow, 1) & "|" & lvForm.fgTmp(liRow, 4) & "|" & lvForm.fgTmp(liRow, 10)
        Dim liLeft As Integer = Coins(lsVIP)
        lvForm.fgTmp.Row = liRow
        Harness.Reply(Of frmSure)("是", "沖正後無法復原")
        Ok("健康幣沖正成功")
        Harness.PayItem(lvForm, "健康幣沖正")
        Dim lsZeroed As String = lvForm.fgTmp(liRow, 4) & "|" & lvForm.fgTmp(liRow, 10)
        Dim lsRef = Harness.Scalar("select TxnDept || '~' || RefCheckNo from VCARDLOG where TxnType = '健康幣抵扣' and Remark = '" & lsVIP & "'") & ""
        Assert.Equal("健康幣抵扣|-30|" & lsRef, lsLine)
        Assert.Equal(10, liLeft)
        Assert.Equal("0|操作取消", lsZeroed)
        Assert.Equal(40, Coins(lsVIP))
        Assert.Equal("健康幣抵扣:已沖正,健康幣沖正:" & gPOSID, CardLog(lsVIP))
        Assert.Equal("0.00|操作取消", Harness.Scalar("select Qty || '|' || Remark from ORDERI where TblName = 'HC1' and ItemName = '健康幣抵扣'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Voiding a member's bill that sold a coupon and took 30 coins takes the coupon (COUPVOID) and
    ' the coins (POINTADD) back and cancels the upload (UPLOADCA), each logged, the sale's rows 已沖正.
    <Fact>
    Public Sub MemberBillVoided()
        Dim lsVIP = Member(40)
        Dim lvForm = Harness.OrderScreen("牛肉麵", "票券銷售")
        lvForm.lblVipNo.Text = lsVIP
        Ok("請輸入要發送")
        Harness.Key("1")
        SaleDialogs()
        Harness.ClickButton(lvForm.pnlMenu, "褐藻生活館商品抵用券面額500元")
        lvForm.cmdShowCheck.PerformClick()
        RedeemCoins(30)
        Harness.PayItem(lvForm, "健康幣抵扣")
        Dim lsCheck = CashCheck(lvForm, lsVIP, "650")
        Assert.Equal(10, Coins(lsVIP))
        VoidBill(lsCheck, "本帳單有票券購買", "沖正成功", "本帳單有健康幣抵扣", "健康幣沖正成功", "交易取消上傳成功")
        Assert.Equal("X", Harness.Scalar("select DelMark from OCHECK where CheckNo = '" & lsCheck & "'"))
        Assert.Equal(40, Coins(lsVIP))
        Assert.Contains(",unsold,褐藻生活館商品抵用券面額500元,," & lsVIP, Harness.CTKState("CTK.tickets"))
        Assert.Equal("票券購買:已沖正,健康幣抵扣:已沖正,上傳交易明細:已沖正,票券銷售發動沖正:" & gPOSID & ",健康幣沖正:" & gPOSID & ",交易明細發動取消:" & gPOSID, CardLog(lsVIP))
        Assert.StartsWith("UC", Harness.Scalar("select TxnDept from VCARDLOG where TxnType = '交易明細發動取消' and CardNo = '" & lsCheck & "'") & "")
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Coupon sales are rung up at table 票券購買 (floor map, area 發票); voiding such a bill gives
    ' back each coupon sold there, of any kind (COUPVOID), not only the 褐藻 one the void knows by name.
    <Fact>
    Public Sub CouponTableBillVoided()
        Dim lsVIP = Member(0)
        Dim lsTS As String = gsTableService
        gsTableService = "Y"
        Harness.Undo("DELETE FROM ORDERI WHERE TblName = '票券購買'")
        Harness.Undo("DELETE FROM ORDERH WHERE TblName = '票券購買'")
        Dim lvForm = Harness.TableScreen("票券購買", "4", 0, "3")
        lvForm.lblVipNo.Text = lsVIP
        Harness.ClickButton(lvForm.pnlMenu, "票券銷售")
        For Each lsItem In {"Hi-Q健康禮物券面額500元", "墨攻票券抵用券面額100元"}
            SaleDialogs()
            Harness.ClickButton(lvForm.pnlMenu, lsItem)
        Next
        lvForm.cmdShowCheck.PerformClick()
        Dim lsCheck = CashCheck(lvForm, lsVIP, "600")
        gsTableService = lsTS
        VoidBill(lsCheck, "本帳單有票券購買", "沖正成功", "本帳單有票券購買", "沖正成功", "交易取消上傳成功")
        Assert.Equal("X", Harness.Scalar("select DelMark from OCHECK where CheckNo = '" & lsCheck & "'"))
        Assert.Contains(",unsold,Hi-Q健康禮物券面額500元,," & lsVIP, Harness.CTKState("CTK.tickets"))
        Assert.Contains(",unsold,墨攻票券抵用券面額100元,," & lsVIP, Harness.CTKState("CTK.tickets"))
        Assert.Equal("票券購買:已沖正,票券購買:已沖正,上傳交易明細:已沖正,票券銷售發動沖正:" & gPOSID & ",票券銷售發動沖正:" & gPOSID & ",交易明細發動取消:" & gPOSID, CardLog(lsVIP))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 墨攻TK票券核銷 refuses a used ticket with the service's message, redeems another (ZALTEZA
    ' REDEEM) and logs it 墨攻票券核銷 with the service's transaction (CTK_TxnID) as RefCheckNo.
    <Fact>
    Public Sub ZaltezaTicketRedeemed()
        Dim lsTK = Harness.NewKey("ZT"), lsUsed = Harness.NewKey("ZU")
        Harness.CTKTicket(lsTK, "P003,300,sold,墨攻TK票")
        Harness.CTKTicket(lsUsed, "P003,300,used,墨攻TK票")
        Dim lvForm = Harness.OrderScreen("票券")
        Harness.Key(lsUsed)
        Ok("ticket " & lsUsed & " is used")
        Harness.ClickButton(lvForm.pnlMenu, "墨攻TK票券核銷")
        Harness.Key(lsTK)
        Ok("墨攻TK票券核銷 OK:" & lsTK)
        Harness.ClickButton(lvForm.pnlMenu, "墨攻TK票券核銷")
        Assert.Contains(lsTK & "=P003,300,used", Harness.CTKState("CTK.tickets"))
        Assert.StartsWith("TX", Harness.Scalar("select RefCheckNo from VCARDLOG where TxnType = '墨攻票券核銷' and CardNo = '" & lsTK & "'") & "")
        Assert.Equal(0, CInt(Harness.Scalar("select count(*) from VCARDLOG where CardNo = '" & lsUsed & "'")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 取消墨攻TK票券核銷 takes a redeemed ticket's use back (ZALTEZA VOID) and marks its log row 已沖正.
    <Fact>
    Public Sub ZaltezaRedemptionCancelled()
        Dim lsTK = Harness.NewKey("ZT")
        Harness.CTKTicket(lsTK, "P003,300,used,墨攻TK票")
        goFC.Execute("insert into VCARDLOG (TxnType, CardNo, TxnPoint, RefCheckNo, TxnDept, TxnDate, POSID) values ('墨攻票券核銷', '" & lsTK & "', 1, 'TX" & lsTK & "', '" & gStoreID & "', " & goFC.QuotDate(gOPDate) & ", '" & gPOSID & "')")
        Dim lvForm = Harness.OrderScreen("票券")
        Harness.Key(lsTK)
        Ok("取消核銷成功:" & lsTK)
        Harness.ClickButton(lvForm.pnlMenu, "取消墨攻TK票券核銷")
        Assert.Contains(lsTK & "=P003,300,sold", Harness.CTKState("CTK.tickets"))
        Assert.Equal("已沖正", Harness.Scalar("select POSID from VCARDLOG where TxnType = '墨攻票券核銷' and CardNo = '" & lsTK & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' HIQ清除會員號碼 on a member's order opened again clears the member number and its mark on
    ' the order (ORDERH Remark CN:).
    <Fact>
    Public Sub MemberNumberCleared()
        Dim lsVIP = Harness.NewKey("DV")
        goFC.Execute("insert into ORDERH (OrderPID, TblName, TblSeq, OrderDate, Remark) values ('HC2-1', 'HC2', 1, current_date, 'CN:" & lsVIP & "')")
        Harness.Undo("delete from ORDERH where OrderPID = 'HC2-1'")
        Dim lvForm = Harness.OrderScreen("票券")
        lvForm.DispOrderI("HC2-1")
        Assert.Equal(lsVIP, lvForm.lblVipNo.Text)
        Harness.Reply(Of frmSure)("是", "即將清除會員號碼與會員標記")
        Harness.ClickButton(lvForm.pnlMenu, "HIQ清除會員號碼")
        Assert.Equal("", lvForm.lblVipNo.Text)
        Assert.Equal("", Harness.Scalar("select Remark from ORDERH where OrderPID = 'HC2-1'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' HIQ我的會員卡 makes the member card of the app's scanned QR code (its 12th quoted string)
    ' the bill's member.
    <Fact>
    Public Sub MemberCardScanned()
        Dim lsCard = Harness.NewKey("HV")
        Dim lvForm = Harness.OrderScreen("票券")
        Harness.Key("{""a"":""1"",""b"":""2"",""c"":""3"",""d"":""4"",""e"":""5"",""card"":""" & lsCard & """}")
        Harness.ClickButton(lvForm.pnlMenu, "HIQ我的會員卡")
        Assert.Equal(lsCard, lvForm.lblVipNo.Text)
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
