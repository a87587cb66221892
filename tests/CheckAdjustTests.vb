Imports Xunit

' Adjusting the order and the bill on the order screen fmAP03.
Public Class CheckAdjustTests
    Implements IDisposable

    Private ReadOnly msCustApp As String = gvCustApp
    Private ReadOnly msCustCheckType As String = gvCustCheckType

    Public Sub New()
        Harness.Init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
        gvCustApp = msCustApp
        gvCustCheckType = msCustCheckType
    End Sub

    ' A sent order of table G3B (own keys): one ORDERH row and the lines (item, qty, price).
    Private Sub SentOrder(ByVal psPID As String, ByVal ParamArray pvLines() As Object)
        goFC.Execute("DELETE FROM ORDERI WHERE OrderPID = '" & psPID & "'")
        goFC.Execute("DELETE FROM ORDERH WHERE OrderPID = '" & psPID & "'")
        goFC.Execute("INSERT INTO ORDERH (OrderPID, TblName, TblSeq, OrderDate) VALUES ('" & psPID & "', 'G3B', 1, current_date)")
        For i = 0 To pvLines.Length - 1 Step 3
            goFC.Execute("INSERT INTO ORDERI (OrderPID, TblName, TblSeq, TypeNo, ItemName, Qty, Price, Amt, OrderDate, OrderTime, DelMark) VALUES ('" &
                         psPID & "', 'G3B', 1, 1, '" & pvLines(i) & "', " & pvLines(i + 1) & ", " & pvLines(i + 2) & ", " & pvLines(i + 1) * pvLines(i + 2) & ", current_date, '12:00', '0')")
        Next
    End Sub

    ' 退單 returns part of a sent line with a reason from xxCODE RETURNCODE.
    <Fact>
    Public Sub ItemReturnLowersSentLine()
        SentOrder("G3B-1", "牛肉麵", 3, 180)
        Dim lvForm = Harness.OrderScreen()
        lvForm.DispOrderI("G3B-1")
        lvForm.fgTmp.Row = 1
        Harness.Key("1")
        Harness.Pick(2)
        lvForm.cmdItemReturn.Visible = True     ' as POSOrder shows it for a sent order
        lvForm.cmdItemReturn.PerformClick()
        Assert.Equal(2D, lvForm.fgTmp(1, 3))
        Assert.Equal("1", Harness.Scalar("SELECT DelMark FROM ORDERI WHERE OrderPID = 'G3B-1' AND Qty > 0"))
        Assert.Equal("出餐太慢", Harness.Scalar("SELECT Remark FROM ORDERI WHERE OrderPID = 'G3B-1' AND Qty < 0"))
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' 招待 makes a sent line free with a reason from xxCODE FREETYPE/FreeTypeCode.
    <Fact>
    Public Sub FreeMakesSentLineFree()
        SentOrder("G3B-2", "紅茶", 1, 50)
        Dim lvForm = Harness.OrderScreen()
        lvForm.DispOrderI("G3B-2")
        lvForm.fgTmp.Row = 1
        Harness.Pick(2)
        lvForm.cmdFree.PerformClick()
        Assert.Equal("0.00|F|試吃", Harness.Scalar("SELECT Amt || '|' || DelMark || '|' || Remark FROM ORDERI WHERE OrderPID = 'G3B-2'"))
        Assert.Equal("0", lvForm.lblOrderAmt.Text)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' 多項折扣 prices all new lines down, 單項折價 adds a discount line, and a line
    ' already discounted refuses 單項折扣 with the code's message.
    <Fact>
    Public Sub LineDiscounts()
        Dim lvForm = Harness.OrderScreen("牛肉麵", "排骨飯")
        Harness.Pick(2)                                         ' Discount codes by code desc: 95%, 90%, 80%
        lvForm.cmdMultiDiscount.PerformClick()
        Assert.Equal(162D, CDec(lvForm.fgTmp(1, 4)))
        Assert.Equal(135D, CDec(lvForm.fgTmp(2, 4)))
        Harness.ClickButton(lvForm.pnlMenu, "炒青菜")
        lvForm.fgTmp.Row = 3
        Harness.Pick(3)
        lvForm.cmdItemDO.PerformClick()
        Assert.Equal(-16D, CDec(lvForm.fgTmp(4, 4)))
        Assert.Equal("361", lvForm.lblOrderAmt.Text)
        lvForm.fgTmp.Row = 1
        Harness.Click(Of frmMsg)("確定")
        lvForm.cmdItemDiscount.PerformClick()
        Assert.Contains("本品項已折扣過", Harness.Forms.frmMsg.lblMsg.Text)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' 會員 finds the member in CUST, shows it and gives its 10% discount; a double click
    ' on the member number clears it.
    <Fact>
    Public Sub MemberLookupAndClear()
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        Harness.Key("M0001")
        Harness.Click(Of frmMsg)("確定")
        lvForm.cmdVipNo.PerformClick()
        Assert.Contains("王小明", Harness.Forms.frmMsg.lblMsg.Text)
        Assert.Equal("M0001", lvForm.lblVipNo.Text)
        Assert.Equal("18", lvForm.lblDiscount.Text)
        Harness.Raise(lvForm.lblVipNo, "OnDoubleClick")
        Assert.Equal("", lvForm.lblVipNo.Text)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' With TKAPID 12CM: 會員 asks CTK for the member of a mobile and shows its name, card type,
    ' points, amount and status.
    <Fact>
    Public Sub MemberLookup12CM()
        Harness.Param("TKAPID", "12CM")
        Dim lsMobile = Harness.NewKey("09")
        Harness.CTKMember(Harness.NewKey("CM"), "陳十二", 120, ",G,3500,正常," & lsMobile)
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        Harness.Key(lsMobile)
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdVipNo.PerformClick()
        Assert.Matches("會員姓名:陳十二\s+會員卡別:G\s+累積點數:120\s+累積金額:3,?500\s+狀態:正常", Harness.Texts(0))
        Assert.Equal(lsMobile, lvForm.lblVipNo.Text)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' With TKAPID OCBS: 會員 reads the member card on the reader (OCBS USERDATA); with no card on
    ' the reader the cashier is told and types the number.
    <Fact>
    Public Sub MemberLookupOCBSReader()
        Harness.Param("TKAPID", "OCBS")
        Dim lsVIP = Harness.NewKey("OC"), lsReader = FSPath("C:\CTK\CTK.reader")
        Harness.CTKMember(lsVIP, "陳讀卡", 40)
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        Try
            IO.File.WriteAllText(lsReader, "CardNo=" & lsVIP & vbCrLf)
            lvForm.cmdVipNo.PerformClick()
            Assert.Equal(lsVIP, lvForm.lblVipNo.Text)
            IO.File.Delete(lsReader)
            Harness.Reply(Of frmMsg)("確定", "請手動輸入會員手機號碼")
            Harness.Key("0911000222")
            lvForm.cmdVipNo.PerformClick()
            Assert.Contains("no card on the reader", Harness.Texts(0))
            Assert.Equal("0911000222", lvForm.lblVipNo.Text)
            Assert.Empty(Harness.Unexpected)
        Finally
            IO.File.Delete(lsReader)
            lvForm.Dispose()
        End Try
    End Sub

    ' With TKAPID OCBS2 and OCARDTYPE 2: 會員 asks CTK (OCBS VIPQUERY) for the typed member and
    ' shows its name, points and the amount it can pay (可扣抵金額).
    <Fact>
    Public Sub MemberLookupOCBS2()
        Harness.Param("TKAPID", "OCBS2")
        Harness.Param("OCARDTYPE", "2")
        Dim lsVIP = Harness.NewKey("OC")
        Harness.CTKMember(lsVIP, "陳儲值", 60, ",2,850")
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        Harness.Key(lsVIP)
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdVipNo.PerformClick()
        Assert.Matches("會員姓名 : 陳儲值\s+剩餘點數 : 60\s+可扣抵金額 : 850", Harness.Texts(0))
        Assert.Equal(lsVIP, lvForm.lblVipNo.Text)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' With TKAPID TAOD: 會員 asks CTK (TAOD QUERYVIP) for the member of a mobile; the screen takes
    ' its member number, and the box shows its name, card type and points.
    <Fact>
    Public Sub MemberLookupTAOD()
        Harness.Param("TKAPID", "TAOD")
        Dim lsVIP = Harness.NewKey("TA"), lsMobile = Harness.NewKey("09")
        Harness.CTKMember(lsVIP, "陳桃園", 80, ",金卡,0,," & lsMobile)
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        Harness.Key(lsMobile)
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdVipNo.PerformClick()
        Assert.Matches("會員編號:" & lsVIP & "\s+會員姓名:陳桃園\s+會員卡別:金卡\s+累積點數:80", Harness.Texts(0))
        Assert.Equal(lsVIP, lvForm.lblVipNo.Text)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' With CustApp and CustCheckType DRADAVEX: 會員 (fmHIQVIP) asks CTK (DRADAVEX2 VIPQUERY) for the member of a
    ' mobile, shows its tiers and points, and the bill takes its card number.
    <Fact>
    Public Sub MemberLookupDRADAVEX()
        gvCustApp = "DRADAVEX"
        gvCustCheckType = "DRADAVEX"
        Dim lsVIP = Harness.NewKey("DV"), lsMobile = "09" & (Now.Ticks Mod 100000000L).ToString("00000000")   ' a mobile: 10 digits from 09
        Harness.CTKMember(lsVIP, "林大德", 80, ",C01,12500,正常," & lsMobile & ",1990/01/02,C02,20000,健康幣,")
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        Harness.Reply(Of fmHIQVIP)("確認", pvFill:=Sub(f) f.txtVIPNo.Text = lsMobile)
        Dim lbWhole As Boolean      ' the box shows all fourteen lines above its buttons
        Harness.Reply(Of frmSure)("離開", pvFill:=Sub(f) lbWhole = f.cmdYes.Top > f.lblMsg.Top + TextRenderer.MeasureText(f.lblMsg.Text, f.lblMsg.Font, New Drawing.Size(f.lblMsg.Width, 0), TextFormatFlags.WordBreak).Height)
        lvForm.cmdVipNo.PerformClick()
        Assert.True(lbWhole)
        Assert.Contains("會員 : 林大德", Harness.Texts(1))
        Assert.Contains("升階會員資格 : 水鑽", Harness.Texts(1))
        Assert.Contains("尚餘金額才可升級 : 7500", Harness.Texts(1))
        Assert.Equal(lsVIP, lvForm.lblVipNo.Text)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' DRADAVEX: paying a member's check asks CTK for the member's type (a tag that is
    ' a DRADAVEXCustType code) and uploads the sale (UPLOADTX), logged with the upload's reference.
    <Fact>
    Public Sub MemberCheckoutDRADAVEX()
        gvCustApp = "DRADAVEX"
        gvCustCheckType = "DRADAVEX"
        Dim lsVIP = Harness.NewKey("DV")
        Harness.CTKMember(lsVIP, "林小德", 10, ",C01,0,正常,,,,,,STAFF")
        Dim lvForm = Harness.OrderScreen("雞腿飯")
        lvForm.lblVipNo.Text = lsVIP
        Harness.Key("500")
        Harness.Reply(Of frmMsg)("確定")
        Harness.Reply(Of frmMsg)("確定", "會員類別 : STAFF", Sub(f) Harness.TaskkillDone())
        Harness.Reply(Of frmMsg)("確定", "CTK上傳會員交易明細成功")
        lvForm.cmdCashCheck.PerformClick()
        Assert.StartsWith("UT", Harness.Scalar("SELECT TxnDept FROM VCARDLOG WHERE TxnType = '上傳交易明細' AND Remark = '" & lsVIP & "'") & "")
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' On the floor map: a number that is no CustNo is searched in names and phones, and
    ' the member picked from the list is shown.
    <Fact>
    Public Sub TableScreenMemberSearch()
        Dim lvForm = Harness.Forms.fmTblInfo
        lvForm.Show()
        Application.DoEvents()
        Harness.Key("0912")
        Harness.Click(Of frmSelect)("OK")
        Harness.Click(Of frmMsg)("確定")
        lvForm.cmdVIPNo.PerformClick()
        Assert.Contains("會員姓名:王小明", Harness.Forms.frmMsg.lblMsg.Text)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' 折扣 takes 10% off the bill (fmDiscountType), 應收 lowers the amount due with a
    ' DiscTrim reason, and a double click on the amount due cuts it down to tens.
    <Fact>
    Public Sub BillDiscountAndAmountDue()
        Dim lvForm = Harness.Checkout("牛肉麵", "排骨飯")
        Harness.Reply(Of fmDiscountType)("確定", pvFill:=Sub(f) f.lstCode.SelectedIndex = 1)     ' 90%
        lvForm.cmdDiscount.PerformClick()
        Assert.Equal("33", lvForm.lblDiscount.Text)
        Assert.Equal("297", lvForm.lblCheckAmt.Text)
        Harness.Key("295")
        Harness.Pick(1)
        lvForm.cmdCheckAmt.PerformClick()
        Assert.Equal("35", lvForm.lblDiscount.Text)
        Assert.Equal("9折.取整折讓", lvForm.cmdDiscount.Tag)
        Harness.Click(Of frmSure)("是")
        Harness.Raise(lvForm.lblCheckAmt, "OnDoubleClick")
        Assert.Equal("290", lvForm.lblCheckAmt.Text)
        Assert.Equal("40", lvForm.lblDiscount.Text)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

End Class
