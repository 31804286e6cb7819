''' <summary>076_part: compares the daily sales of the cloud (ventasacumuladas) with the local ones (comparativoventas);
''' the cloud sign-in is its first step and stops it here (no licence).</summary>
Public Class Part076Tests
    <Fact>
    Public Sub Main_signs_in_with_the_accounts_credentials_and_goes_no_further_when_refused()
        Dim salida As New StringWriter, antes = Console.Out
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure) VALUES ('P076USER', 'pw076')")
        Try
            Console.SetOut(salida)
            Assert.Equal("", RunScript("076_part"))
        Finally
            Console.SetOut(antes)
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P076USER'")
        End Try
        Assert.Contains("No se pudo iniciar la nube", salida.ToString)
        Assert.DoesNotContain("Procedimiento terminado", salida.ToString)
    End Sub
End Class
