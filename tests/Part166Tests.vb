Imports System.Windows.Forms

''' <summary>166_part (RES_MESAS): one restaurant table: its orders, the kitchen tickets, the bill and the
''' pending sale it is closed into. Its questions go through PREGUNTA, its messages through MENSAJE.</summary>
Public Class Part166Tests
    Implements IDisposable

    ''' <summary>
    ''' The tests read the printed output from this file, named after the Windows printer of P166
    ''' BARRA in the print folder.
    ''' </summary>
    Private ReadOnly Impresion As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P166-BARRA.txt")

    Public Sub New()
        Dispose()
        ' Table 9166 starts ready, inactive, with waiter P166M and no diners or tip. Two drinks at
        ' 25 and 15 print to P166 BARRA and carry the 16 rate of P166IVA. The station's ticket
        ' printer is P166-TICKET.
        Db("INSERT INTO r_mesas (mesa, unionmesa, estado, activa, mesero, comensales, propina_porcentaje, propina_importe, impresora) VALUES ('9166', '', 'LISTA', 0, 'P166M', 0, 0, 0, '');
            INSERT INTO r_clasificacion (clasificacion, descripcion, incluirencarta) VALUES ('P166 BEBIDAS', 'Bebidas', 1);
            INSERT INTO r_subclasificacion (subclasificacion, clasificacion, descripcion) VALUES ('P166 Refrescos', 'P166 BEBIDAS', 'Refrescos');
            INSERT INTO r_menu (articulo, descripcion1, impresora, clasificacion, subclasificacion, precio, incluirencarta) VALUES ('P166-COLA', 'Cola', 'P166 BARRA', 'P166 BEBIDAS', 'P166 Refrescos', 25, 1), ('P166-AGUA', 'Agua', 'P166 BARRA', 'P166 BEBIDAS', 'P166 Refrescos', 15, 1);
            INSERT INTO r_impresoras (impresora, impresora_windows) VALUES ('P166 BARRA', 'P166-BARRA');
            INSERT INTO impuestos (impuesto, valor, descrip) VALUES ('P166IVA', 16, 'IVA');
            INSERT INTO prods (articulo, descrip, impuesto, precio1, costo_u) VALUES ('P166-COLA', 'Cola', 'P166IVA', 25, 10), ('P166-AGUA', 'Agua', 'P166IVA', 15, 5);
            INSERT INTO usuarios (usuario, nombre, area, supervisor, clave) VALUES ('P166U', 'P166 Mesero', 'MESEROS', 1, '=>?');
            INSERT INTO econfig (empresa) VALUES ('P166 Restaurante');
            INSERT INTO estaciones (estacion, pticket) VALUES ('P166CAJA', 'P166-TICKET')")
        ' Removed so the kitchen-ticket assertion reads only this run's output. File.Delete does
        ' not throw when the file is absent.
        File.Delete(Impresion)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' partvta goes before ventas, because its subquery finds the sales through ventas.observ.
        Db("DELETE FROM r_mesas WHERE mesa = '9166'; DELETE FROM r_clasificacion WHERE clasificacion LIKE 'P166%'; DELETE FROM r_subclasificacion WHERE clasificacion LIKE 'P166%';
            DELETE FROM r_menu WHERE articulo LIKE 'P166%'; DELETE FROM r_impresoras WHERE impresora LIKE 'P166%'; DELETE FROM impuestos WHERE impuesto = 'P166IVA';
            DELETE FROM prods WHERE articulo LIKE 'P166%'; DELETE FROM usuarios WHERE usuario = 'P166U'; DELETE FROM econfig WHERE empresa LIKE 'P166%'; DELETE FROM estaciones WHERE estacion = 'P166CAJA';
            DELETE FROM r_comandas WHERE mesa = '9166'; DELETE FROM r_cuentasPorComensal WHERE mesa = '9166'; DELETE FROM r_ventasporcobrar WHERE mesa = '9166';
            DELETE FROM partvta WHERE venta IN (SELECT venta FROM ventas WHERE observ LIKE 'Mesa: 9166 %'); DELETE FROM ventas WHERE observ LIKE 'Mesa: 9166 %'")
    End Sub

    ' Opens table 9166 as the host's call RES_MESAS ?Mesa=9166 does (for user P166U at station P166CAJA); once
    ' it is up, drive works it. PREGUNTA is answered from respuestas in turn; RES_VALIDAUSUARIO with P166U's
    ' account and password (123, kept in usuarios.clave as '=>?'); each message (MENSAJE) is kept
    ' and closed, as is any other script's form. Returns the messages.
    Private Shared Function Run(drive As Action(Of Form), ParamArray respuestas As String()) As List(Of String)
        ' Unlike 163_part, Main is called further down, so the script's whole start-up runs.
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "RES_MESAS.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        f.Uid = "P166U"
        f.Estacion = "P166CAJA"
        f.MyParameters = "?Mesa=9166"
        ' avisos collects message texts, n indexes the next answer, and vistas lets each form be
        ' handled once.
        Dim avisos As New List(Of String), n As Integer, vistas As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' MESAS, the table's own form, is left to the Shown handler.
                                   For Each w In FormasAbiertas().Where(Function(x) x.Name <> "MESAS" AndAlso vistas.Add(x)).ToList
                                       If w.Name = "frmPregunta" Then
                                           ' "Si" or "No" selects btnSi or btnNo. Each question
                                           ' takes the next answer, and more questions than
                                           ' answers would index past respuestas.
                                           CType(w.Controls("btn" & respuestas(n)), Button).PerformClick()
                                           n += 1
                                       ElseIf w.Name = "frmValidaUsuario" Then
                                           w.Controls("txtUsuario").Text = "P166U"
                                           w.Controls("txtClave").Text = "123"
                                           CType(w.Controls("btnAceptar"), Button).PerformClick()
                                       Else
                                           ' Each MENSAJE text is kept in the order shown, which
                                           ' the tests compare.
                                           If w.Name = "MENSAJE" Then avisos.Add(w.Controls("lblMensaje").Text)
                                           w.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(s)
                                                 ' A button in drive may already have closed the
                                                 ' form. Otherwise it is closed here so that Main
                                                 ' returns.
                                                 If CType(s, Form).Visible Then CType(s, Form).Close()
                                             End Sub
            ' Main blocks until the form closes, and the timer answers dialogs meanwhile.
            f.Main()
        End Using
        Return avisos
    End Function

    Private Shared Sub Clic(w As Form, boton As String)
        CType(w.Controls(boton), Button).PerformClick()
    End Sub

    ' The menu's button (classification, subclassification or dish) that shows texto.
    Private Shared Sub Elige(w As Form, prefijo As String, texto As String)
        ' The prefix picks the kind of button, and Visible skips buttons not on screen. EndsWith
        ' matches a caption that has text before the given end. First throws if no button matches.
        CType(w.Controls.Cast(Of Control).First(Function(c) c.Name.StartsWith(prefijo) AndAlso c.Visible AndAlso c.Text.EndsWith(texto)), Button).PerformClick()
    End Sub

    Private Shared Sub Comanda(comensal As Integer, articulo As String, precio As Integer)
        ' Confirmed orders with confComandera 2, the same values the first test sees after
        ' Confirmar.
        Db("INSERT INTO r_comandas (mesa, confirmado, confComandera, comensal, articulo, precio) VALUES ('9166', 1, 2, @p0, @p1, @p2)", comensal, articulo, precio)
    End Sub

    <Fact>
    Public Sub A_dish_is_ordered_from_the_menu_for_a_diner_and_confirming_prints_the_kitchen_ticket()
        Dim avisos = Run(Sub(w)
                             Elige(w, "btnClasificacion", "P166 BEBIDAS")
                             Elige(w, "btnSub", "P166 Refrescos")
                             Elige(w, "btnProducto", ":Cola")
                             Clic(w, "btnComensal2")
                             Clic(w, "btnAgregar")
                             ' Dish Cola, diner 2, Agregar, then Confirmar.
                             Clic(w, "btnConfirmar")
                         End Sub)
        ' Confirmar's notice is the only message.
        Assert.Equal({"Orden en proceso"}, avisos)
        Dim r = Db("SELECT comensal, articulo, precio, confirmado, confComandera FROM r_comandas WHERE mesa = '9166'").Rows.Cast(Of DataRow).Single
        ' The price is formatted to whole units, so 25 reads "25".
        Assert.Equal({"2", "P166-COLA", "25", "1", "2"}, {CStr(r("comensal")), r("articulo"), CDec(r("precio")).ToString("0"), CStr(r("confirmado")), CStr(r("confComandera"))})
        ' Ordering puts the table in use.
        Assert.Equal("EN USO", Db("SELECT estado FROM r_mesas WHERE mesa = '9166'").Rows(0)(0))
        ' The kitchen ticket line shows quantity 1, the dish and the diner as "C. 2".
        Assert.Contains("1       Cola C. 2", File.ReadAllText(Impresion))
    End Sub

    <Fact>
    Public Sub Agregar_needs_a_dish_and_a_diner_and_unconfirmed_orders_keep_the_bill_open()
        ' An unconfirmed order, confirmado 0, which blocks closing.
        Db("INSERT INTO r_comandas (mesa, confirmado, confComandera, comensal, articulo, precio) VALUES ('9166', 0, 0, 1, 'P166-AGUA', 15)")
        Dim avisos = Run(Sub(w)
                             ' Agregar with no dish chosen gives the first message.
                             Clic(w, "btnAgregar")
                             ' With the dish box filled but no diner chosen, Agregar gives the
                             ' second message.
                             w.Controls("txtPlatilloSeleccionado").Text = "000001:Cola"
                             Clic(w, "btnAgregar")
                             ' Cerrar is refused while an order is unconfirmed, which gives the
                             ' third message.
                             Clic(w, "btnCerrar")
                             ' Lista is refused because the table is in use, which gives the
                             ' fourth.
                             Clic(w, "btnLista")
                         End Sub)
        Assert.Equal({"Necesita seleccionar el platillo antes", "Necesita indicar el numero de comensales", "Existencia de órdenes sin confirmar. Revise la comandera",
                      "No se puede desactivar una mesa cuando esta en uso"}, avisos)
        ' Nothing was added, and no sale was made.
        Assert.Equal(1, Db("SELECT * FROM r_comandas WHERE mesa = '9166'").Rows.Count)
        Assert.Equal(0, Db("SELECT * FROM ventas WHERE observ LIKE 'Mesa: 9166 %'").Rows.Count)
    End Sub

    <Fact>
    Public Sub Closing_by_diner_makes_a_pending_sale_for_each_and_leaves_the_table_dirty()
        Comanda(1, "P166-COLA", 25)
        Comanda(2, "P166-AGUA", 15)
        Comanda(2, "P166-COLA", 25)
        ' Both questions are answered Si, which closes the bill by diner.
        Run(Sub(w) Clic(w, "btnCerrar"), "Si", "Si")
        Dim v = Db("SELECT venta, importe, estado, observ FROM ventas WHERE observ LIKE 'Mesa: 9166 %' ORDER BY observ")
        ' Diner 1 owes 25 and diner 2 owes 15 + 25 = 40. Both are pending (PE), and ORDER BY
        ' observ puts diner 1 first.
        Assert.Equal({"25|PE|Mesa: 9166 y Comensal: 1", "40|PE|Mesa: 9166 y Comensal: 2"},
                     v.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("importe")).ToString("0") & "|" & r("estado") & "|" & r("observ")))
        ' One sale line per order, three in all.
        Assert.Equal(3, Db("SELECT * FROM partvta WHERE venta IN (SELECT venta FROM ventas WHERE observ LIKE 'Mesa: 9166 %')").Rows.Count)
        ' Line prices exclude the tax: 25 / 1.16 = 21.5517 at P166IVA's rate of 16.
        Assert.Equal(21.5517D, Math.Round(CDec(Db("SELECT precio FROM partvta WHERE articulo = 'P166-COLA' AND venta = @p0", v.Rows(0)("venta")).Rows(0)(0)), 4))
        ' One amount to collect per diner, with the same totals as the sales.
        Assert.Equal({"1|25", "2|40"}, Db("SELECT comensal, importe FROM r_ventasporcobrar WHERE mesa = '9166' ORDER BY comensal").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & CDec(r(1)).ToString("0")))
        ' The orders are removed once billed.
        Assert.Equal(0, Db("SELECT * FROM r_comandas WHERE mesa = '9166'").Rows.Count)
        Assert.Equal("SUCIA", Db("SELECT estado FROM r_mesas WHERE mesa = '9166'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub Closing_keeps_the_cents_of_the_prices_in_the_sale()
        ' Prices with cents for a single diner.
        Db("INSERT INTO r_comandas (mesa, confirmado, confComandera, comensal, articulo, precio) VALUES ('9166', 1, 2, 1, 'P166-COLA', 25.5), ('9166', 1, 2, 1, 'P166-AGUA', 15.25)")
        ' The first question is answered Si and the second No.
        Run(Sub(w) Clic(w, "btnCerrar"), "Si", "No")
        ' 25.5 + 15.25 = 40.75, kept without rounding.
        Assert.Equal(40.75D, CDec(Db("SELECT importe FROM ventas WHERE observ LIKE 'Mesa: 9166 %'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub The_whole_bill_prints_on_the_stations_ticket_printer_with_the_tip()
        Comanda(1, "P166-COLA", 25)
        Comanda(2, "P166-AGUA", 15)
        ' Removed so the read below sees only this run's ticket.
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P166-TICKET.txt"))
        Run(Sub(w)
                ' The tip is taken as a percentage: 10% of 40 is 4, so the total is 44.
                w.Controls("txtPropina1").Text = "10"
                ' The question that printing raises is answered No.
                Clic(w, "btnImprimir")
            End Sub, "No")
        Dim ticket = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P166-TICKET.txt"))
        ' The bill covers both diners, 25 + 15 = 40.
        Assert.Contains("Importe: $40.00", ticket)
        Assert.Contains("Propina: $4.00", ticket)
        Assert.Contains("Total: $44.00", ticket)
    End Sub

    <Fact>
    Public Sub Salir_keeps_the_tables_diners_and_tip()
        Run(Sub(w)
                ' 4 diners and a tip amount of 50.
                w.Controls("txtComensales").Text = "4"
                w.Controls("txtPropina2").Text = "50"
                Clic(w, "btnSalir")
            End Sub)
        Dim m = Db("SELECT comensales, propina_importe, estado FROM r_mesas WHERE mesa = '9166'")
        ' Salir stores the diners and tip in r_mesas and leaves the table ready.
        Assert.Equal("4|50|LISTA", m.Rows(0)(0) & "|" & CDec(m.Rows(0)(1)).ToString("0") & "|" & m.Rows(0)(2))
    End Sub

    <Fact>
    Public Sub A_table_without_a_waiter_opens_once_a_waiters_account_is_given_and_is_his()
        ' The table has no waiter, so opening it asks for an account, which Run supplies as P166U.
        Db("UPDATE r_mesas SET mesero = '' WHERE mesa = '9166'")
        Dim abierta As Boolean
        ' drive runs only from Shown, so abierta being True proves the form opened after the
        ' account was given.
        Run(Sub(w) abierta = True)
        Assert.True(abierta)
        ' The table becomes the waiter's whose account was given.
        Assert.Equal("P166U", Db("SELECT mesero FROM r_mesas WHERE mesa = '9166'").Rows(0)(0))
    End Sub
End Class
