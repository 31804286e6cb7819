Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

''' <summary>164_My: takes the cloud's messages for this device (account and device of cfd_datos) and marks the
''' sales they name: "factura,guid,uuid,serie,folio" as invoiced, "ventaenlanube,guid" as in the cloud.</summary>
Public Class Part164Tests
    Implements IDisposable

    ''' <summary>
    ''' The mensajes table of the storage account named in the settings. Each message is one entity.
    ''' </summary>
    Private ReadOnly Mensajes As CloudTable = CloudStorageAccount.Parse(Ajustes("AzureStorageConnectionString")).CreateCloudTableClient().GetTableReference("mensajes")

    Public Sub New()
        ' Created before cleanup, because Dispose queries the table.
        Mensajes.CreateIfNotExists()
        Dispose()
        ' The rfc and device are stored here in one case and the messages use the other. The tests
        ' pass only if the script matches them regardless of case.
        Db("INSERT INTO cfd_datos (rfcAzure, iddispositivo) VALUES ('p164xaxx', 'DEV164'); INSERT INTO ventas (venta, guid) VALUES (91641, 'P164-G1'), (91642, 'P164-G2')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM cfd_datos WHERE rfcAzure = 'p164xaxx'; DELETE FROM ventas WHERE guid LIKE 'P164%'")
        For Each m In Pendientes()
            Try
                ' Only an already-deleted message is tolerated. Any other storage error still
                ' fails.
                Mensajes.Execute(TableOperation.Delete(m))
            Catch ex As StorageException When ex.RequestInformation.HttpStatusCode = 404 ' a retried delete finds it gone
            End Try
        Next
    End Sub

    Private Function Pendientes() As List(Of DynamicTableEntity)
        ' Only this test's partition is read, so other messages in the table are untouched.
        Return Mensajes.ExecuteQuery(New TableQuery(Of DynamicTableEntity)().Where(TableQuery.GenerateFilterCondition("PartitionKey", QueryComparisons.Equal, "P164XAXX"))).ToList
    End Function

    Private Sub Mensaje(guid As String, dispositivo As String, texto As String)
        Dim m As New DynamicTableEntity("P164XAXX", guid)
        m.Properties("dispositivo") = New EntityProperty(dispositivo)
        m.Properties("mensajecorto") = New EntityProperty(texto)
        ' InsertOrReplace lets a rerun with the same RowKey overwrite the message rather than
        ' fail.
        Mensajes.Execute(TableOperation.InsertOrReplace(m))
    End Sub

    Private Shared Function Venta(guid As String) As String
        ' uuid, facturado, seriefactura, foliofactura and enlanube joined with "|". A null column
        ' joins as empty.
        Return String.Join("|", Db("SELECT uuid, facturado, seriefactura, foliofactura, enlanube FROM ventas WHERE guid = @p0", guid).Rows(0).ItemArray)
    End Function

    <Fact>
    Public Sub The_devices_messages_mark_their_sales_and_are_taken()
        ' m1 and m2 name this device, m3 another device. Only m3 should remain afterwards.
        Mensaje("m1", "dev164", "factura,P164-G1,UUID-1,A,120")
        Mensaje("m2", "dev164", "ventaenlanube,P164-G2")
        Mensaje("m3", "otro", "ventaenlanube,P164-G1")
        Assert.Equal("", RunScript("164_My"))
        ' "factura,P164-G1,UUID-1,A,120" sets uuid UUID-1, facturado 1, serie A and folio 120, and
        ' leaves enlanube empty.
        Assert.Equal("UUID-1|1|A|120|", Venta("P164-G1"))
        ' "ventaenlanube" sets only enlanube, to SI.
        Assert.Equal("||||SI", Venta("P164-G2"))
        Assert.Equal({"m3"}, Pendientes().Select(Function(m) m.RowKey))
    End Sub

    <Fact>
    Public Sub A_message_short_of_data_or_for_an_unknown_sale_changes_nothing_and_stays_for_a_later_run()
        ' Only three fields where the invoice needs five, so it is too short to apply.
        Mensaje("m1", "dev164", "factura,P164-G1,UUID-1")
        Mensaje("m2", "dev164", "ventaenlanube,P164-NO")
        Mensaje("m3", "dev164", "aviso,P164-G1") ' a kind it doesn't know is still taken
        Assert.Equal("", RunScript("164_My"))
        Assert.Equal("||||", Venta("P164-G1"))
        Assert.Equal("||||", Venta("P164-G2"))
        ' m1 and m2 stay for a later run. The unknown kind m3 was taken.
        Assert.Equal({"m1", "m2"}, Pendientes().Select(Function(m) m.RowKey))
    End Sub
End Class
