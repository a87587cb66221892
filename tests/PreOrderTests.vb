Imports Xunit

' Pre-orders and online orders (PO_H / PO_I).
Public Class PreOrderTests
    Implements IDisposable

    ' The GO platform stand-in keeps each order's state between runs: a fresh order id per run.
    Private ReadOnly msGoID As String = "G6" & Now.Ticks

    Public Sub New()
        Harness.Init()
        Delete()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
        Delete()
    End Sub

    Private Sub Delete()
        goFC.Execute("delete from PO_I where OrderNo like 'G6PO%'")
        goFC.Execute("delete from PO_H where OrderNo like 'G6PO%'")
        goFC.Execute("delete from PO_I where OrderNo in (select OrderNo from PO_H where CustName = 'G6客')")
        goFC.Execute("delete from PO_H where CustName = 'G6客'")
        goFC.Execute("delete from OCHECK where CheckNo in (select RefCheckNo from ORDERI where TblName = 'G6T1')")
        goFC.Execute("delete from VCARDLOG where CardNo like 'G6PO%'")
        goFC.Execute("delete from ORDERH where TblName = 'G6T1'")
        goFC.Execute("delete from ORDERI where TblName = 'G6T1'")
        goFC.Execute("delete from TBLINFO where TblName = 'G6T1'")
        goFC.Execute("delete from xxPARAM where ParamID = 'PO_Area'")
    End Sub

    ' A PO_H row for today with two PO_I lines (2 x 60 + 1 x 30 = 150).
    Private Sub AddPO(ByVal psOrderNo As String, ByVal psType As String, ByVal psStatus As String, Optional ByVal psPayType As String = "")
        goFC.Execute("insert into PO_H (OrderNo, OrderType, Status, Amt, PayType, CustName, ShipDate, ShipTime, INVCustName) values (" &
                     QuotStr(psOrderNo) & "," & QuotStr(psType) & "," & QuotStr(psStatus) & ",150," & QuotStr(psPayType) &
                     ",'王小明'," & QuotStr(gOPDate) & ",'12:00'," & QuotStr(msGoID) & ")")
        goFC.Execute("insert into PO_I (OrderNo, OrderType, ListNo, ItemCode, ItemName, Qty, Price, Amt) values (" &
                     QuotStr(psOrderNo) & "," & QuotStr(psType) & ",1,'A01','牛肉麵',2,60,120), (" &
                     QuotStr(psOrderNo) & "," & QuotStr(psType) & ",2,'B01','紅茶',1,30,30)")
    End Sub

    ' Answers fmPOControl once its list is on screen and pvReady holds: selects the order's row and
    ' clicks the button (posted, so that the platform call runs outside the answering timer).
    Private Sub OnPOControl(ByVal psOrderNo As String, ByVal psButton As String, Optional ByVal pvReady As Func(Of fmPOControl, Boolean) = Nothing)
        Harness.Answer(Function(f)
                           Dim lvForm = TryCast(f, fmPOControl)
                           If lvForm Is Nothing OrElse Not lvForm.Visible OrElse Not lvForm.Enabled Then Return False
                           If pvReady IsNot Nothing AndAlso Not pvReady(lvForm) Then Return False
                           lvForm.fgList.Row = lvForm.fgList.FindRow(psOrderNo, 1, 1)
                           lvForm.BeginInvoke(Sub() Harness.ClickButton(lvForm, psButton))
                           Return True
                       End Function)
    End Sub

    ' Answers fmPOFinish: selects the order's row and clicks 完成訂單 (posted), then leaves it.
    Private Sub OnPOFinish(ByVal psOrderNo As String, ByVal psMsg As String)
        Harness.Answer(Function(f)
                           Dim lvForm = TryCast(f, fmPOFinish)
                           If lvForm Is Nothing OrElse Not lvForm.Visible Then Return False
                           lvForm.fgList.Row = lvForm.fgList.FindRow(psOrderNo, 1, 1)
                           lvForm.BeginInvoke(Sub() Harness.ClickButton(lvForm, "完成訂單"))
                           Return True
                       End Function)
        Harness.Reply(Of frmMsg)("確定", psMsg)
        Harness.Click(Of fmPOFinish)("離開")
    End Sub

    ' Picks the order psOrderNo in the list of orders (frmSelect).
    Private Sub OnPick(ByVal psOrderNo As String)
        Harness.Answer(Function(f)
                           Dim lvList = TryCast(f, frmSelect)
                           If lvList Is Nothing OrElse Not lvList.Visible Then Return False
                           For Each lvRow As DataGridViewRow In lvList.dgList.Rows
                               If lvRow.Cells(0).Value & "" = psOrderNo Then lvList.dgList.CurrentCell = lvRow.Cells(0)
                           Next
                           lvList.cmdOK.PerformClick()
                           Return True
                       End Function)
    End Sub

    ' Searches psOrderNo, picks it and confirms it (frmSure).
    Private Sub OnSearchPickConfirm(ByVal psOrderNo As String)
        Harness.Key(psOrderNo)
        OnPick(psOrderNo)
        Harness.Click(Of frmSure)("是")
    End Sub

    Private Function Status(ByVal psOrderNo As String) As String
        Return Harness.Scalar("select Status from PO_H where OrderNo = " & QuotStr(psOrderNo)) & ""
    End Function

    ' 訂單 lists today's online orders; a GO order is accepted on its platform and then
    ' brought onto the order screen, and the pre-order is marked picked up.
    <Fact>
    Public Sub OnlineOrderAcceptedAndBroughtIn()
        AddPO("G6PO1", "TGV2", "")
        Dim lvForm = Harness.OrderScreen()
        OnPOControl("G6PO1", "接受訂單")
        OnPOControl("G6PO1", "帶入點單", Function(f) Not f.cmdAccept.Visible)
        lvForm.cmdPOQuery.Visible = True    ' the timer shows it while today's orders are open
        lvForm.cmdPOQuery.PerformClick()
        Assert.Equal("TGV2點單", lvForm.fgTmp(1, 1) & "")
        Assert.Equal("牛肉麵", lvForm.fgTmp(2, 1) & "")
        Assert.Equal("紅茶", lvForm.fgTmp(3, 1) & "")
        Assert.Equal("已取貨", Status("G6PO1"))
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' On the floor map: an NIDI order is accepted through CTK and taken onto a free table of
    ' the area PO_Area as a check (OCHECK), an open order (ORDERH) and its lines (ORDERI).
    <Fact>
    Public Sub OnlineOrderTakenOntoTable()
        AddPO("G6PO2", "ND", "", "2")
        ' The remark names a side dish (a type 999 item), which is split off the noodles.
        goFC.Execute("update PO_I set Remark = '滷蛋' where OrderNo = 'G6PO2' and ItemCode = 'A01'")
        goFC.Execute("insert into MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, Price1) values (999, 96, 'G6S1', '滷蛋', 10)")
        Harness.Undo("delete from MENUITEM where ItemCode = 'G6S1'")
        goFC.Execute("insert into TBLINFO (AreaNo, TblNo, TblName, SeqCount) values (96, 1, 'G6T1', 0)")
        goFC.Execute("insert into xxPARAM (ParamID, ParamValue) values ('PO_Area', '96')")
        Harness.Forms.fmPOControl.Dispose()     ' reads PO_Area when made
        Dim lvMap = Harness.Forms.fmTblInfo
        Try
            lvMap.Show()
            Application.DoEvents()
            OnPOControl("G6PO2", "帶入點單")
            lvMap.cmdPOQuery.Visible = True
            lvMap.cmdPOQuery.PerformClick()
            Dim lsCheckNo = Harness.Scalar("select CheckNo from ORDERH where TblName = 'G6T1'") & ""
            Assert.NotEqual("", lsCheckNo)
            Assert.Equal(150D, CDec(Harness.Scalar("select CheckAmt from OCHECK where CheckNo = " & QuotStr(lsCheckNo))))
            Assert.Equal(2, CInt(Harness.Scalar("select count(*) from ORDERI where TblName = 'G6T1' and ItemCode in ('A01', 'B01')")))
            Assert.Equal("G6T1-1", Harness.Scalar("select OrderPID from ORDERH where TblName = 'G6T1'") & "")
            Assert.Equal("50|", Harness.Scalar("select round(Price) || '|' || Remark from ORDERI where TblName = 'G6T1' and ItemCode = 'A01'") & "")
            Assert.Equal(20D, CDec(Harness.Scalar("select Amt from ORDERI where TblName = 'G6T1' and ItemName = '滷蛋'")))
            Assert.Equal("已取貨", Status("G6PO2"))
            Assert.Empty(Harness.Unexpected)
        Finally
            lvMap.Dispose()
            Harness.Forms.fmPOControl.Dispose()
        End Try
    End Sub

    ' An accepted NIDI order is cancelled on the platform after the user confirms; it
    ' leaves the list of open orders.
    <Fact>
    Public Sub AcceptedOrderCancelled()
        AddPO("G6PO3", "ND", "已接單")
        OnPOControl("G6PO3", "取消訂單")
        Harness.Click(Of frmSure)("是")
        OnPOControl("G6PO3", "離開", Function(f) Not f.cmdCancel.Visible)
        Assert.False(Harness.Forms.fmPOControl.ShowForm())
        Assert.Equal("取消", Status("G6PO3"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A new GO order is refused on the platform (GoOrder.exe deny).
    <Fact>
    Public Sub NewOrderRejected()
        AddPO("G6PO4", "TGV2", "")
        OnPOControl("G6PO4", "拒絕訂單")
        OnPOControl("G6PO4", "離開", Function(f) Not f.cmdReject.Visible)
        Assert.False(Harness.Forms.fmPOControl.ShowForm())
        Assert.Equal("已取消", Status("G6PO4"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' The 訂單完成 button of a screen (shown with ShowMPOStatus = Y) tells the GO platform
    ' that a picked-up order is finished and marks it (PO_H.InvType F).
    Private Sub FinishThrough(ByVal pvScreen As Form, ByVal pvButton As Button)
        AddPO("G6PO5", "TGV2", "已取貨")
        ' the platform knows the order as accepted (GoOrder.exe keeps its orders in GoOrder.state)
        IO.File.AppendAllText(FSPath("C:\GoBK\GoOrder.state"), msGoID & "=accept" & vbCrLf)
        Try
            Assert.True(pvButton.Visible)
            OnPOFinish("G6PO5", "訂單完成通知成功")
            pvButton.PerformClick()
            Assert.Equal("F", Harness.Scalar("select InvType from PO_H where OrderNo = 'G6PO5'") & "")
            Assert.Empty(Harness.Unexpected)
        Finally
            pvScreen.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PickedUpOrderFinished()
        Harness.Param("ShowMPOStatus", "Y")
        Harness.Forms.fmTblInfo.Dispose()     ' the floor map reads ShowMPOStatus when it loads
        Harness.Forms.fmTblInfo.Show()
        FinishThrough(Harness.Forms.fmTblInfo, Harness.Forms.fmTblInfo.cmdPOFinish)
    End Sub

    <Fact>
    Public Sub OrderScreenFinishesOrder()
        Harness.Param("ShowMPOStatus", "Y")
        Dim lvForm = Harness.OrderScreen()
        FinishThrough(lvForm, lvForm.cmdPOFinish)
    End Sub

    ' An order that the platform refuses to finish (never accepted there) stays open.
    <Fact>
    Public Sub FinishRefusedByPlatform()
        AddPO("G6PO6", "TGV2", "已取貨")
        OnPOFinish("G6PO6", "主機回覆錯誤,請重試或聯絡客服")
        Harness.Forms.fmPOFinish.ShowForm()
        Assert.Equal("", Harness.Scalar("select InvType from PO_H where OrderNo = 'G6PO6'") & "")
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 訂單提貨: a pre-order found by its number comes onto the order screen with its
    ' deposit taken off and its items.
    <Fact>
    Public Sub PickUpOrderBringsDepositAndItems()
        AddPO("G6PO7", "P", "")
        goFC.Execute("update PO_H set PayedAmt = 50 where OrderNo = 'G6PO7'")
        Dim lvForm = Harness.OrderScreen("訂單")
        OnSearchPickConfirm("G6PO7")
        Harness.ClickButton(lvForm.pnlMenu, "訂單提貨")
        Assert.Equal("訂單提貨", lvForm.fgTmp(1, 1) & "")
        Assert.Equal(-50D, CDec(lvForm.fgTmp(1, 4)))
        Assert.Equal("牛肉麵", lvForm.fgTmp(2, 1) & "")
        Assert.Equal("紅茶", lvForm.fgTmp(3, 1) & "")
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' 客訂單提領: a paid-up customer order is handed over without a sale (PO_H 已取貨).
    <Fact>
    Public Sub PaidOrderPickedUpWithoutSale()
        AddPO("G6PO8", "P", "")
        goFC.Execute("update PO_H set PayedAmt = 150 where OrderNo = 'G6PO8'")
        Dim lvForm = Harness.OrderScreen("訂單")
        OnSearchPickConfirm("G6PO8")
        Harness.ClickButton(lvForm.pnlMenu, "客訂單提領")
        Assert.Equal("已取貨", Status("G6PO8"))
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' 客訂單提領: an order not paid up is refused with the code's own message.
    <Fact>
    Public Sub UnpaidOrderNotPickedUp()
        AddPO("G6PO9", "P", "")
        Dim lvForm = Harness.OrderScreen("訂單")
        Harness.Key("G6PO9")
        OnPick("G6PO9")
        Harness.Reply(Of frmMsg)("確定", "本單尚未付清, 無法取貨")
        Harness.ClickButton(lvForm.pnlMenu, "客訂單提領")
        Assert.Equal("", Status("G6PO9"))
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' 轉訂單: the items on the order screen become a customer order (PO_H, PO_I) for the
    ' date and customer entered.
    <Fact>
    Public Sub OrderTurnedIntoCustomerOrder()
        Dim lvForm = Harness.OrderScreen("訂單", "主餐", "牛肉麵", "訂單")
        Harness.Click(Of frmDate)("OK")
        Harness.Reply(Of fmToPO)("確認", pvFill:=Sub(f)
                                                   f.txtCustName.Text = "G6客"
                                                   f.txtTEL1.Text = "0912345678"
                                               End Sub)
        Harness.ClickButton(lvForm.pnlMenu, "轉訂單")
        Dim lsOrderNo = Harness.Scalar("select OrderNo from PO_H where CustName = 'G6客'") & ""
        Assert.NotEqual("", lsOrderNo)
        Assert.Equal(180D, CDec(Harness.Scalar("select Amt from PO_H where OrderNo = " & QuotStr(lsOrderNo))))
        Assert.Equal("牛肉麵", Harness.Scalar("select ItemName from PO_I where OrderNo = " & QuotStr(lsOrderNo)) & "")
        Assert.Equal(1, lvForm.fgTmp.Rows)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' 預付訂金: a deposit taken without items becomes a PP order (PO_H) and a sale line.
    <Fact>
    Public Sub DepositBecomesPrePayOrder()
        Dim lsLast = GetSetting("AP601", "LASTPO", "ORDERNO", "")
        Dim lvForm = Harness.OrderScreen("訂單")
        Try
            Harness.Reply(Of fmToPO)("確認", pvFill:=Sub(f)
                                                       f.txtCustName.Text = "G6客"
                                                       f.txtPayedAmt.Text = "100"
                                                   End Sub)
            Harness.ClickButton(lvForm.pnlMenu, "預付訂金")
            Dim lsOrderNo = Harness.Scalar("select OrderNo from PO_H where CustName = 'G6客' and OrderType = 'PP'") & ""
            Assert.StartsWith("PP", lsOrderNo)
            Assert.Equal(100D, CDec(Harness.Scalar("select Amt from PO_H where OrderNo = " & QuotStr(lsOrderNo))))
            Assert.Equal("預付訂金", lvForm.fgTmp(1, 1) & "")
            Assert.Equal(100D, CDec(lvForm.fgTmp(1, 4)))
            Assert.Empty(Harness.Unexpected)
        Finally
            SaveSetting("AP601", "LASTPO", "ORDERNO", lsLast)
            lvForm.Dispose()
        End Try
    End Sub

    ' 訂金單: a PP deposit order whose deposit was sold (UpdUserID "user<check") is taken off
    ' the sale as a negative line; paying the rest marks it picked up with the check.
    <Fact>
    Public Sub PrePayOrderTakenOff()
        AddPO("G6POA", "PP", "")
        goFC.Execute("update PO_H set PayedAmt = 100, UpdUserID = 'ADMIN<2612150001' where OrderNo = 'G6POA'")
        Dim lvForm = Harness.OrderScreen("訂單")
        OnSearchPickConfirm("G6POA")
        Harness.ClickButton(lvForm.pnlMenu, "訂金單")
        Assert.Equal("訂金單", lvForm.fgTmp(1, 1) & "")
        Assert.Equal(-100D, CDec(lvForm.fgTmp(1, 4)))
        Harness.ClickButton(lvForm.pnlMenu, "主餐")
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        Harness.Key("80")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("已取貨|ADMIN<2612150001>" & Harness.LastCheck("CheckNo"), Harness.Scalar("select Status || '|' || UpdUserID from PO_H where OrderNo = 'G6POA'"))
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' 訂單訂金: the deposit of one of today's orders is sold as a line of its amount.
    <Fact>
    Public Sub OrderDepositSold()
        Dim lsLast = GetSetting("AP601", "LASTPO", "ORDERNO", "")
        SaveSetting("AP601", "LASTPO", "ORDERNO", "")
        AddPO("G6POB", "P", "")
        goFC.Execute("update PO_H set PayedAmt = 60, OrderDate = current_date where OrderNo = 'G6POB'")
        Dim lvForm = Harness.OrderScreen("訂單")
        Try
            OnPick("G6POB")
            Harness.ClickButton(lvForm.pnlMenu, "訂單訂金")
            Assert.Equal("訂單訂金", lvForm.fgTmp(1, 1) & "")
            Assert.Equal(60D, CDec(lvForm.fgTmp(1, 4)))
            Assert.Empty(Harness.Unexpected)
        Finally
            SaveSetting("AP601", "LASTPO", "ORDERNO", lsLast)
            lvForm.Dispose()
        End Try
    End Sub

    ' 預點單: a pre-order found by the customer's phone is confirmed, marked picked up and
    ' its items come onto the order screen.
    <Fact>
    Public Sub PreOrderFoundByPhone()
        AddPO("G6POC", "MP", "")
        goFC.Execute("update PO_H set Tel1 = '0987654321' where OrderNo = 'G6POC'")
        Dim lvForm = Harness.OrderScreen("訂單")
        Harness.Key("%0987654321%")    ' %...% searches name, remark and phone
        Harness.Reply(Of fmSelect_MPO)("確認")
        Harness.Click(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "預點單")
        Assert.Equal("已取貨", Status("G6POC"))
        Assert.Equal("牛肉麵", lvForm.fgTmp(1, 1) & "")
        Assert.Equal("紅茶", lvForm.fgTmp(2, 1) & "")
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
        ' A phone number typed without % signs is searched as text once no order number matches.
        AddPO("G6POE", "MP", "")
        goFC.Execute("update PO_H set Tel1 = '0911222333' where OrderNo = 'G6POE'")
        lvForm = Harness.OrderScreen("訂單")
        Harness.Key("0911222333")
        Harness.Reply(Of fmSelect_MPO)("確認")
        Harness.Click(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "預點單")
        Assert.Equal("已取貨", Status("G6POE"))
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' 訂單訂金 for IXLATO (AddOrderPayedAmt_IXLATO): part of an order's total, typed in, is
    ' sold as a deposit line tied to the order.
    <Fact>
    Public Sub IxlatoDepositSold()
        AddPO("G6POD", "P", "")
        Dim lvForm = Harness.OrderScreen("訂單")
        Dim lsApp = gvCustApp
        gvCustApp = "IXLATO"
        Try
            Harness.Key("G6POD")
            OnPick("G6POD")
            Harness.Key("100")
            Harness.ClickButton(lvForm.pnlMenu, "訂單訂金")
            Assert.Equal(100D, CDec(lvForm.fgTmp(1, 4)))
            Assert.Equal("PO:G6POD", lvForm.fgTmp(1, 10) & "")
            Assert.Empty(Harness.Unexpected)
        Finally
            gvCustApp = lsApp
            lvForm.Dispose()
        End Try
    End Sub

End Class
