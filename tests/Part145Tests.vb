''' <summary>145_part: prints a sale's delivery note (remisión) with its customer, lines and the serial numbers of its
''' first article, and exports it as a PDF for WhatsApp.</summary>
Public Class Part145Tests
    Implements IDisposable

    Private ReadOnly Impreso As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P145IMP.txt")
    Private ReadOnly Venta As Integer

    Public Sub New()
        Dispose()
        Db("INSERT INTO clients (cliente, nombre, calle) VALUES ('P145C', 'P145 Cliente', 'P145 Calle')")
        Db("INSERT INTO ventas (cliente, tipo_doc, estado) VALUES ('P145C', 'REM', 'CO')")
        ' The sale number is read back as the highest one for the test customer, since the insert
        ' does not supply it.
        Venta = CInt(Db("SELECT MAX(venta) FROM ventas WHERE cliente = 'P145C'").Rows(0)(0))
        Db("INSERT INTO partvta (venta, articulo, cantidad, precio) VALUES (@p0, 'P145A', 2, 10)", Venta)
        ' Two serials have entrada 0 and one has entrada 1; all three are tied to the sale through
        ' numerooperacion.
        Db("INSERT INTO series (serie, articulo, entrada, numerooperacion) VALUES ('P145S1', 'P145A', 0, @p0), ('P145S2', 'P145A', 0, @p0), ('P145S3', 'P145A', 1, @p0)", Venta)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM series WHERE articulo = 'P145A'")
        Db("DELETE FROM partvta WHERE articulo = 'P145A'")
        Db("DELETE FROM ventas WHERE cliente = 'P145C'")
        Db("DELETE FROM clients WHERE cliente = 'P145C'")
        File.Delete(Impreso)
    End Sub

    <Fact>
    Public Sub The_note_is_printed_with_the_customer_and_outgoing_serials_and_exported_as_pdf()
        Dim pdf = Path.Combine(AppPath, "REMISION_" & Venta & ".pdf")
        File.Delete(pdf)
        RunScript("145_part", "?Empresa=P145 SA?Impresora=P145IMP?PorPantalla=0?IdDocumento=" & Venta & "?PorWhatsApp=SI")
        Dim texto = File.ReadAllText(Impreso)
        ' Only the entrada 0 serials appear, joined with " - ".
        Assert.Contains("P145S1 - P145S2", texto)
        Assert.DoesNotContain("P145S3", texto)
        Assert.Contains("clientes (1 filas)", texto)
        ' The exported file must begin with the PDF header.
        Assert.StartsWith("%PDF", File.ReadAllText(pdf))
        File.Delete(pdf)
    End Sub

    <Fact>
    Public Sub An_unknown_sale_is_an_error_and_prints_nothing()
        Dim mensajes As New List(Of String)
        Using CierraMensajes(mensajes)
            ' Venta + 1 names a sale just past the one inserted.
            RunScript("145_part", "?Impresora=P145IMP?PorPantalla=0?IdDocumento=" & (Venta + 1))
        End Using
        ' Exactly one message comes up, and nothing reaches the print file.
        Assert.Equal({"FenriBex POS: Error, no se puede mostrar el reporte"}, mensajes)
        Assert.False(File.Exists(Impreso))
    End Sub
End Class
