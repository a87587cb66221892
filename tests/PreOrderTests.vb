Imports Xunit

' Pre-orders and online orders (PO_H / PO_I): JOBS.md part D, jobs 33-35.
Public Class PreOrderTests
    Implements IDisposable

    ' The GO platform stand-in keeps each order's state between runs: a fresh order id per run.
    Private ReadOnly msGoID As String = "G6" & Now.Ticks

    Public Sub New()
        Harness.Init()
        Delete()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Delete()
    End Sub

    Private Sub Delete()
        goFC.Execute("delete from PO_I where OrderNo like 'G6PO%'")
        goFC.Execute("delete from PO_H where OrderNo like 'G6PO%'")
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

    Private Function Status(ByVal psOrderNo As String) As String
        Return Harness.Scalar("select Status from PO_H where OrderNo = " & QuotStr(psOrderNo)) & ""
    End Function

    ' Job 33: 訂單 lists today's online orders; a GO order is accepted on its platform and then
    ' brought onto the order screen, and the pre-order is marked picked up.
    <Fact>
    Public Sub OnlineOrderAcceptedAndBroughtIn()
        AddPO("G6PO1", "TGV2", "")
        Dim lvForm = Harness.Forms.fmAP03
        If lvForm.fgTmp.Rows > 1 Then lvForm.Dispose() : lvForm = Harness.Forms.fmAP03
        lvForm.Show()
        Application.DoEvents()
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

End Class
