Imports System.Windows.Forms

''' <summary>139_part (TICKETTOUCH): the sale's ticket (layout Ticket.mrt) printed, shown or exported to PDF, with its payments summed up.</summary>
Public Class Part139Tests
    Implements IDisposable
    ''' <summary>
    ''' After a run with Impresora=P139PRN, the printed output is read back from this text file
    ''' under print, whose name matches the printer passed.
    ''' </summary>
    Private ReadOnly Impreso As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P139PRN.txt")
    ''' <summary>
    ''' The PDF export is expected in AppPath, named after sale 9139.
    ''' </summary>
    Private ReadOnly Pdf As String = Path.Combine(AppPath, "Venta_9139.pdf")
    ''' <summary>
    ''' Parameters travel as one string of ?Name=Value pairs; DiseniandoMe=NO keeps the layout
    ''' designer from opening, as the third test shows.
    ''' </summary>
    Private Const Parametros As String = "?Empresa=Cafe 139?Venta=9139?TotalConLetra=CIENTO DIECISEIS?DiseniandoMe=NO?DesglosarImpuesto=SI"

    Public Sub New()
        Dispose()
        Db("INSERT INTO ventas (venta, usuario, cliente, importe, impuesto) VALUES (9139, 'P139U', 'P139C', 100, 16); INSERT INTO partvta (venta, articulo, cantidad, precio) VALUES (9139, 'P139A', 2, 50); " &
           "INSERT INTO ventasPagos (venta, concepto, moneda, pago, pagomxn) VALUES (9139, 'EFECTIVO', 'MXN', 100, 100); INSERT INTO ventasPagos (venta, concepto, moneda, pago, tc, pagomxn) VALUES (9139, 'DOLARES', 'USD', 1, 16, 16); " &
           "INSERT INTO usuarios (usuario, nombre) VALUES ('P139U', 'Cajera 139')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM ventas WHERE venta = 9139; DELETE FROM partvta WHERE venta = 9139; DELETE FROM ventasPagos WHERE venta = 9139; DELETE FROM usuarios WHERE usuario = 'P139U'")
        File.Delete(Impreso)
        File.Delete(Pdf)
    End Sub

    ' Runs the script as the host does while closing each window that comes up; answers the windows' texts.
    Private Shared Function Ventanas(parametros As String) As List(Of String)
        ' Filled from the timer's tick while RunScript runs. Each entry is a window's name, a
        ' colon, and the texts of its direct child controls run together.
        Dim vistas As New List(Of String)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' The loop works on a list taken beforehand, so closing windows
                                   ' inside it does not disturb the enumeration.
                                   For Each w In FormasAbiertas().ToList
                                       vistas.Add(w.Name & ":" & String.Join("", w.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            RunScript("TICKETTOUCH", parametros)
        End Using
        Return vistas
    End Function

    <Fact>
    Public Sub Main_prints_the_sale_with_its_payments_and_cashier_on_the_named_printer()
        ' With a printer named and PorPantalla=0, no window may come up at all.
        Assert.Empty(Ventanas(Parametros & "?PorPantalla=0?Impresora=P139PRN"))
        Dim texto = File.ReadAllText(Impreso)
        Assert.Contains("<p>EFECTIVO: <strong>    $100.00</strong></p>", texto)
        ' The dollar payment of 1 at T.C. 16 was stored as 16 in pagomxn, next to the 100 paid in
        ' cash.
        Assert.Contains("<p>Total USD recibidos: <strong>$1.00</strong></p><p>T.C.: <strong>$16.00</strong></p>", texto)
        ' The figure 116 matches importe 100 plus impuesto 16 of the inserted sale.
        Assert.Contains("nImporte: 116", texto)
        Assert.Contains("P139U | Cajera 139", texto)
        Assert.Contains("Cafe 139 | *** GRACIAS POR SU COMPRA ***", texto)
    End Sub

    <Fact>
    Public Sub Without_a_printer_it_is_shown_and_by_WhatsApp_it_is_also_exported_to_pdf()
        ' With Impresora empty the ticket goes to a window; PorWhatsApp=si also writes the PDF.
        Dim vistas = Ventanas(Parametros & "?PorPantalla=0?Impresora=?PorWhatsApp=si")
        Assert.Single(vistas)
        Assert.Contains("P139A", vistas(0))
        Assert.True(File.Exists(Pdf))
        ' Nothing may reach the print file when no printer is named.
        Assert.False(File.Exists(Impreso))
    End Sub

    <Fact>
    Public Sub Without_DiseniandoMe_the_designer_opens()
        ' Only Empresa is passed, so DiseniandoMe is absent.
        Dim vistas = Ventanas("?Empresa=Cafe 139")
        Assert.Single(vistas)
        Assert.Contains("Diseño:", vistas(0))
    End Sub

    <Fact>
    Public Sub A_sale_number_that_is_not_a_number_makes_no_ticket()
        ' The sale number carries extra SQL text; the script must show nothing and print nothing.
        Assert.Empty(Ventanas("?Empresa=Cafe 139?Venta=9139 OR 1=1?DiseniandoMe=NO?PorPantalla=0?Impresora=P139PRN"))
        Assert.False(File.Exists(Impreso))
    End Sub
End Class
