Imports System.Windows.Forms

''' <summary>142_part (RES_ALTADEPLATILLO): the restaurant dish editor (r_menu, its prods row and its five components).</summary>
Public Class Part142Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' The IVA tax is added only when missing, and Dispose leaves it in place.
        If Db("SELECT * FROM impuestos WHERE impuesto = 'IVA'").Rows.Count = 0 Then Db("INSERT INTO impuestos (impuesto, valor) VALUES ('IVA', 16)")
        ' These are the classification and subclassification that the tests pass as
        ' R_CLASIFICACION and R_SUBCLASIFICACION.
        Db("INSERT INTO r_clasificacion (clasificacion, descripcion, incluirencarta) VALUES ('P142 COMIDA', 'P142 COMIDA', 1)")
        Db("INSERT INTO r_subclasificacion (subclasificacion, clasificacion, descripcion) VALUES ('P142 SOPAS', 'P142 COMIDA', 'P142 SOPAS')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Components are removed first, while r_menu still holds the ids their subquery looks up;
        ' deleting r_menu before this would leave them behind.
        Db("DELETE FROM r_componentes WHERE id_menu IN (SELECT id FROM r_menu WHERE clasificacion LIKE 'P142%')")
        Db("DELETE FROM prods WHERE descrip LIKE 'P142%'")
        Db("DELETE FROM r_menu WHERE clasificacion LIKE 'P142%'")
        Db("DELETE FROM r_subclasificacion WHERE clasificacion LIKE 'P142%'")
        Db("DELETE FROM r_clasificacion WHERE clasificacion LIKE 'P142%'")
    End Sub

    ' Runs the script as the host does; once its form is up, act drives it (outside the timer, so
    ' that the timer closes any other form, a message through MENSAJE, as a user would), and the
    ' form is closed if act leaves it open.
    Private Shared Function Run(parametros As String, act As Action(Of Form)) As Boolean
        ' abierta reports whether Form3 was still visible after act. False means the form closed
        ' itself after btnAceptar; True means it stayed open and is closed here.
        Dim hecho As Boolean, abierta As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' Any window other than Form3 is taken as a message and
                                       ' closed at once.
                                       If w.Name <> "Form3" Then
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           w.BeginInvoke(Sub()
                                                             act(w)
                                                             abierta = w.Visible
                                                             If abierta Then w.Close()
                                                         End Sub)
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' R_PRODUCTO=0 opens the form for a new dish, and a dish id opens that stored dish.
            RunScript("RES_ALTADEPLATILLO", parametros)
        End Using
        Return abierta
    End Function

    Private Shared Sub Captura(w As Form, descripcion As String, precio As String)
        w.Controls("txtDescripcion1").Text = descripcion
        w.Controls("txtPrecio").Text = precio
        w.Controls("txtImpresora").Text = "COCINA"
        ' Only the first of the component buttons is filled; its text carries a code and a
        ' description.
        w.Controls("btnComponente1").Text = "000007 : P142 Pan"
        CType(w.Controls("btnAceptar"), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub A_new_dish_is_saved_with_its_product_net_of_tax_and_five_components_and_editing_it_updates_both()
        ' False: the form closed after accepting, which the rows read below confirm.
        Assert.False(Run("?R_CLASIFICACION=P142 COMIDA?R_SUBCLASIFICACION=P142 SOPAS?R_PRODUCTO=0", Sub(w) Captura(w, "P142 Sopa de fideo", "116")))
        Dim menu = Db("SELECT id, subclasificacion, precio, impresora, articulo FROM r_menu WHERE descripcion1 = 'P142 Sopa de fideo'")
        Assert.Equal(1, menu.Rows.Count)
        Dim id As Integer = CInt(menu.Rows(0)("id"))
        Assert.Equal("P142 SOPAS", menu.Rows(0)("subclasificacion"))
        ' The product code is P followed by the dish id padded to six digits, so id 42 gives
        ' P000042.
        Assert.Equal("P" & id.ToString("000000"), menu.Rows(0)("articulo"))
        ' The product's price is net of 16 percent IVA: 116 / 1.16 = 100.
        Assert.Equal(100, CDbl(Db("SELECT precio1 FROM prods WHERE articulo = @p0", menu.Rows(0)("articulo")).Rows(0)(0)), 2)
        ' After the save, a line named RESTAURANT must exist.
        Assert.Equal(1, Db("SELECT * FROM lineas WHERE linea = 'RESTAURANT'").Rows.Count)
        Dim comp = Db("SELECT articulo, opcion1 FROM r_componentes WHERE id_menu = @p0", id)
        ' Five component rows are written although only the first button was filled, and the first
        ' one holds its text.
        Assert.Equal(5, comp.Rows.Count)
        Assert.Equal("000007 : P142 Pan", comp.Rows(0)("articulo"))

        ' Opened on the stored dish, the form shows it; a new price updates the dish and its one product.
        Dim leido As String = "", componente As String = ""
        Assert.False(Run("?R_PRODUCTO=" & id, Sub(w)
                                                  leido = w.Controls("txtDescripcion1").Text & "|" & w.Controls("txtSubclasificacion").Text
                                                  componente = w.Controls("btnComponente1").Text
                                                  Captura(w, "P142 Sopa de fideo", "232")
                                              End Sub))
        Assert.Equal("P142 Sopa de fideo|P142 SOPAS", leido)
        Assert.Equal("000007 : P142 Pan", componente)
        Dim prods = Db("SELECT precio1 FROM prods WHERE articulo = @p0", menu.Rows(0)("articulo"))
        Assert.Equal(1, prods.Rows.Count)
        ' The same single product row now holds 232 / 1.16 = 200, while r_menu keeps the price as
        ' typed.
        Assert.Equal(200, CDbl(prods.Rows(0)(0)), 2)
        Assert.Equal(232, CDbl(Db("SELECT precio FROM r_menu WHERE id = @p0", id).Rows(0)(0)), 2)
    End Sub

    <Fact>
    Public Sub A_dish_without_description_or_under_an_unknown_classification_is_not_saved()
        ' An empty description keeps the form open (True), and so does a classification that is
        ' not in r_clasificacion; neither saves a row.
        Assert.True(Run("?R_CLASIFICACION=P142 COMIDA?R_SUBCLASIFICACION=P142 SOPAS?R_PRODUCTO=0", Sub(w) Captura(w, "", "50")))
        Assert.True(Run("?R_CLASIFICACION=P142 OTRA?R_SUBCLASIFICACION=P142 SOPAS?R_PRODUCTO=0", Sub(w) Captura(w, "P142 Caldo", "50")))
        Assert.Equal(0, Db("SELECT * FROM r_menu WHERE clasificacion LIKE 'P142%'").Rows.Count)
    End Sub
End Class
