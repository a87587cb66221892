Imports Xunit

' The refunds of the after-sale screen fmOPQuery not covered in AfterSaleTests
' (JKO Pay, 12CM points, LINE vouchers, iPASS), through the CTK stand-in, and the order screen's
' 查詢 in table service. Each test writes its own rows (check number G11...) and removes them.
Public Class RefundTests
    Implements IDisposable

    Private Const CHK As String = "G11CHK01"
    Private mvForm As fmOPQuery

    Public Sub New()
        Harness.Init()
        RemoveRows()
        goFC.Execute("insert into VCARDLOG (RefCheckNo, TxnType, CardNo, TxnAmt, TxnPoint, TxnDate, POSID, UserID, Remark)" &
             " values ('" & CHK & "', 'PAYMENT', 'G11CARD', 300, 3, " & goFC.QuotDate(gOPDate) & ", '" & gPOSID & "', 'ADMIN', '')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
        If mvForm IsNot Nothing Then mvForm.Dispose()
        RemoveRows()
    End Sub

    Private Sub RemoveRows()
        goFC.Execute("delete from VCARDLOG where RefCheckNo like 'G11%'")
        goFC.Execute("delete from ORDERH where OrderPID like 'G11%'")
        goFC.Execute("delete from ORDERI where OrderPID like 'G11%'")
        goFC.Execute("delete from TBLINFO where TblName = 'G11'")
    End Sub

    ' The after-sale screen on the card log tab with the test's row picked.
    Private Function Open() As fmOPQuery
        mvForm = Harness.QueryScreen()
        mvForm.tabPage.SelectedIndex = 5
        PickRow()
        Return mvForm
    End Function

    Private Sub PickRow()
        Harness.SelectRow(mvForm.fgVCardLog, CHK, 1)
    End Sub

    Private Shared Sub SetLog(ByVal psSet As String)
        goFC.Execute("update VCARDLOG set " & psSet & " where RefCheckNo = '" & CHK & "'")
    End Sub

    ' 街口退款 refunds the JKO payment through CTK; without the store code (JKOSID) it is refused.
    <Fact>
    Public Sub RefundJKOS()
        Dim lsTxnID = Harness.CTKPaid("JKOS", CHK)
        SetLog("CardNo = '" & lsTxnID & "', Remark = 'JKOS-G11'")
        Harness.Param("JKOSID", "")
        Dim lvForm = Open()
        Harness.Reply(Of frmSure)("是", "確定要發動沖銷?")
        Harness.Reply(Of frmMsg)("確定", "未設定街口支付店代號")
        lvForm.cmdVoidJKOS.PerformClick()
        Assert.Contains(lsTxnID, Harness.CTKState("CTK.payments"))
        Harness.Param("JKOSID", "G11JK")
        Harness.Reply(Of frmSure)("是", "確定要發動沖銷?")
        lvForm.cmdVoidJKOS.PerformClick()
        Assert.DoesNotContain(lsTxnID, Harness.CTKState("CTK.payments"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A check paid 200 LINE Pay + 130 街口 at 收款: CTK logs both payments (VCARDLOG, linked to the
    ' check), LinePay退款 and 街口退款 refund them from the card log and CTK marks the rows.
    <Fact>
    Public Sub CheckoutPaymentsRefunded()
        Dim lvOrder = Harness.Checkout("牛肉麵", "排骨飯")
        Harness.SplitTender(lvOrder.cmdPayAmt2, lvOrder.cmdPayAmt3)
        Harness.Key(Harness.NewKey("LP"))
        Harness.Key(Harness.NewKey("JK"))
        lvOrder.cmdCheck.PerformClick()
        lvOrder.Dispose()
        Dim lsWhere = " from VCARDLOG where RefCheckNo = '" & Harness.LastCheck("CheckNo") & "'"
        Dim lsLP = Harness.Scalar("select CardNo" & lsWhere & " and Remark like 'LPAY,%'") & ""
        Dim lsJK = Harness.Scalar("select CardNo" & lsWhere & " and Remark like 'JKOS,%'") & ""
        mvForm = Harness.QueryScreen()
        mvForm.tabPage.SelectedIndex = 5
        Harness.SelectRow(mvForm.fgVCardLog, lsLP, 3)
        mvForm.cmdVoidLinePay.PerformClick()
        Harness.SelectRow(mvForm.fgVCardLog, lsJK, 3)
        Harness.Reply(Of frmSure)("是", "確定要發動沖銷?")
        mvForm.cmdVoidJKOS.PerformClick()
        Assert.Equal("PAYMENT|200.00|已沖正 PAYMENT|130.00|已沖正", Harness.Scalar("select string_agg(TxnType || '|' || TxnAmt || '|' || POSID, ' ' order by Remark desc)" & lsWhere))
        Assert.DoesNotContain(lsLP, Harness.CTKState("CTK.payments"))
        Assert.DoesNotContain(lsJK, Harness.CTKState("CTK.payments"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 12CM會員沖正 of an accrual without reference takes the points back from the member (DEDUCTPT)
    ' and marks the row; a second reversal is refused.
    <Fact>
    Public Sub Reverse12CMPoints()
        Harness.CTKMember("G11VIP", "G11", 10)
        SetLog("TxnType = '12CM累點', CardNo = 'G11VIP', Remark = '12CM'")
        Harness.Param("TKAPID", "12CM")
        Dim lvForm = Open()
        Harness.Reply(Of frmMsg)("確定", "取消交易成功")
        lvForm.cmdVoid12CM.PerformClick()
        Assert.Contains("G11VIP=G11,7", Harness.CTKState("CTK.members"))
        Assert.Equal("12CM累點_已沖正", Harness.Scalar("select TxnType from VCARDLOG where RefCheckNo = '" & CHK & "'"))
        PickRow()
        Harness.Reply(Of frmMsg)("確定", "該筆交易已沖正")
        lvForm.cmdVoid12CM.PerformClick()
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 12CM會員沖正 of an accrual with a reference (the reply of the checkout's ADDPOINT) voids that
    ' accrual (VOIDTXN): the member loses its points again and the row is marked.
    <Fact>
    Public Sub Reverse12CMPointsWithReference()
        IO.File.AppendAllText(FSPath("C:\CTK\CTK.members"), "G11VIP2=G11,10" & vbCrLf)
        Dim lvCTK As New bmCTK.UDT_CTK With {.TKAPID = "12CM", .TxnType = "ADDPOINT", .CTK_Request = "G11VIP2,300,交易結帳,G11麵@300@1"}
        Assert.True(bmCTK.ProcCTK(lvCTK))
        Assert.Contains("G11VIP2=G11,13", CTKState("CTK.members"))
        SetLog("TxnType = '12CM累點', CardNo = 'G11VIP2', Remark = '12CM:" & Split(lvCTK.RMSG, ",")(1) & "'")
        Harness.Param("TKAPID", "12CM")
        Dim lvForm = Open()
        Harness.Reply(Of frmMsg)("確定", "取消交易成功")
        lvForm.cmdVoid12CM.PerformClick()
        Assert.Contains("G11VIP2=G11,10", CTKState("CTK.members"))
        Assert.Equal("12CM累點_已沖正", Harness.Scalar("select TxnType from VCARDLOG where RefCheckNo = '" & CHK & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 12CM會員沖正 of a redeemed 12CM ticket (REFUNDTK with the row's remark) takes its use back.
    <Fact>
    Public Sub Refund12CMTicket()
        IO.File.AppendAllText(FSPath("C:\CTK\CTK.tickets"), "G11CM1=A01,100,sold,12CM券" & vbCrLf)
        Dim lvCTK As New bmCTK.UDT_CTK With {.TKAPID = "12CM", .TxnType = "REDEEMTK", .CTK_Request = "G11CM1"}
        Assert.True(bmCTK.ProcCTK(lvCTK))
        SetLog("TxnType = '12CM票券', CardNo = 'G11VIP2', Remark = 'G11VIP2," & gPOSID & "," & Split(lvCTK.RMSG, "@")(1) & ",100'")
        Harness.Param("TKAPID", "12CM")
        Dim lvForm = Open()
        Harness.Reply(Of frmMsg)("確定", "取消交易成功")
        lvForm.cmdVoid12CM.PerformClick()
        Assert.Contains("G11CM1=A01,100,sold", CTKState("CTK.tickets"))
        Assert.Equal("12CM票券_已沖正", Harness.Scalar("select TxnType from VCARDLOG where RefCheckNo = '" & CHK & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 票券沖正 takes back the use of a redeemed LINE voucher (LNTK) and marks the row; a second
    ' reversal is refused.
    <Fact>
    Public Sub ReverseLineVoucher()
        Harness.CTKTicket("G11LN1", "A01,100,used,Line券")
        SetLog("TxnType = 'Line購券核銷', CardNo = 'G11LN1', Remark = 'LNTK:G11LN1,1,250101120000G11LN1'")
        Dim lvForm = Open()
        Harness.Reply(Of frmMsg)("確定", "取消核銷成功")
        lvForm.cmdVoidTK.PerformClick()
        Assert.Contains("G11LN1=A01,100,sold", Harness.CTKState("CTK.tickets"))
        Assert.Equal("已沖正", Harness.Scalar("select POSID from VCARDLOG where RefCheckNo = '" & CHK & "'"))
        PickRow()
        Harness.Reply(Of frmMsg)("確定", "該筆資料已沖正")
        lvForm.cmdVoidTK.PerformClick()
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' IPASS退款 refunds the iPASS payment through CTK and marks the row; a second refund is refused.
    <Fact>
    Public Sub RefundIPASS()
        Dim lsTxnID = Harness.CTKPaid("PASS", CHK)
        SetLog("Remark = 'PASS:" & lsTxnID & "'")
        goFC.Execute("insert into xxCODE (CodeType, Code, Dscp) values ('PayType', 'G11', 'IPASSMONEY')")
        Try
            Dim lvForm = Open()
            Harness.Reply(Of frmSure)("是", "確定要發動沖銷?")
            lvForm.cmdVoidIPASS.PerformClick()
            Assert.DoesNotContain(lsTxnID, Harness.CTKState("CTK.payments"))
            Assert.Equal("已沖正", Harness.Scalar("select UserID from VCARDLOG where RefCheckNo = '" & CHK & "'"))
            PickRow()
            Harness.Reply(Of frmMsg)("確定", "該筆資料已沖正")
            lvForm.cmdVoidIPASS.PerformClick()
        Finally
            goFC.Execute("delete from xxCODE where CodeType = 'PayType' and Code = 'G11'")
        End Try
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Table service: the order screen's 查詢 shows the seated table's open order lines
    ' (fmQryOrder) and leaves the order screen usable.
    <Fact>
    Public Sub TableQueryShowsTheOrder()
        Dim lsOld = gsTableService
        goFC.Execute("insert into TBLINFO (AreaNo, TblNo, TblName, SeqCount) values (1, 98, 'G11', 1)")
        goFC.Execute("insert into ORDERH (OrderPID, TblName, TblSeq, AreaNo, TblNo, CustTotal, OrderAmt, CheckNo, BillTime) values ('G11-1', 'G11', 1, 1, 98, 1, 150, '', '')")
        goFC.Execute("insert into ORDERI (OrderPID, TblName, TblSeq, TypeNo, ItemName, Qty, Price, Amt, OrderTime, OrderUserID)" &
             " values ('G11-1', 'G11', 1, 1, 'G11麵', 1, 150, 150, '11:50', 'ADMIN')")
        Dim lvOrder = Harness.Forms.fmAP03
        Dim lsLines As String = "", lbEnabled As Boolean = False, ldClosed As Date = Nothing
        Try
            gsTableService = "Y"
            Harness.Answer(Function(f)
                               If f IsNot lvOrder OrElse Not f.Visible Then Return False
                               lvOrder.BeginInvoke(Sub() lvOrder.cmdQuery.PerformClick())
                               Return True
                           End Function)
            Harness.Answer(Function(f)
                               If TypeOf f IsNot fmQryOrder OrElse Not f.Visible Then Return False
                               For Each lvItem As ListViewItem In CType(f, fmQryOrder).lvList.Items
                                   lsLines &= lvItem.SubItems(1).Text & "x" & lvItem.SubItems(2).Text & " "
                               Next
                               CType(f, fmQryOrder).cmdExit.PerformClick()
                               Return True
                           End Function)
            Harness.Answer(Function(f)
                               If f IsNot lvOrder OrElse Not f.Visible OrElse Application.OpenForms.OfType(Of fmQryOrder).Any(Function(q) q.Visible) Then Return False
                               If ldClosed = Nothing Then ldClosed = Now
                               If Not lvOrder.Enabled AndAlso Now < ldClosed.AddSeconds(1) Then Return False
                               lbEnabled = lvOrder.Enabled
                               lvOrder.BeginInvoke(Sub() lvOrder.cmdExit.PerformClick())
                               Return True
                           End Function)
            lvOrder.POSOrder("1", "98", "G11", 1)
        Finally
            gsTableService = lsOld
            lvOrder.Dispose()
            Harness.Forms.fmTblInfo.Dispose()
        End Try
        Assert.Equal("G11麵x1 ", lsLines)
        Assert.True(lbEnabled)
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
