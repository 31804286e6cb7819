''' <summary>129_part: reports the device's last connection (ultimaconexion) to the account's cloud device table.</summary>
Public Class Part129Tests
    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        Dim log = Path.Combine(AppPath, "Temp", "REPORTAACTIVIDADPOS" & Now.ToString("yyyyMMdd") & ".txt")
        ' This is the log's length before the run, so only what this run appends is checked.
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, iddispositivo) VALUES ('P129USER', 'pw129', 'DEV129')")
        Try
            Assert.Equal("", RunScript("129_part"))
            Assert.Contains("Error en servicio: ", File.ReadAllText(log).Substring(antes))
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P129USER'")
        End Try
    End Sub
End Class
