''' <summary>
''' Three-way outcome of a comparison: smaller than, equal to, or bigger than.
''' </summary>
Public Enum CompareResult
    small
    equal
    big
End Enum
