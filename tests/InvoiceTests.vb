Imports Xunit

' Invoices, tenders and bill slips on the order screen fmAP03: JOBS.md part C, jobs 24, 25, 30-32
' (the parts CheckoutTests leaves: e-invoice, invoice dialogs, other tenders, special invoices).
Public Class InvoiceTests
    Implements IDisposable

    Private ReadOnly mvMsgs As New List(Of String)
    Private ReadOnly mvSaved As New List(Of String())
    Private ReadOnly mvUndo As New List(Of String)
    Private ReadOnly msInvE As String = gvInvE
    Private ReadOnly msCustApp As String = gvCustApp
    Private ReadOnly msTS As String = gsTableService
    Private mbDone As Boolean = False

    Public Sub New()
        Harness.Init()
        Harness.Unexpected.Clear()
        Harness.Forms.fmAP03 = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mbDone = True
        Dim ldEnd = Now.AddMilliseconds(300)
        Do While Now < ldEnd
            Application.DoEvents()
        Loop
        For Each lsSQL In mvUndo
            goFC.Execute(lsSQL)
        Next
        For Each lvKey In mvSaved
            If lvKey(3) Is Nothing Then DeleteSetting(lvKey(0), lvKey(1), lvKey(2)) Else SaveSetting(lvKey(0), lvKey(1), lvKey(2), lvKey(3))
        Next
        gvInvE = msInvE
        gvCustApp = msCustApp
        gsTableService = msTS
        Harness.Forms.fmAP03 = Nothing
        Harness.Forms.fmInvE = Nothing
        Harness.Forms.fmInvSet = Nothing
    End Sub

    Private Sub Setting(ByVal psApp As String, ByVal psSection As String, ByVal psKey As String, ByVal psValue As String)
        Dim lsOld As String = GetSetting(psApp, psSection, psKey, Chr(0))
        mvSaved.Insert(0, {psApp, psSection, psKey, If(lsOld = Chr(0), Nothing, lsOld)})
        SaveSetting(psApp, psSection, psKey, psValue)
    End Sub

    Private Sub Param(ByVal psID As String, ByVal psValue As String)
        Dim lvOld = Harness.Scalar("SELECT ParamValue FROM xxPARAM WHERE ParamID = '" & psID & "'")
        mvUndo.Insert(0, If(lvOld Is Nothing, "DELETE FROM xxPARAM WHERE ParamID = '" & psID & "'",
                            "UPDATE xxPARAM SET ParamValue = '" & lvOld & "' WHERE ParamID = '" & psID & "'"))
        goFC.Execute("INSERT INTO xxPARAM (ParamID, ParamValue) VALUES ('" & psID & "', '" & psValue & "') ON CONFLICT (ParamID) DO UPDATE SET ParamValue = EXCLUDED.ParamValue")
    End Sub

    ' Queues: the next visible form of type T has its text recorded, pvFill run on it, then this button clicked.
    Private Sub Reply(Of T As Form)(ByVal psButton As String, Optional ByVal pvFill As Action(Of T) = Nothing)
        Harness.Answer(Function(f)
                           If mbDone Then Return True
                           If TypeOf f IsNot T OrElse Not f.Visible Then Return False
                           mvMsgs.Add(Harness.AllText(f))
                           If pvFill IsNot Nothing Then pvFill(CType(f, T))
                           Dim lvButton = Harness.FindButton(f, psButton)
                           f.BeginInvoke(Sub() lvButton.PerformClick())
                           Return True
                       End Function)
    End Sub

    ' Queues: the next frmNumKey / frmANumKey gets psValue typed and OK.
    Private Sub Type(ByVal psValue As String)
        Harness.Answer(Function(f)
                           If mbDone Then Return True
                           If Not f.Visible Then Return False
                           If TypeOf f Is frmNumKey Then
                               CType(f, frmNumKey).txtInput.Text = psValue
                               mvMsgs.Add(Harness.AllText(f))
                               CType(f, frmNumKey).cmdOK.PerformClick()
                           ElseIf TypeOf f Is frmANumKey Then
                               CType(f, frmANumKey).txtInput.Text = psValue
                               mvMsgs.Add(Harness.AllText(f))
                               CType(f, frmANumKey).cmdOK.PerformClick()
                           Else
                               Return False
                           End If
                           Return True
                       End Function)
    End Sub

    Private Function Order(ParamArray psItems() As String) As fmAP03
        Dim lvForm = Harness.Forms.fmAP03
        lvForm.Show()
        Application.DoEvents()
        For Each lsItem In psItems
            Harness.ClickButton(lvForm.pnlMenu, lsItem)
        Next
        Return lvForm
    End Function

    Private Function LastCheck(ByVal psCols As String) As String
        Return Harness.Scalar("SELECT concat_ws('|', " & psCols & ") FROM OCHECK ORDER BY RNo DESC LIMIT 1") & ""
    End Function

    Private Function Printed(ByVal psPattern As String) As String
        Dim lsFile = IO.Directory.GetFiles(gPrintDir, psPattern).OrderByDescending(Function(s) IO.File.GetLastWriteTime(s)).FirstOrDefault()
        Return If(lsFile Is Nothing, "", IO.File.ReadAllText(lsFile))
    End Function

    ' The e-invoice (BK3\IP, AP7 printer T70E2) with numbers YY00000001-50 and the upload folder
    ' C:\InvE_T; set before the order screen is made.
    Private Function EInvoiceSettings() As String
        Dim lsDir = FSPath("C:\InvE_T")
        If IO.Directory.Exists(lsDir) Then IO.Directory.Delete(lsDir, True)
        IO.Directory.CreateDirectory(lsDir)
        gvInvE = "Y"
        Setting("BK3", "IP", "PrintInvoice", "Y")
        Setting("BK3", "IP", "InvPrintType", "T70E2")
        Setting("BK3", "IP", "InvPrintPort", "LPT7")
        Setting("BK3", "IP", "InvE_Dir", "C:\InvE_T")
        Setting("BK3", "IP", "InvTerm", "")
        Setting("BK3", "IP", "NextInvNo", "YY00000001")
        Setting("BK3", "IP", "MaxInvNo", "YY00000050")
        Setting("BK3", "IP", "LastInvNo", "")
        Setting("BK3", "IP", "NextBENo", "YY00000051,YY00000100,")
        Setting("BK3", "IP", "DailyCheck_InvE", gOPDate)
        Setting("AP7", "IP", "InvE_AP7", "Y")
        mvUndo.Add("DELETE FROM INVOICE WHERE InvNo LIKE 'YY%'")
        mvUndo.Add("DELETE FROM INVE WHERE InvNo LIKE 'YY%'")
        For Each lsFile In IO.Directory.GetFiles(gPrintDir, "INV_LPT7_*")
            IO.File.Delete(lsFile)
        Next
        Return lsDir
    End Function

    ' Jobs 30 and 25: 發票設定 takes a mobile carrier in fmInvE; 收款 issues the e-invoice: INVOICE
    ' and INVE rows, the upload file for InvPost, invLast.txt, the next number, the carrier slip.
    <Fact>
    Public Sub EInvoiceWithCarrier()
        Dim lsDir = EInvoiceSettings()
        Dim lvForm = Order("牛肉麵", "排骨飯")
        Assert.True(lvForm.chkPrintInv.Checked)
        lvForm.cmdShowCheck.PerformClick()
        Reply(Of fmInvE)("確認", Sub(f) f.txtCarrierCode.Text = "/abc1234")
        lvForm.cmdInvSet.PerformClick()
        Assert.Equal("/ABC1234|0", Harness.Forms.fmInvE.txtCarrierCode.Text & "|" & Harness.Forms.fmInvE.mvCarrierType)
        Type("")
        Reply(Of frmSure)("是")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|330.00", Harness.Scalar("SELECT concat_ws('|', CheckNo, InvAmt) FROM INVOICE WHERE InvNo = 'YY00000001'"))
        Dim lsHead = Harness.Scalar("SELECT LineText FROM INVE WHERE InvNo = 'YY00000001' AND LineType = 'H'") & ""
        Assert.Contains("|" & lsCheckNo & "||0|/ABC1234||", lsHead)
        Assert.Equal(2L, Harness.Scalar("SELECT count(*) FROM INVE WHERE InvNo = 'YY00000001' AND LineType = 'I'"))
        Dim lsUpload = IO.File.ReadAllLines(IO.Path.Combine(lsDir, "ADD", "YY00000001.txt"))
        Assert.Contains("," & lsCheckNo & ",,/ABC1234,", lsUpload(0))
        Assert.Contains("牛肉麵,1,180,180,1", lsUpload(1))
        Assert.Equal("YY00000002", GetSetting("BK3", "IP", "NextInvNo", ""))
        Assert.StartsWith("YY00000002,YY00000001,", IO.File.ReadAllText(IO.Path.Combine(lsDir, "invLast.txt")))
        Dim lsSlip = Printed("INV_LPT7_YY00000001_CARRIER_*")
        Assert.Contains("載具 0 /ABC1234", lsSlip)
        Assert.Contains("總計 330", lsSlip)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 24: a pay-type button (銀聯卡, pay type 5) with nothing paid yet takes the whole bill
    ' without the keypad; 收款 saves it under that pay type.
    <Fact>
    Public Sub PayTypeButtonTakesTheBill()
        Dim lvForm = Order("排骨飯")
        lvForm.cmdShowCheck.PerformClick()
        lvForm.cmdPayAmt5.PerformClick()
        Assert.Equal("150", lvForm.lblPayAmt5.Text)
        Assert.Equal("", lvForm.lblCashAmt.Text)
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("150.00|0.00|5", LastCheck("CheckAmt, CashAmt, PayType"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 24: cash 100 and 銀聯卡 200 on a bill of 150; the overpayment is declined and the code
    ' asks to check the amounts.
    <Fact>
    Public Sub OverpaymentDeclined()
        Dim lvForm = Order("排骨飯")
        lvForm.cmdShowCheck.PerformClick()
        Dim lsLast = LastCheck("CheckNo")
        Type("100")
        lvForm.cmdCashAmt.PerformClick()
        Type("200")
        lvForm.cmdPayAmt5.PerformClick()
        Reply(Of frmSure)("否")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("付款金額大於應收金額, 是否自動調整為溢收? ", mvMsgs(2))
        Assert.Equal("請檢查金額設定後重試 ", mvMsgs(3))
        Assert.Equal(lsLast, LastCheck("CheckNo"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 24: with UsePayExt the 其他付款 button picks a pay type (code 5 and up) for the whole bill.
    <Fact>
    Public Sub PayExtTakesTheBill()
        Param("UsePayExt", "Y")
        Dim lvForm = Order("雞腿飯")
        lvForm.cmdShowCheck.PerformClick()
        Reply(Of frmCombo)("OK")
        lvForm.cmdPayExt.PerformClick()
        Assert.Equal("銀聯卡", lvForm.lblPayExt.Text)
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("160.00|0.00|5", LastCheck("CheckAmt, CashAmt, PayType"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' The paper invoice (BK3\IP, printer RP420 on LPT6) numbered from ZX00000001.
    Private Sub PaperSettings()
        Setting("BK3", "IP", "PrintInvoice", "Y")
        Setting("BK3", "IP", "InvPrintType", "RP420")
        Setting("BK3", "IP", "InvPrintPort", "LPT6")
        Setting("BK3", "IP", "NextInvNo", "ZX00000001")
        Setting("BK3", "IP", "MaxInvNo", "ZX00000050")
        mvUndo.Add("DELETE FROM INVOICE WHERE InvNo LIKE 'ZX%'")
        For Each lsFile In IO.Directory.GetFiles(gPrintDir, "INV_LPT6_*")
            IO.File.Delete(lsFile)
        Next
    End Sub

    ' Job 30: menu item 統編輸入 takes the buyer's tax ID, 發票設定 (fmInvSet) an invoice amount
    ' other than the bill's; 收款 issues the paper invoice with both.
    <Fact>
    Public Sub PaperInvoiceAmountAndTaxId()
        PaperSettings()
        Dim lvForm = Order("牛肉麵")
        Harness.ClickButton(lvForm.pnlMenu, "發票")
        Type("12345675")
        Harness.ClickButton(lvForm.pnlMenu, "統編輸入")
        Assert.Equal("12345675", lvForm.lblInvBNo.Text)
        lvForm.cmdShowCheck.PerformClick()
        Reply(Of fmInvSet)("確認", Sub(f) f.txtInvAmt.Text = "100")
        lvForm.cmdInvSet.PerformClick()
        Type("")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|180.00", LastCheck("CheckNo, CheckAmt"))
        Assert.Equal(lsCheckNo & "|12345675|100.00", Harness.Scalar("SELECT concat_ws('|', CheckNo, BNo, InvAmt) FROM INVOICE WHERE InvNo = 'ZX00000001'"))
        Dim lsInv = Printed("INV_LPT6_ZX00000001_*")
        Assert.Contains("買方 12345675", lsInv)
        Assert.Contains("總計 100", lsInv)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 30: 統編輸入 refuses 00000000 with the code's message.
    <Fact>
    Public Sub ZeroTaxIdRefused()
        Dim lvForm = Order()
        Harness.ClickButton(lvForm.pnlMenu, "發票")
        Type("00000000")
        Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "統編輸入")
        Assert.Equal("統編號檢查錯誤:00000000 ", mvMsgs(1))
        Assert.Equal("", lvForm.lblInvBNo.Text)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 30: with 列印發票 unticked the bill is paid without an invoice.
    <Fact>
    Public Sub NoInvoiceWhenUnticked()
        PaperSettings()
        Dim lvForm = Order("炒青菜")
        lvForm.cmdShowCheck.PerformClick()
        lvForm.chkPrintInv.Checked = False
        Type("")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|80.00", LastCheck("CheckNo, CheckAmt"))
        Assert.Equal(0L, Harness.Scalar("SELECT count(*) FROM INVOICE WHERE CheckNo = '" & lsCheckNo & "'"))
        Assert.Equal("ZX00000001", GetSetting("BK3", "IP", "NextInvNo", ""))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 25 (IXLATO with InputCustType): 收款 asks for the customer type (fmPickBtn); the code of the
    ' picked type is saved as CustCount04.
    <Fact>
    Public Sub CustomerTypePicked()
        gvCustApp = "IXLATO"
        Param("InputCustType", "Y")
        Dim lvForm = Order("排骨飯")
        lvForm.cmdShowCheck.PerformClick()
        Reply(Of fmPickBtn)("一般")
        Type("")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("150.00|1", LastCheck("CheckAmt, CustCount04"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 25: leaving the customer-type pick stops the payment with the code's message.
    <Fact>
    Public Sub CustomerTypeRequired()
        gvCustApp = "IXLATO"
        Param("InputCustType", "Y")
        Dim lvForm = Order("排骨飯")
        lvForm.cmdShowCheck.PerformClick()
        Dim lsLast = LastCheck("CheckNo")
        Reply(Of fmPickBtn)("離開")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("必需輸入客層!! ", mvMsgs(1))
        Assert.Equal(lsLast, LastCheck("CheckNo"))
        Assert.True(lvForm.Enabled)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Queues: the next floor map picks the table psName (area 3 發票), or is left when psName is "".
    Private Sub PickTable(ByVal psName As String)
        Harness.Answer(Function(f)
                           If mbDone Then Return True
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
        mvUndo.Add("DELETE FROM ORDERI WHERE TblName = '" & psName & "'")
        mvUndo.Add("DELETE FROM ORDERH WHERE TblName = '" & psName & "'")
        mvUndo.Add("UPDATE TBLINFO SET SeqCount = 0 WHERE TblName = '" & psName & "'")
    End Sub

    ' Job 31, table 預開發票: one item is sold and invoiced at once (OCHECK, ORDERH, ORDERI, INVOICE).
    <Fact>
    Public Sub PreIssuedInvoice()
        PaperSettings()
        UndoTable("預開發票")
        Dim lvForm = Order()
        PickTable("預開發票")
        lvForm.cmdTbl.PerformClick()
        Assert.Equal("預開發票", lvForm.cmdTbl.Text)
        Harness.ClickButton(lvForm.pnlMenu, "排骨飯")
        Reply(Of frmSure)("是")
        PickTable("")
        lvForm.cmdShowCheck.PerformClick()
        Assert.StartsWith("請確認要預開1張發票," & vbCrLf & "品項: 排骨飯", mvMsgs(0))
        Dim lsCheckNo = LastCheck("CheckNo")
        Assert.Equal(lsCheckNo & "|150.00|150.00", LastCheck("CheckNo, CheckAmt, CashAmt"))
        Assert.Equal("排骨飯|150.00|補單", Harness.Scalar("SELECT concat_ws('|', ItemName, Amt, KPort) FROM ORDERI WHERE RefCheckNo = '" & lsCheckNo & "'"))
        Assert.Equal(lsCheckNo & "|150.00", Harness.Scalar("SELECT concat_ws('|', CheckNo, InvAmt) FROM INVOICE WHERE InvNo = 'ZX00000001'"))
        Assert.Contains("總計 150", Printed("INV_LPT6_ZX00000001_*"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 31, table 預開發票: more than one item gets the code's message.
    <Fact>
    Public Sub PreIssuedInvoiceOneItemOnly()
        Dim lvForm = Order()
        PickTable("預開發票")
        lvForm.cmdTbl.PerformClick()
        Harness.ClickButton(lvForm.pnlMenu, "排骨飯")
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        Reply(Of frmMsg)("確定")
        lvForm.cmdShowCheck.PerformClick()
        Assert.Equal("預開發票只能點選單一品項.. ", mvMsgs(0))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 31, table 補開發票 on the floor map (table service): an invoice for a typed tax ID and amount.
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
            Type("12345675")
            Type("500")
            Harness.FindButton(lvMap, "補開發票").PerformClick()
            Dim lsCheckNo = LastCheck("CheckNo")
            Assert.Equal("補開發票:500", Harness.Scalar("SELECT Remark FROM ORDERI WHERE RefCheckNo = '" & lsCheckNo & "'"))
            Assert.Equal(lsCheckNo & "|12345675|500.00", Harness.Scalar("SELECT concat_ws('|', CheckNo, BNo, InvAmt) FROM INVOICE WHERE InvNo = 'ZX00000001'"))
            Assert.Contains("總計 500", Printed("INV_LPT6_ZX00000001_*"))
            Assert.Empty(Harness.Unexpected)
        Finally
            lvMap.Dispose()
        End Try
    End Sub

    ' Job 31, table 補開發票: a tax ID that is not 8 digits gets the code's message.
    <Fact>
    Public Sub BackDatedInvoiceShortTaxId()
        gsTableService = "Y"
        Dim lvMap = Harness.Forms.fmTblInfo
        Try
            lvMap.Show()
            lvMap.tabPage.SelectedIndex = 2
            Application.DoEvents()
            Type("1234")
            Reply(Of frmMsg)("確定")
            Harness.FindButton(lvMap, "補開發票").PerformClick()
            Assert.Equal("客戶統編必需輸入8碼 ", mvMsgs(1))
            Assert.Empty(Harness.Unexpected)
        Finally
            lvMap.Dispose()
        End Try
    End Sub

    ' Job 31, table 補帳: a bill of an earlier day is saved under that date with its own number (..AB0001).
    <Fact>
    Public Sub LateBillEntry()
        UndoTable("補帳")
        Dim lsDay = Format(CDate(gOPDate).AddDays(-1), "yyyy/MM/dd")
        Dim lvForm = Order()
        PickTable("補帳")
        lvForm.cmdTbl.PerformClick()
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        Reply(Of frmDate)("OK", Sub(f) f.calDate.SetDate(CDate(lsDay)))
        Reply(Of frmCombo)("OK")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsCheckNo = Harness.Scalar("SELECT CheckNo FROM ORDERH WHERE TblName = '補帳'") & ""
        Assert.Matches("^" & Format(CDate(lsDay), "yyMMdd") & "AB\d{4}$", lsCheckNo)
        Assert.Equal(lsDay & "|180.00", Harness.Scalar("SELECT concat_ws('|', to_char(CheckDate, 'YYYY/MM/DD'), CheckAmt) FROM OCHECK WHERE CheckNo = '" & lsCheckNo & "'"))
        Assert.Equal("補帳|" & lsDay, Harness.Scalar("SELECT concat_ws('|', Remark, to_char(OPDate, 'YYYY/MM/DD')) FROM ORDERH WHERE CheckNo = '" & lsCheckNo & "'"))
        Assert.Equal("補帳完成後,請到[帳務查詢]作業中執行[重轉DD檔] ", mvMsgs.Last)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 31, table 補帳: a date that is not before the business day gets the code's message.
    <Fact>
    Public Sub LateBillEntryNeedsAnEarlierDay()
        UndoTable("補帳")
        Dim lvForm = Order()
        PickTable("補帳")
        lvForm.cmdTbl.PerformClick()
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        Reply(Of frmDate)("OK", Sub(f) f.calDate.SetDate(CDate(gOPDate)))
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Equal("補帳日期錯誤 ", mvMsgs(1))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 31, menu item 發票重開: the invoice of a paid bill is voided and its items come back for a
    ' new invoice; 收款 issues the next number for them.
    <Fact>
    Public Sub InvoiceReissued()
        PaperSettings()
        Dim lvForm = Order("牛肉麵")
        lvForm.cmdShowCheck.PerformClick()
        Type("")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Dim lsFirst = LastCheck("CheckNo")
        Harness.ClickButton(lvForm.pnlMenu, "發票")
        Type("ZX00000001")
        Reply(Of frmSure)("是")
        Harness.ClickButton(lvForm.pnlMenu, "發票重開")
        Assert.Equal("X", Harness.Scalar("SELECT DelMark FROM INVOICE WHERE InvNo = 'ZX00000001'"))
        Assert.Equal("牛肉麵", lvForm.fgTmp(1, 1) & "")
        Assert.Equal(Drawing.Color.Coral, lvForm.lblTitle.BackColor)
        lvForm.cmdShowCheck.PerformClick()
        Type("")
        Reply(Of frmMsg)("確定")
        lvForm.cmdCheck.PerformClick()
        Assert.Contains("發票號碼:ZX00000001", mvMsgs(3))
        Assert.Equal("180.00", Harness.Scalar("SELECT InvAmt FROM INVOICE WHERE InvNo = 'ZX00000002'") & "")
        Assert.Contains("總計 180", Printed("INV_LPT6_ZX00000002_*"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 31, 發票重開: a number that is not 10 characters gets the code's message.
    <Fact>
    Public Sub InvoiceReissueNeedsTenCharacters()
        Dim lvForm = Order()
        Harness.ClickButton(lvForm.pnlMenu, "發票")
        Type("ZX1")
        Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "發票重開")
        Assert.Equal("輸入號碼錯誤:ZX1 ", mvMsgs(1))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Opens the order screen modally (POSOrder, table service) on the sent order G12T-1 (牛肉麵 x 2)
    ' and runs pvSteps on it; the screen is left afterwards.
    Private Sub OnTable(ByVal pvSteps As Action(Of fmAP03))
        gsTableService = "Y"
        UndoTable("G12T")
        mvUndo.Add("DELETE FROM TBLINFO WHERE TblName = 'G12T'")
        goFC.Execute("INSERT INTO TBLINFO (AreaNo, TblNo, TblName, SeqCount) VALUES (3, 9, 'G12T', 1)")
        goFC.Execute("INSERT INTO ORDERH (OrderPID, TblName, TblSeq, AreaNo, TblNo, OrderAmt, CustTotal, OrderDate) VALUES ('G12T-1', 'G12T', 1, 3, 9, 360, 2, current_date)")
        goFC.Execute("INSERT INTO ORDERI (OrderPID, TblName, TblSeq, TypeNo, ItemName, Qty, Price, Amt, OrderDate, OrderTime, DelMark) VALUES ('G12T-1', 'G12T', 1, 1, '牛肉麵', 2, 180, 360, current_date, '12:00', '')")
        Dim lvForm = Harness.Forms.fmAP03
        Harness.Answer(Function(f)
                           If mbDone Then Return True
                           If f IsNot lvForm OrElse Not f.Visible Then Return False
                           f.BeginInvoke(Sub()
                                             pvSteps(lvForm)
                                             lvForm.DialogResult = DialogResult.Cancel
                                         End Sub)
                           Return True
                       End Function)
        lvForm.POSOrder("3", "9", "G12T", 1)
    End Sub

    ' Job 32 (table service): 印帳單 prints the bill of the open table before it is paid.
    <Fact>
    Public Sub BillPrintedBeforePaying()
        Setting("AP7", "KP", "BillPrinter", "TM88")
        Dim lbVisible As Boolean
        OnTable(Sub(f)
                    f.cmdShowCheck.PerformClick()
                    lbVisible = f.cmdPrintCheck.Visible
                    f.cmdPrintCheck.PerformClick()
                End Sub)
        Assert.True(lbVisible)
        Dim lsCheckNo = Harness.Scalar("SELECT CheckNo FROM ORDERH WHERE OrderPID = 'G12T-1'") & ""
        Assert.Equal("360.00|", Harness.Scalar("SELECT concat_ws('|', CheckAmt, BillTime) FROM OCHECK WHERE CheckNo = '" & lsCheckNo & "'"))
        Dim lsBill = IO.Directory.GetFiles(gPrintDir).Select(Function(x) IO.File.ReadAllText(x)).LastOrDefault(Function(x) x.Contains(lsCheckNo))
        Assert.Contains("牛肉麵", lsBill)
        Assert.Contains("360", lsBill)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 32: menu item 問卷網址 prints the questionnaire QR of the open table.
    <Fact>
    Public Sub QuestionnaireQrPrinted()
        Setting("AP7", "KP", "BillPrinter", "TM88")
        Dim ldStart = Now.AddSeconds(-1)
        OnTable(Sub(f)
                    Harness.ClickButton(f.pnlMenu, "發票")
                    Harness.ClickButton(f.pnlMenu, "問卷網址")
                End Sub)
        Dim lsSlip = IO.Directory.GetFiles(gPrintDir).Where(Function(x) IO.File.GetLastWriteTime(x) > ldStart).Select(Function(x) IO.File.ReadAllText(x)).LastOrDefault(Function(x) x.Contains("問卷網址"))
        Assert.Contains("桌號:G12T-1", lsSlip)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Job 32: 問卷網址 with no table open gets the code's message.
    <Fact>
    Public Sub QuestionnaireNeedsATable()
        Dim lvForm = Order()
        Harness.ClickButton(lvForm.pnlMenu, "發票")
        Reply(Of frmMsg)("確定")
        Harness.ClickButton(lvForm.pnlMenu, "問卷網址")
        Assert.Equal("請先開桌 ", mvMsgs(0))
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
