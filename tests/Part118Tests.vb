''' <summary>118_part: prints an order (PedidosV24.mrt: header, lines with the product's unit, customer, company) or
''' shows it, through the report engine.</summary>
Public Class Part118Tests
    Implements IDisposable

    ''' <summary>
    ''' The file that printing to P118IMP writes under the base directory. It is read after the run
    ''' and deleted in Dispose.
    ''' </summary>
    Private ReadOnly Impreso As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P118IMP.txt")

    Public Sub New()
        Dispose()
        ' Order 90118 has one line of 3 at 100, with its product (unit PZA) and its customer, so
        ' every section of the report has one row.
        Db("INSERT INTO pedidos (pedido, cliente, importe) VALUES (90118, 'C118', 300); INSERT INTO pedpar (pedido, articulo, cantidad, precio) VALUES (90118, 'A118', 3, 100);
            INSERT INTO prods (articulo, descrip, unidad) VALUES ('A118', 'Caja P118', 'PZA'); INSERT INTO clients (cliente, nombre) VALUES ('C118', 'Cliente P118')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM pedidos WHERE pedido = 90118; DELETE FROM pedpar WHERE pedido = 90118; DELETE FROM prods WHERE articulo = 'A118'; DELETE FROM clients WHERE cliente = 'C118'")
        ' File.Delete does not throw when the file is absent, so a test that printed nothing still
        ' cleans up.
        File.Delete(Impreso)
    End Sub

    <Fact>
    Public Sub Main_prints_the_order_its_lines_and_customer_on_the_given_printer()
        ' PorPantalla=0 prints to Impresora instead of showing the report. The checks look for
        ' parameters, section row counts and joined values in the output.
        RunScript("118_part", "?Empresa=Mi Empresa?Usuario=SUP?Nombre=Pedido?Estacion=CAJA1?PorPantalla=0?Impresora=P118IMP?IdDocumento=90118?TotalLetra=TRESCIENTOS PESOS")
        Dim texto = File.ReadAllText(Impreso)
        For Each parte In {"Empresa: Mi Empresa", "TotalLetra: TRESCIENTOS PESOS", "encabezado (1 filas)", "partidas (1 filas)", "| A118 | 3.0000 |", "| PZA", "cliente (1 filas)", "C118 | Cliente P118"}
            Assert.Contains(parte, texto)
        Next
    End Sub

    <Fact>
    Public Sub An_unknown_order_is_an_error_and_prints_nothing()
        Dim mensajes As New List(Of String)
        Using CierraMensajes(mensajes)
            ' 99118 has no seeded order, so the script shows one error message, which is collected
            ' while the Using block lasts.
            RunScript("118_part", "?Usuario=SUP?PorPantalla=0?Impresora=P118IMP?IdDocumento=99118")
        End Using
        Assert.Equal({"FenriBex POS: Error, no se puede mostrar el reporte"}, mensajes)
        Assert.False(File.Exists(Impreso))
    End Sub

    <Fact>
    Public Sub Parameters_without_a_question_mark_read_as_empty_instead_of_hanging()
        ' Builds the script's MainClass directly so the parameter parser can be called without
        ' running Main.
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "118_part.dll")).GetType("MainClass"))
        s.MyParameters = "IdDocumento=90118"
        Dim valor As String = Nothing
        ' Runs on a background thread and joins for at most 5 seconds. A hang then fails the test
        ' instead of blocking it, and the thread cannot keep the process alive.
        Dim t As New Threading.Thread(Sub() valor = s.ObtieneParametro("IdDocumento")) With {.IsBackground = True}
        t.Start()
        Assert.True(t.Join(5000))
        Assert.Equal("", valor)
    End Sub
End Class
