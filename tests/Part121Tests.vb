''' <summary>121_part (WR_CXP_VENCIMIENTOS): the payables falling due web report, uploaded to the account's blobs.</summary>
Public Class Part121Tests
    Private Shared Function Script() As Object
        ' The compiled script is loaded from AppPath\SourceScript and used late-bound as Object,
        ' so its ConnectionString and AppPath are set by name before any method runs.
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_CXP_VENCIMIENTOS.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        Return s
    End Function

    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        ' The log is named per day; antes is its current length, so the check below reads only
        ' what this run appends.
        Dim log = Path.Combine(AppPath, "Temp", "WR_CXPVencimientos" & Now.ToString("yyyyMMdd") & ".txt")
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        ' The cfd_datos row gives the script its credentials and business area; Finally removes it
        ' even when an assertion fails.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('P121USER', 'pw121', 'A121')")
        Try
            ' The host finds cReporte.dll beside it in AppPath; this process starts elsewhere.
            Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            ' The failed licence check still returns an empty answer, and it shows only in the
            ' log.
            Assert.Equal("", RunScript("WR_CXP_VENCIMIENTOS"))
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P121USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_with_its_description_behind_the_check()
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART121"}
        ' Setting the private AccessGranted field by reflection lets enviaHTML pass its check
        ' without a real licence query.
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim s = Script()
        s.sq = sq
        s.enviaHTML("WR_CXP_VENCIMIENTOSA121.html", "<h1>Por vencer</h1>")
        ' The report is read back from the development storage emulator, in the container the
        ' upload uses for account PART121.
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part121").GetBlockBlobReference("WR_CXP_VENCIMIENTOSA121.html")
        Assert.Equal("<h1>Por vencer</h1>", b.DownloadText(Text.Encoding.UTF8))
        ' The description metadata is stored URL-escaped, so it is unescaped before comparing.
        Assert.Equal("Vencimientos (cuentas por pagar)", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub

    <Fact>
    Public Sub txtData_writes_names_then_rows_with_numbers_bare_text_quoted_and_dates_cut_to_the_day()
        Dim t As New DataTable
        t.Columns.Add("nombre", GetType(String))
        t.Columns.Add("Vencimiento", GetType(Date))
        t.Columns.Add("Por Vencer", GetType(Decimal))
        t.Rows.Add("O'Hara", New Date(2026, 12, 25, 13, 30, 0), 1750.5D)
        t.Rows.Add("", New Date(2027, 1, 2), DBNull.Value)
        ' Names come first in quotes; O'Hara's apostrophe becomes \'; dates keep only dd/MM/yyyy;
        ' 1750.5 stays bare; DBNull leaves nothing after its comma; each row but the last ends
        ' with "," and CRLF.
        Assert.Equal("([['nombre','Vencimiento','Por Vencer'],['O\'Hara','25/12/2026',1750.5]," & vbCrLf & "['','02/01/2027',]" & vbCrLf & "]);", Script().txtData(t))
    End Sub
End Class
