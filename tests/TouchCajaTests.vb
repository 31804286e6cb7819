Imports System.Reflection
Imports System.Windows.Forms

''' <summary>The scripts that the touch screen (091) runs from its left menu for the cash drawer and the products:
''' INGRESODEDINERO (EGRESODEDINERO is its form under the other name), "CORTE Z", CORTECIEGO and
''' ALTAOMODIFICACIONDEARTICULOS.</summary>
Public Class TouchCajaTests
    Implements IDisposable

    ''' <summary>
    ''' The TCJ2 station row inserted by the Z cut test names TCJPRN as its ticket printer, so that
    ''' cut prints here.
    ''' </summary>
    Private ReadOnly Impreso As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "TCJPRN.txt")

    Public Sub New()
        ' Dispose runs first, clearing rows and the print file left by an interrupted earlier run.
        Dispose()
        Db("INSERT INTO coningre (concepto, descrip) VALUES ('TCJFON', 'Fondo TCJ'); INSERT INTO conegre (concepto, descrip) VALUES ('TCJGAS', 'Gasto TCJ');
            INSERT INTO impuestos (impuesto, valor) VALUES ('TCJIVA', 16); INSERT INTO prods (articulo, descrip, linea, impuesto, precio1) VALUES ('TCJA', 'Cafe TCJ', 'TCJL', 'TCJIVA', 100);
            INSERT INTO lineas (linea, descrip) VALUES ('TCJL', 'Bebidas TCJ')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The LIKE 'TCJ%' deletes also catch rows that the scripts under test write for any
        ' station used here, such as the corteszx rows, not only the rows these tests insert.
        Db("DELETE FROM flujo WHERE estacion LIKE 'TCJ%'; DELETE FROM corteszx WHERE estacion LIKE 'TCJ%'; DELETE FROM consec WHERE dato LIKE 'TCJ%'; DELETE FROM estaciones WHERE estacion LIKE 'TCJ%';
            DELETE FROM ventas WHERE venta = 99201; DELETE FROM partvta WHERE id_salida = 99201; DELETE FROM prods WHERE articulo LIKE 'TCJ%'; DELETE FROM lineas WHERE linea = 'TCJL';
            DELETE FROM impuestos WHERE impuesto = 'TCJIVA'; DELETE FROM coningre WHERE concepto = 'TCJFON'; DELETE FROM conegre WHERE concepto = 'TCJGAS'")
        File.Delete(Impreso)
    End Sub

    ' Runs act while a timer stands in for the user: fill works the form named nombre once it is up; the report
    ' viewer is read and closed. Gives the viewer's text.
    Private Shared Function Conduce(act As Action, nombre As String, fill As Action(Of Form)) As String
        ' visto stays Nothing if no ReportViewer ever shows; hecho keeps fill to a single run
        ' although the timer keeps ticking while that form stays open.
        Dim visto As String = Nothing, hecho As Boolean
        ' A Windows Forms timer ticks on the UI thread inside the modal loops that act starts, so
        ' it can reach the dialogs while act is blocked waiting for them to close.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' ToList copies the visible forms before any of them is closed
                                   ' inside the loop.
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).ToList
                                       If w.Name = "ReportViewer" Then
                                           visto = w.Controls("txtReporte").Text
                                           w.Close()
                                       ElseIf w.Name = nombre AndAlso Not hecho Then
                                           hecho = True
                                           ' fill is queued with BeginInvoke, so it runs after
                                           ' this Tick returns and the timer can still close the
                                           ' report viewer that fill's button click opens.
                                           w.BeginInvoke(New MethodInvoker(Sub() fill(w)))
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' act returns only once the forms it opened have been closed, by fill's clicks or by
            ' this timer.
            act()
        End Using
        Return visto
    End Function

    <Fact>
    Public Sub Money_put_in_from_the_touch_screen_menu_is_a_cash_flow_row_of_the_open_cut_with_its_voucher()
        Dim visto = Conduce(Sub()
                                Dim f As Object = Touch091("SUP", "TCJ1", "?Empresa=TCJ EMPRESA?PorPantalla=1")
                                Dim propia As Form = CType(f, Form)
                                ' The left menu's link, as its WebBrowser hands it to the form.
                                AddHandler propia.Shown, Sub()
                                                             ' Enlace hands 091 the link that the Web1 menu would
                                                             ' send. Setting DialogResult afterwards closes 091
                                                             ' once the cash dialog is done, so f.Main returns.
                                                             Enlace(f, "Web1", "PROCEDIMIENTO_OPT_INGRESO")
                                                             propia.DialogResult = DialogResult.Cancel
                                                         End Sub
                                f.Main()
                            End Sub, "frmCaja", Sub(w)
                                                    CType(w.Controls("cboConcepto"), ComboBox).SelectedValue = "TCJFON"
                                                    ' The thousands separator tests the parsing:
                                                    ' "1,500.5" must become 1500.5 in flujo and print as
                                                    ' 1,500.50.
                                                    w.Controls("txtImporte").Text = "1,500.5"
                                                    CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                End Sub)
        Dim r = Db("SELECT ing_eg, concepto, concepto2, importe, corte, usuario FROM flujo WHERE estacion = 'TCJ1'")
        Assert.Equal(1, r.Rows.Count)
        Assert.Equal({"I", "TCJFON", "EFE", "SUP"}, {r.Rows(0)("ing_eg"), r.Rows(0)("concepto"), r.Rows(0)("concepto2"), r.Rows(0)("usuario")})
        Assert.Equal({1500.5D, 0D}, {CDec(r.Rows(0)("importe")), CDec(r.Rows(0)("corte"))})
        ' The voucher is read from the report viewer because the script was given PorPantalla=1.
        Assert.Contains("Importe: 1,500.50", visto)
        Assert.Contains("Concepto: Fondo TCJ", visto)
    End Sub

    <Fact>
    Public Sub The_Z_cut_records_and_prints_the_open_figures_and_closes_them_so_the_next_starts_afresh()
        ' Open flows at TCJ2 (corte 0) are 500 cash in, 20 out as change (CAM) and 100 out as an
        ' expense. The corte 1 row of 999 is already cut and must be ignored. The sale is uncut
        ' (corte 'N'), for 200 plus 32 tax.
        Db("INSERT INTO estaciones (estacion, pticket) VALUES ('TCJ2', 'TCJPRN');
            INSERT INTO flujo (estacion, ing_eg, corte, concepto2, concepto, importe) VALUES ('TCJ2', 'I', 0, 'EFE', 'CLIEN', 500), ('TCJ2', 'E', 0, 'CAM', 'CAM', 20), ('TCJ2', 'E', 0, 'EFE', 'TCJGAS', 100), ('TCJ2', 'I', 1, 'EFE', 'CLIEN', 999);
            INSERT INTO ventas (venta, no_referen, tipo_doc, estado, cierre, corte, caja, estacion, tipo_cam, importe, impuesto) VALUES (99201, 'TCJ1', 'REM', 'CO', 0, 'N', 'TCJ2', 'TCJ2', 1, 200, 32);
            INSERT INTO partvta (id_salida, venta, articulo, cantidad, precio, descuento, impuesto, invent) VALUES (99201, 99201, 'TCJA', 2, 100, 0, 16, 1)")
        RunScript("CORTE Z", "0", "TCJ2")
        ' A second run checks that the cut number advances to 2 and that nothing remains open for
        ' it.
        RunScript("CORTE Z", "0", "TCJ2")
        Dim z = Db("SELECT corte, numerocorte, totalcaja, totalegresos, totalventas, impuesto, clientesatendidos, cajero FROM corteszx WHERE estacion = 'TCJ2' ORDER BY numerocorte")
        Assert.Equal(2, z.Rows.Count)
        ' Cash 500 less the change (20) and the money taken out (100); the second cut finds nothing open.
        Assert.Equal({"Z", "SUP"}, {z.Rows(0)("corte"), z.Rows(0)("cajero")})
        ' totalcaja is 500 − 20 − 100 = 380. totalegresos counts only the 100 expense, not the
        ' change. Sales of 200 and tax of 32 come from the single sale, which is also the one
        ' client served.
        Assert.Equal({380D, 100D, 200D, 32D, 1D}, {CDec(z.Rows(0)("totalcaja")), CDec(z.Rows(0)("totalegresos")), CDec(z.Rows(0)("totalventas")), CDec(z.Rows(0)("impuesto")), CDec(z.Rows(0)("clientesatendidos"))})
        Assert.Equal({2D, 0D, 0D}, {CDec(z.Rows(1)("numerocorte")), CDec(z.Rows(1)("totalcaja")), CDec(z.Rows(1)("totalventas"))})
        Assert.Empty(Db("SELECT * FROM flujo WHERE estacion = 'TCJ2' AND corte = 0").Rows)
        ' The cut also marks the sale as cut, turning corte from N to S.
        Assert.Equal("S", Db("SELECT corte FROM ventas WHERE venta = 99201").Rows(0)(0))
        Dim texto = File.ReadAllText(Impreso)
        Assert.Contains("numeroDeCorte: Z 1", texto)
        ' Printed cash is 500 − 20 = 480, before the expense is taken out; the "c2" format follows
        ' the machine's current culture, as the script's printing is expected to.
        Assert.Contains("totalEfectivo: " & 480D.ToString("c2"), texto)
        Assert.Contains("Gasto TCJ", texto)
    End Sub

    <Fact>
    Public Sub The_blind_cut_records_the_counted_cash_beside_the_figures_and_leaves_the_cut_open()
        ' A single open cash-in of 500 at TCJ3 gives the blind cut a known computed total.
        Db("INSERT INTO flujo (estacion, ing_eg, corte, concepto2, concepto, importe) VALUES ('TCJ3', 'I', 0, 'EFE', 'CLIEN', 500)")
        Conduce(Sub() RunScript("CORTECIEGO", "0", "TCJ3"), "frmCorteCiego", Sub(w)
                                                                      w.Controls("txtImporte").Text = "470"
                                                                      CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                                  End Sub)
        Dim c = Db("SELECT corte, importeCajero, totalcaja FROM corteszx WHERE estacion = 'TCJ3'")
        Assert.Equal(1, c.Rows.Count)
        ' C marks the blind cut; the cashier's counted 470 is stored beside the computed 500.
        Assert.Equal({"C", 470D, 500D}, {c.Rows(0)("corte"), CDec(c.Rows(0)("importeCajero")), CDec(c.Rows(0)("totalcaja"))})
        ' Unlike the Z cut, the flow row keeps corte 0, so the cut stays open.
        Assert.Single(Db("SELECT * FROM flujo WHERE estacion = 'TCJ3' AND corte = 0").Rows)
    End Sub

    <Fact>
    Public Sub A_product_is_shown_and_saved_with_its_price_with_tax_and_kept_without_it()
        Dim mostrado As String = Nothing
        ' ArticulosConImpuesto=1 makes the form show and take prices with tax included;
        ' FormatoDecimal gives the two decimals in "116.00".
        Conduce(Sub() RunScript("ALTAOMODIFICACIONDEARTICULOS", "?FormatoDecimal=##,###,##0.00?ArticulosConImpuesto=1", "TCJ4"), "frmArticulo",
                Sub(w)
                    w.Controls("txtArticulo").Text = "TCJA"
                    ' Setting Text does not raise Leave, so the handler that loads the typed
                    ' product is invoked through reflection.
                    w.GetType.GetMethod("txtArticulo_Leave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(w, {Nothing, EventArgs.Empty})
                    mostrado = w.Controls("txtPrecio").Text
                    w.Controls("txtDescrip").Text = "Cafe grande TCJ"
                    w.Controls("txtPrecio").Text = "232"
                    CType(w.Controls("btnGuardar"), Button).PerformClick()
                End Sub)
        ' The stored price of 100 with the 16 percent tax is 100 × 1.16 = 116.00.
        Assert.Equal("116.00", mostrado)
        Dim p = Db("SELECT descrip, linea, impuesto, precio1 FROM prods WHERE articulo = 'TCJA'").Rows(0)
        Assert.Equal({"Cafe grande TCJ", "TCJL", "TCJIVA"}, {p("descrip"), p("linea"), p("impuesto")})
        ' The 232 entered with tax is stored without it: 232 / 1.16 = 200. Line and tax are kept
        ' as they were.
        Assert.Equal(200D, CDec(p("precio1")))
    End Sub
End Class
