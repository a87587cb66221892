' Stand-in for the ComponentOne C1FlexGrid namespace (enums, CellRange, event arguments), which no
' package registry serves. Written from the calls that AP03 makes; only the names it uses.
Namespace C1.Win.C1FlexGrid

    Public Enum AllowSortingEnum
        None = 0
    End Enum

    Public Enum AutoSearchEnum
        None = 0
        FromTop = 1
        FromStart = 2
    End Enum

    Public Enum FileFlags
        None = 0
    End Enum

    Public Enum FileFormatEnum
        TextComma = 0
    End Enum

    ' Same numbering as the Classic AlignmentSettings, so either can be stored as a cell alignment.
    Public Enum TextAlignEnum
        CenterCenter = 4
        RightCenter = 7
    End Enum

    Public Enum VisualStyle
        Custom = 0
        Office2010Blue = 5
    End Enum

    ' A block of cells from row r1, col c1 to row r2, col c2.
    Public Structure CellRange
        Public r1 As Integer
        Public c1 As Integer
        Public r2 As Integer
        Public c2 As Integer
    End Structure

    Public Class RangeEventArgs
        Inherits EventArgs

        Private mNewRange As CellRange

        Public Sub New(ByVal pNewRange As CellRange)
            mNewRange = pNewRange
        End Sub

        Public ReadOnly Property NewRange() As CellRange
            Get
                Return mNewRange
            End Get
        End Property
    End Class

    Public Class RowColEventArgs
        Inherits EventArgs

        Private mRow As Integer
        Private mCol As Integer

        Public Sub New(ByVal piRow As Integer, ByVal piCol As Integer)
            mRow = piRow
            mCol = piCol
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return mRow
            End Get
        End Property

        Public ReadOnly Property Col() As Integer
            Get
                Return mCol
            End Get
        End Property
    End Class

End Namespace
