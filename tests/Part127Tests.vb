''' <summary>127_part (SALVAVENTASAZURE): uploads the closed sales as XML documents to the account's cloud storage.</summary>
Public Class Part127Tests
    Implements IDisposable

    Public Sub New()
        ' Dispose runs first so that rows left by an earlier run that failed are removed before
        ' the inserts reuse the same account and sale 9127.
        Dispose()
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio, rfcAzure) VALUES ('P127USER', 'pw127', 'A127', 'XAXX010101000'); " &
           "INSERT INTO ventas (venta, guid, tipo_doc, estado, cierre, importe, impuesto) VALUES (9127, 'P127-G', 'REM', 'CO', 0, 100, 16)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P127USER'; DELETE FROM ventas WHERE venta = 9127")
    End Sub

    <Fact>
    Public Sub Main_stops_at_the_licence_check_and_leaves_the_sales_pending()
        Dim log = Path.Combine(AppPath, "Temp", "SalvaVentasLog" & Now.ToString("yyyyMMdd") & ".txt")
        ' This is the log's length before the run, or 0 if the day's log does not exist yet, so
        ' only text this run appends is searched.
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        Assert.Equal("Ok.", RunScript("SALVAVENTASAZURE"))
        Assert.Contains("Error en servicio: ", File.ReadAllText(log).Substring(antes))
        ' A null statusazure shows that sale 9127 was not marked by the run that stopped.
        Assert.True(IsDBNull(Db("SELECT statusazure FROM ventas WHERE venta = 9127").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub xmlCodes_escapes_the_markup_characters_once()
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "SALVAVENTASAZURE.dll")).GetType("MainClass"))
        ' Every & becomes &amp; exactly once, the one opening &eacute; included, and <, >, ' and "
        ' become their entities.
        Assert.Equal("Pan &amp; Caf&amp;eacute; &lt;1&gt; &apos;x&apos; &quot;y&quot;", s.xmlCodes("Pan & Caf&eacute; <1> 'x' ""y"""))
    End Sub
End Class
