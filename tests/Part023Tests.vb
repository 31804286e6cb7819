Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

''' <summary>023_part: imports the account's branches from the cloud into sucursal. Main stops at the
''' licence check; the import is called behind it with a session opened as CloudTests does.</summary>
Public Class Part023Tests
    Implements IDisposable

    Private Const Cuenta As String = "PART023"
    ''' <summary>
    ''' The sucursales table of the storage emulator. An account's branches share one partition,
    ''' keyed here by Cuenta.
    ''' </summary>
    Private ReadOnly nube As CloudTable = CloudStorageAccount.Parse("UseDevelopmentStorage=true").CreateCloudTableClient().GetTableReference("sucursales")

    Public Sub New()
        Dispose()
        ' Empties the account's partition so that only the branches a test writes are imported.
        nube.CreateIfNotExists()
        For Each e In nube.ExecuteQuery(New TableQuery(Of DynamicTableEntity)().Where(TableQuery.GenerateFilterCondition("PartitionKey", QueryComparisons.Equal, Cuenta))).ToList
            Try
                nube.Execute(TableOperation.Delete(e))
            Catch ex As StorageException When ex.RequestInformation.HttpStatusCode = 404 ' a retried delete finds it gone
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The constructor clears the cloud partition; this clears the local rows.
        Db("DELETE FROM sucursal WHERE sucursal LIKE 'P023%'; DELETE FROM cfd_datos WHERE usuarioAzure = 'P023USER'")
    End Sub

    Private Function Script() As Object
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "023_part.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        ' AccessGranted is forced to True by reflection, so the import can be called without the
        ' licence check that Main stops at.
        Dim sq As New SQLCloud With {.cuentaCydaRo = Cuenta}
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        s.sc = sq
        Return s
    End Function

    Private Sub Sucursal(clave As String, ip As String, descripcion As String)
        ' InsertOrReplace, so writing the same branch again replaces it and gives it a new cloud
        ' timestamp.
        nube.Execute(TableOperation.InsertOrReplace(New sucursales(Nothing, Cuenta, clave) With {.ip = ip, .descripcion = descripcion, .basedatos = "pos", .usuariodb = "sa", .puerto = "1433", .latitud = "19.4", .cerrado = "0"}))
    End Sub

    Private Shared Function Locales() As String()
        ' Each local branch as sucursal|descrip|ip|basedatos|puerto|latitud|almacen.
        Return Db("SELECT sucursal, descrip, ip, basedatos, puerto, latitud, almacen FROM sucursal WHERE sucursal LIKE 'P023%' ORDER BY sucursal").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub Main_stops_at_the_licence_check_and_imports_nothing()
        Sucursal("P023A", "127.0.0.1", "Centro")
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure) VALUES ('P023USER', 'pw')")
        ' Main ends at the licence check, returns empty text and imports nothing.
        Assert.Equal("", RunScript("023_part"))
        Assert.Empty(Locales())
    End Sub

    <Fact>
    Public Sub The_import_adds_new_branches_skips_those_without_ip_and_then_takes_only_the_changed_ones()
        Sucursal("P023A", "127.0.0.1", "Centro")
        ' A branch with an empty ip.
        Sucursal("P023B", "", "Sin ip")
        Script().iniciaImportacionSucursales()
        ' Only P023A is imported, with almacen 1; P023B is skipped.
        Assert.Equal({"P023A|Centro|127.0.0.1|pos|1433|19.4|1"}, Locales())
        ' timestampAzure is kept to check that a later import updates it.
        Dim marca = Db("SELECT timestampAzure FROM sucursal WHERE sucursal = 'P023A'").Rows(0)(0)
        ' A local edit that an import of an unchanged branch must leave alone.
        Db("UPDATE sucursal SET descrip = 'local' WHERE sucursal = 'P023A'")
        Sucursal("P023C", "10.0.0.3", "Norte")
        Script().iniciaImportacionSucursales()
        ' P023A keeps its local description because its cloud row has not changed, and P023C is
        ' new, so it is added.
        Assert.Equal({"P023A|local|127.0.0.1|pos|1433|19.4|1", "P023C|Norte|10.0.0.3|pos|1433|19.4|1"}, Locales())
        ' Rewriting P023A in the cloud gives it a newer timestamp, so the next import overwrites
        ' the local description and ip.
        Sucursal("P023A", "127.0.0.2", "Centro nuevo")
        Script().iniciaImportacionSucursales()
        Assert.Equal("P023A|Centro nuevo|127.0.0.2|pos|1433|19.4|1", Locales()(0))
        ' The stored timestamps compare as text, and the new one sorts after the old.
        Assert.True(String.CompareOrdinal(CStr(Db("SELECT timestampAzure FROM sucursal WHERE sucursal = 'P023A'").Rows(0)(0)), CStr(marca)) > 0)
    End Sub
End Class
