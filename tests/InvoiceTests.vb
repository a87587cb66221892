Imports Xunit

' Invoices, tenders and bill slips on the order screen fmAP03
' (the parts CheckoutTests leaves: e-invoice, invoice dialogs, other tenders, special invoices).
Public Class InvoiceTests
    Implements IDisposable

    Private ReadOnly msInvE As String = gvInvE
    Private ReadOnly msCustApp As String = gvCustApp
    Private ReadOnly msTS As String = gsTableService

    Public Sub New()
        Harness.Init()
        Harness.Forms.fmAP03 = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
        gvInvE = msInvE
        gvCustApp = msCustApp
        gsTableService = msTS
        Harness.Forms.fmAP03 = Nothing
        Harness.Forms.fmInvE = Nothing
        Harness.Forms.fmInvSet = Nothing
    End Sub

    ' The e-invoice (BK3\IP, AP7 printer T70E2) with numbers YY00000001-50 and the upload folder
    ' C:\InvE_T; set before the order screen is made.
    Private Function EInvoiceSettings() As String
        Dim lsDir = FSPath("C:\InvE_T")
        If IO.Directory.Exists(lsDir) Then IO.Directory.Delete(lsDir, True)
        IO.Directory.CreateDirectory(lsDir)
        gvInvE = "Y"
        Harness.Setting("BK3", "IP", "PrintInvoice", "Y")
        Harness.Setting("BK3", "IP", "InvPrintType", "T70E2")
        Harness.Setting("BK3", "IP", "InvPrintPort", "LPT7")
        Harness.Setting("BK3", "IP", "InvE_Dir", "C:\InvE_T")
        Harness.Setting("BK3", "IP", "InvTerm", "")
        Harness.Setting("BK3", "IP", "NextInvNo", "YY00000001")
        Harness.Setting("BK3", "IP", "MaxInvNo", "YY00000050")
        Harness.Setting("BK3", "IP", "LastInvNo", "")
        Harness.Setting("BK3", "IP", "NextBENo", "YY00000051,YY00000100,")
        Harness.Setting("BK3", "IP", "DailyCheck_InvE", gOPDate)
        Harness.Setting("AP7", "IP", "InvE_AP7", "Y")
        Harness.Undo("DELETE FROM INVOICE WHERE InvNo LIKE 'YY%'")
        Harness.Undo("DELETE FROM INVE WHERE InvNo LIKE 'YY%'")
        Harness.ClearPrinted("INV_LPT7_*")
        Return lsDir
    End Function

    ' Paying by LINE Pay keeps the member on screen (the wallet's card number) and offers
    ' the wallet's carrier for the e-invoice.
    <Fact>
    Public Sub LinePayMemberAndCarrier()
        EInvoiceSettings()
        Dim lsBar = Harness.NewKey("LP"), lsVIP = Harness.NewKey("LV")
        IO.File.AppendAllText(FSPath("C:\CTK\CTK.wallets"), lsBar & "=" & lsVIP & ",/LPC1234," & vbCrLf)
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        lvForm.lblVipNo.Text = lsVIP
        lvForm.cmdPayAmt2.PerformClick()
        Harness.Key(lsBar)
        Harness.Reply(Of frmSure)("是", "是否使用LINE Pay預設載具?")
        Harness.Reply(Of frmSure)("否", "是否要印載具交易明細?")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal(lsVIP, Harness.LastCheck("VIPNo"))
        Assert.Contains("|0|/LPC1234||", Harness.Scalar("SELECT LineText FROM INVE WHERE InvNo = 'YY00000001' AND LineType = 'H'") & "")
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 發票設定 takes a mobile carrier in fmInvE; 收款 issues the e-invoice: INVOICE
    ' and INVE rows, the upload file for InvPost, invLast.txt, the next number, the carrier slip.
    <Fact>
    Public Sub EInvoiceWithCarrier()
        Dim lsDir = EInvoiceSettings()
        Dim lvForm = Harness.OrderScreen("牛肉麵", "排骨飯")
        Assert.True(lvForm.chkPrintInv.Checked)
        lvForm.cmdShowCheck.PerformClick()
        Harness.Reply(Of fmInvE)("確認", pvFill:=Sub(f) f.txtCarrierCode.Text = "/abc1234")
        lvForm.cmdInvSet.PerformClick()
        Assert.Equal("/ABC1234|0", Harness.Forms.fmInvE.txtCarrierCode.Text & "|" & Harness.Forms.fmInvE.mvCarrierType)
        Harness.Key("")
        Harness.Reply(Of frmSure)("是")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = Harness.LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|330.00", Harness.Scalar("SELECT concat_ws('|', CheckNo, InvAmt) FROM INVOICE WHERE InvNo = 'YY00000001'"))
        Dim lsHead = Harness.Scalar("SELECT LineText FROM INVE WHERE InvNo = 'YY00000001' AND LineType = 'H'") & ""
        Assert.Contains("|" & lsCheckNo & "||0|/ABC1234||", lsHead)
        Assert.Equal(2L, Harness.Scalar("SELECT count(*) FROM INVE WHERE InvNo = 'YY00000001' AND LineType = 'I'"))
        Dim lsUpload = IO.File.ReadAllLines(IO.Path.Combine(lsDir, "ADD", "YY00000001.txt"))
        Assert.Contains("," & lsCheckNo & ",,/ABC1234,", lsUpload(0))
        Assert.Contains("牛肉麵,1,180,180,1", lsUpload(1))
        Assert.Equal("YY00000002", GetSetting("BK3", "IP", "NextInvNo", ""))
        Assert.StartsWith("YY00000002,YY00000001,", IO.File.ReadAllText(IO.Path.Combine(lsDir, "invLast.txt")))
        Dim lsSlip = Harness.Printed("INV_LPT7_YY00000001_CARRIER_*")
        Assert.Contains("載具 0 /ABC1234", lsSlip)
        Assert.Contains("總計 330", lsSlip)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' The e-invoice proof of 收款 and its reprint (補印發票, a second later) carry the
    ' same time, tender and table.
    <Fact>
    Public Sub EInvoiceReprintedAsPrinted()
        EInvoiceSettings()
        Dim lvForm = Harness.Checkout("排骨飯")
        lvForm.cmdPayAmt5.PerformClick()
        lvForm.cmdCheck.PerformClick()
        Dim lsFirst = Harness.Printed("INV_LPT7_YY00000001_T70E2_*")
        Threading.Thread.Sleep(1100)
        Harness.ClearPrinted("INV_LPT7_YY00000001_T70E2_*")
        Dim lvQuery = Harness.QueryScreen()
        lvQuery.tabPage.SelectedIndex = 4
        Harness.SelectRow(lvQuery.fgInv, "YY00000001", 2)
        lvQuery.cmdRePrintInv.PerformClick()
        lvQuery.Dispose()
        Assert.Contains("銀聯卡150", lsFirst)
        Assert.Equal(lsFirst.Replace("電子發票證明聯", "電子發票證明聯(補印)"), Harness.Printed("INV_LPT7_YY00000001_T70E2_*"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' A pay-type button (銀聯卡, pay type 5) with nothing paid yet takes the whole bill
    ' without the keypad; 收款 saves it under that pay type.
    <Fact>
    Public Sub PayTypeButtonTakesTheBill()
        Dim lvForm = Harness.Checkout("排骨飯")
        lvForm.cmdPayAmt5.PerformClick()
        Assert.Equal("150", lvForm.lblPayAmt5.Text)
        Assert.Equal("", lvForm.lblCashAmt.Text)
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("150.00|0.00|5", Harness.LastCheck("CheckAmt, CashAmt, PayType"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Cash 100 and 銀聯卡 200 on a bill of 150; the overpayment is declined and the code
    ' asks to check the amounts.
    <Fact>
    Public Sub OverpaymentDeclined()
        Dim lvForm = Harness.Checkout("排骨飯")
        Dim lsLast = Harness.LastCheck("CheckNo")
        Harness.Key("100")
        lvForm.cmdCashAmt.PerformClick()
        Harness.Key("200")
        lvForm.cmdPayAmt5.PerformClick()
        Harness.Reply(Of frmSure)("否")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("付款金額大於應收金額, 是否自動調整為溢收? ", Harness.Texts(0))
        Assert.Equal("請檢查金額設定後重試 ", Harness.Texts(1))
        Assert.Equal(lsLast, Harness.LastCheck("CheckNo"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' With UsePayExt the 其他付款 button picks a pay type (code 5 and up) for the whole bill.
    <Fact>
    Public Sub PayExtTakesTheBill()
        Harness.Param("UsePayExt", "Y")
        Dim lvForm = Harness.Checkout("雞腿飯")
        Harness.Reply(Of frmCombo)("OK")
        lvForm.cmdPayExt.PerformClick()
        Assert.Equal("銀聯卡", lvForm.lblPayExt.Text)
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("160.00|0.00|5", Harness.LastCheck("CheckAmt, CashAmt, PayType"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' The paper invoice (BK3\IP, printer RP420 on LPT6) numbered from ZX00000001.
    Private Sub PaperSettings()
        Harness.Setting("BK3", "IP", "PrintInvoice", "Y")
        Harness.Setting("BK3", "IP", "InvPrintType", "RP420")
        Harness.Setting("BK3", "IP", "InvPrintPort", "LPT6")
        Harness.Setting("BK3", "IP", "NextInvNo", "ZX00000001")
        Harness.Setting("BK3", "IP", "MaxInvNo", "ZX00000050")
        Harness.Undo("DELETE FROM INVOICE WHERE InvNo LIKE 'ZX%'")
        Harness.ClearPrinted("INV_LPT6_*")
    End Sub

    ' Menu item 統編輸入 takes the buyer's tax ID, 發票設定 (fmInvSet) an invoice amount
    ' other than the bill's; 收款 issues the paper invoice with both.
    <Fact>
    Public Sub PaperInvoiceAmountAndTaxId()
        PaperSettings()
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        Harness.ClickButton(lvForm.pnlMenu, "發票")
        Harness.Key("12345675")
        Harness.ClickButton(lvForm.pnlMenu, "統編輸入")
        Assert.Equal("12345675", lvForm.lblInvBNo.Text)
        lvForm.cmdShowCheck.PerformClick()
        Harness.Reply(Of fmInvSet)("確認", pvFill:=Sub(f) f.txtInvAmt.Text = "100")
        lvForm.cmdInvSet.PerformClick()
        Harness.Key("")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = Harness.LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|180.00", Harness.LastCheck("CheckNo, CheckAmt"))
        Assert.Equal(lsCheckNo & "|12345675|100.00", Harness.Scalar("SELECT concat_ws('|', CheckNo, BNo, InvAmt) FROM INVOICE WHERE InvNo = 'ZX00000001'"))
        Dim lsInv = Harness.Printed("INV_LPT6_ZX00000001_*")
        Assert.Contains("買方 12345675", lsInv)
        Assert.Contains("總計 100", lsInv)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 統編輸入 refuses 00000000 with the code's message.
    <Fact>
    Public Sub ZeroTaxIdRefused()
        Dim lvForm = Harness.OrderScreen()
        Harness.ClickButton(lvForm.pnlMenu, "發票")
        Harness.Key("00000000")
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "統編輸入")
        Assert.Equal("統編號檢查錯誤:00000000 ", Harness.Texts(0))
        Assert.Equal("", lvForm.lblInvBNo.Text)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' With 列印發票 unticked the bill is paid without an invoice.
    <Fact>
    Public Sub NoInvoiceWhenUnticked()
        PaperSettings()
        Dim lvForm = Harness.Checkout("炒青菜")
        lvForm.chkPrintInv.Checked = False
        Harness.Key("")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = Harness.LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|80.00", Harness.LastCheck("CheckNo, CheckAmt"))
        Assert.Equal(0L, Harness.Scalar("SELECT count(*) FROM INVOICE WHERE CheckNo = '" & lsCheckNo & "'"))
        Assert.Equal("ZX00000001", GetSetting("BK3", "IP", "NextInvNo", ""))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' IXLATO with InputCustType: 收款 asks for the customer type (fmPickBtn); the code of the
    ' picked type is saved as CustCount04.
    <Fact>
    Public Sub CustomerTypePicked()
        gvCustApp = "IXLATO"
        Harness.Param("InputCustType", "Y")
        Dim lvForm = Harness.Checkout("排骨飯")
        Harness.Reply(Of fmPickBtn)("一般")
        Harness.Key("")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("150.00|1", Harness.LastCheck("CheckAmt, CustCount04"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Leaving the customer-type pick stops the payment with the code's message.
    <Fact>
    Public Sub CustomerTypeRequired()
        gvCustApp = "IXLATO"
        Harness.Param("InputCustType", "Y")
        Dim lvForm = Harness.Checkout("排骨飯")
        Dim lsLast = Harness.LastCheck("CheckNo")
        Harness.Reply(Of fmPickBtn)("離開")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("必需輸入客層!! ", Harness.Texts(1))
        Assert.Equal(lsLast, Harness.LastCheck("CheckNo"))
        Assert.True(lvForm.Enabled)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Queues: the next floor map picks the table psName (area 3 發票), or is left when psName is "".
    Private Sub PickTable(ByVal psName As String)
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmTblInfo OrElse Not f.Visible Then Return False
                           If psName = "" Then
                               f.BeginInvoke(Sub() f.DialogResult = DialogResult.Cancel)
                               Return True
                           End If
                           CType(f, fmTblInfo).tabPage.SelectedIndex = 2
                           Dim lvButton = Harness.FindButton(f, psName)
                           If lvButton Is Nothing Then Return False
                           f.BeginInvoke(Sub() lvButton.PerformClick())
                           Return True
                       End Function)
    End Sub

    ' The rows the special tables leave are taken away again.
    Private Sub UndoTable(ByVal psName As String)
        Harness.Undo("DELETE FROM ORDERI WHERE TblName = '" & psName & "'")
        Harness.Undo("DELETE FROM ORDERH WHERE TblName = '" & psName & "'")
        Harness.Undo("UPDATE TBLINFO SET SeqCount = 0 WHERE TblName = '" & psName & "'")
    End Sub

    ' Table 預開發票: one item is sold and invoiced at once (OCHECK, ORDERH, ORDERI, INVOICE).
    <Fact>
    Public Sub PreIssuedInvoice()
        PaperSettings()
        UndoTable("預開發票")
        Dim lvForm = Harness.OrderScreen()
        PickTable("預開發票")
        lvForm.cmdTbl.PerformClick()
        Assert.Equal("預開發票", lvForm.cmdTbl.Text)
        Harness.ClickButton(lvForm.pnlMenu, "排骨飯")
        Harness.Reply(Of frmSure)("是")
        PickTable("")
        lvForm.cmdShowCheck.PerformClick()
        Assert.StartsWith("請確認要預開1張發票," & vbCrLf & "品項: 排骨飯", Harness.Texts(0))
        Dim lsCheckNo = Harness.LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|150.00|150.00", Harness.LastCheck("CheckNo, CheckAmt, CashAmt"))
        Assert.Equal("排骨飯|150.00|補單", Harness.Scalar("SELECT concat_ws('|', ItemName, Amt, KPort) FROM ORDERI WHERE RefCheckNo = '" & lsCheckNo & "'"))
        Assert.Equal(lsCheckNo & "|150.00", Harness.Scalar("SELECT concat_ws('|', CheckNo, InvAmt) FROM INVOICE WHERE InvNo = 'ZX00000001'"))
        Assert.Contains("總計 150", Harness.Printed("INV_LPT6_ZX00000001_*"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Table 預開發票: more than one item gets the code's message.
    <Fact>
    Public Sub PreIssuedInvoiceOneItemOnly()
        Dim lvForm = Harness.OrderScreen()
        PickTable("預開發票")
        lvForm.cmdTbl.PerformClick()
        Harness.ClickButton(lvForm.pnlMenu, "排骨飯")
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdShowCheck.PerformClick()
        Assert.Equal("預開發票只能點選單一品項.. ", Harness.Texts(0))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Table 補開發票 on the floor map (table service): an invoice for a typed tax ID and amount.
    <Fact>
    Public Sub BackDatedInvoiceFromFloorMap()
        PaperSettings()
        UndoTable("補開發票")
        gsTableService = "Y"
        Dim lvMap = Harness.Forms.fmTblInfo
        Try
            lvMap.Show()
            lvMap.tabPage.SelectedIndex = 2
            Application.DoEvents()
            Harness.Key("12345675")
            Harness.Key("500")
            Harness.FindButton(lvMap, "補開發票").PerformClick()
            Dim lsCheckNo = Harness.LastCheck("CheckNo")
            Assert.Equal("補開發票:500", Harness.Scalar("SELECT Remark FROM ORDERI WHERE RefCheckNo = '" & lsCheckNo & "'"))
            Assert.Equal(lsCheckNo & "|12345675|500.00", Harness.Scalar("SELECT concat_ws('|', CheckNo, BNo, InvAmt) FROM INVOICE WHERE InvNo = 'ZX00000001'"))
            Assert.Contains("總計 500", Harness.Printed("INV_LPT6_ZX00000001_*"))
            Assert.Empty(Harness.Unexpected)
        Finally
            lvMap.Dispose()
        End Try
    End Sub

    ' Table 補開發票: a tax ID that is not 8 digits gets the code's message.
    <Fact>
    Public Sub BackDatedInvoiceShortTaxId()
        gsTableService = "Y"
        Dim lvMap = Harness.Forms.fmTblInfo
        Try
            lvMap.Show()
            lvMap.tabPage.SelectedIndex = 2
            Application.DoEvents()
            Harness.Key("1234")
            Harness.Reply(Of frmMsg)("確定")
            Harness.FindButton(lvMap, "補開發票").PerformClick()
            Assert.Equal("客戶統編必需輸入8碼 ", Harness.Texts(0))
            Assert.Empty(Harness.Unexpected)
        Finally
            lvMap.Dispose()
        End Try
    End Sub

    ' Table 補帳: a bill of an earlier day is saved under that date with its own number (..AB0001)
    ' and the shift picked.
    <Fact>
    Public Sub LateBillEntry()
        UndoTable("補帳")
        Dim lsDay = Format(CDate(gOPDate).AddDays(-1), "yyyy/MM/dd")
        Dim lvForm = Harness.OrderScreen()
        PickTable("補帳")
        lvForm.cmdTbl.PerformClick()
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        Harness.Reply(Of frmDate)("OK", pvFill:=Sub(f) f.calDate.SetDate(CDate(lsDay)))
        Harness.Pick(2)                                         ' SHIFT by ShiftID: 早班, 晚班
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = Harness.Scalar("SELECT CheckNo FROM ORDERH WHERE TblName = '補帳'") & ""
        Assert.Matches("^" & Format(CDate(lsDay), "yyMMdd") & "AB\d{4}$", lsCheckNo)
        Assert.Equal(lsDay & "|180.00|2|晚班", Harness.Scalar("SELECT concat_ws('|', to_char(CheckDate, 'YYYY/MM/DD'), CheckAmt, ShiftID, ShiftName) FROM OCHECK WHERE CheckNo = '" & lsCheckNo & "'"))
        Assert.Equal("補帳|" & lsDay, Harness.Scalar("SELECT concat_ws('|', Remark, to_char(OPDate, 'YYYY/MM/DD')) FROM ORDERH WHERE CheckNo = '" & lsCheckNo & "'"))
        Assert.Equal("補帳完成後,請到[帳務查詢]作業中執行[重轉DD檔] ", Harness.Texts.Last)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Table 補帳: a date that is not before the business day gets the code's message.
    <Fact>
    Public Sub LateBillEntryNeedsAnEarlierDay()
        UndoTable("補帳")
        Dim lvForm = Harness.OrderScreen()
        PickTable("補帳")
        lvForm.cmdTbl.PerformClick()
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        Harness.Reply(Of frmDate)("OK", pvFill:=Sub(f) f.calDate.SetDate(CDate(gOPDate)))
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("補帳日期錯誤 ", Harness.Texts(1))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Menu item 發票重開: the invoice of a paid bill is voided and its items come back for a
    ' new invoice; 收款 issues the next number for them.
    <Fact>
    Public Sub InvoiceReissued()
        PaperSettings()
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key("")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsFirst = Harness.LastCheck("CheckNo")
        Harness.ClickButton(lvForm.pnlMenu, "發票")
        Harness.Key("ZX00000001")
        Harness.Reply(Of frmSure)("是")
        Harness.ClickButton(lvForm.pnlMenu, "發票重開")
        Assert.Equal("X", Harness.Scalar("SELECT DelMark FROM INVOICE WHERE InvNo = 'ZX00000001'"))
        Assert.Equal("牛肉麵", lvForm.fgTmp(1, 1) & "")
        Assert.Equal(Drawing.Color.Coral, lvForm.lblTitle.BackColor)
        lvForm.cmdShowCheck.PerformClick()
        Harness.Key("")
        Harness.Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Contains("發票號碼:ZX00000001", Harness.Texts(1))
        Assert.Equal("180.00", Harness.Scalar("SELECT InvAmt FROM INVOICE WHERE InvNo = 'ZX00000002'") & "")
        Assert.Contains("總計 180", Harness.Printed("INV_LPT6_ZX00000002_*"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 發票重開: a number that is not 10 characters gets the code's message.
    <Fact>
    Public Sub InvoiceReissueNeedsTenCharacters()
        Dim lvForm = Harness.OrderScreen()
        Harness.ClickButton(lvForm.pnlMenu, "發票")
        Harness.Key("ZX1")
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "發票重開")
        Assert.Equal("輸入號碼錯誤:ZX1 ", Harness.Texts(0))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Opens the order screen modally (POSOrder, table service) on the sent order G12T-1 (牛肉麵 x 2)
    ' and runs pvSteps on it; the screen is left afterwards.
    Private Sub OnTable(ByVal pvSteps As Action(Of fmAP03))
        gsTableService = "Y"
        UndoTable("G12T")
        Harness.Undo("DELETE FROM TBLINFO WHERE TblName = 'G12T'")
        goFC.Execute("INSERT INTO TBLINFO (AreaNo, TblNo, TblName, SeqCount) VALUES (3, 9, 'G12T', 1)")
        goFC.Execute("INSERT INTO ORDERH (OrderPID, TblName, TblSeq, AreaNo, TblNo, OrderAmt, CustTotal, OrderDate) VALUES ('G12T-1', 'G12T', 1, 3, 9, 360, 2, current_date)")
        goFC.Execute("INSERT INTO ORDERI (OrderPID, TblName, TblSeq, TypeNo, ItemName, Qty, Price, Amt, OrderDate, OrderTime, DelMark) VALUES ('G12T-1', 'G12T', 1, 1, '牛肉麵', 2, 180, 360, current_date, '12:00', '')")
        Dim lvForm = Harness.Forms.fmAP03
        Harness.Answer(Function(f)
                           If f IsNot lvForm OrElse Not f.Visible Then Return False
                           f.BeginInvoke(Sub()
                                             pvSteps(lvForm)
                                             lvForm.DialogResult = DialogResult.Cancel
                                         End Sub)
                           Return True
                       End Function)
        lvForm.POSOrder("3", "9", "G12T", 1)
    End Sub

    ' Table service: 印帳單 prints the bill of the open table before it is paid.
    <Fact>
    Public Sub BillPrintedBeforePaying()
        Harness.Setting("AP7", "KP", "BillPrinter", "TM88")
        Dim lbVisible As Boolean
        OnTable(Sub(f)
                    f.cmdShowCheck.PerformClick()
                    lbVisible = f.cmdPrintCheck.Visible
                    f.cmdPrintCheck.PerformClick()
                End Sub)
        Assert.True(lbVisible)
        Dim lsCheckNo = Harness.Scalar("SELECT CheckNo FROM ORDERH WHERE OrderPID = 'G12T-1'") & ""
        Assert.Equal("360.00|", Harness.Scalar("SELECT concat_ws('|', CheckAmt, BillTime) FROM OCHECK WHERE CheckNo = '" & lsCheckNo & "'"))
        Dim lsBill = Harness.Printed("*", lsCheckNo)
        Assert.Contains("牛肉麵", lsBill)
        Assert.Contains("360", lsBill)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Menu item 問卷網址 prints the questionnaire QR of the open table.
    <Fact>
    Public Sub QuestionnaireQrPrinted()
        Harness.Setting("AP7", "KP", "BillPrinter", "TM88")
        OnTable(Sub(f)
                    Harness.ClickButton(f.pnlMenu, "發票")
                    Harness.ClickButton(f.pnlMenu, "問卷網址")
                End Sub)
        Dim lsSlip = Harness.Printed("*", "問卷網址")
        Assert.Contains("桌號:G12T-1", lsSlip)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' 問卷網址 with no table open gets the code's message.
    <Fact>
    Public Sub QuestionnaireNeedsATable()
        Dim lvForm = Harness.OrderScreen()
        Harness.ClickButton(lvForm.pnlMenu, "發票")
        Harness.Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "問卷網址")
        Assert.Equal("請先開桌 ", Harness.Texts(0))
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
