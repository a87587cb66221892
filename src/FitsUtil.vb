Option Strict Off
Option Explicit On

''' <summary>
''' Small conversion helpers.
''' </summary>
Public Module FitsUtil

    ''' <summary>True when the value can be taken as a number (not Nothing, DBNull or text that is
    ''' no number).</summary>
    Public Function ConvertableToNumeric(ByVal pvValue As Object) As Boolean
        If pvValue Is Nothing OrElse IsDBNull(pvValue) Then Return False
        If TypeOf pvValue Is String AndAlso Trim(CStr(pvValue)) = "" Then Return False
        Return IsNumeric(pvValue)
    End Function

End Module
