Imports System.Configuration
Imports System.Net
Imports System.Reflection
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

''' <summary>The cloud layer (SQLCloud and its Azure types) on azurite and the SOAP stand-ins. The licence check
''' refuses here; the tests of what comes after it open a session by setting SQLCloud's private fields.</summary>
Public Class CloudTests
    ''' <summary>
    ''' Account name that every session test works under; the code under test lower-cases it into
    ''' container names such as webreports-cloudtest and cfdis-cloudtest, and uses it as the
    ''' PartitionKey of the rows it writes.
    ''' </summary>
    Private Const Cuenta As String = "CLOUDTEST"

    ''' <summary>
    ''' Opens a table on the storage account from the settings and creates it when missing, so a
    ''' test's first insert or retrieve does not fail on an empty emulator.
    ''' </summary>
    Private Shared Function Tabla(nombre As String) As CloudTable
        Dim t = CloudStorageAccount.Parse(Ajustes("AzureStorageConnectionString")).CreateCloudTableClient().GetTableReference(nombre)
        t.CreateIfNotExists()
        Return t
    End Function

    ''' <summary>
    ''' UploadString posts the JSON body and returns the response text; a status other than success
    ''' throws, which fails the calling test.
    ''' </summary>
    Private Shared Function Post(url As String, json As String) As String
        Using w As New WebClient
            w.Headers(HttpRequestHeader.ContentType) = "application/json"
            Return w.UploadString(url, json)
        End Using
    End Function

    ''' <summary>A SQLCloud as StartSQLCloud leaves it past the licence check.</summary>
    Private Shared Function Sesion() As SQLCloud
        ' Only cuentaCydaRo is settable from here; the other three fields that StartSQLCloud would
        ' set are private and are written by reflection below.
        Dim sq As New SQLCloud With {.cuentaCydaRo = Cuenta}
        ' CObj makes the tuples (String, Object), so the Boolean and the two strings fit one
        ' array.
        For Each f In {("AccessGranted", CObj(True)), ("m_url", Ajustes("SQLCloud_net_solberix_mydata_SQLiteWeb")), ("m_rfc", Cuenta)}
            ' GetField answers Nothing for a field that no longer exists, so a renamed field in
            ' SQLCloud shows up here as a NullReferenceException.
            GetType(SQLCloud).GetField(f.Item1, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(sq, f.Item2)
        Next
        Return sq
    End Function

    <Fact>
    Public Sub StartSQLCloud_refuses_without_a_licence()
        ' A user in the private table with the right password, so the check gets as far as the
        ' licence lookup.
        Tabla("privateusuarioscydaro").Execute(TableOperation.InsertOrReplace(New privateusuarioscydaro("CLOUDUSER") With {.password = "pw1", .RFC = "XAXX010101000"}))
        ' The second source of users is reached by turning the pos.asmx address into its
        ' admin/users endpoint.
        Post(Ajustes("SQLCloud_net_azurewebsites_cydaro_pos").Replace("pos.asmx", "admin/users"), "{""usuario"":""cloudpos"",""password"":""pw2"",""rfc"":""XAXX010101000""}")
        ' Each case is user, password and the expected errorMensaje: right password without
        ' licence, wrong password, the second user source, and an unknown user; clouduser must
        ' find the row stored as CLOUDUSER.
        For Each c In {("clouduser", "pw1", "No se encontro licencia"), ("clouduser", "otro", "Error: Usuario o password erroneo"),
                       ("cloudpos", "pw2", "No se encontro licencia"), ("nadie", "x", "Error: Usuario o contraseña incorrectos")}
            ' A fresh SQLCloud per case, so no state from the previous attempt carries over.
            Dim sq As New SQLCloud
            sq.StartSQLCloud(c.Item1, c.Item2)
            Assert.Equal(c.Item3, sq.errorMensaje)
            Assert.False(sq.authorizedAccess)
            ' Once refused, SQLExec answers the refusal text instead of running the SQL.
            Assert.Equal("No tiene permitido el acceso", sq.SQLExec("SELECT 1"))
        Next
    End Sub

    <Fact>
    Public Sub CallGenerateLicence_is_refused()
        ' Even with arbitrary arguments the answer is text starting with Error rather than an
        ' exception.
        Assert.StartsWith("Error", New SQLCloudTools().CallGenerateLicence("t", "SERIE", "a@b.c", "HW", "N", "E", "01000"))
    End Sub

    <Fact>
    Public Sub SQLExec_and_SQLSelectAsDataTable_reach_the_SQLiteWeb_stand_in()
        Dim sq = Sesion()
        ' Several statements go in one call; "Ok." is the success answer throughout.
        Assert.Equal("Ok.", sq.SQLExec("DROP TABLE IF EXISTS prueba; CREATE TABLE prueba (id INTEGER PRIMARY KEY, nombre TEXT)"))
        sq.Reset()
        sq.CreateInsert("prueba")
        sq.AddField("nombre", "uno")
        ' Exec runs the statement that the builder calls above have put together.
        Assert.Equal("Ok.", sq.Exec())
        Assert.Equal("uno", sq.SQLSelectAsDataTable("SELECT nombre FROM prueba").Rows(0)("nombre"))
        ' A failing statement comes back as a message, not as an exception.
        Assert.NotEqual("Ok.", sq.SQLExec("INSERT INTO no_existe VALUES (1)"))
    End Sub

    <Fact>
    Public Sub Device_round_trip_and_its_connection_reports()
        Dim sq = Sesion()
        ' Created as DEV-1 but read and reported below as dev-1, so the device id is matched
        ' without regard to case.
        Dim d As New dispositivo(sq, "DEV-1") With {.masterproductos = "1", .zona = "z001"}
        d.insertOrUpdate()
        Assert.Equal("Ok.", sq.actualizaHoraDispositivo(sq, "dev-1", "2024-05-06 07:08:09"))
        ' A known device answers "1"; an unknown one answers "0" followed by the reason, as the
        ' next line checks.
        Assert.Equal("1", sq.reporteConexion("COPIA1", "dev-1", "2024-05-06 07:08:10"))
        Assert.Equal("0No se encontro dispositivo", sq.reporteConexion("COPIA1", "no-existe", "2024-05-06 07:08:10"))
        d = New dispositivo(sq, "dev-1")
        d.obtenerdispositivo()
        ' The row holds the time and copy id of the latest report, so reporteConexion overwrites
        ' what actualizaHoraDispositivo wrote.
        Assert.Equal({"Ok.", "1", "z001", "2024-05-06 07:08:10", "COPIA1"}, {d.mensaje, d.masterproductos, d.zona, d.ultimaconexion, d.copyid})
    End Sub

    <Fact>
    Public Sub Report_blob_and_session_values_of_the_account()
        Dim sq = Sesion()
        ' Content and description both carry non-ASCII letters to check how each one is stored.
        Assert.Equal("Ok.", sq.SetDescriptionCloudBlob("WR_PRUEBA.html", "<b>día</b>", "Ventas últimos 8 días"))
        Dim b = CloudStorageAccount.Parse(Ajustes("AzureStorageConnectionString")).CreateCloudBlobClient().GetContainerReference("webreports-cloudtest").GetBlockBlobReference("WR_PRUEBA.html")
        Assert.Equal("<b>día</b>", b.DownloadText(Text.Encoding.UTF8))
        ' Blob metadata travels as HTTP headers, so the description is stored escaped and must be
        ' unescaped to compare.
        Assert.Equal("Ventas últimos 8 días", Uri.UnescapeDataString(b.Metadata("descripcion")))
        ' Five minutes back, in the seven-digit UTC format of Table Storage timestamps, so clock
        ' skew with the emulator does not hide the new row.
        Dim antes = Date.UtcNow.AddMinutes(-5).ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ")
        Assert.Equal("Ok.", sq.SetCloudSessionValue("Variable1", "Hola"))
        Assert.Equal("Hola", sq.GetCloudSessionValue("Variable1"))
        ' getItemsByTimeStamp lists the variables changed after the cut-off; the value is held in
        ' sData.
        Assert.Contains(New cloudData(sq, "").getItemsByTimeStamp(sq, antes), Function(v) v.RowKey = "Variable1" AndAlso v.sData = "Hola")
        Assert.Equal("Ok.", sq.DeleteVariable("Variable1"))
        ' A deleted variable reads back as an empty string, not as an error.
        Assert.Equal("", sq.GetCloudSessionValue("Variable1"))
        ' Without a session, a blob write is refused with the same text as SQLExec.
        Assert.Equal("No tiene permitido el acceso", New SQLCloud().SetDescriptionCloudBlob("x.html", "", ""))
    End Sub

    <Fact>
    Public Sub Messages_and_upgrades_are_read_and_taken()
        Dim sq = Sesion(), guid = System.Guid.NewGuid.ToString
        ' PartitionKey is the account and RowKey the message guid, the pair that deleteMessage
        ' takes.
        Dim m As New DynamicTableEntity(Cuenta, guid)
        For Each p In {("dispositivo", "dev-1"), ("Emisor", "E1"), ("Receptor", "R1"), ("mensajecorto", "ventaenlanube")}
            m.Properties(p.Item1) = New EntityProperty(p.Item2)
        Next
        Tabla("mensajes").Execute(TableOperation.InsertOrReplace(m))
        ' Asked with a lower-case account and an upper-case device, getMessages still finds the
        ' row and renders it as an element with single-quoted attributes.
        Assert.Contains("<mensaje RFC='CLOUDTEST' guidMensaje='" & guid & "' Emisor='E1' Receptor='R1' mensajecorto='ventaenlanube' />", sq.getMessages("cloudtest", "DEV-1"))
        Assert.Equal("Ok.", sq.deleteMessage(Cuenta, guid))
        Assert.DoesNotContain(guid, sq.getMessages(Cuenta, "dev-1"))

        Tabla("upgrades").Execute(TableOperation.InsertOrReplace(New DynamicTableEntity("upgrades", "2999-01-01_prueba.db")))
        Dim c = CloudStorageAccount.Parse(Ajustes("AzureStorageConnectionString")).CreateCloudBlobClient().GetContainerReference("upgrades")
        c.CreateIfNotExists()
        c.GetBlockBlobReference("2999-01-01_prueba.db").UploadText("contenido")
        ' getUpgrades answers markup with a RowKey attribute per upgrade row; the row seeded above
        ' must be in it for the argument 2998.
        Assert.Contains("RowKey='2999-01-01_prueba.db'", sq.getUpgrades("2998"))
        ' getUpgrade downloads the blob of that name into the given folder and answers "Ok."
        ' followed by the file name.
        Assert.Equal("Ok.2999-01-01_prueba.db", sq.getUpgrade("2999-01-01_prueba.db", Path.GetTempPath))
        Assert.Equal("contenido", IO.File.ReadAllText(Path.Combine(Path.GetTempPath, "2999-01-01_prueba.db")))
        ' Upgrades and invoices are read with the account's key: their containers stay private.
        Assert.Equal(Blob.BlobContainerPublicAccessType.Off, c.GetPermissions().PublicAccess)
        Dim cfdis = CloudStorageAccount.Parse(Ajustes("AzureStorageConnectionString")).CreateCloudBlobClient().GetContainerReference("cfdis-cloudtest")
        cfdis.CreateIfNotExists()
        cfdis.GetBlockBlobReference("cloudtest-1.xml").UploadText("<cfdi/>")
        ' obtieneString reads a blob's text by container and name with the account's key.
        Assert.Equal("<cfdi/>", New SQLCloudTools().obtieneString("cfdis-cloudtest", "cloudtest-1.xml"))
        Assert.Equal(Blob.BlobContainerPublicAccessType.Off, cfdis.GetPermissions().PublicAccess)
    End Sub

    <Fact>
    Public Sub An_invoice_listing_goes_on_from_the_token_it_wrote()
        ' Two rows in one partition, so a page of one row leaves a token that points at B.
        For Each k In {"A", "B"}
            Tabla("FacturasNew").Execute(TableOperation.InsertOrReplace(New DynamicTableEntity("PAGINA51", k)))
        Next
        ' The token after row A, as the listing writes it in its tocken attribute: a line break, then Base64 of its XML.
        Dim primera = Tabla("FacturasNew").ExecuteQuerySegmented(New TableQuery().Where("PartitionKey eq 'PAGINA51'").Take(1), Nothing)
        ' Table Storage returns a partition in RowKey order, so Take(1) yields A and its token
        ' resumes at B.
        Dim tocken = vbCrLf & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Facturas.SerializeToken(primera.ContinuationToken)))
        ' The listing decodes that token and continues from it instead of starting the query over.
        Dim pagina = New Facturas(Cuenta, "x").obtenerFacturasCompleto("PartitionKey eq 'PAGINA51'", tocken)
        Assert.Contains(" RowKey='B'", pagina)
        Assert.DoesNotContain(" RowKey='A'", pagina)
    End Sub

    <Fact>
    Public Sub Mail_WhatsApp_and_files_leave_through_their_stand_ins()
        Dim sq = Sesion(), marca = System.Guid.NewGuid.ToString
        Dim pdf = Path.Combine(Path.GetTempPath, marca & ".pdf")
        IO.File.WriteAllText(pdf, "pdf")
        ' The guid in the subject lets the test pick out its own message among others in the mail
        ' folder.
        Assert.Equal("Ok.", sq.enviaCorreo("FenriBex POS", "cliente@example.com", "Cliente", "Estado de cuenta " & marca, "<h4>Hola</h4>", True, pdf, ""))
        ' Single fails when no file or more than one file matches, so each send must leave exactly
        ' one message.
        Dim eml = Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mail")).Single(Function(f) IO.File.ReadAllText(f).Contains("Subject: Estado de cuenta " & marca))
        Assert.Contains("filename=" & marca & ".pdf", IO.File.ReadAllText(eml))
        ' Removing both files keeps later runs from matching leftovers.
        IO.File.Delete(eml)
        IO.File.Delete(pdf)

        ' POS is a private nested type, so it is created and called by reflection.
        Dim pos = GetType(SQLCloud).GetNestedType("POS", BindingFlags.NonPublic)
        Assert.Equal("Ok.", pos.GetMethod("SendMessageWA").Invoke(Activator.CreateInstance(pos), {"cuenta", "llave", "trick", "5215550000000", marca, "", ""}))
        Dim datos = Path.Combine(AppPath, "..", "stubs", "CloudServices", "data")
        Assert.Contains(Directory.GetFiles(Path.Combine(datos, "outbox")), Function(f) IO.File.ReadAllText(f).Contains(marca))

        ' The bytes are the guid's text, so the file that lands under blobs, container and name
        ' can be compared directly.
        Assert.Equal("Ok.", sq.insertarBytes("images-cloudtest", "a1.jpg", Text.Encoding.UTF8.GetBytes(marca)))
        Assert.Equal(marca, IO.File.ReadAllText(Path.Combine(datos, "blobs", "images-cloudtest", "a1.jpg")))
    End Sub

    <Fact>
    Public Sub Inventory_branch_and_customer_rows_reach_their_tables()
        Dim sq = Sesion()
        ' The row key joins zone, device and sku.
        Dim e As New existencia(sq, "z009-dev-1-A1") With {.sku = "A1", .existencia = "5", .zona = "z009", .guidDispositivo = "dev-1"}
        e.insertOrUpdate()
        Dim lista As New existencia
        Assert.Equal({"A1|5"}, lista.getItems(sq, "", "z009").Select(Function(x) x.sku & "|" & x.existencia))
        ' ContinuationTocken stays Nothing when every row fits in one page.
        Assert.Null(lista.ContinuationTocken)
        ' Call is needed because a Visual Basic statement cannot start with a New expression.
        Call New movsinv(sq, "MOV-1") With {.articulo = "A1", .cantidad = "2"}.insertOrUpdate()
        Call New zonasprecio(sq, Cuenta, "A1-S1") With {.price1 = "10"}.insertOrUpdate()
        Dim cli As New clientes(sq, "CLI-1") With {.NOMBRE = "Cliente Uno"}
        cli.insertOrUpdate()
        Assert.Equal("Ok.", cli.Mensaje)
        Assert.Equal("Ok.", New Traspasos().insertOrUpdateTraspaso(sq, "<traspasoxml cuenta='CLOUDTEST' guid='TR-1' importe='10'><partidas><partida sku='A1' /></partidas></traspasoxml>"))
        ' Each case is table, RowKey, property and expected text; most ids come back lower-cased,
        ' while zonasprecio keeps A1-S1 as given.
        For Each r In {("movsinv", "mov-1", "cantidad", "2"), ("zonasprecio", "A1-S1", "price1", "10"), ("clientes", "cli-1", "NOMBRE", "Cliente Uno"), ("traspasos", "tr-1", "importe", "10")}
            Dim fila = CType(Tabla(r.Item1).Execute(TableOperation.Retrieve(Cuenta, r.Item2)).Result, DynamicTableEntity)
            Assert.Equal(r.Item4, fila.Properties(r.Item3).StringValue)
        Next
        ' The branch row is written straight to the table; obtenersucursales with an empty filter
        ' must list it for the account.
        Tabla("sucursales").Execute(TableOperation.InsertOrReplace(New sucursales(sq, Cuenta, "S1") With {.ip = "127.0.0.1", .basedatos = "pos"}))
        Assert.Contains(New sucursales(sq, "", "").obtenersucursales(sq, ""), Function(s) s.RowKey = "S1" AndAlso s.basedatos = "pos")
    End Sub

    <Fact>
    Public Sub IsUserValid_checks_the_user_of_the_account()
        Dim sq = Sesion()
        Tabla("usuarioscydaro").Execute(TableOperation.InsertOrReplace(New usuarioscydaro(sq, "cajero") With {.RFC = Cuenta, .password = "pw", .permisos = "101"}))
        ' A matching user answers "Ok." followed by the permisos value.
        Assert.Equal("Ok.101", sq.IsUserValid(sq, Cuenta, "cajero", "pw"))
        Assert.Equal("No coincide el usuario y el password indicado", sq.IsUserValid(sq, Cuenta, "cajero", "otro"))
    End Sub

    <Fact>
    Public Sub WebSocketsClient_receives_what_the_server_sends_to_its_machine()
        Dim ws As New webSocketsClient, recibido As String = Nothing
        ' The event handler and getMessage are two routes to the same pushed data, and both are
        ' checked.
        AddHandler ws.RecieveData, Sub(s) recibido = s
        ws.connectToServer("http://localhost:8080")
        ws.identification("MAQ-1", "Caja 1")
        ' Gives the server time to register MAQ-1 before the push; without it the push could
        ' arrive for an unknown machine.
        Threading.Thread.Sleep(300)
        ' The push goes through the server's admin endpoint, derived from the WebSocketsServer
        ' setting.
        Post(Ajustes("WebSocketsServer").Replace("ws://", "http://").Replace("/ws", "/admin/ws"), "{""machineId"":""MAQ-1"",""data"":""hola""}")
        Assert.Equal("hola", ws.getMessage())
        Assert.Equal("hola", recibido)
    End Sub
End Class
