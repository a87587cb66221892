Imports Xunit

' The 墨攻 vouchers (CTK HIQT/QUERYTK): the checkout's pay items 墨攻禮券銷售 and 墨攻餘額券補登[開]
' (cmdPayItem_Click) and the order screen's voids 墨攻銷售取消, 取消墨攻抵扣,
' 取消墨攻餘額券補登 (void_HIQT, void_HIQTD, void_HIQTU). The voids act on saved lines: they
' run on the table V211 in table service, where each pay item's line is saved at once.
Public Class VoucherTests
    Implements IDisposable

    Private Const TABLE As String = "V211"

    Public Sub New()
        Harness.Init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
        Harness.Forms.fmAP03.Dispose()
        Harness.Forms.fmTblInfo.Dispose()
    End Sub

    ' Name|Amt|note of the grid's last line; with pbServType: |ServType (T00N / T00Y, which table
    ' service does not keep where CustApp is not DRADAVEX).
    Private Function LastRow(ByVal pvForm As fmAP03, Optional ByVal pbServType As Boolean = False) As String
        Dim liRow As Integer = pvForm.fgTmp.Rows - 1
        Return pvForm.fgTmp(liRow, 1) & "|" & ValFS(pvForm.fgTmp(liRow, 4) & "") & "|" & pvForm.fgTmp(liRow, 10) & If(pbServType, "|" & pvForm.fgTmp(liRow, 22), "")
    End Function

    ' The order screen of table V211 in table service with 牛肉麵, on its checkout panel.
    Private Function OpenTable() As fmAP03
        Dim lvForm = Harness.TableOrder(TABLE, "96")
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        Return lvForm
    End Function

    ' Remark|Qty|Amt of the table's saved line psItem.
    Private Function Saved(ByVal psItem As String) As String
        Return Harness.Scalar("SELECT concat_ws('|', Remark, Qty::int, Amt::int) FROM ORDERI WHERE TblName = '" & TABLE & "' AND ItemName = '" & psItem & "'") & ""
    End Function

    ' 墨攻禮券銷售 sells each scanned voucher on CTK (QUERYTK "S"), which marks it sold, and
    ' adds its sale line; a voucher already sold is refused with CTK's message and ends the scanning.
    <Fact>
    Public Sub VoucherSale()
        Dim lsTK As String = Harness.NewKey("HQ"), lsSold As String = Harness.NewKey("HS")
        Harness.CTKTicket(lsTK, "P003,500,unsold,Hi-Q健康禮券")
        Harness.CTKTicket(lsSold, "P003,500,sold,Hi-Q健康禮券")
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key(lsTK)
        Harness.Key(lsSold)
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "墨攻禮券銷售")
        Assert.Equal("Hi-Q健康銷售|500|" & lsTK & "/" & lsTK & "|T00N", LastRow(lvForm, True))
        Assert.Contains("ticket " & lsSold & " is sold", Harness.Texts.Single())
        Assert.Contains(lsTK & "=P003,500,sold,", Harness.CTKState("CTK.tickets"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 墨攻餘額券補登 takes a balance voucher (its kind on CTK is not its number): 健康 asked,
    ' line Hi-Q餘額券健康 at its price, note "TKNo/kind"; a plain voucher is refused with 非餘額券.
    <Fact>
    Public Sub BalanceVoucherEntry()
        Dim lsPlain As String = Harness.NewKey("HP"), lsTK As String = Harness.NewKey("HB")
        Harness.CTKTicket(lsPlain, "P003,500,unsold,Hi-Q健康禮券")
        Harness.CTKTicket(lsTK, "P003,300,unsold,Hi-Q禮券餘額,,,B300,")
        Dim lvForm = Harness.Checkout("牛肉麵")
        Dim liRows = lvForm.fgTmp.Rows
        Harness.Key(lsPlain)
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "墨攻餘額券補登")
        Assert.Equal("票號：" & lsPlain & "非餘額券", Harness.Texts(0).Trim)
        Assert.Equal(liRows, lvForm.fgTmp.Rows)
        Harness.Key(lsTK)
        Harness.Reply(Of frmSure)("是")
        Harness.PayItem(lvForm, "墨攻餘額券補登")
        Assert.Contains("是否為 健康餘額券?", Harness.Texts(1))
        Assert.Equal("Hi-Q餘額券健康|300|" & lsTK & "/B300|T00N", LastRow(lvForm, True))
        Assert.Contains(lsTK & "=P003,300,sold,", Harness.CTKState("CTK.tickets"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 墨攻餘額券補登[開] with an open balance voucher (CTK's open flag set): 厚道 chosen,
    ' the line Hi-Q餘額券厚道 is typed T00Y.
    <Fact>
    Public Sub OpenBalanceVoucherEntry()
        Dim lsTK As String = Harness.NewKey("HO")
        Harness.CTKTicket(lsTK, "P003,300,unsold,Hi-Q禮券餘額,,,B300,Y")
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key(lsTK)
        Harness.Reply(Of frmSure)("否")
        Harness.PayItem(lvForm, "墨攻餘額券補登[開]")
        Assert.Equal("Hi-Q餘額券厚道|300|" & lsTK & "/B300|T00Y", LastRow(lvForm, True))
        Assert.Contains(lsTK & "=P003,300,sold,", Harness.CTKState("CTK.tickets"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 墨攻銷售取消 on a saved sale line zeroes it in the grid and in ORDERI (Remark
    ' 墨攻銷售取消); on another line (牛肉麵) it does nothing.
    <Fact>
    Public Sub SaleVoided()
        Dim lsTK As String = Harness.NewKey("HQ")
        Harness.CTKTicket(lsTK, "P003,500,unsold,Hi-Q健康禮券")
        Dim lvForm = OpenTable()
        Harness.Key(lsTK)
        Harness.Key("")
        Harness.PayItem(lvForm, "墨攻禮券銷售")
        lvForm.cmdOrder.PerformClick()
        Harness.ClickButton(lvForm.pnlMenu, "票券")
        lvForm.fgTmp.Row = 1
        Harness.ClickButton(lvForm.pnlMenu, "墨攻銷售取消")
        Assert.Equal("牛肉麵|180", lvForm.fgTmp(1, 1) & "|" & ValFS(lvForm.fgTmp(1, 4) & ""))
        lvForm.fgTmp.Row = lvForm.fgTmp.Rows - 1
        Harness.Reply(Of frmSure)("是")
        Harness.ClickButton(lvForm.pnlMenu, "墨攻銷售取消")
        Assert.Equal("Hi-Q健康銷售|0|墨攻銷售取消", LastRow(lvForm))
        Assert.Equal("墨攻銷售取消|0|0", Saved("Hi-Q健康銷售"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 取消墨攻抵扣 on a saved 墨攻禮券抵扣 line zeroes it (Remark 墨攻抵扣取消); cancelling it
    ' again is refused with the code's message.
    <Fact>
    Public Sub RedemptionVoided()
        Dim lsTK As String = Harness.NewKey("HQ")
        Harness.CTKTicket(lsTK, "P003,100,sold,Hi-Q健康禮券")
        Dim lvForm = OpenTable()
        Harness.Key(lsTK)
        Harness.Key("")
        Harness.PayItem(lvForm, "墨攻禮券抵扣")
        lvForm.cmdOrder.PerformClick()
        Harness.ClickButton(lvForm.pnlMenu, "票券")
        lvForm.fgTmp.Row = lvForm.fgTmp.Rows - 1
        Harness.Reply(Of frmSure)("是")
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "取消墨攻抵扣")
        Harness.ClickButton(lvForm.pnlMenu, "取消墨攻抵扣")
        Assert.Equal("Hi-Q健康抵扣|0|墨攻抵扣取消", LastRow(lvForm))
        Assert.Equal("墨攻抵扣取消|0|0", Saved("Hi-Q健康抵扣"))
        Assert.Equal("數量小於零 無法再退 !", Harness.Texts(1).Trim)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 取消墨攻餘額券補登 on a saved 補登 line zeroes it (Remark 操作取消); on 牛肉麵 it is
    ' refused with the code's message.
    <Fact>
    Public Sub BalanceEntryVoided()
        Dim lsTK As String = Harness.NewKey("HB")
        Harness.CTKTicket(lsTK, "P003,300,unsold,Hi-Q禮券餘額,,,B300,")
        Dim lvForm = OpenTable()
        Harness.Key(lsTK)
        Harness.Reply(Of frmSure)("是")
        Harness.PayItem(lvForm, "墨攻餘額券補登")
        lvForm.cmdOrder.PerformClick()
        Harness.ClickButton(lvForm.pnlMenu, "票券")
        lvForm.fgTmp.Row = 1
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "取消墨攻餘額券補登")
        lvForm.fgTmp.Row = lvForm.fgTmp.Rows - 1
        Harness.Reply(Of frmSure)("是")
        Harness.ClickButton(lvForm.pnlMenu, "取消墨攻餘額券補登")
        Assert.Equal("非 [墨攻禮券銷售] 或是 [餘額券補登] 品項, 不可使用本功能", Harness.Texts(1).Trim)
        Assert.Equal("Hi-Q餘額券健康|0|操作取消", LastRow(lvForm))
        Assert.Equal("操作取消|0|0", Saved("Hi-Q餘額券健康"))
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
