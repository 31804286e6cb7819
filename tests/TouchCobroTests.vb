Imports System.Reflection
Imports System.Windows.Forms

''' <summary>The scripts that the touch screen (091) runs by name for the sale and its menus: COBROTOUCH (the
''' payment), TOUCHDESCUENTO (an authorized discount), BOTONESTOUCH (a supervisor's button editor) and
''' BUSCAPRODUCTOSTOUCH (130's product search, on the Down key).</summary>
Public Class TouchCobroTests
    Implements IDisposable

    Public Sub New()
        ' Dispose runs first, clearing rows left by an interrupted earlier run.
        Dispose()
        ' The supervisor's password is TCO1, kept shifted as the login (071) keeps it.
        Db("INSERT INTO impuestos (impuesto, valor) VALUES ('TCOIVA', 16); INSERT INTO prods (articulo, descrip, precio1, costo, costo_u, impuesto, kit) VALUES ('TCOA', 'Cafe TCO', 100, 40, 40, 'TCOIVA', 0);
            INSERT INTO econfig (empresa, sucursal) VALUES ('TCO EMPRESA', 'TCOSUC'); INSERT INTO estaciones (estacion, pticket) VALUES ('TCO1', 'TCOPRN');
            INSERT INTO concxc (clave_con, descrip, vista, orden) VALUES ('TCOEFE', 'Efectivo TCO', 1, 2), ('TCOTAR', 'Tarjeta TCO', 1, 1);
            INSERT INTO usuarios (usuario, nombre, clave, supervisor) VALUES ('TCOSUP', 'Supervisor TCO', '`O[=', '1')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sales are deleted before their partvta rows, because the subquery finds the sale numbers
        ' through those rows.
        Db("DELETE FROM ventas WHERE venta IN (SELECT venta FROM partvta WHERE articulo LIKE 'TCO%'); DELETE FROM partvta WHERE articulo LIKE 'TCO%'; DELETE FROM flujo WHERE estacion = 'TCO1';
            DELETE FROM prods WHERE articulo LIKE 'TCO%'; DELETE FROM impuestos WHERE impuesto = 'TCOIVA'; DELETE FROM econfig WHERE empresa = 'TCO EMPRESA'; DELETE FROM estaciones WHERE estacion = 'TCO1';
            DELETE FROM concxc WHERE clave_con LIKE 'TCO%'; DELETE FROM usuarios WHERE usuario = 'TCOSUP'; DELETE FROM touchscreen WHERE boton LIKE 'TCO%'")
    End Sub

    ' Shows 091 as the engine does and works it (drive) once it is up; fill works each dialog named in nombre
    ' (names joined by |) that it opens, and any other window is closed.
    Private Shared Function Touch(drive As Action(Of Object), nombre As String, fill As Action(Of Form)) As Object
        ' The user TCOSUP and the station TCO1 match the rows that the constructor inserts.
        Dim f As Object = Touch091("TCOSUP", "TCO1")
        ' vistas records each window already handled, so fill or Close runs once per window. listo
        ' turns true only after drive has returned.
        Dim propia As Form = CType(f, Form), vistas As New List(Of Form), listo As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' Once drive is done, setting DialogResult ends 091's modal
                                   ' loop so f.Main can return. The IsDisposed check covers ticks
                                   ' that arrive after it has closed.
                                   If listo AndAlso Not propia.IsDisposed Then propia.DialogResult = DialogResult.Cancel
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible AndAlso v IsNot propia AndAlso Not vistas.Contains(v)).ToList
                                       vistas.Add(w)
                                       ' Windows not named in nombre are closed, so an unexpected
                                       ' window cannot block the test.
                                       If nombre.Split("|"c).Contains(w.Name) Then w.BeginInvoke(New MethodInvoker(Sub() fill(w))) Else w.Close()
                                   Next
                               End Sub
            ' drive runs once 091 is up. Any dialog it opens is modal, so drive continues only
            ' after that dialog is closed.
            AddHandler propia.Shown, Sub()
                                         drive(f)
                                         listo = True
                                     End Sub
            t.Start()
            f.Main()
        End Using
        ' A closed 091 left undisposed makes Mono's WebBrowser (no engine here) fail when the next dialog disables it.
        propia.Dispose()
        ' The form is returned so a test can read its fields after the sale.
        Return f
    End Function

    Private Shared Sub Teclea(f As Object, texto As String, tecla As Keys)
        ' Find searches nested containers because txtProducto need not be a direct child of the
        ' form.
        CType(f, Form).Controls.Find("txtProducto", True)(0).Text = texto
        ' The key-up handler is invoked directly with the chosen key, as a keystroke in the box
        ' would reach it.
        f.GetType.GetMethod("txtProducto_KeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, New KeyEventArgs(tecla)})
    End Sub

    Private Shared Sub Pulsa(w As Form, boton As String)
        CType(w.Controls(boton), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub The_charge_takes_the_payments_and_gives_the_change_only_once_the_total_is_covered()
        Dim falta As String = Nothing
        Touch(Sub(f)
                  ' Enter adds the product: price 100 plus 16 percent tax makes a total of 116.
                  Teclea(f, "TCOA", Keys.Enter)
                  Enlace(f, "Web1", "PROCEDIMIENTO_OPT_COBRAR")
              End Sub, "frmCobro", Sub(w)
                                       ' The payment row is found by its concept code in the first
                                       ' cell, not by its position in the grid.
                                       Dim g = CType(w.Controls("dgvPagos"), DataGridView).Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(0).Value = "TCOEFE")
                                       g.Cells("importe").Value = "100"
                                       Pulsa(w, "btnCobrar")
                                       ' After paying 100 against 116, the label reads the 16
                                       ' still missing and the sale is not yet closed.
                                       falta = w.Controls("lblCambio").Text
                                       g.Cells("importe").Value = "200"
                                       ' Now 200 covers the 116. The 84 change is saved as the
                                       ' second payment under CAM and as an outgoing flow row.
                                       Pulsa(w, "btnCobrar")
                                   End Sub)
        Assert.Equal("Falta: " & 16D.ToString("c2"), falta)
        Dim v = Db("SELECT estado, pago1, concepto1, pago2, concepto2 FROM ventas WHERE venta IN (SELECT venta FROM partvta WHERE articulo = 'TCOA')").Rows(0)
        Assert.Equal({"CO", "TCOEFE", "CAM"}, {v("estado"), v("concepto1"), v("concepto2")})
        Assert.Equal({200D, 84D}, {CDec(v("pago1")), CDec(v("pago2"))})
        Dim fl = Db("SELECT ing_eg, concepto2, importe FROM flujo WHERE estacion = 'TCO1' ORDER BY ing_eg DESC")
        Assert.Equal({"I", "TCOEFE", "200", "E", "CAM", "84"}, fl.Rows.Cast(Of DataRow).SelectMany(Function(r) {r(0).ToString, r(1).ToString, CDec(r(2)).ToString("0.##")}))
    End Sub

    <Fact>
    Public Sub Only_a_supervisor_with_his_password_discounts_every_line_of_the_sale()
        Dim mensaje As String = Nothing, total As Decimal
        Dim f = Touch(Sub(t)
                          Teclea(t, "TCOA", Keys.Enter)
                          Enlace(t, "Web1", "PROCEDIMIENTO_OPT_DESCUENTO")
                          ' The total is read after the discount: 116 less 10 percent is 104.4.
                          total = t.total
                          Enlace(t, "Web1", "PROCEDIMIENTO_OPT_COBRAR")
                      End Sub, "frmDescuento|frmCobro", Sub(w)
                                                   If w.Name = "frmCobro" Then
                                                       CType(w.Controls("dgvPagos"), DataGridView).Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(0).Value = "TCOEFE").Cells("importe").Value = "200"
                                                       Pulsa(w, "btnCobrar")
                                                       Return
                                                   End If
                                                   w.Controls("txtUsuario").Text = "tcosup"
                                                   ' A wrong password is tried first and must be
                                                   ' refused with the message that the test captures.
                                                   w.Controls("txtClave").Text = "otra"
                                                   w.Controls("txtDescuento").Text = "10"
                                                   Pulsa(w, "btnAceptar")
                                                   mensaje = w.Controls("lblMensaje").Text
                                                   ' The lower-case user and password are accepted, and
                                                   ' the authorizer is recorded as TCOSUP.
                                                   w.Controls("txtClave").Text = "tco1"
                                                   Pulsa(w, "btnAceptar")
                                               End Sub)
        Assert.Equal("Usuario no autorizado", mensaje)
        Assert.Equal({"TCOSUP", "104.4"}, {f.autorizaDescuento, total.ToString("0.##")})
        ' The discount percentage lands on the sale's line in partvta.
        Assert.Equal(10D, CDec(Db("SELECT descuento FROM partvta WHERE articulo = 'TCOA'").Rows(0)(0)))
        ' The discount ends with the charged sale: the next sale starts without one.
        Assert.Equal(0D, CDec(f.descuento))
    End Sub

    <Fact>
    Public Sub A_button_added_under_the_open_category_is_drawn_there_and_sells_its_product_and_can_be_edited()
        Dim pagina As String = Nothing, cargado As String = Nothing, filas As Integer
        Touch(Sub(f)
                  ' Opening the TCOBEBIDAS category on Web1 makes it the parent of the button
                  ' added from the right pane.
                  Enlace(f, "Web1", "BOTONES_TCOBEBIDAS")
                  ' This opens frmBoton empty; fill tells the new-button case from the edit case
                  ' by the empty txtBoton.
                  Enlace(f, "Web2", "NUEVO_BOTON_DERECHO")
                  ' After saving, the right pane is rewritten to derecha.html, so its text must
                  ' contain the new button's link.
                  pagina = File.ReadAllText(Path.Combine(AppPath, "interface", "derecha.html"))
                  Enlace(f, "Web2", "PRODUCTO_TCOCAFE")
                  ' The button's PRODUCTO action sells TCOA, leaving one row in the sale grid.
                  filas = CType(CType(f, Form).Controls.Find("dgv", True)(0), DataGridView).Rows.Count
                  ' MODIFICAR opens frmBoton loaded with the saved button; cargado checks that its
                  ' description came back before it is changed.
                  Enlace(f, "Web2", "MODIFICAR_TCOCAFE")
              End Sub, "frmBoton", Sub(w)
                                       If w.Controls("txtBoton").Text = "" Then
                                           w.Controls("txtBoton").Text = "TCOCAFE"
                                           w.Controls("txtDescripcion").Text = "Cafe TCO"
                                           w.Controls("cboAccion").Text = "PRODUCTO"
                                           w.Controls("txtParametro").Text = "TCOA"
                                           w.Controls("txtOrden").Text = "2"
                                       Else
                                           cargado = w.Controls("txtDescripcion").Text
                                           w.Controls("txtDescripcion").Text = "Cafe grande TCO"
                                       End If
                                       Pulsa(w, "btnGuardar")
                                   End Sub)
        Assert.Contains("PRODUCTO_TCOCAFE", pagina)
        Assert.Equal({"1", "Cafe TCO"}, {filas.ToString, cargado})
        Dim b = Db("SELECT izquierdaderecha, botonpadre, descripcion, accion, parametro, orden FROM touchscreen WHERE unidaddenegocio = 'BAR' AND boton = 'TCOCAFE'")
        ' Single proves that the edit updated the saved button instead of adding a second row.
        Assert.Equal({"derecha", "TCOBEBIDAS", "Cafe grande TCO", "PRODUCTO", "TCOA", "2"}, b.Rows.Cast(Of DataRow).Single.ItemArray.Select(Function(x) x.ToString))
    End Sub

    <Fact>
    Public Sub The_Down_key_puts_the_code_of_the_product_chosen_in_the_search_in_the_code_box()
        Dim codigo As String = Nothing
        Touch(Sub(f)
                  ' Down, with text typed in the box, opens the product search listing the
                  ' products that match "cafe tco".
                  Teclea(f, "cafe tco", Keys.Down)
                  codigo = CType(f, Form).Controls.Find("txtProducto", True)(0).Text
              End Sub, "frmLogin", Sub(w)
                                       Dim g = CType(w.Controls("DataGridView1"), DataGridView)
                                       ' The first row is chosen by making one of its cells
                                       ' current.
                                       g.CurrentCell = g.Rows(0).Cells(1)
                                       ' The accept button is found by its caption, where & marks
                                       ' its access key.
                                       CType(w.Controls.Cast(Of Control).First(Function(c) c.Text = "&Aceptar"), Button).PerformClick()
                                   End Sub)
        Assert.Equal("TCOA", codigo)
    End Sub
End Class
