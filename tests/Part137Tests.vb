''' <summary>137_My (WR_VENTAS_VENTASXTIPOCLIENTE): the sales by customer type web report, uploaded to the account's blobs.</summary>
Public Class Part137Tests
    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        ' This log is named by the report and the day.
        Dim log = Path.Combine(AppPath, "Temp", "WR_Ventasxtipocliente" & Now.ToString("yyyyMMdd") & ".txt")
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('P137USER', 'pw137', 'A137')")
        Try
            ' The host finds cReporte.dll beside it in AppPath; this process starts elsewhere.
            Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            Assert.Equal("", RunScript("WR_VENTAS_VENTASXTIPOCLIENTE"))
            ' The run logs that it was not authorised, then returns "".
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            ' The account row is removed even when an assertion fails, because this class has no
            ' Dispose.
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P137USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_with_its_description_behind_the_check()
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART137"}
        ' Setting the private AccessGranted field through reflection gets past the licence check.
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_VENTAS_VENTASXTIPOCLIENTE.dll")).GetType("MainClass"))
        s.AppPath = AppPath
        s.sq = sq
        ' The blob's name is the report name followed by the business area A137.
        s.enviaHTML("WR_VENTAS_VENTASXTIPOCLIENTEA137.html", "<h1>Tipos</h1>")
        ' The container is "webreports-" followed by the account in lowercase, as blob container
        ' names must be.
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part137").GetBlockBlobReference("WR_VENTAS_VENTASXTIPOCLIENTEA137.html")
        Assert.Equal("<h1>Tipos</h1>", b.DownloadText(Text.Encoding.UTF8))
        ' The description metadata is stored escaped, so it is unescaped before comparing.
        Assert.Equal("Ventas por tipo de cliente", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub
End Class
