Imports System.Reflection
Imports System.Windows.Forms

''' <summary>091_part: the touch screen point of sale (unit BAR): a product scanned or touched on the menu joins the
''' pending sale; the left menu runs the procedures (cuts, cash, ...) by name.</summary>
Public Class Part091Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        Db("INSERT INTO prods (articulo, descrip, precio1, costo, costo_u, impuesto, kit) VALUES ('P091A', 'Refresco P091', 20, 8, 8, 'P091IVA', 0), ('P091B', 'Cerveza P091', 40, 15, 15, 'P091IVA', 0);
            INSERT INTO impuestos (impuesto, valor) VALUES ('P091IVA', 16);
            INSERT INTO econfig (empresa, sucursal) VALUES ('P091 EMPRESA', 'P091SUC');
            INSERT INTO touchscreen (unidaddenegocio, boton, izquierdaderecha, orden, descripcion, accion, imagen, botonpadre, parametro) VALUES ('BAR', 'P091CERVEZA', 'derecha', 1, 'Cerveza', 'PRODUCTO', 'cerveza.jpg', 'P091BEBIDAS', 'P091B')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM ventas WHERE venta IN (SELECT venta FROM partvta WHERE articulo LIKE 'P091%'); DELETE FROM partvta WHERE articulo LIKE 'P091%';
            DELETE FROM prods WHERE articulo LIKE 'P091%'; DELETE FROM impuestos WHERE impuesto = 'P091IVA'; DELETE FROM econfig WHERE empresa = 'P091 EMPRESA'; DELETE FROM touchscreen WHERE boton LIKE 'P091%'; DELETE FROM consec WHERE dato = 'P091CORTEXNET'")
    End Sub

    ' Shows the script's form as the engine does; drive works it once it is up; other forms are closed.
    Private Shared Function Run(drive As Action(Of Object)) As List(Of String)
        Dim otras As New List(Of String)
        Dim f As Object = Touch091("SUP", "P091")
        Dim propia As Form = CType(f, Form)
        Using t As New Timer With {.Interval = 100}
            Dim listo As Boolean
            AddHandler t.Tick, Sub()
                                   ' Mono may leave the form up after a nested dialog: the user closes it again.
                                   If listo AndAlso Not propia.IsDisposed Then propia.DialogResult = DialogResult.Cancel
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).Where(Function(x) x IsNot propia).ToList
                                       otras.Add(w.Text)
                                       w.Close()
                                   Next
                               End Sub
            AddHandler propia.Shown, Sub(s, e)
                                         drive(s)
                                         propia.Close()
                                         listo = True
                                     End Sub
            t.Start()
            f.Main()
        End Using
        Return otras
    End Function

    <Fact>
    Public Sub A_scanned_product_and_a_touched_one_join_the_same_pending_sale_and_the_left_menu_runs_the_cut()
        Dim filas As Integer
        Run(Sub(f)
                CType(f, Form).Controls.Find("txtProducto", True)(0).Text = "P091A"
                f.GetType.GetMethod("txtProducto_KeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, New KeyEventArgs(Keys.Enter)})
                Enlace(f, "Web2", "PRODUCTO_P091CERVEZA")
                filas = CType(CType(f, Form).Controls.Find("dgv", True)(0), DataGridView).Rows.Count
                ' The left menu runs its procedure by name: the partial cut (094, CORTE X) takes the station's next
                ' cut number as it shows its report. (Mono may end that report's window before any timer sees it.)
                Enlace(f, "Web1", "PROCEDIMIENTO_OPT_CORTE")
            End Sub)
        Assert.Equal(1, CInt(Db("SELECT consec FROM consec WHERE dato = 'P091CORTEXNET'").Rows(0)(0)))
        Assert.Equal(2, filas)
        Dim l = Db("SELECT venta, articulo, precio, importe FROM partvta WHERE articulo LIKE 'P091%' ORDER BY articulo")
        Assert.Equal(2, l.Rows.Count)
        Assert.Equal(l.Rows(0)("venta"), l.Rows(1)("venta"))
        Assert.Equal(23.2D, CDec(l.Rows(0)("importe")))
        Dim v = Db("SELECT estado, serieDocumento FROM ventas WHERE venta = @p0", l.Rows(0)("venta")).Rows(0)
        Assert.Equal({"PE", "TEMPSERIE"}, {v("estado"), v("serieDocumento")})
    End Sub

    <Fact>
    Public Sub An_unknown_code_adds_nothing()
        Run(Sub(f)
                CType(f, Form).Controls.Find("txtProducto", True)(0).Text = "P091ZZ"
                f.GetType.GetMethod("txtProducto_KeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, New KeyEventArgs(Keys.Enter)})
            End Sub)
        Assert.Empty(Db("SELECT * FROM partvta WHERE articulo LIKE 'P091%'").Rows)
    End Sub
End Class
