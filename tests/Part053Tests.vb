''' <summary>053_part (WR_VENTAS_VENTASXMES): the sales per month web report (C#), uploaded to the account's blobs.</summary>
Public Class Part053Tests
    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        ' Log of this report under Temp; only the text appended during this run is inspected.
        Dim log = Path.Combine(AppPath, "Temp", "WR_flujo" & Now.ToString("yyyyMMdd") & ".txt")
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('C053USER', 'pw053', 'A53')")
        Try
            ' cReporte.dll is loaded into the process ahead of the run.
            Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            Assert.Equal("", RunScript("WR_VENTAS_VENTASXMES"))
            ' The run stopped at the licence check, which it logs as not authorised.
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            ' Removes the test account whether or not the asserts pass.
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'C053USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_to_the_accounts_blobs_behind_the_check()
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART053"}
        ' Setting the private AccessGranted field lets enviaHTML work without a licence.
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_VENTAS_VENTASXMES.dll")).GetType("MainClass"))
        s.AppPath = AppPath
        s.sq = sq
        ' Invoked late bound on its own, without going through Main.
        s.enviaHTML("WR_VENTAS_VENTASXMESA53.html", "<h1>Ventas</h1>")
        ' Blob container webreports-part053, the account PART053 in lower case, in the storage
        ' emulator.
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part053").GetBlockBlobReference("WR_VENTAS_VENTASXMESA53.html")
        Assert.Equal("<h1>Ventas</h1>", b.DownloadText(Text.Encoding.UTF8))
        ' Metadata values are kept URL-escaped, so the description is unescaped first.
        Assert.Equal("Ventas por mes", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub
End Class
