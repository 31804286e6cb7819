Imports System.Reflection
Imports System.Windows.Forms

''' <summary>094_My (CORTE X): the partial cash cut of a station, shown in the report viewer (CorteXNet.mrt).</summary>
Public Class Part094Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' Only uncut (corte 0) flujo rows of P094 should count: cash income 500 minus the 20
        ' exchange egress gives the 480 asserted below, while the 999 row already has corte 1. The
        ' card income uses concept P094T, whose coningre description is what the report must show;
        ' sale 9401 with one line of P094A gives the product name.
        Db("INSERT INTO econfig (empresa, sucursal) VALUES ('P094 EMPRESA', 'P094SUC');
            INSERT INTO flujo (estacion, ing_eg, corte, concepto2, concepto, importe) VALUES ('P094', 'I', 0, 'EFE', 'VTA', 500), ('P094', 'E', 0, 'CAM', 'CAM', 20), ('P094', 'I', 0, 'TAR', 'P094T', 300), ('P094', 'I', 1, 'EFE', 'VTA', 999);
            INSERT INTO coningre (concepto, descrip) VALUES ('P094T', 'Tarjeta P094');
            INSERT INTO ventas (venta, no_referen, tipo_doc, estado, cierre, corte, caja, estacion, tipo_cam, importe, impuesto) VALUES (9401, '77', 'REM', 'CO', 0, 'N', 'P094', 'P094', 1, 200, 32);
            INSERT INTO partvta (id_salida, venta, articulo, cantidad, precio, descuento, impuesto, invent) VALUES (9401, 9401, 'P094A', 2, 100, 0, 16, 1);
            INSERT INTO prods (articulo, descrip, linea) VALUES ('P094A', 'Cafe P094', 'P094L');
            INSERT INTO lineas (linea, descrip) VALUES ('P094L', 'Bebidas')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Besides the seeded rows, it removes the consec row keyed P094CORTEXNET, so the next
        ' run's first cut again reports numeroDeCorte 1.
        Db("DELETE FROM econfig WHERE empresa = 'P094 EMPRESA'; DELETE FROM flujo WHERE estacion = 'P094'; DELETE FROM coningre WHERE concepto = 'P094T';
            DELETE FROM ventas WHERE venta = 9401; DELETE FROM partvta WHERE id_salida = 9401; DELETE FROM prods WHERE articulo = 'P094A'; DELETE FROM lineas WHERE linea = 'P094L';
            DELETE FROM consec WHERE dato = 'P094CORTEXNET'")
    End Sub

    ' Runs the cut of station P094 as the engine would and gives the text of the report it shows, closing it.
    Private Shared Function Corte() As String
        ' Loads the compiled script and creates its MainClass by late binding, then sets the same
        ' properties the engine sets before calling Main, so the cut runs for station P094 as user
        ' SUP.
        Dim s As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "CORTE X.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        s.Estacion = "P094"
        s.Uid = "SUP"
        Dim texto As String = Nothing
        ' A Windows Forms timer ticks only while the thread pumps messages, so the handler runs
        ' while Main's windows are up. Each tick closes every visible open form, reading
        ' txtReporte first from the one named ReportViewer. If no such form ever shows, texto
        ' stays Nothing.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).ToList
                                       If w.Name = "ReportViewer" Then texto = w.Controls("txtReporte").Text
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            ' Main blocks until its windows are closed by the timer; only then does the Using
            ' dispose the timer and the captured text get returned.
            s.Main()
        End Using
        Return texto
    End Function

    <Fact>
    Public Sub The_cut_shows_the_stations_uncut_cash_income_by_concept_and_sales_with_a_new_number_each_time()
        Dim texto = Corte()
        ' The amount is formatted with the current culture's currency format, so the expected text
        ' matches whatever culture the report uses on this machine.
        Assert.Contains("totalEfectivo: " & 480D.ToString("c2"), texto)
        Assert.Contains("Tarjeta P094", texto)
        Assert.Contains("Cafe P094", texto)
        Assert.Contains("numeroDeCorte: 1", texto)
        ' A second run on the same data must take the next number, showing the counter persists
        ' between cuts.
        Assert.Contains("numeroDeCorte: 2", Corte())
    End Sub
End Class
