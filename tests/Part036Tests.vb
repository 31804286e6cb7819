''' <summary>036_part: sends this device's local time to its cloud device record; run from the start it stops at
''' the licence check, which holds the whole job.</summary>
Public Class Part036Tests
    <Fact>
    Public Sub Main_stops_at_the_licence_check_with_its_message()
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, iddispositivo) VALUES ('P036USER', 'pw', 'dev36')")
        Dim salida As New StringWriter, antes = Console.Out
        Console.SetOut(salida)
        Try
            Assert.Equal("", RunScript("036_part"))
        Finally
            Console.SetOut(antes)
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P036USER'")
        End Try
        Assert.Contains("No se cuenta con licencia de CydaRo", salida.ToString)
    End Sub
End Class
