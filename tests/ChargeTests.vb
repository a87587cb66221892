Imports Xunit

' The bill's charges on the order screen fmAP03.
Public Class ChargeTests
    Implements IDisposable

    Public Sub New()
        Harness.Init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
    End Sub

    ' 總額折價 adds a TD line taking 10% (code 90%) off the bill; a second one is refused, also at
    ' a table once the first has been sent (結帳 sends the lines).
    <Fact>
    Public Sub TotalDiscountLine()
        Dim lvForm = Harness.OrderScreen("牛肉麵", "排骨飯")
        lvForm.cmdTotalDO.Visible = True        ' hidden in the designer; nothing else shows it
        Harness.Pick(2)
        lvForm.cmdTotalDO.PerformClick()
        Assert.Equal("TD90", lvForm.fgTmp(3, 1) & "")
        Assert.Equal(-33D, CDec(lvForm.fgTmp(3, 4)))
        Assert.Equal("297", lvForm.lblOrderAmt.Text)
        Harness.Pick(2)
        Harness.Click(Of frmMsg)("確定")
        lvForm.cmdTotalDO.PerformClick()
        Assert.Contains("已作過總額折價", Harness.Forms.frmMsg.lblMsg.Text)
        lvForm = Harness.TableOrder("TD1", "131")
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        lvForm.cmdTotalDO.Visible = True
        Harness.Pick(2)
        lvForm.cmdTotalDO.PerformClick()
        lvForm.cmdShowCheck.PerformClick()
        lvForm.cmdOrder.PerformClick()
        Harness.Pick(2)
        Harness.Click(Of frmMsg)("確定")
        lvForm.cmdTotalDO.PerformClick()
        Assert.Equal(3, lvForm.fgTmp.Rows)
        Assert.Equal("-18", Harness.Scalar("SELECT string_agg(Amt::int::text, ',') FROM ORDERI WHERE TblName = 'TD1' AND ItemName LIKE 'TD%'") & "")
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' A double click on the discount (InputDiscountFree = Y) takes a typed amount off.
    <Fact>
    Public Sub TypedDiscount()
        Dim lvForm = Harness.Checkout("牛肉麵", "排骨飯")
        Harness.Key("30")
        Harness.Raise(lvForm.lblDiscount, "OnDoubleClick")
        Assert.Equal("30", lvForm.lblDiscount.Text)
        Assert.Equal("300", lvForm.lblCheckAmt.Text)
        Assert.Equal("折讓", lvForm.cmdDiscount.Tag)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' With CalcPromo = Y, 結帳 applies the PROMOL2 rule (two 牛肉麵 at 90%) and says so;
    ' with 不計算促銷 ticked it does not.
    <Fact>
    Public Sub PromotionOnAndOff()
        Harness.Param("CalcPromo", "Y")
        Dim lvForm = Harness.OrderScreen("牛肉麵", "排骨飯")
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        Harness.Click(Of frmMsg)("確定")
        lvForm.cmdShowCheck.PerformClick()
        Assert.Contains("促銷折價: -36", Harness.Forms.frmMsg.lblMsg.Text)
        Assert.Equal("474", lvForm.lblCheckAmt.Text)
        lvForm = Harness.OrderScreen("牛肉麵", "排骨飯")
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        lvForm.ChkNoPromo.Checked = True
        lvForm.cmdShowCheck.PerformClick()
        Assert.Equal("510", lvForm.lblCheckAmt.Text)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' With CalcService = Y, 結帳 charges 10% service (ServiceRate); 服務費 types another.
    <Fact>
    Public Sub ServiceCharge()
        Harness.Param("CalcService", "Y")
        Dim lvForm = Harness.Checkout("牛肉麵", "排骨飯")
        Assert.Equal("33", lvForm.lblService.Text)
        Assert.Equal("363", lvForm.lblCheckAmt.Text)
        Harness.Key("50")
        lvForm.cmdService.PerformClick()
        Assert.Equal("50", lvForm.lblService.Text)
        Assert.Equal("380", lvForm.lblCheckAmt.Text)
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' A table with a minimum charge (TBLINFO RoomPrice 500) asks at 結帳 to add the
    ' difference as a line.
    <Fact>
    Public Sub MinimumCharge()
        goFC.Execute("DELETE FROM TBLINFO WHERE TblName = 'G9'")
        goFC.Execute("INSERT INTO TBLINFO (AreaNo, TblNo, TblName, RoomPrice) VALUES (1, 91, 'G9', 500)")
        Try
            Dim lvForm = Harness.TableScreen("G9", "91", 0)
            Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
            Harness.Click(Of frmSure)("是")
            lvForm.cmdShowCheck.PerformClick()
            Assert.Contains("是否要補差額:320", Harness.Forms.frmSure.lblMsg.Text)
            Assert.Equal("補包廂低消", lvForm.fgTmp(2, 1) & "")
            Assert.Equal("500", lvForm.lblCheckAmt.Text)
            Assert.Empty(Harness.Unexpected)
            lvForm.Dispose()
        Finally
            goFC.Execute("DELETE FROM TBLINFO WHERE TblName = 'G9'")
        End Try
    End Sub

    ' Table 外送+ (app T2) asks for the delivery customer; the caller-ID box is absent, so
    ' its message shows and the number is typed; OK saves the customer (CUST) and the order
    ' takes the number as its member number.
    <Fact>
    Public Sub DeliveryTableAsksCustomer()
        Dim lsOld = gvCustApp
        goFC.Execute("DELETE FROM CUST WHERE CustNo = '0955666777'")
        gvCustApp = "T2"
        Try
            Harness.Answer(Function(f)
                               If TypeOf f IsNot fmTelCust_T2 OrElse Not f.Modal Then Return False
                               CType(f, fmTelCust_T2).txtTel.Text = "0955666777"
                               CType(f, fmTelCust_T2).txtCustName.Text = "林先生"
                               CType(f, fmTelCust_T2).cmdOK.PerformClick()
                               Return True
                           End Function)
            Dim lvForm = Harness.TableScreen("外送+", "23", 0)
            Assert.Contains("沒有找到相關函式庫", Harness.Forms.fmTelCust_T2.lblMsg.Text)
            Assert.Equal("0955666777", lvForm.lblVipNo.Text)
            Assert.Equal("林先生|0955666777", Harness.Scalar("SELECT CustName || '|' || Mobile FROM CUST WHERE CustNo = '0955666777'"))
            Assert.Empty(Harness.Unexpected)
            lvForm.Dispose()
        Finally
            gvCustApp = lsOld
            goFC.Execute("UPDATE TBLINFO SET Status = '', Remark = '' WHERE TblName = '外送+'")
        End Try
    End Sub

    ' The buttons of the customer dialog: 來電 (re-read the box, absent), phone, town and
    ' street pickers, number and floor, send time (too long refused), OK.
    <Fact>
    Public Sub CustomerDialogButtons()
        goFC.Execute("DELETE FROM CUST WHERE CustNo = '0922333444'")
        Dim lvForm As New fmTelCust_T2
        lvForm.Show()
        lvForm.tabPage.SelectedIndex = 0                ' as ShowForm opens it
        lvForm.cmdExtention.PerformClick()
        Assert.Contains("沒有找到相關函式庫", lvForm.lblMsg.Text)
        Harness.Key("0922333444") : lvForm.cmdTel.PerformClick()
        Harness.Pick(2) : lvForm.cmdAddr1.PerformClick()        ' row 1 is 新增..
        Harness.Pick(2) : lvForm.cmdAddr20.PerformClick()
        Harness.Key("12") : lvForm.cmdAddr24.PerformClick()
        Harness.Key("3") : lvForm.cmdAddr25.PerformClick()
        Assert.Equal("台北市中山路12號3樓", lvForm.txtBillAddr2.Text)
        Harness.Key("123456") : Harness.Click(Of frmMsg)("確定")
        lvForm.cmdSendTime.PerformClick()
        Assert.Contains("資料太長", Harness.Forms.frmMsg.lblMsg.Text)
        Harness.Key("1830") : lvForm.cmdSendTime.PerformClick()
        Assert.Equal("1830", lvForm.txtSendTime.Text)
        lvForm.cmdOK.PerformClick()
        Assert.Equal("台北市中山路12號3樓", Harness.Scalar("SELECT BillAddr2 FROM CUST WHERE CustNo = '0922333444'"))
        Assert.Empty(Harness.Unexpected)
        lvForm.Close()
    End Sub

    ' A SCREEN customer display shows fmCustDisp and fmCustDisp2L at start, and each new
    ' line with the total.
    <Fact>
    Public Sub ScreenCustomerDisplay()
        gvCDType = "SCREEN"
        Try
            Dim lvForm = Harness.OrderScreen("牛肉麵", "排骨飯")
            Assert.True(Harness.Forms.fmCustDisp.Visible And Harness.Forms.fmCustDisp2L.Visible)
            Assert.Equal("02. 排骨飯 -> 150.00元 x 1  = 150.00", Harness.Forms.fmCustDisp.lblLine2.Text)
            Assert.Equal("合計: 330", Harness.Forms.fmCustDisp.lblLine3.Text)
            Assert.Empty(Harness.Unexpected)
            lvForm.Dispose()
        Finally
            gvCDType = ""
            Harness.Forms.fmCustDisp.Dispose()
            Harness.Forms.fmCustDisp2L.Dispose()
        End Try
    End Sub

    ' A serial display (here PD7220 on one end of a pseudo-terminal pair) gets the welcome
    ' text at start, the total on each new line and the change after a cash checkout.
    <Fact>
    Public Sub SerialCustomerDisplay()
        Dim lvSocat = Process.Start("socat", "-d -d pty,raw,echo=0,link=/tmp/g9cd0 pty,raw,echo=0,link=/tmp/g9cd1")
        Dim lhPeer As IntPtr, lsOut As String = ""
        Try
            For i = 1 To 50
                If IO.File.Exists("/tmp/g9cd1") Then Exit For
                Threading.Thread.Sleep(20)
            Next
            Assert.True(PortOpen("/tmp/g9cd1", lhPeer, 9600, 0, 300, 8))
            gvCDType = "PD7220"
            gvCDPort = "/tmp/g9cd0"
            Dim lvForm = Harness.Checkout("牛肉麵", "排骨飯")
            Harness.Key("400")
            Harness.Click(Of frmMsg)("確定")
            lvForm.cmdCheck.PerformClick()
            PortRead(lhPeer, lsOut, 1000)
            Assert.StartsWith(Chr(12) & "<<< Welcome >>>", lsOut)
            Assert.Contains("Total: 330", lsOut)
            Assert.EndsWith("Change:70".PadRight(20), lsOut)
            Assert.Empty(Harness.Unexpected)
            lvForm.Dispose()
        Finally
            gvCDType = ""
            gvCDPort = ""
            PortClose(lhPeer)
            lvSocat.Kill()
            IO.File.Delete("/tmp/g9cd0")
            IO.File.Delete("/tmp/g9cd1")
        End Try
    End Sub

End Class
