''' <summary>
''' Contract for one entry of a set: name, number, type, group flag, colour, list-view entry,
''' editable quantity, price and remark, a read-only amount, and a routine that writes the entry
''' into an order grid passed by reference.
''' </summary>
Public Interface ISetItem
    ReadOnly Property ItemName() As String
    Property Qty() As Integer
    ReadOnly Property IsGroup() As Boolean
    ReadOnly Property ItemNo() As Integer
    Property Color() As Color
    ReadOnly Property LVITem() As S1LV
    Property Remark() As String
    ReadOnly Property ItemType() As String
    Property Price() As Decimal
    ReadOnly Property Amt() As Decimal
    Sub AddOrderTmp(ByVal psTypeNo As String, ByVal piSetQty As Integer, ByRef pGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
End Interface
