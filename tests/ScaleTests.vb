Imports Xunit

' Weighed items: an item with CtrlFlag WS reads the DI-166 scale of AP7\Weight. Needs the
' scale pair that .ci/run opens (socat /tmp/ap03-scale0 - /tmp/ap03-scale1) and the scale stand-in
' on its end (mono drives/C/Scale/Scale.exe /tmp/ap03-scale1), whose Scale.state is what lies on it.
Public Class ScaleTests
    Implements IDisposable

    Private ReadOnly msType As String, msPort As String, msState As String

    Public Sub New()
        Harness.Init()
        msType = GetSetting("AP7", "Weight", "WeightType", "")
        msPort = GetSetting("AP7", "Weight", "WeightPort", "")
        SaveSetting("AP7", "Weight", "WeightType", "DI-166")
        SaveSetting("AP7", "Weight", "WeightPort", "/tmp/ap03-scale0")
        msState = FSPath("C:\Scale\Scale.state")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SaveSetting("AP7", "Weight", "WeightType", msType)
        SaveSetting("AP7", "Weight", "WeightPort", msPort)
        IO.File.Delete(msState)
    End Sub

    ' Puts the weight on the scale and clicks the weighed item on a new order screen (it reads the
    ' scale settings when made).
    Private Function Weigh(ByVal psWeight As String) As fmAP03
        IO.File.WriteAllText(msState, "Weight=" & psWeight & vbCrLf)
        Return Harness.OrderScreen("滷味每公斤")
    End Function

    ' The weight read is the quantity, the line is priced weight x unit price (rounded) and the
    ' weight with the unit of the item name is its note.
    <Fact>
    Public Sub WeighedItemIsPricedByWeight()
        Dim lvForm = Weigh("0.350")
        Try
            Dim lvGrid = lvForm.fgTmp
            Assert.Equal("滷味每公斤|0.35|105|300|公斤|0.35公斤", String.Join("|", lvGrid(1, 1), Val(lvGrid(1, 3)), Val(lvGrid(1, 4)), Val(lvGrid(1, 5)), lvGrid(1, 2), lvGrid(1, 10)))
            Assert.Empty(Harness.Unexpected)
        Finally
            lvForm.Dispose()
        End Try
    End Sub

    ' 單項折扣 on a weighed line keeps its weight: 90% of 0.42 kg x 300 (126).
    <Fact>
    Public Sub WeighedLineDiscount()
        Dim lvForm = Weigh("0.420")
        Try
            Harness.Pick(2)                                     ' Discount codes by code desc: 95%, 90%, 80%
            lvForm.cmdItemDiscount.PerformClick()
            Assert.Equal(113, CInt(Int(Val(lvForm.fgTmp(1, 4)))))
            Assert.Empty(Harness.Unexpected)
        Finally
            lvForm.Dispose()
        End Try
    End Sub

    ' Nothing on the scale: the code asks for a new read, then says it read nothing; no line is added.
    <Fact>
    Public Sub EmptyScaleAddsNothing()
        Harness.Reply(Of frmMsg)("確定")
        Harness.Reply(Of frmMsg)("確定")
        Dim lvForm = Weigh("0")
        Try
            Assert.Equal(1, lvForm.fgTmp.Rows)
            Assert.Contains("重量重讀", Harness.Texts(0))
            Assert.Contains("沒有讀取到資料", Harness.Texts(1))
            Assert.Equal("讀取秤重機失敗", lvForm.lblMsg.Text)
            Assert.Empty(Harness.Unexpected)
        Finally
            lvForm.Dispose()
        End Try
    End Sub

End Class
