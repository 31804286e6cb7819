''' <summary>020_part (WR_COBRANZA_ANTIGUEDADSALDOS): the receivables ageing web report, uploaded to the account's blobs.</summary>
Public Class Part020Tests
    Private Shared Function Script() As Object
        ' Loaded from SourceScript. Only ConnectionString and AppPath are set; every other member
        ' keeps whatever value the script gives it.
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "WR_COBRANZA_ANTIGUEDADSALDOS.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        Return s
    End Function

    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        Dim log = Path.Combine(AppPath, "Temp", "WR_Cobranza" & Now.ToString("yyyyMMdd") & ".txt")
        ' Log length before the run, so the check below sees only new lines.
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        ' Azure credentials in cfd_datos let Main get as far as the licence check.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('C020USER', 'pw020', 'A20')")
        Try
            ' The host finds cReporte.dll beside it in AppPath; this process starts elsewhere.
            Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll"))
            Assert.Equal("", RunScript("WR_COBRANZA_ANTIGUEDADSALDOS"))
            ' The run logs that the account is not authorised and returns without uploading.
            Assert.Contains("Autorizado: False", File.ReadAllText(log).Substring(antes))
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'C020USER'")
        End Try
    End Sub

    <Fact>
    Public Sub enviaHTML_uploads_the_report_to_the_accounts_blobs_behind_the_check()
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART020"}
        ' AccessGranted is private, so it is set to True by reflection for enviaHTML to get past
        ' SQLCloud's check.
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim s = Script()
        s.sq = sq
        s.enviaHTML("WR_COBRANZA_ANTIGUEDADSALDOSA20.html", "<h1>Antigüedad</h1>")
        ' The blob is read back from the development storage emulator. The container name is
        ' webreports- followed by the account in lower case, and the blob keeps the file name.
        Dim b = Microsoft.WindowsAzure.Storage.CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudBlobClient().GetContainerReference("webreports-part020").GetBlockBlobReference("WR_COBRANZA_ANTIGUEDADSALDOSA20.html")
        Assert.Equal("<h1>Antigüedad</h1>", b.DownloadText(Text.Encoding.UTF8))
        ' The description is stored URL-escaped in the metadata, so it is unescaped before
        ' comparing.
        Assert.Equal("Antiguedad de saldos", Uri.UnescapeDataString(b.Metadata("descripcion")))
    End Sub

    <Fact>
    Public Sub txtData_writes_names_then_rows_with_numbers_bare_and_text_quoted()
        Dim t As New DataTable
        t.Columns.Add("nombre", GetType(String))
        t.Columns.Add("Vencido", GetType(Decimal))
        t.Rows.Add("O'Hara", 1850.5D)
        t.Rows.Add("", 0D)
        ' The column names come first, then one array per row. Text is quoted with its apostrophe
        ' escaped as \', and decimals are bare with a dot. Each data row ends with a line break,
        ' with a comma before the break when another row follows. The list closes with ]);.
        Assert.Equal("([['nombre','Vencido'],['O\'Hara',1850.5]," & vbCrLf & "['',0]" & vbCrLf & "]);", Script().txtData(t))
    End Sub

    <Fact>
    Public Sub txtData_writes_a_receivable_without_due_date_as_empty_text_and_whole_numbers_bare()
        Dim t As New DataTable
        t.Columns.Add("Vencimiento", GetType(Date))
        t.Columns.Add("dias", GetType(Integer))
        t.Rows.Add(DBNull.Value, 5)
        ' A null date becomes '' and the integer 5 is written bare.
        Assert.Equal("([['Vencimiento','dias'],['',5]" & vbCrLf & "]);", Script().txtData(t))
    End Sub
End Class
