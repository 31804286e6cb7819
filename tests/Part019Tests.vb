Imports System.Windows.Forms

''' <summary>019_part: the VentasPendientes ticket of a sale, printed, shown or opened in the designer.</summary>
Public Class Part019Tests
    Implements IDisposable

    Public Sub New()
        ' Clears leftovers first. tickettext is emptied as a whole, not by key, so the one row
        ' inserted here is the only footer.
        Dispose()
        ' Sale 9019 has two lines, a seller and a customer with names, and a footer 'Vuelva
        ' pronto' with an empty header.
        Db("INSERT INTO ventas (venta, cliente, usuario) VALUES (9019, 'C019', 'U019'); INSERT INTO partvta (id_salida, venta, puid) VALUES (1, 9019, 'A'); INSERT INTO partvta (id_salida, venta, puid) VALUES (2, 9019, 'B');" &
           "INSERT INTO usuarios (usuario, nombre) VALUES ('U019', 'Ana Pérez'); INSERT INTO clients (cliente, nombre) VALUES ('C019', 'Cliente Uno'); DELETE FROM tickettext; INSERT INTO tickettext (TextHeader, Textend) VALUES ('', 'Vuelva pronto')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM ventas WHERE venta = 9019; DELETE FROM partvta WHERE venta = 9019; DELETE FROM usuarios WHERE usuario = 'U019'; DELETE FROM clients WHERE cliente = 'C019'; DELETE FROM tickettext")
    End Sub

    ' Runs the script and closes the report window it opens; gives its title and text.
    Private Shared Function Ventana(parametros As String, ByRef retorno As String) As String()
        Dim vista As String() = Nothing
        ' A Windows Forms timer fires on the UI thread, so it can only tick while RunScript is
        ' pumping messages. Each 200 ms tick looks for the report window.
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   Dim f = FormasAbiertas().FirstOrDefault(Function(x) x.Name = "ReportViewer")
                                   If f Is Nothing Then Return
                                   ' Stopped before reading, so a later tick cannot capture or
                                   ' close another window.
                                   t.Stop()
                                   vista = {f.Text, f.Controls("txtReporte").Text}
                                   f.Close()
                               End Sub
            t.Start()
            retorno = RunScript("019_part", parametros)
        End Using
        ' Nothing when no ReportViewer ever opened.
        Return vista
    End Function

    <Fact>
    Public Sub Prints_the_sale_its_lines_seller_customer_and_the_company_as_header()
        ' Printing to printer T019 writes print\T019.txt beside the test binaries. Deleting it
        ' first makes the read below see only this run.
        Dim archivo = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "T019.txt")
        File.Delete(archivo)
        ' Parameters are ?Name=value pairs, and DesglosarImpuesto=si comes out as SI.
        Assert.Equal("Iniciando el proceso", RunScript("019_part", "?Empresa=Mi Tienda?PorPantalla=0?Impresora=T019?Venta=9019?DesglosarImpuesto=si?DiseniandoMe=NO"))
        Dim texto = File.ReadAllText(archivo)
        ' The header line pairs the company passed in with the footer from tickettext.
        For Each s In {"Empresa: Mi Tienda", "DesglosarImpuesto: SI", "partidas (2 filas)", "U019 | Ana Pérez", "C019 | Cliente Uno", "Mi Tienda | Vuelva pronto"}
            Assert.Contains(s, texto)
        Next
    End Sub

    <Fact>
    Public Sub Shows_the_sale_on_screen()
        Dim retorno As String = Nothing
        Dim vista = Ventana("?Empresa=Mi Tienda?PorPantalla=1?Venta=9019?DiseniandoMe=NO", retorno)
        Assert.Equal("Si pasa por aqui", retorno)
        Assert.Equal("VentasPendientes", vista(0))
        ' With no DesglosarImpuesto parameter the report shows NO, and the venta table shows its
        ' single row.
        Assert.Contains("DesglosarImpuesto: NO", vista(1))
        Assert.Contains("venta (1 filas)", vista(1))
    End Sub

    <Fact>
    Public Sub Opens_the_designer_with_placeholders_when_not_told_otherwise_and_default_footer()
        Db("DELETE FROM tickettext")
        Dim retorno As String = Nothing
        ' Neither PorPantalla nor DiseniandoMe is given, which opens the designer.
        Dim vista = Ventana("?Empresa=Mi Tienda?Venta=9019", retorno)
        Assert.Equal("Diseño - VentasPendientes", vista(0))
        Assert.Contains("venta (0 filas)", vista(1))
        ' In the designer, seller and customer are SYS placeholders and venta has no rows. The
        ' emptied tickettext gives the default thanks footer.
        Assert.Contains("SYS | SYS", vista(1))
        Assert.Contains("Mi Tienda | *** GRACIAS POR SU COMPRA ***", vista(1))
    End Sub

    <Fact>
    Public Sub A_sale_number_that_is_not_a_number_is_sale_0_which_does_not_exist()
        ' 9O19 has a letter O, so it reads as sale 0 and the first row of an empty result is asked
        ' for. The exception text comes back as the script's result.
        Assert.Contains("IndexOutOfRangeException", RunScript("019_part", "?PorPantalla=0?Impresora=T019?Venta=9O19?DiseniandoMe=NO"))
    End Sub
End Class
