''' <summary>052_part (WR_VENTAS_CLIENTES): the customers catalogue web report, uploaded to the account's blobs.</summary>
Public Class Part052Tests
    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        ' The script writes to this log under Temp; the length kept next limits the check to what
        ' this run appends.
        Dim log = Path.Combine(AppPath, "Temp", "WR_Ventas" & Now.ToString("yyyyMMdd") & ".txt")
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('C052USER', 'pw052', 'A52')")
        Try
            ' cReporte.dll is loaded into the test process before the script runs.
            Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            Assert.Equal("", RunScript("WR_VENTAS_CLIENTES"))
            ' The sign-in reached the licence check and logged the result as not authorised.
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            ' Runs even when an assert fails, so the account never stays in cfd_datos.
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'C052USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_to_the_accounts_blobs_behind_the_check()
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART052"}
        ' AccessGranted is private; setting it by reflection gets past the licence check.
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_VENTAS_CLIENTES.dll")).GetType("MainClass"))
        s.AppPath = AppPath
        s.sq = sq
        ' Called directly, so Main and its sign-in are skipped.
        s.enviaHTML("WR_VENTAS_CLIENTESA52.html", "<h1>Clientes</h1>")
        ' The container is webreports- followed by the account in lower case (PART052 gives
        ' webreports-part052), on the local storage emulator.
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part052").GetBlockBlobReference("WR_VENTAS_CLIENTESA52.html")
        Assert.Equal("<h1>Clientes</h1>", b.DownloadText(Text.Encoding.UTF8))
        ' The description metadata is stored escaped, so it is unescaped before the comparison.
        Assert.Equal("Catálogo de clientes", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub
End Class
