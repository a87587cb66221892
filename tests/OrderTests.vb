Imports Xunit

' Ordering on the order screen fmAP03. Table-service tests run on the
' tables G2A-G2C of the seed.
Public Class OrderTests
    Implements IDisposable

    Public Sub New()
        Harness.Init()
        Harness.Setting("BK3", "IP", "InvPrintType", "")  ' the invoice printer is unset while a test runs
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
    End Sub

    ' Empties a table of the tests: no orders, no sitting.
    Private Sub ClearTable(ByVal psTblName As String)
        For Each lsSQL In {"DELETE FROM ORDERI WHERE TblName = '#'", "DELETE FROM ORDERH WHERE TblName = '#'", "UPDATE TBLINFO SET SeqCount = 0, Status = '' WHERE TblName = '#'"}
            goFC.Execute(lsSQL.Replace("#", psTblName))
        Next
    End Sub

    ' Table service: a new order screen set up as the start does it (fmAP03.SetTableServie), opened
    ' for a table by POSOrder as a table click on the floor map does; pvAction runs on the shown
    ' screen and must close it (確認 or 離開).
    Private Sub OrderTS(ByVal psTblName As String, ByVal piSeq As Integer, ByVal pvAction As Action(Of fmAP03))
        Harness.Forms.fmAP03.Dispose()
        gsTableService = "Y"
        Dim lvForm = Harness.Forms.fmAP03
        Try
            lvForm.SetTableServie()
            Harness.Answer(Function(f)
                               If f IsNot lvForm OrElse Not f.Visible Then Return False
                               f.BeginInvoke(Sub() pvAction(lvForm))
                               Return True
                           End Function)
            lvForm.POSOrder("2", Harness.Scalar("SELECT TblNo FROM TBLINFO WHERE TblName = '" & psTblName & "'"), psTblName, piSeq)
        Finally
            lvForm.Dispose()
            gsTableService = "N"
        End Try
    End Sub

    ' Menu type and item buttons, the next page of a type, and a typed item code add lines.
    <Fact>
    Public Sub MenuButtonAddsItem()
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        Try
            Assert.Equal("牛肉麵", lvForm.fgTmp(1, 1) & "")
            Harness.ClickButton(lvForm.pnlMenu, "點心")
            lvForm.cmdNextPage.PerformClick()
            Harness.ClickButton(lvForm.pnlMenu, "仙草凍")
            Harness.TypeKeys(lvForm, "A002" & vbCr)
            Assert.Equal("仙草凍|45|排骨飯|150", lvForm.fgTmp(2, 1) & "|" & Val(lvForm.fgTmp(2, 4)) & "|" & lvForm.fgTmp(3, 1) & "|" & Val(lvForm.fgTmp(3, 4)))
            Assert.Empty(Harness.Unexpected)
        Finally
            lvForm.Dispose()
        End Try
    End Sub

    ' An unknown typed code gets the code's own message and adds nothing.
    <Fact>
    Public Sub UnknownCodeIsRefused()
        Dim lvForm = Harness.OrderScreen()
        Try
            Harness.Click(Of frmMsg)("確定")
            Harness.TypeKeys(lvForm, "ZZ99" & vbCr)
            Assert.Equal(1, lvForm.fgTmp.Rows)
            Assert.Empty(Harness.Unexpected)
        Finally
            lvForm.Dispose()
        End Try
    End Sub

    ' A set meal adds its parts; 換菜 swaps a part; 組合套餐 makes the lines after the set parts
    ' of it; a double click on the lines opens the order list (fmOrderList3), whose 清除點單 empties them.
    <Fact>
    Public Sub SetMealSwapAndList()
        Dim lvForm = Harness.OrderScreen("牛肉麵套餐")
        Dim lvGrid = lvForm.fgTmp
        Try
            lvGrid.Row = 2
            lvForm.chkChangeItem.Checked = True
            Harness.ClickButton(lvForm.pnlMenu, "點心")
            Harness.ClickButton(lvForm.pnlMenu, "布丁")
            Harness.ClickButton(lvForm.pnlMenu, "飲料")
            Harness.ClickButton(lvForm.pnlMenu, "紅茶")
            Harness.ClickButton(lvForm.pnlMenu, "主餐")
            Harness.ClickButton(lvForm.pnlMenu, "組合套餐")
            Dim lsLines = ""
            For liRow = 1 To lvGrid.Rows - 1
                lsLines &= lvGrid(liRow, 1) & ":" & lvGrid(liRow, 7) & ":" & Val(lvGrid(liRow, 4)) & " "
            Next
            Assert.Equal("牛肉麵套餐:S1:220 布丁:S2:0 稍後飲料:S2:0 紅茶:S2:0 ", lsLines)
            Harness.Answer(Function(f)
                               If TypeOf f IsNot fmOrderList3 OrElse Not f.Visible Then Return False
                               f.BeginInvoke(Sub() CType(f, fmOrderList3).cmdClear.PerformClick())
                               Return True
                           End Function)
            Harness.Click(Of frmSure)("是")
            Harness.Raise(lvGrid, "OnDoubleClick")
            Assert.Equal(1, lvGrid.Rows)
            Assert.Empty(Harness.Unexpected)
        Finally
            lvForm.Dispose()
        End Try
    End Sub

    ' A sent set's later choice (稍後...): a click on it picks the part (fmPickS2) and sends it.
    <Fact>
    Public Sub SetLaterChoice()
        ClearTable("G2C")
        OrderTS("G2C", 0, Sub(f)
                              Harness.ClickButton(f.pnlMenu, "牛肉麵套餐")
                              f.cmdOK.PerformClick()
                          End Sub)
        OrderTS("G2C", 1, Sub(f)
                              Harness.Answer(Function(d)
                                                 If TypeOf d IsNot fmPickS2 OrElse Not d.Visible Then Return False
                                                 Harness.ClickButton(d, "套餐紅茶")
                                                 Return True
                                             End Function)
                              Harness.Click(Of fmItemNote)("確定")
                              f.fgTmp.Row = 3
                              Harness.Raise(f.fgTmp, "OnClick")
                              f.cmdOK.PerformClick()
                          End Sub)
        Assert.Equal("套餐紅茶|>>套餐紅茶", Harness.Scalar("SELECT string_agg(ItemName, '|' ORDER BY RNo) FROM ORDERI WHERE TblName = 'G2C' AND ItemCode = 'A903'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 口味/備註 (fmItemNote) adds the picked notes and their charge; a note button toggles one.
    <Fact>
    Public Sub ItemNotes()
        Dim lvForm = Harness.OrderScreen("主餐", "牛肉麵")
        Try
            Harness.Reply(Of fmItemNote)("確定", pvFill:=Sub(f)
                                                           For Each lvBox As CheckBox In f.pnlNote.Controls
                                                               lvBox.Checked = lvBox.Text.StartsWith("不要辣") OrElse lvBox.Text.StartsWith("大碗")
                                                           Next
                                                       End Sub)
            lvForm.cmdItemNote.PerformClick()
            Assert.Equal("不要辣.大碗|200|200", lvForm.fgTmp(1, 10) & "|" & Val(lvForm.fgTmp(1, 5)) & "|" & Val(lvForm.fgTmp(1, 4)))
            Harness.ClickButton(lvForm.pnlMenuNote, "加辣")
            Harness.ClickButton(lvForm.pnlMenuNote, "大碗")
            Assert.Equal("不要辣.加辣|180", lvForm.fgTmp(1, 10) & "|" & Val(lvForm.fgTmp(1, 4)))
            Assert.Empty(Harness.Unexpected)
        Finally
            lvForm.Dispose()
        End Try
    End Sub

    ' +1, price tier, 數量 (frmNumKey), -1, line order, a line, and quantity 0 deletes.
    <Fact>
    Public Sub QuantityPriceAndOrder()
        Dim lvForm = Harness.OrderScreen("飲料", "紅茶")
        Dim lvGrid = lvForm.fgTmp
        Try
            lvForm.cmdQtyAdd.PerformClick()
            lvForm.cmdPrice2.PerformClick()
            Assert.Equal("中|2|80", lvGrid(1, 2) & "|" & Val(lvGrid(1, 3)) & "|" & Val(lvGrid(1, 4)))
            Harness.Key("5")
            lvForm.cmdQty.PerformClick()
            lvForm.cmdQtyMinus.PerformClick()
            Assert.Equal("4|160", Val(lvGrid(1, 3)) & "|" & Val(lvGrid(1, 4)))
            Harness.ClickButton(lvForm.pnlMenu, "綠茶")
            lvForm.cmdItemUp.PerformClick()
            Assert.Equal("綠茶|紅茶", lvGrid(1, 1) & "|" & lvGrid(2, 1))
            lvForm.cmdItemDown.PerformClick()
            lvForm.cmdLine.PerformClick()
            Assert.Equal("紅茶|綠茶|------", lvGrid(1, 1) & "|" & lvGrid(2, 1) & "|" & lvGrid(3, 1))
            lvGrid.Row = 1
            Harness.Key("0")
            lvForm.cmdQty.PerformClick()
            Assert.Equal("綠茶|------|3", lvGrid(1, 1) & "|" & lvGrid(2, 1) & "|" & lvGrid.Rows)
            Assert.Empty(Harness.Unexpected)
        Finally
            lvForm.Dispose()
        End Try
    End Sub

    ' 外帶 marks a line take-out; on a take-out table TakeOutPriceType sets the price tier,
    ' unless the item doesn't offer it (0.01).
    <Fact>
    Public Sub TakeOut()
        ClearTable("G2B")
        ClearTable("外帶G2")
        Harness.Param("TakeOutPriceType", "2")
        OrderTS("G2B", 0, Sub(f)
                              Harness.ClickButton(f.pnlMenu, "飲料")
                              Harness.ClickButton(f.pnlMenu, "紅茶")
                              f.cmdTakeOut.PerformClick()
                              f.cmdOK.PerformClick()
                          End Sub)
        OrderTS("外帶G2", 0, Sub(f)
                               Harness.ClickButton(f.pnlMenu, "飲料")
                               Harness.ClickButton(f.pnlMenu, "紅茶")
                               Harness.ClickButton(f.pnlMenu, "主餐")
                               Harness.ClickButton(f.pnlMenu, "排骨飯")
                               f.cmdOK.PerformClick()
                           End Sub)
        Assert.Equal("外帶|外帶|50.00", Harness.Scalar("SELECT Remark || '|' || ServType || '|' || Amt FROM ORDERI WHERE TblName = 'G2B'"))
        Assert.Equal("外帶|2|40.00 外帶|1|150.00", Harness.Scalar("SELECT string_agg(ServType || '|' || PriceType || '|' || Amt, ' ' ORDER BY RNo) FROM ORDERI WHERE TblName = '外帶G2'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 保留 holds the order under a name (a file) and prints the slip; on an empty order it
    ' recalls a held one.
    <Fact>
    Public Sub HoldAndRecall()
        Dim lsDir = AppDomain.CurrentDomain.BaseDirectory
        For Each lsFile In IO.Directory.GetFiles(lsDir, "HT*_G2H.txt")
            IO.File.Delete(lsFile)
        Next
        Harness.Setting("AP7", "KP", "CPrinter", "G2Pre")
        Harness.Param("TblHoldPrint", "Y")
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        Try
            Harness.Reply(Of fmPickTblHold)("確定", pvFill:=Sub(f) f.txtName.Text = "G2H")
            Harness.Click(Of frmMsg)("確定")
            lvForm.cmdHold.PerformClick()
            Assert.Equal(1, lvForm.fgTmp.Rows)
            Assert.Single(IO.Directory.GetFiles(lsDir, "HT*_G2H.txt"))
            Assert.Contains("牛肉麵", Harness.Printed("*", "G2H"))
            Harness.Reply(Of fmPickTblHold)("確定", pvFill:=Sub(f) f.lstHold.SelectedItem = "G2H")
            lvForm.cmdHold.PerformClick()
            Assert.Equal("牛肉麵", lvForm.fgTmp(1, 1) & "")
            Assert.Empty(IO.Directory.GetFiles(lsDir, "HT*_G2H.txt"))
            Assert.Empty(Harness.Unexpected)
        Finally
            lvForm.Dispose()
        End Try
    End Sub

    ' With TblHold = P, 保留 saves the order as a pre-order (PO_H/PO_I, type HP); on an empty
    ' order it recalls one of the day.
    <Fact>
    Public Sub HoldToPreOrder()
        Harness.Param("TblHold", "P")
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        Dim lsOrderNo As String = ""
        Try
            Harness.Click(Of frmDate)("OK")
            Harness.Reply(Of fmToPO)("確認", pvFill:=Sub(f) f.txtRemark.Text = "G2PO")
            lvForm.cmdHold.PerformClick()
            Assert.Equal(1, lvForm.fgTmp.Rows)
            lsOrderNo = Harness.Scalar("SELECT OrderNo FROM PO_H WHERE Remark = 'G2PO' AND OrderType = 'HP'")
            Assert.Equal("牛肉麵|180.00", Harness.Scalar("SELECT ItemName || '|' || Amt FROM PO_I WHERE OrderNo = '" & lsOrderNo & "'"))
            Harness.Click(Of frmDate)("OK")
            Harness.Reply(Of fmPickPO)("確定", pvFill:=Sub(f) f.lvList.Items.Cast(Of ListViewItem).First(Function(i) i.Text = lsOrderNo).Selected = True)
            lvForm.cmdHold.PerformClick()
            Assert.Equal("牛肉麵", lvForm.fgTmp(1, 1) & "")
            Assert.Empty(Harness.Unexpected)
        Finally
            lvForm.Dispose()
            goFC.Execute("DELETE FROM PO_I WHERE OrderNo IN (SELECT OrderNo FROM PO_H WHERE Remark = 'G2PO')")
            goFC.Execute("DELETE FROM PO_H WHERE Remark = 'G2PO'")
        End Try
    End Sub

    ' 確認 saves the order (ORDERH, ORDERI with its kitchen port) and prints the kitchen and
    ' the bar slip, each with its own station's lines; a round with no line for a station prints no slip there.
    <Fact>
    Public Sub ConfirmSendsToKitchen()
        Harness.Setting("AP7", "KP", "OK_Printer", "G2Kitchen")
        Harness.Setting("AP7", "KP", "OB_Printer", "G2Bar")
        ClearTable("G2A")
        OrderTS("G2A", 0, Sub(f)
                              Harness.ClickButton(f.pnlMenu, "牛肉麵")
                              Harness.ClickButton(f.pnlMenu, "飲料")
                              Harness.ClickButton(f.pnlMenu, "紅茶")
                              f.cmdOK.PerformClick()
                          End Sub)
        Assert.Equal("牛肉麵|PA|180.00", Harness.Scalar("SELECT ItemName || '|' || KPort || '|' || Amt FROM ORDERI WHERE OrderPID = 'G2A-1' ORDER BY RNo"))
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM ORDERH WHERE OrderPID = 'G2A-1'")))
        Dim lsSlip = Harness.Printed("G2Kitchen_*")
        Assert.Contains("G2A-1", lsSlip)
        Assert.Contains("牛肉麵", lsSlip)
        Assert.DoesNotContain("紅茶", lsSlip)
        lsSlip = Harness.Printed("G2Bar_*")
        Assert.Contains("紅茶", lsSlip)
        Assert.DoesNotContain("牛肉麵", lsSlip)
        Harness.ClearPrinted("G2Bar_*")
        Threading.Thread.Sleep(1000)    ' a round is its OrderTime, to the second
        OrderTS("G2A", 1, Sub(f)
                              Harness.ClickButton(f.pnlMenu, "牛肉麵")
                              f.cmdOK.PerformClick()
                          End Sub)
        Assert.Equal("", Harness.Printed("G2Bar_*"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A drink returned at the table is printed on the bar list (OB_Printer), its station, on each
    ' printer of a list as the send prints.
    <Fact>
    Public Sub ItemReturnPrintsOnBar()
        Harness.Setting("AP7", "KP", "OB_Printer", "G2RetBar,G2RetBar2")
        ClearTable("G2B")
        OrderTS("G2B", 0, Sub(f)
                              Harness.ClickButton(f.pnlMenu, "飲料")
                              Harness.ClickButton(f.pnlMenu, "紅茶")
                              f.cmdOK.PerformClick()
                          End Sub)
        Harness.ClearPrinted("G2RetBar*")
        OrderTS("G2B", 1, Sub(f)
                              f.fgTmp.Row = 1
                              Harness.Key("1")
                              Harness.Pick(1)
                              f.cmdItemReturn.PerformClick()
                              f.cmdExit.PerformClick()
                          End Sub)
        Assert.Contains("紅茶", Harness.Printed("G2RetBar_*"))
        Assert.Contains("紅茶", Harness.Printed("G2RetBar2_*"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 延單 holds the order back by minutes (the order's StoreID "@n"); the 叫號器 function key
    ' writes the pager number into the sent order's remark.
    <Fact>
    Public Sub KPDelayAndCallNo()
        ClearTable("G2A")
        Dim lsKPDelay = gsKPDelay
        gsKPDelay = "Y"
        Harness.Param("FuncA", "叫號器")
        Try
            OrderTS("G2A", 0, Sub(f)
                                  Harness.Key("15")
                                  f.cmdKPDelay.PerformClick()
                                  Harness.ClickButton(f.pnlMenu, "牛肉麵")
                                  f.cmdOK.PerformClick()
                              End Sub)
            OrderTS("G2A", 1, Sub(f)
                                  Harness.Key("7")
                                  f.cmdFuncA.PerformClick()
                                  f.cmdOK.PerformClick()
                              End Sub)
        Finally
            gsKPDelay = lsKPDelay
        End Try
        Assert.Equal("@15|@15|7", Harness.Scalar("SELECT h.StoreID || '|' || i.StoreID || '|' || h.Remark FROM ORDERH h JOIN ORDERI i ON i.OrderPID = h.OrderPID WHERE h.OrderPID = 'G2A-1'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' With a label printer and 印標籤 ticked, 確認 also prints a label (frmL90) for each drink.
    <Fact>
    Public Sub ConfirmPrintsLabel()
        Harness.Setting("AP7", "KP", "LabelPrinter", "G2Label")
        ClearTable("G2B")
        OrderTS("G2B", 0, Sub(f)
                              f.chkPrintLabel.Checked = True
                              Harness.ClickButton(f.pnlMenu, "飲料")
                              Harness.ClickButton(f.pnlMenu, "綠茶")
                              f.cmdOK.PerformClick()
                          End Sub)
        Assert.Contains("綠茶", Harness.Printed("G2Label_*", "G2B"))
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM ORDERI WHERE TblName = 'G2B'")))
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
