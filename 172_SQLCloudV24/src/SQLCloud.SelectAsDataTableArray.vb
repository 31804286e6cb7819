Partial Public Class SQLCloud
    ''' <summary>SQLSelectAsDataTable for a statement given as an array of its pieces (009 passes {"SELECT ..."}).</summary>
    Public Function SQLSelectAsDataTable(ByVal SQL As String()) As DataTable
        Return SQLSelectAsDataTable(String.Concat(SQL))
    End Function
End Class
