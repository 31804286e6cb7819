' Tests the quick checkout script 025_part by loading its compiled MainClass, setting the fields
' the host sets, and working its form from the Shown event, while a timer closes or drives every
' other window it opens. The constructor seeds sale 92501 and everything it touches (payment
' concepts, a dollar rate, a product, a customer, vouchers). Dispose clears those rows and every
' table the checkout writes to, so each test starts from the same state. Each test then checks the
' script's ReturnValue and reads back the rows it saved.
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>025_part: quick checkout of a sale: payments by method, then the sale saved with its document
''' number, stock, cash flow and online-store note; or the balance put on the customer's credit.</summary>
Public Class Part025Tests
    Implements IDisposable

    ''' <summary>
    ''' The sale's total is Importe plus Impuesto, 100 + 16 = 116, and every amount the tests expect
    ''' follows from it: paying 150 gives change 34, and leaving 50 unpaid puts 66 on credit.
    ''' </summary>
    Private Const Parametros As String = "?Venta=92501?Importe=100?Impuesto=16?Tipo=1?Moneda=MXN?Usuario=U025?Estacion=P025?Sucursal=S25?tipoDoc=1?SerieDocT=P025?cliente=C025?cobranza=1"

    Public Sub New()
        Dispose()
        ' Concept 025T carries a commission of 3, customer C025 has a credit limit of 1000 against
        ' a balance of 900, and voucher 92501 is unpaid while 92502 is paid. IDENTITY_INSERT fixes
        ' the sale number at 92501.
        Db("INSERT INTO concxc (clave_con, descrip, vista, nControl, orden, ingreso, comision, solicitarcuenta) VALUES ('025E', 'EFECTIVO', 1, '112', 99, 1, 0, 0);
            INSERT INTO concxc (clave_con, descrip, vista, nControl, orden, ingreso, comision, solicitarcuenta) VALUES ('025T', 'TARJETA', 1, '117', 98, 1, 3, 0);
            INSERT INTO monedas (moneda, tc, usufecha) VALUES ('USD', 17.5, '2025-02-05');
            SET IDENTITY_INSERT ventas ON; INSERT INTO ventas (venta, estado, importe, impuesto, cliente, online, orden) VALUES (92501, 'PE', 100, 16, 'C025', 1, 2501);
            INSERT INTO partvta (venta, articulo, cantidad, precio, descuento, almacen, usuario, usufecha, usuhora, puid, estado) VALUES (92501, 'P025A', 2, 50, 0, 1, 'U025', '2026-12-15', '10:00:00', 'P025-L1', 'PE');
            INSERT INTO prods (articulo, descrip, existencia, por_surt, invent) VALUES ('P025A', 'Producto 25', 10, 0, 1);
            INSERT INTO clients (cliente, nombre, credito, saldo, dias, cobrador) VALUES ('C025', 'Cliente 25', 1000, 900, 30, 'COB1');
            INSERT INTO vales (vale, importe, pagado) VALUES (92501, 40, 0); INSERT INTO vales (vale, importe, pagado) VALUES (92502, 40, 1)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' This also deletes the P025Ticket counter in consec and the DEV concept one test adds,
        ' found by its description '025 VALE'.
        Db("DELETE FROM concxc WHERE clave_con LIKE '025%'; DELETE FROM monedas WHERE usufecha = '2025-02-05'; DELETE FROM ventas WHERE venta = 92501; DELETE FROM partvta WHERE venta = 92501;
            DELETE FROM ventaspagos WHERE venta = 92501; DELETE FROM prods WHERE articulo = 'P025A'; DELETE FROM movsinv WHERE articulo = 'P025A'; DELETE FROM clients WHERE cliente = 'C025';
            DELETE FROM flujo WHERE venta = 92501; DELETE FROM cobranza WHERE venta = 92501; DELETE FROM cobdet WHERE venta = 92501; DELETE FROM NotasWC WHERE orden = 2501;
            DELETE FROM consec WHERE dato = 'P025Ticket'; DELETE FROM vales WHERE vale IN (92501, 92502); DELETE FROM concxc WHERE descrip = '025 VALE'")
    End Sub

    ' Shows the checkout as Main does; drive works it once it is up, any other form (MENSAJE) is closed
    ' as a user would, or worked once by dialogos. Gives the script's ReturnValue.
    Private Shared Function Run(drive As Action(Of Form), Optional parametros As String = Parametros, Optional dialogos As Action(Of Form) = Nothing) As String
        ' The host finds Inventario.dll beside it in AppPath; this process starts elsewhere.
        Assembly.LoadFrom(Path.Combine(AppPath, "Inventario.dll"))
        Dim f As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "025_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        f.Uid = "U025"
        f.Estacion = "P025"
        f.MyParameters = parametros
        ' The timer ticks every 100 ms while a dialog stays open, so this set makes dialogos work
        ' each window only once.
        Dim vistas As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' frmCobroV24 is the checkout itself, which drive works, so it
                                   ' is skipped here.
                                   For Each w In FormasAbiertas().Where(Function(x) x.Name <> "frmCobroV24").ToList
                                       If dialogos Is Nothing Then
                                           w.Close()
                                       ElseIf vistas.Add(w) Then
                                           ' BeginInvoke runs dialogos on the window's own message
                                           ' loop instead of inside Tick, so a modal dialog opened
                                           ' from it can be worked in turn.
                                           w.BeginInvoke(dialogos, w)
                                       End If
                                   Next
                               End Sub
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 ' Closing the form after drive makes Main return;
                                                 ' ReturnValue stays "" when nothing closed the sale.
                                                 drive(CType(s, Form))
                                                 CType(s, Form).Close()
                                             End Sub
            t.Start()
            f.Main()
        End Using
        Return f.ReturnValue
    End Function

    ' Types an amount for the method shown and adds it, as Enter does.
    Private Shared Sub Paga(w As Form, metodo As String, importe As String)
        ' With an empty method the method already shown is kept; the cash test's flow rows show
        ' that this is 025E.
        If metodo <> "" Then w.Controls.Find("txtMPago", True)(0).Text = metodo
        w.Controls.Find("txtImporte", True)(0).Text = importe
        CType(w.Controls.Find("btnAgregar", True)(0), Button).PerformClick()
    End Sub

    Private Shared Function Texto(w As Form, nombre As String) As String
        Return w.Controls.Find(nombre, True)(0).Text
    End Function

    <Fact>
    Public Sub Paying_in_cash_with_change_saves_the_sale_stock_cash_flow_and_store_note()
        Dim r = Run(Sub(w)
                        Paga(w, "", "50")
                        Paga(w, "", "100")
                    End Sub)
        ' Change 34.00 is 50 + 100 − 116.
        Assert.Equal("Ok.|34.00|TICKET P0251|1|0", r)
        Dim v = Db("SELECT estado, tipo_doc, seriedocumento, no_referen, concepto1, estatuswc, usuario, pago1, sincwc FROM ventas WHERE venta = 92501").Rows(0)
        ' pago1 records the 150 handed over, not the 116 total, and because the sale is online its
        ' store status becomes completed.
        Assert.Equal({"CO", "REM", "P025", "1", "025E", "completed", "U025", "150", "0"}, v.ItemArray.Select(Function(x) If(TypeOf x Is String, CStr(x), CDec(x).ToString("0.##"))).ToArray)
        Assert.Equal("CO", Db("SELECT estado FROM partvta WHERE venta = 92501").Rows(0)(0))
        ' Stock 10 less the 2 units on the sale's line leaves 8.
        Assert.Equal(8D, CDec(Db("SELECT existencia FROM prods WHERE articulo = 'P025A'").Rows(0)(0)))
        Assert.Equal({"025E I 50", "025E I 100", "CAM E 34"}, Db("SELECT concepto2, ing_eg, importe FROM flujo WHERE venta = 92501 ORDER BY ing_eg DESC, importe").Rows.Cast(Of DataRow).Select(Function(x) x(0) & " " & x(1) & " " & CDec(x(2)).ToString("0")).ToArray)
        Assert.Contains("Documento: REM1", CStr(Db("SELECT nota FROM NotasWC WHERE orden = 2501").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub A_card_commission_is_owed_on_top_so_paying_the_total_by_card_does_not_close_the_sale()
        Dim vista As String() = Nothing
        Dim r = Run(Sub(w)
                        Paga(w, "025T - TARJETA", "116")
                        vista = {Texto(w, "txtComision"), Texto(w, "txtCambio"), CStr(w.Visible), CStr(Muestra(CType(w.Controls.Find("dgvPagos", True)(0), DataGridView), 0, 1))}
                    End Sub)
        ' The 3% commission on 116 is 3.48, so paying 116 by card still leaves −3.48 as change;
        ' Muestra confirms the grid really draws the payment's cell.
        Assert.Equal({"3.48", "-3.48", "True", "True"}, vista)
        ' The sale stays pending, yet its card payment is already stored in ventaspagos.
        Assert.Equal("", r)
        Assert.Equal("PE", Db("SELECT estado FROM ventas WHERE venta = 92501").Rows(0)(0))
        Assert.Equal(1, Db("SELECT * FROM ventaspagos WHERE venta = 92501 AND concepto = '025T' AND pago = 116").Rows.Count)
    End Sub

    <Fact>
    Public Sub A_reopened_checkout_continues_from_the_saved_payments_and_a_deleted_one_is_gone()
        ' The first run pays 16 and closes the form, leaving that payment saved without closing
        ' the sale.
        Run(Sub(w) Paga(w, "", "16"))
        Dim vista As String() = Nothing
        Run(Sub(w)
                vista = {Texto(w, "txtPagado"), Texto(w, "txtCambio")}
                Dim g = CType(w.Controls.Find("dgvPagos", True)(0), DataGridView)
                w.GetType.GetMethod("dgvPagos_CellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(w, {g, New DataGridViewCellEventArgs(g.Columns("btnEliminar").Index, 0)})
            End Sub)
        ' On reopening, the checkout shows 16 paid and 16 − 116 = −100 as change; deleting the row
        ' through its btnEliminar cell removes it from ventaspagos.
        Assert.Equal({"16.00", "-100.00"}, vista)
        Assert.Equal(0, Db("SELECT * FROM ventaspagos WHERE venta = 92501").Rows.Count)
    End Sub

    <Fact>
    Public Sub Escape_leaves_without_a_sale_and_an_overpayment_of_10000_is_refused()
        Dim r = Run(Sub(w)
                        ' 10116 overpays the 116 total by 10000; nothing is saved for it, and
                        ' Escape then leaves with an empty return.
                        Paga(w, "", "10116")
                        w.GetType.GetMethod("txtImporte_KeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(w, {Nothing, New KeyEventArgs(Keys.Escape)})
                    End Sub)
        Assert.Equal("", r)
        Assert.Equal(0, Db("SELECT * FROM ventaspagos WHERE venta = 92501").Rows.Count)
        Assert.Equal("PE", Db("SELECT estado FROM ventas WHERE venta = 92501").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub Cobranza_puts_the_balance_on_credit_within_the_customers_limit()
        Db("UPDATE ventas SET online = 0 WHERE venta = 92501")
        Dim r = Run(Sub(w)
                        Paga(w, "", "50")
                        CType(w.Controls.Find("btnCobranza", True)(0), Button).PerformClick()
                    End Sub)
        ' With the balance put on credit there is no change, so the second field is 0.
        Assert.Equal("Ok.|0|TICKET P0251|1|0", r)
        Dim c = Db("SELECT importe, saldo, tipo_doc, no_referen, cobrador, estado FROM cobranza WHERE venta = 92501").Rows(0)
        ' The unpaid 116 − 50 = 66 becomes both the charge and its open balance, under collector
        ' COB1 taken from the customer.
        Assert.Equal({"66", "66", "TK", "1", "COB1", "P"}, {CDec(c(0)).ToString("0"), CDec(c(1)).ToString("0"), c(2), c(3), c(4), c(5)})
        Assert.Equal(1, Db("SELECT * FROM cobdet WHERE venta = 92501 AND cargo_ab = 'C' AND importe = 66").Rows.Count)
        ' The customer's balance goes from 900 to 966, which stays within the 1000 limit.
        Assert.Equal(966D, CDec(Db("SELECT saldo FROM clients WHERE cliente = 'C025'").Rows(0)(0)))
        Assert.Equal(0, Db("SELECT * FROM flujo WHERE venta = 92501 AND ing_eg = 'E'").Rows.Count)
    End Sub

    <Fact>
    Public Sub Cobranza_leaves_out_an_amount_typed_but_not_added()
        Db("UPDATE ventas SET online = 0 WHERE venta = 92501")
        Run(Sub(w)
                Paga(w, "", "50")
                w.Controls.Find("txtImporte", True)(0).Text = "20"
                CType(w.Controls.Find("btnCobranza", True)(0), Button).PerformClick()
            End Sub)
        ' The 20 typed without pressing Agregar is ignored: credit is still 66, so the balance is
        ' again 966.
        Assert.Equal(966D, CDec(Db("SELECT saldo FROM clients WHERE cliente = 'C025'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Without_a_dollar_rate_a_cash_sale_closes_and_clears_an_old_dollar_payment()
        ' A dollar rate of 0, plus an old dollar payment of 50 under EFU left on the sale.
        Db("UPDATE monedas SET tc = 0 WHERE usufecha = '2025-02-05'; UPDATE ventas SET pago4 = 50, concepto4 = 'EFU' WHERE venta = 92501")
        Assert.Equal("Ok.|0.00|TICKET P0251|1|0", Run(Sub(w) Paga(w, "", "116")))
        ' Closing the sale clears that dollar payment: the amount becomes 0 and the concept empty.
        Assert.Equal({"0", ""}, Db("SELECT pago4, concepto4 FROM ventas WHERE venta = 92501").Rows(0).ItemArray.Select(Function(x) If(TypeOf x Is String, CStr(x), CDec(x).ToString("0.##"))).ToArray)
    End Sub

    <Fact>
    Public Sub Cobranza_is_refused_over_the_credit_limit_and_for_the_generic_customer()
        ' A balance of 990 plus the 116 total gives 1106, which is over the 1000 limit, so the
        ' credit button adds no cobranza row.
        Db("UPDATE ventas SET online = 0 WHERE venta = 92501; UPDATE clients SET saldo = 990 WHERE cliente = 'C025'")
        Dim r = Run(Sub(w) CType(w.Controls.Find("btnCobranza", True)(0), Button).PerformClick())
        Assert.Equal("", r)
        Assert.Equal(0, Db("SELECT * FROM cobranza WHERE venta = 92501").Rows.Count)
        Dim habilitado As Boolean = True
        ' Without a customer in the parameters, the credit button is disabled on the form.
        Run(Sub(w) habilitado = w.Controls.Find("btnCobranza", True)(0).Enabled, Parametros.Replace("?cliente=C025", ""))
        Assert.False(habilitado)
    End Sub

    <Fact>
    Public Sub A_voucher_must_exist_and_be_unpaid_and_gives_its_amount()
        Dim vista As New List(Of String)
        Run(Sub(w)
                Dim valida = w.GetType.GetMethod("ValidaVale", BindingFlags.NonPublic Or BindingFlags.Instance)
                ' 92502 is already paid and 92599 does not exist, so only 92501 validates, putting
                ' its 40.00 into txtImporte.
                For Each vale In {92502, 92599, 92501}
                    vista.Add(valida.Invoke(w, {vale}) & " " & Texto(w, "txtImporte"))
                Next
            End Sub)
        Assert.Equal({"False ", "False ", "True 40.00"}, vista)
    End Sub

    <Fact>
    Public Sub A_voucher_and_then_its_amount_are_typed_on_the_keypad()
        Db("INSERT INTO concxc (clave_con, descrip, vista, nControl, orden, ingreso, comision, solicitarcuenta) VALUES ('DEV', '025 VALE', 1, '118', 97, 1, 0, 0)")
        ' The keypad takes these in order, the voucher number first and then the amount, one each
        ' time it opens.
        Dim teclas As New Queue(Of String)({"92501", "30"}), vista As String() = Nothing
        ' NETINPUTBOX refuses Aceptar while empty (Valida=Si); its keypad (Teclado=1) gives the voucher.
        Run(Sub(w)
                w.GetType.GetMethod("txtImporte_KeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(w, {Nothing, New KeyEventArgs(Keys.F7)})
                vista = {Texto(w, "txtMPago"), Texto(w, "txtImporte")}
            End Sub, Parametros & "?nTeclado=1", Sub(d)
                                                     If d.Name = "frmTecladoNumerico" Then
                                                         ' Each character of the next queued text is pressed
                                                         ' as that digit's button.
                                                         For Each c In teclas.Dequeue
                                                             CType(d.Controls.Find("btn" & c, True)(0), Button).PerformClick()
                                                         Next
                                                     Else
                                                         CType(d.Controls("btnAceptar"), Button).PerformClick()
                                                         CType(d.Controls("btnTeclado"), Button).PerformClick()
                                                     End If
                                                     ' Once the keypad has its digits, or the input box
                                                     ' has its value, Aceptar closes that dialog.
                                                     CType(d.Controls("btnAceptar"), Button).PerformClick()
                                                 End Sub)
        ' The method switches to the DEV voucher concept, and the amount is the 30 typed on the
        ' keypad rather than the voucher's 40.
        Assert.Equal({"DEV - 025 VALE", "30"}, vista)
    End Sub
End Class
