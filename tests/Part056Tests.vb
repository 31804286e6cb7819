''' <summary>056_My: lists to its log the cloud stock of zone z002 of the account in cfd_datos; without a licence it
''' stops at the check, before reading any stock.</summary>
Public Class Part056Tests
    <Fact>
    Public Sub Main_signs_in_and_stops_at_the_licence_check_without_listing_stock()
        Dim log = Path.Combine(AppPath, "Temp", "WR_flujo" & Now.ToString("yyyyMMdd") & ".txt")
        Dim antes As String = If(File.Exists(log), File.ReadAllText(log), "")
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure) VALUES ('C056USER', 'pw056')")
        Try
            Assert.Equal("", RunScript("056_My"))
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'C056USER'")
        End Try
        Assert.DoesNotContain("-->", If(File.Exists(log), File.ReadAllText(log), "").Substring(antes.Length))
    End Sub
End Class
