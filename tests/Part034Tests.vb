''' <summary>034_My: queues every product for publishing to the cloud (mensajesparalanube, read by 028_part).</summary>
Public Class Part034Tests
    Implements IDisposable

    Private ReadOnly antes As String()

    Public Sub New()
        Db("INSERT INTO prods (articulo, descrip) VALUES ('P034A', 'Prod 34 A'); INSERT INTO prods (articulo, descrip) VALUES ('P034B', 'Prod 34 B')")
        antes = Cola()
    End Sub

    ' The guids the queue holds as products to publish.
    Private Shared Function Cola() As String()
        Return Db("SELECT guid FROM mensajesparalanube WHERE mensaje = 'sku' AND tipo = 'sku'").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray
    End Function

    ' Takes back the queue rows the run added (for every product there is) and the test's products.
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each g In Cola().Except(antes)
            Db("DELETE FROM mensajesparalanube WHERE guid = @p0 AND mensaje = 'sku'", g)
        Next
        Db("DELETE FROM prods WHERE articulo LIKE 'P034%'")
    End Sub

    <Fact>
    Public Sub Main_queues_each_product_by_its_code_for_the_cloud()
        Assert.Equal("", RunScript("034_My"))
        Dim t = Db("SELECT mensaje, tipo, emisor FROM mensajesparalanube WHERE guid LIKE 'P034%' ORDER BY guid")
        Assert.Equal({"sku|sku|", "sku|sku|"}, t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray)
    End Sub
End Class
