Imports System.IO
Imports Xunit

' Points, stored value and tickets run by pay item name or setting, and the bill voids that give
' them back: TH點數抵扣 (CustApp TAIHU / BELLAZO), the OCBS items (TKAPID OCBS), 點數抵扣 on the
' stored-value card machine (SVCTYPE) and its reversal in the DRADAVEX void, VoidTK.
Public Class PointTests
    Implements IDisposable

    Private ReadOnly msCustApp As String = gvCustApp
    Private ReadOnly msSVC() As String = {AP03.bmSVC.gvSVCTYPE, bmVIP.SVC_DIR, bmVIP.gvSVC_CardAmtID, bmVIP.gvSVC_CouponID}

    Public Sub New()
        Harness.Init()
    End Sub

    ' Each test ends with the order screen closed, so the next one starts on a new one.
    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
        gvCustApp = msCustApp
        AP03.bmSVC.gvSVCTYPE = msSVC(0) : bmVIP.SVC_DIR = msSVC(1) : bmVIP.gvSVC_CardAmtID = msSVC(2) : bmVIP.gvSVC_CouponID = msSVC(3)
        Harness.Forms.fmAP03.Dispose()
    End Sub

    ' fgTmp columns: 1 item name, 4 amount, 10 the line note (fmAP03 FGTMP_ItemNote)
    Private Function LastRow(ByVal pvForm As fmAP03) As String
        Dim liRow As Integer = pvForm.fgTmp.Rows - 1
        Return pvForm.fgTmp(liRow, 1) & "|" & ValFS(pvForm.fgTmp(liRow, 4) & "") & "|" & pvForm.fgTmp(liRow, 10)
    End Function

    ' The stored-value card machine (SVCTYPE, its folder SVC_DIR) with this card on its reader
    ' ("Balance,Points"); SwitchOnSVC starts it for one transaction.
    Private Sub SVCCard(ByVal psCard As String, ByVal psBalance As String)
        Harness.Param("SVCTYPE", "Y")
        File.WriteAllText(FSPath("C:\SVC\SVC.cards"), psCard & "=" & psBalance & vbCrLf)
    End Sub

    Private Sub SwitchOnSVC()
        Process.Start("mono", """" & FSPath("C:\SVC\SVC.exe") & """ 20")
    End Sub

    Private Function SVCBalance() As String
        Return File.ReadAllText(FSPath("C:\SVC\SVC.cards")).Trim
    End Function

    ' A bill of 180 paid today, its number the test's own, with this member.
    Private Function Bill(ByVal psVIP As String) As String
        Dim lsCheck As String = Harness.NewKey("PT")
        goFC.Execute("INSERT INTO OCHECK (CheckNo, CheckDate, BillTime, CustTotal, OrderAmt, CheckAmt, CashAmt, VIPNo, POSID, UserID)" &
             " VALUES ('" & lsCheck & "', " & goFC.QuotDate(gOPDate) & ", '12:00', 1, 180, 180, 180, '" & psVIP & "', '" & gPOSID & "', 'ADMIN')")
        Harness.Undo("DELETE FROM OCHECK WHERE CheckNo = '" & lsCheck & "'")
        Return lsCheck
    End Function

    ' 帳單作廢 of the check on the after-sale screen (Harness.QueryScreen), its dialogs answered as queued.
    Private Sub VoidBill(ByVal pvQuery As fmOPQuery, ByVal psCheck As String)
        Harness.SelectRow(pvQuery.fg1, psCheck, 3)
        pvQuery.cmdDelete.PerformClick()
        pvQuery.Dispose()
        Assert.Equal("X", Harness.Scalar("SELECT DelMark FROM OCHECK WHERE CheckNo = '" & psCheck & "'"))
    End Sub

    ' Under CustApp TAIHU, TH點數抵扣 without a member opens the member box (TH QUERYVIP): an
    ' unknown member is refused; a known one pays with points the KPType rate (10%) of the bill (TH DEDUCT).
    <Fact>
    Public Sub THPointDeduction()
        gvCustApp = "TAIHU"
        Dim lsVIP As String = Harness.NewKey("1"), lsUnknown As String = Harness.NewKey("2")
        Harness.CTKMember(lsVIP, "會員TH", 100)
        Dim lvForm = Harness.Checkout("牛肉麵")
        Harness.Key(lsUnknown)
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "TH點數抵扣")
        Assert.Equal("member not found " & lsUnknown, Harness.Texts(0).Trim)
        Assert.Equal("", lvForm.lblVipNo.Text)
        Harness.Key(lsVIP)
        Harness.Reply(Of frmMsg)("確定")
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "TH點數抵扣")
        Assert.Contains("會員編號:" & lsVIP & vbCrLf & "姓名:會員TH" & vbCrLf & "點數:100", Harness.Texts(1))
        Assert.Contains("合計:180, 可折抵:18", Harness.Texts(2))
        Assert.Equal("TH點數抵扣|-18|", LastRow(lvForm))
        Assert.Contains(lsVIP & "=會員TH,82", Harness.CTKState("CTK.members"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Under CustApp BELLAZO, 帳單作廢 gives the bill's member the points of its TH點數抵扣
    ' lines back (TH VOID).
    <Fact>
    Public Sub BellazoVoidGivesTHPointsBack()
        gvCustApp = "BELLAZO"
        Dim lsVIP As String = Harness.NewKey("1")
        Harness.CTKMember(lsVIP, "會員TH", 82)
        Dim lsCheck As String = Bill(lsVIP)
        goFC.Execute("INSERT INTO ORDERI (OrderPID, TypeNo, ItemName, Qty, Price, Amt, RefCheckNo) VALUES ('" & lsCheck & "', 901, 'TH點數抵扣', 1, 0, -18, '" & lsCheck & "')")
        Harness.Undo("DELETE FROM ORDERI WHERE RefCheckNo = '" & lsCheck & "'")
        Dim lvQuery = Harness.QueryScreen()
        Harness.Reply(Of frmSure)("是", "確定要作廢嗎?")
        VoidBill(lvQuery, lsCheck)
        Assert.Contains(lsVIP & "=會員TH,100", Harness.CTKState("CTK.members"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' With TKAPID OCBS, OCBS儲值折抵 (CASHDIST ...,1) takes the member's stored amount and
    ' leaves its points, OCBS儲值累點 (GETPOINT: 1 point per 100 of the typed amount) adds the amount
    ' to it, and OCBS點數抵扣 (REDEEM of the scanned point code) takes points; an amount above the
    ' stored one and points above the member's are refused.
    <Fact>
    Public Sub OCBSStoredValueAndPoints()
        Harness.Param("TKAPID", "OCBS")
        Dim lsVIP As String = Harness.NewKey("OC")
        Harness.CTKMember(lsVIP, "會員OC", 100, ",,40")
        Dim lvForm = Harness.Checkout("牛肉麵")
        lvForm.lblVipNo.Text = lsVIP
        Harness.Key("30")
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "OCBS儲值折抵")
        Assert.Contains("剩餘金額:10", Harness.Texts(0))
        Assert.Equal("OCBS儲值折抵|-30|", LastRow(lvForm))
        Harness.Key("20")
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "OCBS儲值折抵")
        Assert.Equal("amount not enough: 10", Harness.Texts(1).Trim)
        Harness.Key("500")
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "OCBS儲值累點")
        Assert.Contains("本次新增點數:5" & vbCrLf & "累計點數:105", Harness.Texts(2))
        Assert.Equal("OCBS儲值累點|500|", LastRow(lvForm))
        Harness.Key(lsVIP)
        Harness.Key("2")
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "OCBS點數抵扣")
        Assert.Contains("剩餘點數:103", Harness.Texts(3))
        Assert.Equal("OCBS點數抵扣|-100|", LastRow(lvForm))
        Harness.Key(lsVIP)
        Harness.Key("200")
        Harness.Reply(Of frmMsg)("確定")
        Harness.PayItem(lvForm, "OCBS點數抵扣")
        Assert.Equal("points not enough: 103", Harness.Texts(4).Trim)
        Assert.Contains(lsVIP & "=會員OC,103,,510", Harness.CTKState("CTK.members"))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' With SVCTYPE, 點數抵扣 takes the typed points from the card on the stored-value card
    ' machine (SVC 71), logs them (VCARDLOG 71) and makes the card the member; points above the
    ' card's are refused by the machine (51) and, the user not going on, nothing is added.
    <Fact>
    Public Sub SVCPointDeduction()
        Dim lsCard As String = Harness.NewKey("SV")
        SVCCard(lsCard, "1000,50")
        Dim lvForm = Harness.Checkout("牛肉麵")
        Dim liRows As Integer = lvForm.fgTmp.Rows
        SwitchOnSVC()
        Harness.Key("80")
        Harness.Reply(Of frmMsg)("確定")
        Harness.Reply(Of frmSure)("否")
        Harness.Click(Of frmNumKey)("取消")
        Harness.PayItem(lvForm, "點數抵扣")
        Assert.Equal("卡機交易失敗:51 餘額不足", Harness.Texts(0).Trim)
        Assert.Equal(liRows, lvForm.fgTmp.Rows)
        SwitchOnSVC()
        Harness.Key("30")
        Harness.PayItem(lvForm, "點數抵扣")
        Assert.Equal("點數抵扣|-30|", LastRow(lvForm))
        Assert.Equal(lsCard, lvForm.lblVipNo.Text)
        Assert.Equal(lsCard & "=1000,20", SVCBalance())
        Assert.Equal(1, CInt(Harness.Scalar("SELECT COUNT(*) FROM VCARDLOG WHERE TxnType = '71' AND CardNo = '" & lsCard & "' AND TxnAmt = 30 AND TxnPoint = 20")))
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Under CustApp DRADAVEX, 帳單作廢 of a bill paid by 儲值抵扣 (SVC 81) and LINE Pay
    ' (PayAmt2) reverses the deduction on the machine by the ROC it answered (SVC 82): the card's
    ' balance is back.
    <Fact>
    Public Sub DradavexVoidReversesStoredValue()
        gvCustApp = "DRADAVEX"
        Dim lsCard As String = Harness.NewKey("SV")
        SVCCard(lsCard, "1000,0")
        Harness.CTKMember(lsCard, "會員SV", 0)
        Dim lvForm = Harness.Checkout("牛肉麵")
        SwitchOnSVC()
        Harness.Key("100")
        Harness.PayItem(lvForm, "儲值抵扣")
        lvForm.cmdPayAmt2.PerformClick()
        Harness.Key(Harness.NewKey("LP"))
        ' the member's sale is uploaded (UPLOADTX) after its type query, which ends CTK.exe (taskkill) unwaited
        Harness.Reply(Of frmMsg)("確定", "無會員類型標示", Sub(f) Harness.TaskkillDone())
        Harness.Reply(Of frmMsg)("確定", "上傳會員交易明細成功")
        lvForm.cmdCheck.PerformClick()
        Application.DoEvents()
        Assert.Equal(lsCard & "=900,0", SVCBalance())
        Dim lsCheck As String = Harness.Scalar("SELECT RefCheckNo FROM VCARDLOG WHERE TxnType = '81' AND CardNo = '" & lsCard & "'") & ""
        SwitchOnSVC()
        Dim lvQuery = Harness.QueryScreen()
        Harness.Reply(Of frmSure)("是", "即將發動自動沖正與作廢")
        Harness.Reply(Of frmSure)("是", "有儲值卡付款作業")
        Harness.Reply(Of frmMsg)("確定", "交易取消上傳成功")
        VoidBill(lvQuery, lsCheck)
        Assert.Equal(lsCard & "=1000,0", SVCBalance())
        Assert.Equal(1000D, CDec(Harness.Scalar("SELECT TxnPoint FROM VCARDLOG WHERE TxnType = '82' AND RefCheckNo = '" & lsCheck & "'")))
        Assert.EndsWith("作廢", Harness.Scalar("SELECT Remark FROM VCARDLOG WHERE TxnType = '81' AND CardNo = '" & lsCard & "'") & "")
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' With VoidTK = Y, 帳單作廢 first takes back the use of the bill's redeemed tickets
    ' (VCARDLOG 票券核銷, CTK VOIDTK): the ticket can be used again and its log row is reversed.
    <Fact>
    Public Sub VoidTKGivesTicketBack()
        Harness.Param("VoidTK", "Y")
        Dim lsTK As String = Harness.NewKey("TK")
        Harness.CTKTicket(lsTK, "P003,100,used,票券")
        Dim lsCheck As String = Bill("")
        goFC.Execute("INSERT INTO VCARDLOG (RefCheckNo, TxnType, CardNo, TxnPoint, TxnDate, POSID, Remark) VALUES ('" & lsCheck & "', '票券核銷', '" & lsTK & "', 1, " & goFC.QuotDate(gOPDate) & ", '" & gPOSID & "', '    ')")
        Harness.Undo("DELETE FROM VCARDLOG WHERE RefCheckNo = '" & lsCheck & "'")
        Dim lvQuery = Harness.QueryScreen()
        Harness.Reply(Of frmSure)("是", "確定要作廢嗎?")
        VoidBill(lvQuery, lsCheck)
        Assert.Contains(lsTK & "=P003,100,sold,票券", Harness.CTKState("CTK.tickets"))
        Assert.Equal("已沖正", Harness.Scalar("SELECT POSID FROM VCARDLOG WHERE RefCheckNo = '" & lsCheck & "'"))
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
