Imports System.Reflection

''' <summary>033_part (WR_COMPRAS_COMPRASXPROVEEDOR): the web report of the purchases by supplier, uploaded to the account's blobs.</summary>
Public Class Part033Tests
    Private Shared Function Script() As Object
        ' Creates the script's MainClass late-bound with ConnectionString and AppPath set, because
        ' the tests call enviaHTML and txtData on it without running Main.
        Dim s As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_COMPRAS_COMPRASXPROVEEDOR.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        Return s
    End Function

    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        Dim log = Path.Combine(AppPath, "Temp", "WR_Comprasxprov" & Now.ToString("yyyyMMdd") & ".txt")
        ' Only the text added after this length is searched, so a refusal logged earlier the same
        ' day cannot pass the test.
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        ' The account row gives the licence check something to read; the Finally removes it even
        ' when an assertion fails.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('P033USER', 'pw', 'A33')")
        Try
            ' The host finds cReporte.dll beside it in AppPath; this process starts elsewhere.
            Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            Assert.Equal("", RunScript("WR_COMPRAS_COMPRASXPROVEEDOR"))
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P033USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_with_its_description_behind_the_check()
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART033"}
        ' Setting the private AccessGranted field passes the access check with no sign-in; the
        ' blob is read from webreports- plus the account in lower case, here webreports-part033.
        GetType(SQLCloud).GetField("AccessGranted", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(sq, True)
        Dim s = Script()
        s.sq = sq
        s.enviaHTML("WR_COMPRAS_COMPRASXPROVEEDORA33.html", "<h1>Compras</h1>")
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part033").GetBlockBlobReference("WR_COMPRAS_COMPRASXPROVEEDORA33.html")
        Assert.Equal("<h1>Compras</h1>", b.DownloadText(Text.Encoding.UTF8))
        ' The metadata holds the description URL-escaped, so it is unescaped before comparing.
        Assert.Equal("Compras por proveedor", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub

    <Fact>
    Public Sub txtData_writes_names_then_rows_with_amounts_bare_and_names_quoted_with_escapes()
        Dim t As New DataTable
        t.Columns.Add("Proveedor", GetType(String))
        t.Columns.Add("Total", GetType(Decimal))
        t.Columns.Add("Costo", GetType(Double))
        t.Rows.Add("Uno, S.A.", 1500.5D, 900.0)
        t.Rows.Add("O'Brien", 10D, 2.25)
        ' The comma in Uno, S.A. stays inside its quotes, and the apostrophe of O'Brien is escaped
        ' as \' so the quoted name is not cut short; 900.0 and 10D are written as 900 and 10.
        Assert.Equal("([['Proveedor','Total','Costo'],['Uno, S.A.',1500.5,900]," & vbCrLf & "['O\'Brien',10,2.25]" & vbCrLf & "]);", Script().txtData(t))
    End Sub
End Class
