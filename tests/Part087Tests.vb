''' <summary>087_part (WR_COMPRAS_COMPRASXPROVXART): the web report of purchases by supplier and article of the last three
''' months, uploaded to the account's blobs behind the cloud licence check.</summary>
Public Class Part087Tests
    ''' <summary>
    ''' Loads the compiled report script from SourceScript through late binding and gives it the
    ''' test database and application path, so each test drives a fresh instance of MainClass.
    ''' </summary>
    Private Shared Function Script() As Object
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_COMPRAS_COMPRASXPROVXART.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        Return s
    End Function

    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        ' The script writes to a log file in Temp named by the day; only the text appended after
        ' antes is checked, so earlier runs on the same day can neither satisfy nor break the
        ' assertion.
        Dim log = Path.Combine(AppPath, "Temp", "WR_Comprasxprovxart" & Now.ToString("yyyyMMdd") & ".txt")
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        ' A cfd_datos row with test credentials lets Main reach the licence check; the check then
        ' fails and the log records Autorizado: False.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('P087USER', 'pw087', 'A87')")
        Try
            ' The host finds cReporte.dll beside it in AppPath; this process starts elsewhere.
            Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            ' When the check fails, Main gives back no output, which is why the result is an empty
            ' string.
            Assert.Equal("", RunScript("WR_COMPRAS_COMPRASXPROVXART"))
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P087USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_with_its_description_behind_the_check()
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART087"}
        ' Setting the private AccessGranted flag by reflection puts the client past the licence
        ' check, so enviaHTML goes straight to the upload.
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim s = Script()
        s.sq = sq
        s.enviaHTML("WR_COMPRAS_COMPRASXPROVXARTA87.html", "<h1>Compras</h1>")
        ' The blob is read back from the local development storage emulator; for account PART087
        ' the test expects the container webreports-part087.
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part087").GetBlockBlobReference("WR_COMPRAS_COMPRASXPROVXARTA87.html")
        Assert.Equal("<h1>Compras</h1>", b.DownloadText(Text.Encoding.UTF8))
        ' The description metadata is stored URL-escaped, so it is unescaped before comparing,
        ' which keeps the accented letter intact.
        Assert.Equal("Compras por proveedor por artículo", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub

    <Fact>
    Public Sub txtData_gives_the_amounts_as_numbers_and_the_texts_quoted()
        Dim t As New DataTable
        t.Columns.Add("Proveedor", GetType(String))
        t.Columns.Add("Importe", GetType(Decimal))
        t.Rows.Add("Lacteos d'Sur", 1800.5D)
        ' txtData gives an array literal: a header row of quoted column names, then one row per
        ' data row, with a CRLF before the closing bracket. Strings are single-quoted with the
        ' apostrophe escaped, and the Decimal 1800.5D is written bare with a dot.
        Assert.Equal("([['Proveedor','Importe'],['Lacteos d\'Sur',1800.5]" & vbCrLf & "]);", Script().txtData(t))
    End Sub
End Class
