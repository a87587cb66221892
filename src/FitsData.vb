''' <summary>
''' A row of a table held by field name (base of IXLATO_Promo on PROMOL2). New(table) starts an
''' empty row, New(table, connection) one meant for that connection, New(table, rs) takes the
''' current row of a FitsRS. Item(name) reads (Nothing for NULL or an unknown field) and sets a field.
''' </summary>
Public Class FitsData
    Private msTable As String
    Private moCn As FitsConnection
    Private mdValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal psTable As String)
        msTable = psTable
        moCn = FitsDB.goFC
    End Sub

    Public Sub New(ByVal psTable As String, ByVal pCnt As FitsConnection)
        msTable = psTable
        moCn = pCnt
    End Sub

    Public Sub New(ByVal psTable As String, ByVal pRS As FitsRS)
        msTable = psTable
        moCn = FitsDB.goFC
        For i As Integer = 0 To pRS.FieldCount - 1
            If IsDBNull(pRS(i)) Then mdValues(pRS.FieldName(i)) = Nothing Else mdValues(pRS.FieldName(i)) = pRS(i)
        Next
    End Sub

    Public Property Item(ByVal psName As String) As Object
        Get
            Dim lv As Object = Nothing
            If mdValues.TryGetValue(psName, lv) Then Return lv
            Return Nothing
        End Get
        Set(ByVal value As Object)
            mdValues(psName) = value
        End Set
    End Property

    Public Property Remark As String
        Get
            Return Item("Remark") & ""
        End Get
        Set(ByVal value As String)
            Item("Remark") = value
        End Set
    End Property
End Class
