''' <summary>098_part: the library class inventario (out/098_part.dll) applies one stock movement of a warehouse
''' transfer and logs it in movsinv; driven by late binding as its callers would.</summary>
Public Class Part098Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' P098A starts with existencia 10 and no existenciaalmacen row, so the warehouse stock
        ' starts from nothing.
        Db("INSERT INTO prods (articulo, invent, costo, costo_u, existencia, kit) VALUES ('P098A', 1, 4, 5, 10, 0)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Cleans every table a movement touches, by the P098 article prefix.
        For Each t In {"prods", "existenciaalmacen", "movsinv"}
            Db("DELETE FROM " & t & " WHERE articulo LIKE 'P098%'")
        Next
    End Sub

    Private Shared Function Movimiento(sku As String, cantidad As Decimal, puid As String) As String
        ' A new instance per call, built with positional arguments; the 2 and 41 show up below as
        ' the warehouse and the logged movimiento.
        Dim i As Object = Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "098_part.dll")).GetType("inventario"), 2, "TR", "P098-G", 41, ConnectionString)
        ' Late-bound call; the result is a status text, "Ok." on success, and puid is the guid
        ' under which the movement is logged.
        Return i.movimiento(sku, "", cantidad, 1D, puid)
    End Function

    <Fact>
    Public Sub A_movement_changes_the_product_and_warehouse_stock_and_is_logged_once()
        Assert.Equal("Ok.", Movimiento("P098A", -4D, "P098-1"))
        Assert.Equal("Ok.", Movimiento("P098A", 6D, "P098-2"))
        ' Product stock is 10 - 4 + 6 = 12; the warehouse stock is -4 + 6 = 2.
        Assert.Equal(12D, CDec(Db("SELECT existencia FROM prods WHERE articulo = 'P098A'").Rows(0)(0)))
        Assert.Equal(2D, CDec(Db("SELECT existencia FROM existenciaalmacen WHERE articulo = 'P098A' AND almacen = 2").Rows(0)(0)))
        Dim m = Db("SELECT ent_sal, usuario, movimiento, exist_alm FROM movsinv WHERE guid = 'P098-2'").Rows(0)
        ' The positive quantity logs as an entry ('E'), and exist_alm holds the warehouse stock
        ' after it, 2.
        Assert.Equal({"E", "Traspasos", 41, 2D}, {m("ent_sal"), m("usuario"), m("movimiento"), CDec(m("exist_alm"))})
        ' Repeating guid P098-2 is refused and leaves the stock at 12, so a movement applies at
        ' most once per guid.
        Assert.StartsWith("El movimiento de inventario ya fue aplicado", Movimiento("P098A", 6D, "P098-2"))
        Assert.Equal(12D, CDec(Db("SELECT existencia FROM prods WHERE articulo = 'P098A'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub An_unknown_sku_is_refused()
        Assert.Equal("No existe el SKU indicado", Movimiento("P098ZZ", 1D, "P098-3"))
        ' A refused SKU writes no movsinv row under its guid.
        Assert.Equal(0, Db("SELECT * FROM movsinv WHERE guid = 'P098-3'").Rows.Count)
    End Sub

    <Fact>
    Public Sub An_unknown_sku_is_refused_after_a_known_one_on_the_same_instance()
        ' The same instance first succeeds with a known SKU, which shows the refusal of the
        ' unknown one below does not depend on a fresh instance.
        Dim i As Object = Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "098_part.dll")).GetType("inventario"), 2, "TR", "P098-G", 41, ConnectionString)
        Assert.Equal("Ok.", i.movimiento("P098A", "", 1D, 1D, "P098-4"))
        Assert.Equal("No existe el SKU indicado", i.movimiento("P098ZZ", "", 1D, 1D, "P098-5"))
        Assert.Equal(0, Db("SELECT * FROM movsinv WHERE guid = 'P098-5'").Rows.Count)
    End Sub
End Class
