Imports Xunit

' DRADAVEX (HIQ) coupons of the order screen (CustApp and CustCheckType DRADAVEX), through the CTK
' stand-in's DRADAVEX2 COUPSEND, COUPVOID, COUPONQY and COUPMULT.
Public Class DradavexCouponTests
    Implements IDisposable

    Private Const TABLE As String = "G26C"
    Private ReadOnly msCustApp As String = gvCustApp
    Private ReadOnly msCustCheckType As String = gvCustCheckType
    Private msMobile As String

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

    ' A member of the CTK stand-in of tier C01 (the member box reads no other), its mobile in msMobile.
    Private Function Member() As String
        Dim lsVIP = Harness.NewKey("DC")
        msMobile = "09" & (Now.Ticks Mod 100000000L).ToString("00000000")
        Harness.CTKMember(lsVIP, "林券券", 50, ",C01,12500,正常," & msMobile & ",1990/01/02,C02,20000,健康幣,")
        Return lsVIP
    End Function

    ' Queues the dialogs of a sale to the member on screen: the member box (its answer left with
    ' 離開, after the taskkill it starts), the sale confirmed, its answer.
    Private Sub SaleDialogs()
        Harness.Reply(Of frmSure)("離開", "林券券", Sub(f) Harness.TaskkillDone())
        Harness.Reply(Of frmSure)("是", "將發動連續發送票券")
        Harness.Reply(Of frmMsg)("確定", "購買成功")
    End Sub

    ' The grid's lines named psItem: "qty|amt|note" each.
    Private Function Lines(ByVal pvForm As fmAP03, ByVal psItem As String) As List(Of String)
        Dim lvLines As New List(Of String)
        For liRow = 1 To pvForm.fgTmp.Rows - 1
            If pvForm.fgTmp(liRow, 1) & "" = psItem Then lvLines.Add(CDec(pvForm.fgTmp(liRow, 3)) & "|" & CDec(pvForm.fgTmp(liRow, 4)) & "|" & pvForm.fgTmp(liRow, 10))
        Next
        Return lvLines
    End Function

    ' The coupons of the CTK stand-in whose record is psData ("Code,Price,Status,Name") for member psVIP.
    Private Function Coupons(ByVal psVIP As String, ByVal psData As String) As List(Of String)
        Return Harness.CTKState("CTK.tickets").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).
            Where(Function(l) l.EndsWith("=" & psData & ",," & psVIP)).Select(Function(l) l.Split("="c)(0)).ToList()
    End Function

    ' A coupon of the stand-in used meanwhile (in the member's app, at another counter).
    Private Sub UsedElsewhere(ByVal psCoupon As String)
        Dim lsFile = FSPath("C:\CTK\CTK.tickets")
        Dim lsText = IO.File.ReadAllText(lsFile)
        Dim liAt = lsText.IndexOf(psCoupon & "=")
        Dim liSold = lsText.IndexOf(",sold,", liAt)
        IO.File.WriteAllText(lsFile, lsText.Substring(0, liSold) & ",used," & lsText.Substring(liSold + 6))
    End Sub

    ' Runs HIQ厚道消費抵用券多張核銷 for psCount of the coupons listed, pvMeanwhile run as the count is
    ' asked; psAnswer: the text of the CTK answer shown.
    Private Sub Redeem(ByVal pvForm As fmAP03, ByVal psCount As String, ByVal psAnswer As String, Optional ByVal pvMeanwhile As Action = Nothing)
        Harness.Reply(Of frmMsg)("確定", "將對會員 : ", Sub(f) Harness.TaskkillDone())
        Harness.Reply(Of frmSelect)("關閉")
        Harness.Reply(Of frmMsg)("確定", "請輸入需要抵扣的張數", Sub(f) If pvMeanwhile IsNot Nothing Then pvMeanwhile())
        Harness.Key(psCount)
        Harness.Reply(Of frmMsg)("確定", psAnswer)
        Harness.ClickButton(pvForm.pnlMenu, "HIQ厚道消費抵用券多張核銷")
    End Sub

    Private Function Count(ByVal psSQL As String) As Integer
        Return CInt(Harness.Scalar(psSQL))
    End Function

    ' 厚道消費抵用券(500面額)10張 sells ten coupons to the member (COUPSEND): ten lines of 500
    ' noted "coupon~purchase", the ten coupons kept for the member, a 票券購買 log row each.
    <Fact>
    Public Sub TenCouponSale()
        Dim lsVIP = Member()
        Dim lvForm = Harness.TableOrder(TABLE, "126")
        lvForm.lblVipNo.Text = lsVIP
        Harness.ClickButton(lvForm.pnlMenu, "票券銷售")
        SaleDialogs()
        Harness.ClickButton(lvForm.pnlMenu, "厚道消費抵用券(500面額)10張")
        Dim lsCoupons = Coupons(lsVIP, "HD500,500,sold,厚道消費抵用券面額500元")
        Dim lsLines = Lines(lvForm, "厚道消費抵用券(500面額)10張")
        Assert.Equal(10, lsCoupons.Count)
        Assert.Equal(10, lsLines.Count)
        Assert.All(lsLines, Sub(l) Assert.Matches("^1\|500\|CP[0-9a-f]{8}~" & lsLines(0).Split("~"c)(1) & "$", l))
        Assert.Equal(lsCoupons.OrderBy(Function(c) c), lsLines.Select(Function(l) l.Split("|"c, "~"c)(2)).OrderBy(Function(c) c))
        Assert.Equal("5,000", lvForm.lblOrderAmt.Text)
        Assert.Equal(10, Count("SELECT COUNT(*) FROM ORDERI WHERE TblName = '" & TABLE & "' AND ItemName = '厚道消費抵用券(500面額)10張'"))
        Assert.Equal(10, Count("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '票券購買' AND Remark = '" & lsVIP & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 褐藻生活館商品抵用券面額500元 sells the quantity typed; the keypad left without one sells
    ' nothing ("並未輸入數量").
    <Fact>
    Public Sub TypedQuantitySale()
        Dim lsVIP = Member()
        Dim lvForm = Harness.TableOrder(TABLE, "126")
        lvForm.lblVipNo.Text = lsVIP
        Harness.ClickButton(lvForm.pnlMenu, "票券銷售")
        Harness.Reply(Of frmMsg)("確定", "票券的數量")
        Harness.Reply(Of frmNumKey)("取消")
        Harness.Reply(Of frmMsg)("確定", "並未輸入數量, 請重新操作")
        Harness.ClickButton(lvForm.pnlMenu, "褐藻生活館商品抵用券面額500元")
        Assert.Empty(Lines(lvForm, "褐藻生活館商品抵用券面額500元"))
        Harness.Reply(Of frmMsg)("確定", "票券的數量")
        Harness.Key("3")
        SaleDialogs()
        Harness.ClickButton(lvForm.pnlMenu, "褐藻生活館商品抵用券面額500元")
        Assert.Equal(3, Lines(lvForm, "褐藻生活館商品抵用券面額500元").Count)
        Assert.Equal(3, Coupons(lsVIP, "HZ500,500,sold,褐藻生活館商品抵用券面額500元").Count)
        Assert.Equal("1,500", lvForm.lblOrderAmt.Text)
        Assert.Equal(3, Count("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '票券購買' AND Remark = '" & lsVIP & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Another type-119 coupon sells one; with no member on screen the member box asks for
    ' one first (here by mobile), and the coupon is the member's the box found.
    <Fact>
    Public Sub SingleCouponSale()
        Dim lsVIP = Member()
        Dim lvForm = Harness.TableOrder(TABLE, "126")
        Harness.ClickButton(lvForm.pnlMenu, "票券銷售")
        Harness.Reply(Of frmMsg)("確定", "請先輸入會員資料")
        Harness.Reply(Of fmHIQVIP)("確認", pvFill:=Sub(f) f.txtVIPNo.Text = msMobile)
        SaleDialogs()
        Harness.ClickButton(lvForm.pnlMenu, "Hi-Q健康禮物券面額500元")
        Dim lsCoupon = Coupons(lsVIP, "HG500,500,sold,Hi-Q健康禮物券面額500元").Single()
        Assert.Equal(lsVIP, lvForm.lblVipNo.Text)
        Assert.Matches("^1\|500\|" & lsCoupon & "~PR[0-9a-f]{8}$", Lines(lvForm, "Hi-Q健康禮物券面額500元").Single())
        Assert.Equal(1, Count("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '票券購買' AND Remark = '" & lsVIP & "' AND CardNo = '" & lsCoupon & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 銷售票券沖正 on a sold coupon's saved line takes the coupon back (COUPVOID): the coupon
    ' is unsold, the line and its ORDERI row zeroed, the sale's log row reversed; a coupon the
    ' member has used meanwhile is refused and its line stays.
    <Fact>
    Public Sub SoldCouponReversed()
        Dim lsVIP = Member()
        Dim lvForm = Harness.TableOrder(TABLE, "126")
        lvForm.lblVipNo.Text = lsVIP
        Harness.ClickButton(lvForm.pnlMenu, "票券銷售")
        SaleDialogs()
        Harness.ClickButton(lvForm.pnlMenu, "Hi-Q健康禮物券面額500元")
        SaleDialogs()
        Harness.ClickButton(lvForm.pnlMenu, "Hi-Q健康禮物券面額500元")
        Dim lsNote1 As String = lvForm.fgTmp(1, 10), lsNote2 As String = lvForm.fgTmp(2, 10)
        Dim lsCoupon1 = lsNote1.Split("~"c)(0), lsCoupon2 = lsNote2.Split("~"c)(0)
        UsedElsewhere(lsCoupon2)
        Harness.ClickButton(lvForm.pnlMenu, "票券")
        lvForm.fgTmp.Row = 1
        Harness.Reply(Of frmSure)("是", "選擇的票券將進行自動沖正作業")
        Harness.Reply(Of frmMsg)("確定", "沖正成功")
        Harness.ClickButton(lvForm.pnlMenu, "銷售票券沖正")
        Assert.Equal("0|0|取消", Lines(lvForm, "Hi-Q健康禮物券面額500元")(0))
        Assert.Equal({lsCoupon1}, Coupons(lsVIP, "HG500,500,unsold,Hi-Q健康禮物券面額500元"))
        Assert.Equal("0.00|操作取消", Harness.Scalar("SELECT Qty || '|' || Remark FROM ORDERI WHERE TblName = '" & TABLE & "' AND RNo = " & lvForm.fgTmp(1, 23)))
        Assert.Equal("已沖正", Harness.Scalar("SELECT POSID FROM VCARDLOG WHERE TxnType = '票券購買' AND CardNo = '" & lsCoupon1 & "'"))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '票券銷售發動沖正' AND Remark = '" & lsVIP & "' AND CardNo = '" & lsCoupon1 & "'"))
        lvForm.fgTmp.Row = 2
        Harness.Reply(Of frmSure)("是", "選擇的票券將進行自動沖正作業")
        Harness.Reply(Of frmMsg)("確定", "coupon " & lsCoupon2 & " is used")
        Harness.ClickButton(lvForm.pnlMenu, "銷售票券沖正")
        Assert.StartsWith(vbCrLf & "票券沖正 失敗", Harness.Texts.Last())
        Assert.Equal("1|500|" & lsNote2, Lines(lvForm, "Hi-Q健康禮物券面額500元")(1))
        Assert.Equal({lsCoupon2}, Coupons(lsVIP, "HG500,500,used,Hi-Q健康禮物券面額500元"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' The member box's 查詢票券 (COUPONQY, asked by the mobile typed) lists the member's
    ' unused coupons, not a used one nor another member's; the member is then on the bill.
    <Fact>
    Public Sub MemberBoxListsCoupons()
        Dim lsOther = Member()
        Harness.CTKTicket(lsOther & "X", "HD500,500,sold,厚道消費抵用券面額500元,," & lsOther)
        Dim lsVIP = Member()
        Harness.CTKTicket(lsVIP & "A", "HD500,500,sold,厚道消費抵用券面額500元,," & lsVIP)
        Harness.CTKTicket(lsVIP & "U", "HD500,500,used,厚道消費抵用券面額500元,," & lsVIP)
        Harness.CTKTicket(lsVIP & "B", "HZ500,500,sold,褐藻生活館商品抵用券面額500元,," & lsVIP)
        Dim lvForm = Harness.OrderScreen()
        Dim lsList As New List(Of String)
        Harness.Reply(Of fmHIQVIP)("確認", pvFill:=Sub(f) f.txtVIPNo.Text = msMobile)
        Harness.Reply(Of frmSure)("查詢票券", "林券券", Sub(f) Harness.TaskkillDone())
        Harness.Reply(Of frmMsg)("確定", "請耐心等候查詢結果")
        Harness.Reply(Of frmSelect)("關閉", pvFill:=Sub(f)
                                                      For Each lvRow As DataGridViewRow In f.dgList.Rows
                                                          lsList.Add(String.Join("|", lvRow.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value & "")))
                                                      Next
                                                  End Sub)
        lvForm.cmdVipNo.PerformClick()
        Assert.Equal({"厚道消費抵用券面額500元|" & Left(lsVIP & "A", 10) & "|1|" & lsVIP & "A|HD500|500|normal|" & lsVIP & "A",
                      "褐藻生活館商品抵用券面額500元|" & Left(lsVIP & "B", 10) & "|1|" & lsVIP & "B|HZ500|500|normal|" & lsVIP & "B"}, lsList)
        Assert.Equal(lsVIP, lvForm.lblVipNo.Text)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '中介會員' AND Remark = '" & lsVIP & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' HIQ厚道消費抵用券多張核銷 redeems the number of the member's coupons typed (COUPMULT): a
    ' type-988 line of -500 each noted "coupon~ref", a 票券核銷 log row each; a member with none is
    ' told so, and when one of those asked has been used meanwhile, all are refused.
    <Fact>
    Public Sub SeveralCouponsRedeemed()
        Dim lsVIP = Member()
        Dim lvForm = Harness.TableOrder(TABLE, "126")
        lvForm.lblVipNo.Text = lsVIP
        Harness.ClickButton(lvForm.pnlMenu, "票券")
        Harness.Reply(Of frmMsg)("確定", "將對會員 : ", Sub(f) Harness.TaskkillDone())
        Harness.Reply(Of frmMsg)("確定", "本會員無可使用票券")
        Harness.ClickButton(lvForm.pnlMenu, "HIQ厚道消費抵用券多張核銷")
        For Each lsC In {"A", "B", "C"}
            Harness.CTKTicket(lsVIP & lsC, "HD500,500,sold,厚道消費抵用券面額500元,," & lsVIP)
        Next
        Redeem(lvForm, "3", "coupon " & lsVIP & "B is used", Sub() UsedElsewhere(lsVIP & "B"))
        Assert.Empty(Lines(lvForm, "厚道消費抵用券面額500元"))
        Assert.Equal({lsVIP & "A", lsVIP & "C"}, Coupons(lsVIP, "HD500,500,sold,厚道消費抵用券面額500元"))
        Redeem(lvForm, "2", "1," & lsVIP & ",")
        Dim lsLines = Lines(lvForm, "厚道消費抵用券面額500元")
        Assert.Equal(2, lsLines.Count)
        Assert.Matches("^1\|-500\|" & lsVIP & "C~RD[0-9a-f]{8}$", lsLines(0))
        Assert.Matches("^1\|-500\|" & lsVIP & "A~RD[0-9a-f]{8}$", lsLines(1))
        Assert.Empty(Coupons(lsVIP, "HD500,500,sold,厚道消費抵用券面額500元"))
        Assert.Equal("-1,000", lvForm.lblOrderAmt.Text)
        Assert.Equal(2, Count("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '票券核銷' AND Remark = '" & lsVIP & "'"))
        Assert.Equal(2, Count("SELECT COUNT(*) FROM ORDERI WHERE TblName = '" & TABLE & "' AND TypeNo = 988"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' At checkout: when a 墨攻 voucher (a Hi-Q健康禮券 line noted AHQ...) and the vouchers paying
    ' leave the bill below 0, 結帳 gives the member the change in 墨攻 coupons (COUPSEND: 320 = three
    ' of 100, two of 10), each a line, and the bill is 0; with no member on screen it asks for one.
    <Fact>
    Public Sub ChangeCouponsAtCheckout()
        Dim lsVIP = Member()
        Dim lsVoucher = Harness.NewKey("HQ"), lsAHQ = Harness.NewKey("AHQ")
        Harness.CTKTicket(lsVoucher, "P003,1000,sold,Hi-Q健康禮券")
        Dim lvForm = Harness.TableOrder(TABLE, "126")
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmTK2 OrElse Not f.Visible Then Return False
                           CType(f, fmTK2).txtTKNoS.Text = lsAHQ & "00001"
                           CType(f, fmTK2).txtTKNoE.Text = lsAHQ & "00001"
                           f.BeginInvoke(New Action(AddressOf CType(f, fmTK2).cmdOK.PerformClick))
                           Return True
                       End Function)
        Harness.PayItem(lvForm, "Hi-Q健康禮券")
        Harness.Key(lsVoucher)
        Harness.Key("")
        Harness.Reply(Of frmSure)("否", "金額為負數, 是否自動調整為溢收?")     ' the change is given in coupons
        Harness.PayItem(lvForm, "墨攻禮券抵扣")
        Assert.Equal("-320", lvForm.lblOrderAmt.Text)
        Harness.Reply(Of frmMsg)("確定", "會員尚未綁定, 請先作VIP查詢")
        lvForm.cmdShowCheck.PerformClick()
        Assert.Empty(Lines(lvForm, "墨攻票券抵用券面額100元"))
        lvForm.lblVipNo.Text = lsVIP
        Harness.Reply(Of frmSure)("是", "即將發動新增電子餘額券")
        Harness.Reply(Of frmMsg)("確定", "百元券 : 3 張")
        lvForm.cmdShowCheck.PerformClick()
        Assert.Equal(3, Lines(lvForm, "墨攻票券抵用券面額100元").Count)
        Assert.Equal(2, Lines(lvForm, "墨攻票券抵用券面額10元").Count)
        Assert.Empty(Lines(lvForm, "墨攻票券抵用券面額50元"))
        Assert.Equal(3, Coupons(lsVIP, "MG100,100,sold,墨攻票券抵用券面額100元").Count)
        Assert.Equal(2, Coupons(lsVIP, "MG10,10,sold,墨攻票券抵用券面額10元").Count)
        Assert.Equal("0", lvForm.lblOrderAmt.Text)
        Assert.Equal(5, Count("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '票券購買' AND Remark = '" & lsVIP & "'"))
        Dim lvBHQ As New FitsConnection("DRIVER={PostgreSQL Unicode};DATABASE=BHQ;SERVER=" & goFC.Param("TKHost") & ";PORT=5432;UID=IDSA;")
        lvBHQ.Execute("DELETE FROM TK_I WHERE TKNo LIKE '" & lsAHQ & "%'")
        lvBHQ.Close()
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
