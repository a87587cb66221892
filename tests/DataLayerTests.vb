Imports Xunit

' The program's own data layer (FitsConnection, FitsRS, the record classes) on the seeded FITSPOS.
Public Class DataLayerTests

    Public Sub New()
        Harness.Init()
    End Sub

    <Fact>
    Public Sub MissingParamKeepsTheCallersDefault()
        Dim lsValue As String = "default"
        ' GetParamValue returns False for an unknown name and leaves the ByRef argument untouched,
        ' so the caller's "default" survives; a known name returns True and overwrites it.
        Assert.False(goFC.GetParamValue("NoSuchParam", lsValue))
        Assert.Equal("default", lsValue)
        Assert.True(goFC.GetParamValue("TableService", lsValue))
        Assert.Equal("N", lsValue)
    End Sub

    <Fact>
    Public Sub RolledBackStepLeavesNothing()
        ' AddNew runs inside the open transaction, so RollbackTrans must discard the row, and the
        ' count read back afterwards is 0.
        goFC.BeginTrans()
        Dim lvI As New ORDERI With {.OrderPID = "TXTEST", .ItemCode = "X", .ItemName = "x", .Qty = 1, .Price = 10, .Amt = 10}
        Assert.True(lvI.AddNew(goFC))
        goFC.RollbackTrans()
        Assert.Equal(0, CInt(Harness.Scalar("select count(*) from ORDERI where OrderPID = 'TXTEST'")))
    End Sub

End Class
