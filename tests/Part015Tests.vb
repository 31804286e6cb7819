''' <summary>015_part (WR_VENTAS_VENTAS8DIAS): the web report of the last 8 days of sales, uploaded to the account's blobs.</summary>
Public Class Part015Tests
    Private Shared Function Script() As Object
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_VENTAS_VENTAS8DIAS.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        Return s
    End Function

    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        ' The log is one file per day under AppPath\Temp; antes records its length, so only text
        ' from this run is searched.
        Dim log = Path.Combine(AppPath, "Temp", "WR_flujo" & Now.ToString("yyyyMMdd") & ".txt")
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        ' The account row lets Main reach the licence check; Finally deletes it even when an
        ' assertion fails.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('C015USER', 'pw015', 'A15')")
        Try
            ' The host finds cReporte.dll beside it in AppPath; this process starts elsewhere.
            Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            Assert.Equal("", RunScript("WR_VENTAS_VENTAS8DIAS"))
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'C015USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_with_its_description_behind_the_check()
        ' cuentaCydaRo names the account, and the container is webreports- followed by it in lower
        ' case. AccessGranted is set by reflection to get past the check.
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART015"}
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim s = Script()
        s.sq = sq
        s.enviaHTML("WR_VENTAS_VENTAS8DIASA15.html", "<h1>Ventas</h1>")
        ' UseDevelopmentStorage=true reaches the local storage emulator.
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part015").GetBlockBlobReference("WR_VENTAS_VENTAS8DIASA15.html")
        Assert.Equal("<h1>Ventas</h1>", b.DownloadText(Text.Encoding.UTF8))
        ' The description is stored URL-escaped in the blob's metadata, so it is unescaped before
        ' the compare.
        Assert.Equal("Ventas últimos 8 días", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub

    <Fact>
    Public Sub txtData_gives_the_chart_the_days_as_text_and_the_amounts_as_numbers()
        Dim t As New DataTable
        t.Columns.Add("Fecha", GetType(Date))
        t.Columns.Add("Total", GetType(Decimal))
        t.Columns.Add("Utilidad", GetType(Decimal))
        t.Rows.Add(#2026-12-15#, 116D, 56D)
        t.Rows.Add(#2026-12-12#, 232.5D, -17.25D)
        ' The chart's date text is the first 10 characters of the date in the current culture.
        Dim d1 = #2026-12-15#.ToString.Substring(0, 10), d2 = #2026-12-12#.ToString.Substring(0, 10)
        ' A header row of column names, then one row per table row in table order (the 15th before
        ' the 12th). The date is quoted and the amounts are bare with '.', such as 232.5 and
        ' -17.25. Rows are joined by "," and CrLf, and a CrLf comes before the closing brackets.
        Assert.Equal("([['Fecha','Total','Utilidad'],['" & d1 & "',116,56]," & vbCrLf & "['" & d2 & "',232.5,-17.25]" & vbCrLf & "]);", Script().txtData(t))
    End Sub
End Class
