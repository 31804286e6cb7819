Imports SQLCloudV24
Module mainFunctions
    ''Funcion de conversion de un texto a decimal
    Public Function Val2(ByVal s As Object) As Decimal
        ' Unparsable input yields 0, indistinguishable from a real zero.
        Try
            Val2 = Decimal.Parse(s)
        Catch ex As Exception
            Return 0
        End Try
    End Function
End Module
