''' <summary>077_part (WR_FLUJO_INGRESOSANTVSACT): the web report of income by payment concept, previous month against
''' the current one, uploaded to the account's blobs behind the cloud licence check.</summary>
Public Class Part077Tests
    Private Shared Function Script() As Object
        ' The script is built without running Main, so tests can call its members directly.
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_FLUJO_INGRESOSANTVSACT.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        Return s
    End Function

    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        ' The log is named per day. Its length before the run lets Substring(antes) keep only what
        ' this run appended, or the whole file when it did not exist before.
        Dim log = Path.Combine(AppPath, "Temp", "WR_flujoxconxmesactvsant" & Now.ToString("yyyyMMdd") & ".txt")
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        ' The account row lets the script get as far as the licence check, and Finally removes it
        ' even when an assertion fails.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('P077USER', 'pw077', 'A77')")
        Try
            ' The host finds cReporte.dll beside it in AppPath; this process starts elsewhere.
            Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            Assert.Equal("", RunScript("WR_FLUJO_INGRESOSANTVSACT"))
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P077USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_with_its_description_behind_the_check()
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART077"}
        ' AccessGranted is set by reflection so the upload passes the check without a cloud
        ' sign-in.
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim s = Script()
        s.sq = sq
        s.enviaHTML("WR_FLUJO_INGRESOSANTVSACTA77.html", "<h1>Ingresos</h1>")
        ' The blob is read back from local development storage; the account PART077 maps to the
        ' container webreports-part077.
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part077").GetBlockBlobReference("WR_FLUJO_INGRESOSANTVSACTA77.html")
        Assert.Equal("<h1>Ingresos</h1>", b.DownloadText(Text.Encoding.UTF8))
        ' The description is stored escaped in the blob's metadata, so it is unescaped before
        ' comparing.
        Assert.Equal("Ingresos por concepto de pago, mes actual contra el anterior", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub

    <Fact>
    Public Sub txtData_gives_the_months_and_concepts_quoted_and_the_totals_as_numbers()
        Dim t As New DataTable
        t.Columns.Add("Mes", GetType(String))
        t.Columns.Add("Concepto", GetType(String))
        t.Columns.Add("Total", GetType(Double))
        ' Strings come out quoted and the Double bare, as 70.5 and 0. Each row after the first
        ' starts on a new line, and the list ends with a line break before ]);.
        t.Rows.Add("12 Dec", "EFE", 70.5)
        t.Rows.Add("11 Nov", "CXC", 0)
        Assert.Equal("([['Mes','Concepto','Total'],['12 Dec','EFE',70.5]," & vbCrLf & "['11 Nov','CXC',0]" & vbCrLf & "]);", Script().txtData(t))
    End Sub
End Class
