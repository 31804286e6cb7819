''' <summary>046_part: deletes a cloud variable once signed in to the account of cfd_datos; without a licence
''' it stops at the check.</summary>
Public Class Part046Tests
    <Fact>
    Public Sub Main_signs_in_with_cfd_datos_and_stops_at_the_licence_check()
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure) VALUES ('C046USER', 'pw046')")
        Dim salida As New StringWriter, antes = Console.Out
        Try
            Console.SetOut(salida)
            Assert.Equal("", RunScript("046_part"))
        Finally
            Console.SetOut(antes)
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'C046USER'")
        End Try
        Assert.Contains("No se puede ingresar en la cuenta", salida.ToString)
    End Sub
End Class
