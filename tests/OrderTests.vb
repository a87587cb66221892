Imports Xunit

' Ordering on the order screen fmAP03 (counter service): JOBS.md part B.
Public Class OrderTests

    Public Sub New()
        Harness.Init()
    End Sub

    ' Job 8: a menu button adds its item to the order lines.
    <Fact>
    Public Sub MenuButtonAddsItem()
        Dim lvForm = Harness.Forms.fmAP03
        lvForm.Show()
        Application.DoEvents()
        Harness.ClickButton(lvForm.pnlMenu, "牛肉麵")
        Assert.Equal("牛肉麵", lvForm.fgTmp(1, 1) & "")
        Assert.Empty(Harness.Unexpected)
    End Sub

End Class
