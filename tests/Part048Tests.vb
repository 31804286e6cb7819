''' <summary>048_part (WR_COMPRAS_COMPRASVSCXP): the purchases vs payables web report, uploaded to the account's blobs.</summary>
Public Class Part048Tests
    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        Dim log = Path.Combine(AppPath, "Temp", "WR_ComprasVScxp" & Now.ToString("yyyyMMdd") & ".txt")
        ' Only text appended after this length is searched, as the daily log may already hold
        ' earlier runs.
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('C048USER', 'pw048', 'A48')")
        Try
            ' cReporte.dll is loaded into the domain before the script runs.
            Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            Assert.Equal("", RunScript("WR_COMPRAS_COMPRASVSCXP"))
            ' The stop is recorded in the log, not returned; the script's answer is still empty.
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'C048USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_to_the_accounts_blobs_behind_the_check()
        ' The account name PART048 becomes the container webreports-part048, lowercased, since
        ' blob container names must be lowercase.
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART048"}
        ' Same reflection step as the cloud-send test: forcing AccessGranted gets the upload past
        ' the licence check.
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_COMPRAS_COMPRASVSCXP.dll")).GetType("MainClass"))
        s.AppPath = AppPath
        s.sq = sq
        s.enviaHTML("WR_COMPRAS_COMPRASVSCXPA48.html", "<h1>Compras</h1>")
        ' UseDevelopmentStorage=true reads back from the local storage emulator, where the upload
        ' is expected.
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part048").GetBlockBlobReference("WR_COMPRAS_COMPRASVSCXPA48.html")
        Assert.Equal("<h1>Compras</h1>", b.DownloadText(Text.Encoding.UTF8))
        ' The descripcion metadata holds the description URI-escaped, so it is unescaped before
        ' comparing.
        Assert.Equal("Compras vs cuentas por pagar", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub

    <Fact>
    Public Sub txtData_writes_a_missing_due_date_as_empty_and_escapes_backslashes_and_line_breaks()
        Dim t As New DataTable
        t.Columns.Add("Proveedor", GetType(String))
        t.Columns.Add("Vcto.", GetType(Date))
        t.Rows.Add("A\B" & vbCrLf & "C", DBNull.Value)
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_COMPRAS_COMPRASVSCXP.dll")).GetType("MainClass"))
        ' Worked output: a header row of column names, then each data row. A backslash becomes \\,
        ' the CRLF becomes \r\n, and the DBNull date becomes ''. Each row ends with a line break
        ' before "]);".
        Assert.Equal("([['Proveedor','Vcto.'],['A\\B\r\nC','']" & vbCrLf & "]);", s.txtData(t))
    End Sub
End Class
