Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

''' <summary>132_part: uploads the queued customers (mensajesparalanube, tipo 'cliente') to the account's cloud table clientes.</summary>
Public Class Part132Tests
    Implements IDisposable
    ''' <summary>
    ''' The same guid is the customer's row key in the cloud table and the guid of its queue
    ''' message.
    ''' </summary>
    Private Const Guid132 As String = "p132-0000-guid"

    Public Sub New()
        Dispose()
        ' Every column the upload reads holds a value (a null one ends the run, as its code says).
        Dim cols = "bloqueado calle ciudad claveweb cliente cobrador cobro colonia comision concepto contacto correo corte cp credito curb desc1 dias emailcobranza embarcar estado foto guid ingreso localidad nombre nuevo numero numeroexterior numerointerior observ pais pobla precio proveedor puntos recomendado rfc saldo telefono tipo url uso usuario usufecha usuhora vend zona".Split(" "c)
        ' Every column gets "1" except the ones named. guid gets Guid132, so the first queue
        ' message points at this customer. The tipo and vend values match the rows inserted next,
        ' and zona P132Z has no row at all.
        Dim valores = cols.Select(Function(c) CObj(If(c = "guid", Guid132, If(c = "nombre", "Cliente 132", If(c = "tipo", "P132T", If(c = "vend", "P132V", If(c = "zona", "P132Z", If(c = "usufecha", "2026-12-01", "1")))))))).ToArray
        ' The values go in as @p0, @p1 and so on, in the order of the columns.
        Db("INSERT INTO clients (" & String.Join(", ", cols) & ") VALUES (" & String.Join(", ", cols.Select(Function(c, i) "@p" & i)) & ")", valores)
        ' The second message names a guid with no customer, to check what happens to an entry that
        ' cannot be sent.
        Db("INSERT INTO tipos (tipo, descrip) VALUES ('P132T', 'Mayoreo'); INSERT INTO vends (vend, nombre) VALUES ('P132V', 'Vendedor 132'); " &
           "INSERT INTO mensajesparalanube (mensaje, tipo, emisor, guid) VALUES ('cliente', 'cliente', '', @p0); " &
           "INSERT INTO mensajesparalanube (mensaje, tipo, emisor, guid) VALUES ('cliente', 'cliente', '', 'p132-no-existe')", Guid132)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The account P132USER is inserted by only one test but removed for both.
        Db("DELETE FROM clients WHERE guid = @p0; DELETE FROM tipos WHERE tipo = 'P132T'; DELETE FROM vends WHERE vend = 'P132V'; " &
           "DELETE FROM mensajesparalanube WHERE guid LIKE 'p132%'; DELETE FROM cfd_datos WHERE usuarioAzure = 'P132USER'", Guid132)
    End Sub

    <Fact>
    Public Sub Main_stops_at_the_licence_check_and_keeps_the_queue()
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, iddispositivo, areadenegocio) VALUES ('P132USER', 'pw132', 'DEV132', 'A132')")
        ' Both queue entries are still there, so nothing was taken from the queue before the stop.
        Assert.Equal("", RunScript("132_part"))
        Assert.Equal(2, Db("SELECT COUNT(*) FROM mensajesparalanube WHERE guid LIKE 'p132%'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub Behind_the_check_the_customer_goes_up_with_its_descriptions_and_leaves_the_queue()
        ' The account name is the partition key the entity is later read back under.
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART132"}
        ' Setting the private AccessGranted field through reflection gets past the licence check
        ' without asking the service.
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "132_part.dll")).GetType("MainClass"))
        ' s is an Object, so its fields and methods are reached by name at run time.
        s.sq = sq
        s.sql.SetConnection(ConnectionString)
        s.salvaClientesEnLaNube("DEV132", "A132")
        ' The entity is read from the local storage emulator with partition PART132 and row key
        ' Guid132.
        Dim e = CType(CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudTableClient().GetTableReference("clientes").Execute(TableOperation.Retrieve("PART132", Guid132)).Result, DynamicTableEntity)
        ' The type and seller descriptions come from tipos and vends. Zone P132Z has no row, so
        ' zonaDescripcion is empty.
        Assert.Equal({"Cliente 132", "Mayoreo", "Vendedor 132", "", "DEV132", "A132"}, {"NOMBRE", "tipoDescripcion", "vendNombre", "zonaDescripcion", "iddispositivo", "unidadDeNegocios"}.Select(Function(p) e.Properties(p).StringValue).ToArray)
        ' The customer that does not exist here stays queued.
        Assert.Equal({"p132-no-existe"}, Db("SELECT guid FROM mensajesparalanube WHERE guid LIKE 'p132%'").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray)
    End Sub
End Class
