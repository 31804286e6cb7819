''' <summary>ReportesCLOUD on the report engine's stand-in, and the HTML dashboards of cReporte.</summary>
Public Class ReportTests
    <Fact>
    Public Sub ReportQuery_and_variables_reach_the_pdf_and_the_printer()
        ' The sale is deleted before it is inserted, so a rerun does not find a leftover row.
        Db("DELETE FROM ventas WHERE venta = 9101; INSERT INTO ventas (venta, guid) VALUES (9101, 'g-9101')")
        Dim rep As New ReportesCLOUD
        Assert.Equal("Ok.", rep.LoadReport(Path.Combine(AppPath, "mrt", "Ticket.mrt")))
        ' The query's connection string gets an OLE DB provider prefix. The error test further
        ' down passes it without one.
        Assert.Equal("Ok.", rep.ReportQuery("venta", "SELECT * FROM ventas WHERE venta = 9101", "Provider=SQLOLEDB.1;" & ConnectionString))
        ' The calls run in this order: query, SincronizaDatos, variable, export.
        rep.SincronizaDatos()
        rep.AddVariable("Empresa", "Abarrotes Peña")
        Dim pdf As String = Path.Combine(Path.GetTempPath, "ticket9101.pdf")
        Assert.Equal("Ok.", rep.ExportToPDF(pdf))
        ' The file is read as Windows-1252. Only "Abarrotes Pe" is checked, so however the "ñ" is
        ' encoded does not matter.
        Dim text As String = File.ReadAllText(pdf, System.Text.Encoding.GetEncoding(1252))
        Assert.StartsWith("%PDF", text)
        Assert.Contains("g-9101", text)
        Assert.Contains("Abarrotes Pe", text)
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print")
        ' The output file is deleted first, so the check after PrintReport sees only what this run
        ' wrote into the print folder under the base directory.
        File.Delete(Path.Combine(folder, "CajaTest.txt"))
        Assert.Equal("Ok.", rep.PrintReport("CajaTest", False))
        Assert.Contains("g-9101", File.ReadAllText(Path.Combine(folder, "CajaTest.txt")))
    End Sub

    <Fact>
    Public Sub A_missing_layout_or_a_bad_query_answers_its_error()
        Dim rep As New ReportesCLOUD
        Assert.NotEqual("Ok.", rep.LoadReport(Path.Combine(AppPath, "mrt", "NoExiste.mrt")))
        ' A missing table must give back an error text rather than throw.
        Assert.NotEqual("Ok.", rep.ReportQuery("x", "SELECT * FROM no_existe", ConnectionString))
    End Sub

    <Fact>
    Public Sub cReporte_builds_the_html_with_its_stats()
        ' The class is created late-bound through Object, so its members are resolved at run time
        ' and need Option Strict Off.
        Dim rep As Object = Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "cReporte.dll")).GetType("cReporte"))
        rep.Titulo = "Mi tienda"
        rep.AddStat("Ventas", "$10.00", "Total $")
        rep.AddStat("Piezas", "3")
        Dim html As String = rep.GeneraReporte()
        Assert.Contains("Mi tienda", html)
        ' The stats are expected to appear as quoted, comma-separated lists in the order they were
        ' added, with labels in one list and values in another. The third argument is not checked.
        Assert.Contains("'Ventas', 'Piezas'", html)
        Assert.Contains("'$10.00', '3'", html)
    End Sub
End Class
