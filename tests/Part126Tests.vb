Imports System.Windows.Forms

''' <summary>126_My (POLIZAS): shows the accounting entries (conspoliza) in the Polizas report with the caller's parameters as its variables.</summary>
Public Class Part126Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' Both lines belong to poliza D 1 and are inserted out of order, Bancos (Orden 2) before
        ' Ventas (Orden 1).
        Db("INSERT INTO conspoliza (tipo, numpol, Orden, codagrup, NumCta, Descripcion, debe, haber) VALUES ('D', 1, 2, 'P126', '102.01', 'Bancos', 0, 500); " &
           "INSERT INTO conspoliza (tipo, numpol, Orden, codagrup, NumCta, Descripcion, debe, haber) VALUES ('D', 1, 1, 'P126', '401.01', 'Ventas', 500, 0)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM conspoliza WHERE codagrup = 'P126'")
    End Sub

    ' Runs what is given while closing each window that comes up, keeping its name and text.
    Private Shared Function Ventanas(run As Action) As List(Of String)
        Dim vistas As New List(Of String)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' Only the text of each window's top-level controls is
                                       ' joined, with no separator.
                                       vistas.Add(w.Name & ":" & String.Join("", w.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            ' The Windows Forms timer ticks while run shows its windows modally, and closing them
            ' lets run return.
            run()
        End Using
        Return vistas
    End Function

    <Fact>
    Public Sub Main_shows_the_entries_in_their_order_with_the_parameters_as_variables()
        ' The parameters go as ?name=value pairs.
        Dim vistas = Ventanas(Sub() RunScript("POLIZAS", "?Empresa=Mi Empresa?Usuario=SUP?Periodo=Dic 2026?RFC=XAXX010101000"))
        Assert.Single(vistas)
        Assert.StartsWith("ReportViewer:", vistas(0))
        Assert.Contains("Empresa: Mi Empresa", vistas(0))
        Assert.Contains("Periodo: Dic 2026", vistas(0))
        Assert.Contains("RFC: XAXX010101000", vistas(0))
        Dim ventas = vistas(0).IndexOf("P126 | 401.01 | Ventas | 500.00 | 0.00")
        ' A range from 0 up to Bancos' position proves Ventas is present and comes first, that is,
        ' the lines are sorted by Orden.
        Assert.InRange(ventas, 0, vistas(0).IndexOf("P126 | 102.01 | Bancos | 0.00 | 500.00"))
    End Sub

    <Fact>
    Public Sub A_failed_query_shows_the_error_through_MENSAJE_and_no_report()
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "POLIZAS.dll")).GetType("MainClass"))
        ' Port 1 with a one-second timeout makes the data query fail, while
        ' scriptsConnectionString still reaches the real database.
        s.ConnectionString = "Data Source=127.0.0.1,1;Connect Timeout=1;User ID=sa;Password=pos"
        s.scriptsConnectionString = ConnectionString
        s.AppPath = AppPath
        Dim vistas = Ventanas(Sub() s.Main())
        Assert.Single(vistas)
        ' "&Aceptar" is the button's text, followed directly by the error label.
        Assert.StartsWith("MENSAJE:&AceptarError, no se puede mostrar el reporte", vistas(0))
    End Sub
End Class
