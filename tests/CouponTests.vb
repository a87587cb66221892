Imports System.IO
Imports Xunit

' Customer-specific coupons and tickets of the order screen's menu items (cmdMenuItem_Click).
Public Class CouponTests
    Implements IDisposable

    Private Const ITEMNOTE As Integer = 10
    Private ReadOnly msCustApp As String = gvCustApp

    Public Sub New()
        Harness.Init()
        Harness.Forms.fmAP03 = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim ldEnd = Now.AddMilliseconds(300)
        Do While Now < ldEnd
            Application.DoEvents()
        Loop
        gvCustApp = msCustApp
        Harness.Forms.fmAP03 = Nothing
    End Sub

    Private Function LastRow(ByVal pvForm As fmAP03, ByVal piCol As Integer) As String
        Return pvForm.fgTmp(pvForm.fgTmp.Rows - 1, piCol) & ""
    End Function

    ' The member app's QR code: its 12th quoted string is the member card, the 14th the coupon.
    Private Function HiqQR(ByVal psCard As String, ByVal psCoupon As String) As String
        Return "{""a"":""1"",""b"":""2"",""c"":""3"",""d"":""4"",""e"":""5"",""card"":""" & psCard & """,""coupon"":""" & psCoupon & """}"
    End Function

    ' HIQ (DRADAVEX): HIQ票券抵扣 scans the member's coupon, queries it (DRADAVEX2/COUPSGQY), takes
    ' the quantity, redeems it (COUPREDM), logs VCARDLOG 票券核銷 and adds the coupon's type-988 item.
    <Fact>
    Public Sub HiqCouponRedeemed()
        Dim lsCP As String = "HQ" & (Now.Ticks Mod 100000000L)
        File.AppendAllText(FSPath("C:\CTK\CTK.tickets"), lsCP & "=TQ81,100,sold,HIQ折抵券100元" & vbCrLf)
        gvCustApp = "DRADAVEX"
        Dim lvForm = Harness.OrderScreen("票券")
        lvForm.lblVipNo.Text = "HV13"
        Harness.Key(HiqQR("HV13", lsCP))
        Harness.Reply(Of frmMsg)("確定")
        Harness.Key("1")
        Harness.ClickButton(lvForm.pnlMenu, "HIQ票券抵扣")
        Assert.Contains("可抵扣數量:1", Harness.Texts(0))
        Assert.Equal("HIQ折抵券100元", LastRow(lvForm, 1))
        Assert.StartsWith(lsCP & "~RD", LastRow(lvForm, ITEMNOTE))
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '票券核銷' AND CardNo = '" & lsCP & "' AND Remark = 'HV13' AND TxnPoint = 1")))
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM ORDERI WHERE ItemName = 'HIQ折抵券100元' AND Remark LIKE '" & lsCP & "~RD%'")))
        Assert.Contains(lsCP & "=TQ81,100,used", File.ReadAllText(FSPath("C:\CTK\CTK.tickets")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' HIQ票券沖正 in table service (the order screen opened from the floor map): the coupon redeemed
    ' and saved on the table's order is reversed (COUPREDM cancel), is free again and its VCARDLOG
    ' row is marked; the order line is zeroed.
    <Fact>
    Public Sub HiqCouponReversedAtTable()
        Dim lsCP As String = "HQ" & (Now.Ticks Mod 100000000L)
        File.AppendAllText(FSPath("C:\CTK\CTK.tickets"), lsCP & "=TQ81,100,sold,HIQ折抵券100元" & vbCrLf)
        goFC.Execute("insert into TBLINFO (AreaNo, TblNo, TblName, SeqCount) values (1, 97, 'G16', 1)")
        gvCustApp = "DRADAVEX"
        Dim lsOld = gsTableService
        Dim lvForm = Harness.Forms.fmAP03
        Dim lsNote As String = "", lsQty As String = ""
        Try
            gsTableService = "Y"
            Harness.Answer(Function(f)
                               If f IsNot lvForm OrElse Not f.Visible Then Return False
                               lvForm.BeginInvoke(Sub()
                                                      Harness.ClickButton(lvForm.pnlMenu, "票券")
                                                      lvForm.lblVipNo.Text = "HV16"
                                                      Harness.Key(HiqQR("HV16", lsCP))
                                                      Harness.Reply(Of frmMsg)("確定")
                                                      Harness.Key("1")
                                                      Harness.ClickButton(lvForm.pnlMenu, "HIQ票券抵扣")
                                                      lvForm.fgTmp.Row = lvForm.fgTmp.Rows - 1
                                                      Harness.Reply(Of frmSure)("是")
                                                      Harness.Reply(Of frmMsg)("確定")
                                                      Harness.ClickButton(lvForm.pnlMenu, "HIQ票券沖正")
                                                      lsNote = LastRow(lvForm, ITEMNOTE)
                                                      lsQty = LastRow(lvForm, 3)
                                                      lvForm.cmdExit.PerformClick()
                                                  End Sub)
                               Return True
                           End Function)
            lvForm.POSOrder("1", "97", "G16", 1)
            Assert.Equal("操作取消", lsNote)
            Assert.Equal("0", lsQty)
            Assert.Contains(lsCP & "=TQ81,100,sold", File.ReadAllText(FSPath("C:\CTK\CTK.tickets")))
            Assert.Equal("已沖正", Harness.Scalar("SELECT POSID FROM VCARDLOG WHERE TxnType = '票券核銷' AND CardNo = '" & lsCP & "'"))
            Assert.Equal(0, CInt(Harness.Scalar("SELECT SUM(Qty) FROM ORDERI WHERE TblName = 'G16' AND ItemName = 'HIQ折抵券100元'")))
            Assert.Empty(Harness.Unexpected)
        Finally
            gsTableService = lsOld
            lvForm.Dispose()
            Harness.Forms.fmTblInfo.Dispose()
            goFC.Execute("delete from ORDERI where TblName = 'G16'")
            goFC.Execute("delete from ORDERH where TblName = 'G16'")
            goFC.Execute("delete from TBLINFO where TblName = 'G16'")
        End Try
    End Sub

    ' HIQ: a coupon already used has nothing left to redeem; asking for one gets the code's message
    ' and adds nothing.
    <Fact>
    Public Sub HiqUsedCouponRefused()
        Dim lsCP As String = "HQ" & (Now.Ticks Mod 100000000L)
        File.AppendAllText(FSPath("C:\CTK\CTK.tickets"), lsCP & "=TQ81,100,used,HIQ折抵券100元" & vbCrLf)
        gvCustApp = "DRADAVEX"
        Dim lvForm = Harness.OrderScreen("票券")
        lvForm.lblVipNo.Text = "HV13"
        Dim liRows = lvForm.fgTmp.Rows
        Harness.Key(HiqQR("HV13", lsCP))
        Harness.Reply(Of frmMsg)("確定")
        Harness.Key("1")
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "HIQ票券抵扣")
        Assert.Contains("可抵扣數量:0", Harness.Texts(0))
        Assert.Contains("數量輸入超過可抵扣數量, 請重新操作", Harness.Texts(1))
        Assert.Equal(liRows, lvForm.fgTmp.Rows)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' DALDATO: 總公司禮券核銷 queries the scanned voucher through APICTK (QUERYTIK) and adds the
    ' redemption line at minus its price.
    <Fact>
    Public Sub DaldatoVoucherRedeemed()
        Dim lsTK As String = "L13" & (Now.Ticks Mod 100000000L)
        File.AppendAllText(FSPath("C:\APICTK\APICTK.tickets"), lsTK & ",500,1,0" & vbCrLf)
        gvCustApp = "DALDATO"
        Dim lvForm = Harness.OrderScreen("票券")
        Harness.Key(lsTK)
        Harness.ClickButton(lvForm.pnlMenu, "總公司禮券核銷")
        Assert.Equal("路易莎總公司禮券(核銷)", LastRow(lvForm, 1))
        Assert.Equal("~" & lsTK, LastRow(lvForm, ITEMNOTE))
        Assert.Equal(-500D, CDec(ValFS(LastRow(lvForm, 4))))
        Assert.Contains("QUERYTIK0000" & lsTK & " => 0000 1," & lsTK & ",sold,500,true", File.ReadAllText(FSPath("C:\APICTK\APICTK.log")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' DALDATO: a voucher already used gets the code's message and no line.
    <Fact>
    Public Sub DaldatoUsedVoucherRefused()
        Dim lsTK As String = "L13" & (Now.Ticks Mod 100000000L)
        File.AppendAllText(FSPath("C:\APICTK\APICTK.tickets"), lsTK & ",500,1,1" & vbCrLf)
        gvCustApp = "DALDATO"
        Dim lvForm = Harness.OrderScreen("票券")
        Dim liRows = lvForm.fgTmp.Rows
        Harness.Key(lsTK)
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "總公司禮券核銷")
        Assert.Contains("無法核銷, 請與發券單位聯繫", Harness.Texts(0))
        Assert.Equal(liRows, lvForm.fgTmp.Rows)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' TGV2: while the order holds a TGV2 (movie ticket) line whose online order is paid, a menu
    ' click is refused with the code's message.
    <Fact>
    Public Sub Tgv2PaidOrderLocked()
        goFC.Execute("DELETE FROM PO_H WHERE OrderNo = 'G13TGV2'")
        goFC.Execute("INSERT INTO PO_H (OrderNo, OrderType, PayType) VALUES ('G13TGV2', 'TGV2', 'LINEPAY')")
        Try
            gvCustApp = "TGV2"
            Dim lvForm = Harness.OrderScreen()
            lvForm.fgTmp.Rows += 1
            lvForm.fgTmp(lvForm.fgTmp.Rows - 1, 1) = "TGV2電影票"
            lvForm.fgTmp(lvForm.fgTmp.Rows - 1, ITEMNOTE) = "TGVG13TGV2"
            Harness.Reply(Of frmMsg)("確定")
            Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
            Assert.Contains("該筆交易為線上點餐已付款,無法調整點單內容", Harness.Texts(0))
            Assert.Equal("TGV2電影票", LastRow(lvForm, 1))
            Assert.Empty(Harness.Unexpected)
        Finally
            goFC.Execute("DELETE FROM PO_H WHERE OrderNo = 'G13TGV2'")
        End Try
    End Sub

End Class
