''' <summary>096_My: rates every product by how much of the stock movements' whole span its own movements cover.</summary>
Public Class Part096Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM prods WHERE articulo LIKE 'P096%'; DELETE FROM movsinv WHERE articulo LIKE 'P096%'")
    End Sub

    <Fact>
    Public Sub Products_are_rated_by_the_span_of_their_movements()
        ' P096A spans the whole period, P096D moved once long ago, P096C never moved.
        Db("INSERT INTO prods (articulo, descrip) VALUES ('P096A', 'Alta rotacion'), ('P096C', 'Sin movimientos'), ('P096D', 'Vieja');
            INSERT INTO movsinv (articulo, f_movim, ent_sal) VALUES ('P096A', '1990-01-01', 'E'), ('P096A', '2099-12-01', 'S'), ('P096D', '1990-06-01', 'E')")
        RunScript("096_My")
        Assert.Equal({"P096A|Alto", "P096C|Nuevo solo en catalogo", "P096D|Obsoleto"},
                     Db("SELECT articulo, clasificacion FROM prods WHERE articulo LIKE 'P096%' ORDER BY articulo").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r(0), r(1))))
    End Sub
End Class
