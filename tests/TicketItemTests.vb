Imports System.IO
Imports Xunit

' Tickets and pay items run by CtrlFlag or item name: a ticket's issuer in
' ProcItem_TK (MOHT, OCBS), the pay items TR, QQ, P+, DI and 員工點 (CustApp LANRAREL) of the pay
' panel's second page, the DALDATO voucher sales and the BHQ ticket sale and use voids of the 票券 menu.
Public Class TicketItemTests
    Implements IDisposable

    Private ReadOnly msCustApp As String = gvCustApp
    Private ReadOnly msUserPwd As String = gUserPwd

    Public Sub New()
        Harness.Init()
    End Sub

    ' Each test ends with the order screen closed, so the next one starts on a new one.
    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
        gvCustApp = msCustApp
        gUserPwd = msUserPwd
        Harness.Forms.fmAP03.Dispose()
    End Sub

    ' fgTmp columns: 1 item name, 3 quantity, 4 amount, 10 the line note (fmAP03 FGTMP_ItemNote)
    Private Function Row(ByVal pvForm As fmAP03, ByVal piRow As Integer) As String
        Return pvForm.fgTmp(piRow, 1) & "|" & ValFS(pvForm.fgTmp(piRow, 3) & "") & "|" & ValFS(pvForm.fgTmp(piRow, 4) & "") & "|" & pvForm.fgTmp(piRow, 10)
    End Function

    Private Function LastRow(ByVal pvForm As fmAP03) As String
        Return Row(pvForm, pvForm.fgTmp.Rows - 1)
    End Function

    ' A ticket whose issuer is MOHT, redeemed through 票券 (TK): the reply's item code (P002
    ' 禮券) replaces the pressed item and the card log row keeps CTK's transaction in UserID; the
    ' same ticket again gets the issuer's refusal and no line.
    <Fact>
    Public Sub MOHTTicketReplacesItem()
        Dim lsTK As String = Harness.NewKey("MO")
        Harness.CTKTicket(lsTK, "P002,100,sold,合作券,MOHT")
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key(lsTK)
        Harness.PayItem(lvForm, "票券")
        Assert.Equal("禮券|1|-100|" & lsTK, LastRow(lvForm))
        Assert.Matches("^MOHT\|TX[0-9a-f]{8}$", Harness.Scalar("SELECT Remark || '|' || UserID FROM VCARDLOG WHERE TxnType = '票券核銷' AND CardNo = '" & lsTK & "'") & "")
        Assert.Contains(lsTK & "=P002,100,used", Harness.CTKState("CTK.tickets"))
        Dim liRows = lvForm.fgTmp.Rows
        Harness.Key(lsTK)
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "票券")
        Assert.Equal("ticket " & lsTK & " is used", Harness.Texts.Single().Trim)
        Assert.Equal(liRows, lvForm.fgTmp.Rows)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' An OCBS ticket through 合作票券 (TR) with TKAPID OCBS: the pressed item is kept, the
    ' ticket's member becomes the order's member and its points are shown; an unknown ticket gets
    ' the issuer's refusal.
    <Fact>
    Public Sub OCBSTicketKeepsPressedItem()
        Harness.Param("TKAPID", "OCBS")
        Dim lsTK As String = Harness.NewKey("OT"), lsVIP As String = Harness.NewKey("OV")
        Harness.CTKMember(lsVIP, "會員G21", 80)
        Harness.CTKTicket(lsTK, "P002,100,sold,合作券,OCBS," & lsVIP)
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key(lsTK & "X")
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "合作票券")
        Harness.Key(lsTK)
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "合作票券")
        Assert.Equal("ticket not found " & lsTK & "X", Harness.Texts(0).Trim)
        Assert.Equal("客戶號碼:" & lsVIP & " 交易點數:100 剩餘點數:80", Harness.Texts(1).Replace(vbCrLf, " ").Trim)
        Assert.Equal("合作票券|1|-100|" & lsTK, LastRow(lvForm))
        Assert.Equal(lsVIP, lvForm.lblVipNo.Text)
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '票券核銷' AND CardNo = '" & lsTK & "' AND Remark = 'OCBS'")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 折價券 (QQ) asks the quantity twice (getMenuItem, then its own flag): the second answer
    ' is the line's; a second answer of 0 is passed over and the first one stays.
    <Fact>
    Public Sub QuantityAskedAgain()
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key("3")
        Harness.Key("1")
        Harness.PayItem(lvForm, "折價券")
        Assert.Equal("折價券|1|-50|", LastRow(lvForm))
        Harness.Key("2")
        Harness.Key("0")
        Harness.PayItem(lvForm, "折價券")
        Assert.Equal("折價券|2|-100|", LastRow(lvForm))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 會員集點 (P+10) adds 10 points a piece to the member's CUST.TPoint (VIP_PointProc) and
    ' logs them in VIPPOINTI; an unknown member number gets the code's message.
    <Fact>
    Public Sub MemberPointsAdded()
        Dim lsVIP As String = Harness.NewKey("PV")
        goFC.Execute("INSERT INTO CUST (CustNo, CustName, TPoint) VALUES ('" & lsVIP & "', '會員G21', 5)")
        Harness.Undo("DELETE FROM CUST WHERE CustNo = '" & lsVIP & "'")
        Harness.Undo("DELETE FROM VIPPOINTI WHERE VIPNo = '" & lsVIP & "'")
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key("2")
        Harness.Key(lsVIP & "X")
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "會員集點")
        Harness.Key("2")
        Harness.Key(lsVIP)
        Harness.Reply(Of frmSure)("是")
        Harness.PayItem(lvForm, "會員集點")
        Assert.Equal("客戶檔內無此客戶編號:" & lsVIP & "X", Harness.Texts(0).Trim)
        Assert.Contains("確定要新增20點?", Harness.Texts(1))
        Assert.Equal("會員集點|2|0|" & lsVIP, LastRow(lvForm))
        Assert.Equal("25|20|點數新增", Harness.Scalar("SELECT c.TPoint::int || '|' || p.Point::int || '|' || p.ItemType FROM CUST c, VIPPOINTI p WHERE c.CustNo = '" & lsVIP & "' AND p.VIPNo = c.CustNo"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 折扣券 (DI90) opens the bill discount dialog (its 90 is not passed on); 確定 with no
    ' discount picked does nothing, 9折 then takes 18 off the 180 bill.
    <Fact>
    Public Sub DiscountDialog()
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Reply(Of fmDiscountType)("確定")
        Harness.Reply(Of fmDiscountType)("確定", pvFill:=Sub(f) f.lstCode.SelectedIndex = f.lstCode.FindString("90%"))
        Harness.PayItem(lvForm, "折扣券")
        Assert.Contains("可折金額: 180", Harness.Texts(0))
        Assert.Equal(2, Harness.Texts.Count)
        Assert.Equal("折扣券|1|-18|", LastRow(lvForm))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 員工點 under CustApp LANRAREL asks the user's password first: a wrong one is refused
    ' with the code's message and no line; the right one (ADMIN's, as after its log-in) lets the
    ' item take its quantity.
    <Fact>
    Public Sub StaffMealPassword()
        gUserPwd = Harness.Scalar("SELECT Pwd FROM xxUSER WHERE UserID = 'ADMIN'") & ""
        Dim lvForm = Harness.Checkout("牛肉麵")
        gvCustApp = "LANRAREL"
        Dim liRows = lvForm.fgTmp.Rows
        Harness.Key("4321")
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "員工點")
        Assert.Equal("密碼檢查錯誤", Harness.Texts.Single().Trim)
        Assert.Equal(liRows, lvForm.fgTmp.Rows)
        Harness.Key("1234")
        Harness.Key("3")
        Harness.PayItem(lvForm, "員工點")
        Assert.Equal("員工點|3|-3|", LastRow(lvForm))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' The DALDATO voucher sales ask APICTK whether the scanned voucher is unsold (QSELLTIK):
    ' 路易莎禮券銷售(單張) with an L voucher and 青焰禮券銷售(單張) with a C voucher add the sale line
    ' at its price, saved to the order at once; a voucher already sold gets the code's message.
    <Fact>
    Public Sub DaldatoVoucherSales()
        Dim lsL As String = Harness.NewKey("L21"), lsC As String = Harness.NewKey("C21"), lsSold As String = Harness.NewKey("L22")
        Harness.Undo("DELETE FROM ORDERI WHERE Remark IN ('~" & lsL & "', '~" & lsC & "')")
        File.AppendAllText(FSPath("C:\APICTK\APICTK.tickets"), lsL & ",500,0,0" & vbCrLf & lsC & ",300,0,0" & vbCrLf & lsSold & ",500,1,0" & vbCrLf)
        gvCustApp = "DALDATO"
        Dim lvForm = Harness.OrderScreen("票券")
        Harness.Key(lsL)
        Harness.ClickButton(lvForm.pnlMenu, "路易莎禮券銷售(單張)")
        Assert.Equal("路易莎總公司禮券(銷售)|1|500|~" & lsL, LastRow(lvForm))
        Harness.Key(lsC)
        Harness.ClickButton(lvForm.pnlMenu, "青焰禮券銷售(單張)")
        Assert.Equal("青焰禮券(銷售)|1|300|~" & lsC, LastRow(lvForm))
        Harness.Key(lsSold)
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "路易莎禮券銷售(單張)")
        Assert.Contains("無法銷售, 請與發券單位聯繫", Harness.Texts.Single())
        Assert.Equal("青焰禮券(銷售)|1|300|~" & lsC, LastRow(lvForm))
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM ORDERI WHERE ItemName = '青焰禮券(銷售)' AND Remark = '~" & lsC & "'")))
        Assert.Contains("QSELLTIK00000," & lsC & " => 0000 1," & lsC & ",300,true", File.ReadAllText(FSPath("C:\APICTK\APICTK.log")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A ticket sold and used on an open order (BHQ tk_i, the saved Hi-Q健康禮券 and
    ' Hi-Q健康禮券使用 lines): 取消銷售票券 is refused while it is used; 取消使用票券 frees it, then
    ' 取消銷售票券 deletes it and takes it off its batch; both lines get [退] and 0.
    <Fact>
    Public Sub TicketSaleAndUseVoided()
        Dim lsTK As String = Harness.NewKey("V"), lsBatch As String = Harness.NewKey("B")
        Dim lvBHQ As New FitsConnection("DRIVER={PostgreSQL Unicode};DATABASE=BHQ;SERVER=" & goFC.Param("TKHost") & ";PORT=5432;UID=IDSA;")
        Try
            lvBHQ.Execute("INSERT INTO TK_H (CsNo, TKBatch, TKType, TKDscp, TKCount, TKAmt) VALUES ('" & gStoreID & "', '" & lsBatch & "', 'H1', 'Hi-Q健康禮券', 1, 500)")
            lvBHQ.Execute("INSERT INTO TK_I (CsNo, TKBatch, TKNo, TKType, TKPrice, TKDateS, TKDateU, UStoreID) VALUES ('" & gStoreID & "', '" & lsBatch & "', '" & lsTK & "', 'H1', 500, current_date, current_date, '" & gStoreID & "')")
            goFC.Execute("INSERT INTO ORDERH (OrderPID, TblName, TblSeq, OrderDate) VALUES ('G21T-1', 'G21T', 1, current_date)")
            goFC.Execute("INSERT INTO ORDERI (OrderPID, TblName, TblSeq, TypeNo, ItemName, Qty, Price, Amt, Remark, OrderDate, OrderTime, DelMark) VALUES" &
                         " ('G21T-1', 'G21T', 1, 901, 'Hi-Q健康禮券', 1, 500, 500, '" & lsTK & "', current_date, '12:00', '')," &
                         " ('G21T-1', 'G21T', 1, 901, 'Hi-Q健康禮券使用', 1, -500, -500, '" & lsTK & "', current_date, '12:00', '')")
            Dim lvForm = Harness.OrderScreen("票券")
            lvForm.DispOrderI("G21T-1")
            lvForm.fgTmp.Row = 1
            Harness.Reply(Of frmMsg)("確定")
            Harness.ClickButton(lvForm.pnlMenu, "取消銷售票券")
            Assert.Equal("票券已被使用,無法取消!", Harness.Texts.Single().Trim)
            lvForm.fgTmp.Row = 2
            Harness.ClickButton(lvForm.pnlMenu, "取消使用票券")
            Assert.Equal("", lvBHQ.Execute("SELECT UStoreID FROM TK_I WHERE TKNo = '" & lsTK & "'")(0) & "")
            lvForm.fgTmp.Row = 1
            Harness.ClickButton(lvForm.pnlMenu, "取消銷售票券")
            Assert.Equal(0, CInt(lvBHQ.Execute("SELECT COUNT(*) FROM TK_I WHERE TKNo = '" & lsTK & "'")(0)))
            Assert.Equal("0|0", lvBHQ.Execute("SELECT TKCount || '|' || TKAmt::int FROM TK_H WHERE TKBatch = '" & lsBatch & "'")(0))
            Assert.Equal("Hi-Q健康禮券[退]|0|0|" & lsTK, Row(lvForm, 1))
            Assert.Equal("Hi-Q健康禮券[退]|0|Hi-Q健康禮券使用[退]|0", Harness.Scalar("SELECT string_agg(ItemName || '|' || Qty::int, '|' ORDER BY RNo) FROM ORDERI WHERE OrderPID = 'G21T-1'"))
            Assert.Empty(Harness.Unexpected)
        Finally
            goFC.Execute("DELETE FROM ORDERI WHERE OrderPID = 'G21T-1'")
            goFC.Execute("DELETE FROM ORDERH WHERE OrderPID = 'G21T-1'")
            lvBHQ.Execute("DELETE FROM TK_I WHERE TKNo = '" & lsTK & "'")
            lvBHQ.Execute("DELETE FROM TK_H WHERE TKBatch = '" & lsBatch & "'")
            lvBHQ.Close()
        End Try
    End Sub

End Class
