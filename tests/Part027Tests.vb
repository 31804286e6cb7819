Imports System.Reflection

''' <summary>027_part (WR_INVENTARIO_CATGRAL): the web report of the products in stock, uploaded to the account's blobs.</summary>
Public Class Part027Tests
    Private Shared Function Script() As Object
        Dim s As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_INVENTARIO_CATGRAL.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        Return s
    End Function

    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        Dim log = Path.Combine(AppPath, "Temp", "WR_Catalogogral" & Now.ToString("yyyyMMdd") & ".txt")
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('P027USER', 'pw', 'A27')")
        Try
            ' The host finds cReporte.dll beside it in AppPath; this process starts elsewhere.
            Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            Assert.Equal("", RunScript("WR_INVENTARIO_CATGRAL"))
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P027USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_with_its_description_behind_the_check()
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART027"}
        GetType(SQLCloud).GetField("AccessGranted", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(sq, True)
        Dim s = Script()
        CObj(s).GetType.GetField("sq", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(s, sq)
        s.enviaHTML("WR_INVENTARIO_CATGRALA27.html", "<h1>Existencias</h1>")
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part027").GetBlockBlobReference("WR_INVENTARIO_CATGRALA27.html")
        Assert.Equal("<h1>Existencias</h1>", b.DownloadText(Text.Encoding.UTF8))
        Assert.Equal("Catálogo de artículos general", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub

    <Fact>
    Public Sub txtData_writes_names_then_rows_with_numbers_bare_text_quoted_and_dates_cut_to_ten()
        Dim t As New DataTable
        t.Columns.Add("Descripción", GetType(String))
        t.Columns.Add("Cantidad", GetType(Decimal))
        t.Columns.Add("Alta", GetType(Date))
        t.Rows.Add("Pan 'bolillo'", 12.5D, #2026-12-15#)
        Dim fecha = #2026-12-15#.ToString.Substring(0, 10)
        Assert.Equal("([['Descripción','Cantidad','Alta'],['Pan \'bolillo\'',12.5,'" & fecha & "']" & vbCrLf & "]);", Script().txtData(t))
    End Sub

    <Fact>
    Public Sub txtData_escapes_backslashes_and_line_breaks_in_text()
        Dim t As New DataTable
        t.Columns.Add("Descripción", GetType(String))
        t.Rows.Add("Tubo 1\2" & vbCrLf & "pulgada")
        Assert.Equal("([['Descripción'],['Tubo 1\\2\r\npulgada']" & vbCrLf & "]);", Script().txtData(t))
    End Sub
End Class
