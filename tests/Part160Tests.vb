''' <summary>160_FreeCommerce: the online-shop sync's data access (out/FreeCommerce.dll, by late binding): products read
''' through the stored queries of table query, orders and their lines written to ventas and partvta.</summary>
Public Class Part160Tests
    Implements IDisposable

    ''' <summary>
    ''' Shared and ReadOnly, so the assembly is loaded once when the class is first used and both
    ''' tests share it. Its types are reached by name through Nuevo and their members by late
    ''' binding, so a renamed member fails only when the test runs.
    ''' </summary>
    Private Shared ReadOnly Lib160 As Reflection.Assembly = Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "FreeCommerce.dll"))

    Public Sub New()
        ' Cleanup runs first as well, so rows left by an earlier run that stopped before its own
        ' cleanup can't clash with the inserts below.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every row the tests make has a P160 article, the client P160C or one of the two stored
        ' query names, so cleanup touches nothing else.
        Db("DELETE FROM query WHERE query IN ('WcProdsById', 'WcVentasOrden'); DELETE FROM prods WHERE articulo LIKE 'P160%'; DELETE FROM partvta WHERE articulo LIKE 'P160%'; DELETE FROM ventas WHERE cliente = 'P160C'")
    End Sub

    Private Shared Function Nuevo(tipo As String, ParamArray args As Object()) As Object
        Return Activator.CreateInstance(Lib160.GetType(tipo), args)
    End Function

    Private Shared Function Sql() As Object
        Dim s = Nuevo("FreeCommerce.sqlServerTools")
        ' SetConnection is a late-bound call on an Object, so it resolves only at run time against
        ' the loaded type.
        s.SetConnection(ConnectionString)
        Return s
    End Function

    ' A bean with every value "0", as the sync fills them, then the given ones.
    Private Shared Function Bean(tipo As String, valores As Dictionary(Of String, Object)) As Object
        Dim b = Nuevo(tipo)
        For Each p In b.GetType.GetProperties
            ' A property missing from valores gets the string "0". Keys must match property names
            ' exactly, case included, because the Dictionary uses its default comparer.
            p.SetValue(b, If(valores.ContainsKey(p.Name), valores(p.Name), "0"))
        Next
        Return b
    End Function

    <Fact>
    Public Sub A_product_is_read_through_its_stored_query_and_marked_as_sent()
        Dim dao = Nuevo("FreeCommerce.Models.Dao.ProductosDao", Sql())
        Db("INSERT INTO prods (articulo, descrip, precio1, existencia, impuesto, costo_u, paraventa) VALUES ('P160A', 'P160 Agua', 12.5, 3, 'IVA', 8, 1)")
        ' The product row exists but there is no stored query yet, so get_by_id answers Nothing.
        ' Reading a product depends on the WcProdsById row.
        Assert.Null(dao.get_by_id("P160A"))
        ' The stored SQL holds the literal 'Key' where the id goes. The lookups below show it is
        ' filled with the id asked for: P160A is found and P160X gives Nothing.
        Db("INSERT INTO query (query, sqlcol) VALUES ('WcProdsById', 'SELECT articulo, descrip, precio1, existencia, impuesto, costo_u, paraventa FROM prods WHERE articulo = ''Key''')")
        Dim p = dao.get_by_id("P160A")
        ' existencia 3 comes back as the Double 3.0, and paraventa 1 comes back as status 1.
        Assert.Equal({CObj("P160 Agua"), 12.5, 3.0, 1}, {p.descripcion, p.precio1, p.existencia, p.status})
        Assert.Null(dao.get_by_id("P160X"))
        ' UpdateData marks the product as sent by setting its sincwc to 1.
        dao.UpdateData("P160A")
        Assert.Equal(1, CInt(Db("SELECT sincwc FROM prods WHERE articulo = 'P160A'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub An_online_order_is_written_found_by_its_number_and_updated_with_its_line()
        ' Only these fields differ from "0". OBSERV is given as empty so that a value can be seen
        ' being written later.
        Dim v = Bean("FreeCommerce.Models.Bean.VentasBean", New Dictionary(Of String, Object) From {{"CLIENTE", "P160C"}, {"TIPO_DOC", "REM"}, {"ESTADO", "PE"}, {"orden", "16077"}, {"OBSERV", ""}, {"IMPORTE", "100"},
                                                                                                  {"F_EMISION", "2026-12-15 10:00:00"}, {"F_VENC", "2026-12-15 10:00:00"}, {"USUFECHA", "2026-12-15 10:00:00"}, {"fechacierre", "2026-12-15 10:00:00"}})
        ' The dao keeps this same bean, so the IMPORTE and OBSERV changes made further down are
        ' what UpdateData writes.
        Dim dao = Nuevo("FreeCommerce.Models.Dao.VentasDao", Sql(), v)
        ' The stored query has 'orden' where the order number goes; here it becomes the bean's
        ' orden, 16077.
        Db("INSERT INTO query (query, sqlcol) VALUES ('WcVentasOrden', 'SELECT venta FROM ventas WHERE orden = ''orden''')")
        ' record_exist is False before InsertData and True after it, so it finds the sale by its
        ' order number through WcVentasOrden.
        Assert.False(dao.record_exist())
        dao.InsertData()
        Assert.True(dao.record_exist())
        Dim venta As Integer = CInt(Db("SELECT venta FROM ventas WHERE orden = 16077").Rows(0)(0))
        ' ventaActual is only required to be at least the number just given to this sale.
        Assert.True(dao.ventaActual() >= venta)

        ' The line is tied to the sale through VENTA, the number just read back.
        Dim l = Bean("FreeCommerce.Models.Bean.VentasPartBean", New Dictionary(Of String, Object) From {{"VENTA", venta}, {"ARTICULO", "P160A"}, {"CANTIDAD", "2"}, {"PRECIO", "50"}, {"UsuFecha", "2026-12-15 10:00:00"}})
        Nuevo("FreeCommerce.Models.Dao.VentasPartDao", Sql(), l).InsertData()
        v.IMPORTE = "116"
        v.OBSERV = "P160 envio"
        ' UpdateData takes the sale number as text. It writes IMPORTE to importe and OBSERV to
        ' observ1, and sets sincwc to 1.
        dao.UpdateData(venta.ToString)

        Dim t = Db("SELECT importe, observ1, sincwc FROM ventas WHERE venta = @p0", venta)
        Assert.Equal({CObj(116D), "P160 envio", 1}, {CDec(t.Rows(0)(0)), t.Rows(0)(1), CInt(t.Rows(0)(2))})
        ' The line, written by its own dao, keeps its quantity of 2.
        Assert.Equal(2D, CDec(Db("SELECT cantidad FROM partvta WHERE venta = @p0 AND articulo = 'P160A'", venta).Rows(0)(0)))
    End Sub
End Class
