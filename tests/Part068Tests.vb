Imports System.Windows.Forms

''' <summary>068_part (TICKET NTS): prints, shows or designs the ticket of a sale through the report class.</summary>
Public Class Part068Tests
    Implements IDisposable

    Private ReadOnly Impreso As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P068PRN.txt")

    Public Sub New()
        Dispose()
        ' Sale 9068 has one line: 2 units at 100 with discount 10 and code DESC68. It also has an
        ' option named Leche, a customer, a cashier with a name, and a card payment row with
        ' points.
        Db("INSERT INTO ventas (venta, cliente, usuario, concepto2, ganador, ganadorarticulo, ganadorcodigo) VALUES (9068, 'P068CLI', 'P068U', 'A02', 1, 'P068A', 'X9');
            INSERT INTO partvta (venta, id_salida, tipo_doc, serieDocumento, articulo, cantidad, precio, costo, descuento, impuesto, observ, partida, usuario, usuhora, almacen, lista, clave, prcantidad, prdescrip, estado, preciobase, caja, devolucion, devconf, id_entrada, invent, costo_u, donativo, coddesc)
            VALUES (9068, 906801, 'REM', 'A', 'P068A', 2, 100, 50, 10, 16, 'Cafe', 1, 'P068U', '10:00', 1, 1, 'P068A', 2, 'Cafe', 'CO', 100, 'CAJA1', 0, 0, 0, 1, 50, 0, 'DESC68');
            INSERT INTO partvtaopciones (id_salida, articulo) VALUES (906801, 'P068OPC'); INSERT INTO prods (articulo, descrip) VALUES ('P068OPC', 'Leche'); INSERT INTO prods (articulo, descrip) VALUES ('P068A', 'Cafe');
            INSERT INTO clients (cliente, nombre) VALUES ('P068CLI', 'Cliente 68'); INSERT INTO usuarios (usuario, nombre) VALUES ('P068U', 'Cajero 68');
            INSERT INTO BBVA_Transacciones (venta, NumeroTarjeta, ProductoTarjeta, EmisorTarjeta, ModoLectura, SecuenciaTransaccion, Importe, FechaHora, PesosRedimidos, Firma, TarjetaHabiente, SaldoAnteriorPuntos, PuntosRedimidos, SaldoPuntosDisponibles)
            VALUES (9068, '****1234', 'c', '', '05', '77', 232, '2026-12-15 10:00:00', 1550, 'ELECTRONICA', 'ANA LOPEZ', 12345, 1550, 10795)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM ventas WHERE venta = 9068; DELETE FROM partvta WHERE venta = 9068; DELETE FROM partvtaopciones WHERE id_salida = 906801; DELETE FROM prods WHERE articulo LIKE 'P068%';
            DELETE FROM clients WHERE cliente = 'P068CLI'; DELETE FROM usuarios WHERE usuario = 'P068U'; DELETE FROM BBVA_Transacciones WHERE venta = 9068")
        File.Delete(Impreso)
    End Sub

    ' Runs the script while closing each window that comes up, keeping the report windows' and message boxes' title and text.
    Private Shared Function Ventanas(parametros As String) As List(Of String)
        Dim vistas As New List(Of String)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' Report viewers and message boxes (matched by type name)
                                       ' are recorded by title and child control text. Then every
                                       ' window is closed.
                                       If w.Name = "ReportViewer" OrElse w.GetType.Name.Contains("MessageBox") Then vistas.Add(w.Text & ":" & String.Join("", w.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            ' Every run of TICKET NTS is expected to return "Iniciando el proceso", whatever it
            ' prints or shows.
            Assert.Equal("Iniciando el proceso", RunScript("TICKET NTS", parametros))
        End Using
        Return vistas
    End Function

    <Fact>
    Public Sub Main_prints_the_ticket_then_a_customer_copy_and_a_reprint_copy_for_a_discounted_sale()
        Assert.Empty(Ventanas("?Empresa=Cafe 68?PorPantalla=0?Impresora=P068PRN?Venta=9068?DiseniandoMe=NO?TotalConLetra=DOSCIENTOS"))
        ' The print file is split into pages at form feeds, and only pages with "Ticket" count as
        ' copies.
        Dim copias = File.ReadAllText(Impreso).Split({vbFormFeed}, StringSplitOptions.RemoveEmptyEntries).Where(Function(c) c.Contains("Ticket")).ToList
        Assert.Equal(3, copias.Count)
        ' The first copy's encabezado is empty. The second is marked CLIENTE and the third
        ' REIMPRESION.
        Assert.Contains("encabezado: " & vbCrLf, copias(0))
        Assert.Contains("CLIENTE", copias(1))
        Assert.Contains("REIMPRESION", copias(2))
        Dim t = copias(0)
        Assert.Contains("| P068A | 2 | 100 |", t)
        Assert.Contains("Opción: Leche.", t)
        ' The cashier's code is printed with the name found in usuarios.
        Assert.Contains("P068U | Cajero 68", t)
        Assert.Contains("Cafe 68 | *** GRACIAS POR SU COMPRA ***", t)
        ' 10% off a price of 100 on 2 units, before tax.
        Assert.Contains("nDescuentoTotal2: $ 20.00", t)
        ' The winning code line shows coddesc from the sale line. The ganadorcodigo X9 appears in
        ' the banner below.
        Assert.Contains("CODIGO GANADOR: DESC68", t)
        Assert.Contains("¡¡¡¡¡¡¡¡¡¡¡¡¡ X9 !!!!!!!!!!!!!!", t)
        ' The amount comes from the card payment row.
        Assert.Contains("IMPORTE: $ 232.00", t)
        ' The 1550 stored as PesosRedimidos is printed as 15.5, a hundredth of it.
        Assert.Contains("PAGADO CON PUNTOS BBVA: $15.5", t)
        Assert.Contains("I@1: 77", t)
        ' The 10795 points balance is printed with a thousands separator.
        Assert.Contains("SALDO ACTUAL: (PTS): 10,795", t)
    End Sub

    <Fact>
    Public Sub Without_DiseniandoMe_the_designer_opens_with_the_placeholder_user_and_on_screen_it_is_shown()
        ' Without DiseniandoMe the report opens in the designer three times. The user shows as SYS
        ' | SYS instead of the sale's cashier.
        Dim vistas = Ventanas("?Empresa=Cafe 68?Venta=9068")
        Assert.Equal(3, vistas.Count)
        Assert.All(vistas, Sub(v) Assert.StartsWith("Diseño - Ticket:", v))
        Assert.Contains("SYS | SYS", vistas(0))
        ' With DiseniandoMe=NO and PorPantalla=1, the three copies are shown in viewers titled
        ' Ticket, and nothing is printed.
        vistas = Ventanas("?Empresa=Cafe 68?Venta=9068?DiseniandoMe=NO?PorPantalla=1?Impresora=P068PRN")
        Assert.Equal(3, vistas.Count)
        Assert.All(vistas, Sub(v) Assert.StartsWith("Ticket:", v))
        Assert.False(File.Exists(Impreso))
    End Sub

    <Fact>
    Public Sub A_sale_that_does_not_exist_or_is_not_a_number_prints_nothing()
        ' The missing sale is told in a message box (Mono draws its text, it has no control for it).
        Assert.Single(Ventanas("?PorPantalla=0?Impresora=P068PRN?Venta=9999068?DiseniandoMe=NO"))
        ' A sale code that is not a number opens no window at all.
        Assert.Empty(Ventanas("?PorPantalla=0?Impresora=P068PRN?Venta=abc?DiseniandoMe=NO"))
        Assert.False(File.Exists(Impreso))
    End Sub
End Class
