''' <summary>061_My (WR_FLUJO_VENTASXCONC8D): the web report of sales by payment concept, uploaded to the account's blobs.</summary>
Public Class Part061Tests
    Private Shared Function Script() As Object
        ' The compiled script is loaded from SourceScript and created late-bound, so its fields
        ' and methods are reached by name.
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_FLUJO_VENTASXCONC8D.dll")).GetType("MainClass"))
        ' The connection string and AppPath are the fields the host fills in before calling the
        ' script.
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        Return s
    End Function

    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        ' The script logs to a file named with today's date.
        Dim log = Path.Combine(AppPath, "Temp", "WR_ventasxcon8dias" & Now.ToString("yyyyMMdd") & ".txt")
        ' The log's length before the run is remembered, so only text this run appends is
        ' searched.
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        ' The account row gives the script credentials to check. The Finally block removes it even
        ' when an assertion fails.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('P061USER', 'pw061', 'A61')")
        Try
            ' The host finds cReporte.dll beside it in AppPath; this process starts elsewhere.
            Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            Assert.Equal("", RunScript("WR_FLUJO_VENTASXCONC8D"))
            ' The licence check is logged as refused, and Main still returns an empty string.
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P061USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_with_its_description_behind_the_check()
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART061"}
        ' The private AccessGranted flag is set by reflection, so enviaHTML passes its check
        ' without asking the cloud.
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim s = Script()
        s.sq = sq
        s.enviaHTML("WR_FLUJO_VENTASXCONC8DA61.html", "<h1>Conceptos</h1>")
        ' The blob is read back from the local development storage account. The container name
        ' comes from the account: PART061 gives webreports-part061.
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part061").GetBlockBlobReference("WR_FLUJO_VENTASXCONC8DA61.html")
        Assert.Equal("<h1>Conceptos</h1>", b.DownloadText(Text.Encoding.UTF8))
        ' The description metadata is compared after unescaping, because it is stored URL-escaped
        ' (it contains "í").
        Assert.Equal("Ventas por concepto de pago 8 días", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub

    <Fact>
    Public Sub txtData_gives_the_days_as_text_the_concepts_quoted_and_the_totals_as_numbers()
        Dim t As New DataTable
        t.Columns.Add("Fecha", GetType(Date))
        t.Columns.Add("Concepto", GetType(String))
        t.Columns.Add("Total", GetType(Decimal))
        t.Rows.Add(#2026-12-15#, "EFE", 450D)
        t.Rows.Add(#2026-12-15#, "CXC", 160.5D)
        ' The expected date text is the first ten characters of the date's current-culture string,
        ' so the test follows whatever culture the script formats with.
        Dim d = #2026-12-15#.ToString.Substring(0, 10)
        Assert.Equal("([['Fecha','Concepto','Total'],['" & d & "','EFE',450]," & vbCrLf & "['" & d & "','CXC',160.5]" & vbCrLf & "]);", Script().txtData(t))
    End Sub
End Class
