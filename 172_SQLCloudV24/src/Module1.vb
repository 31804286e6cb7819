''' <summary>The helpers that the library and its scripts call without qualifying them.</summary>
Public Module Module1
    Public gf As New GlobalFunctions

    Public Function Val2(s As Object) As Decimal
        Return gf.Val2(s)
    End Function

    ''' <summary>The text of a value, trimmed; "" for Nothing and DBNull.</summary>
    Public Function cNull(dato As Object) As String
        If dato Is Nothing OrElse IsDBNull(dato) Then Return ""
        Return dato.ToString.Trim
    End Function
End Module
