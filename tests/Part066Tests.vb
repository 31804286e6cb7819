Imports System.Windows.Forms

''' <summary>066_part (ORDEN NTS, C#): prints or shows a purchase order through the report class (layout Ordenv24.mrt).</summary>
Public Class Part066Tests
    Implements IDisposable

    ''' <summary>
    ''' Output sent to printer P066PRN is read from this file under the test's print folder.
    ''' </summary>
    Private ReadOnly Impreso As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P066PRN.txt")
    ''' <summary>
    ''' IdDocumento 9066 matches the order inserted below, and TotalLetra feeds the report's
    ''' totalConLetra variable.
    ''' </summary>
    Private Const Parametros As String = "?Empresa=Mi Empresa?Usuario=SUP?Nombre=Orden?Estacion=CAJA1?IdDocumento=9066?TotalLetra=TRESCIENTOS PESOS"

    Public Sub New()
        Dispose()
        ' One order with one line and its supplier, enough for the header, the detail and the
        ' supplier data.
        Db("INSERT INTO orden (orden, proveedor, importe, impuesto) VALUES (9066, 'P066PROV', 300, 48); INSERT INTO ordpar (orden, partida, articulo, cantidad, precio) VALUES (9066, 1, 'P066A', 3, 100);
            INSERT INTO proveed (proveedor, nombre) VALUES ('P066PROV', 'Proveedor 66')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM orden WHERE orden = 9066; DELETE FROM ordpar WHERE orden = 9066; DELETE FROM proveed WHERE proveedor = 'P066PROV'")
        File.Delete(Impreso)
    End Sub

    ' Runs what is given while closing each window that comes up, keeping the report windows' and messages' title and text.
    Private Shared Function Ventanas(run As Action) As List(Of String)
        Dim vistas As New List(Of String)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' For report viewers and MENSAJE forms, the name, title and
                                       ' the text of every child control are kept. Then every
                                       ' window is closed.
                                       If w.Name = "ReportViewer" OrElse w.Name = "MENSAJE" Then vistas.Add(w.Name & ":" & w.Text & ":" & String.Join("", w.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            ' The timer only ticks while a message loop runs, which happens inside the windows the
            ' script opens.
            run()
        End Using
        Return vistas
    End Function

    ' The script's class with the fields that the engine sets.
    Private Shared Function Script(Optional parametros As String = "") As Object
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "ORDEN NTS.dll")).GetType("MainClass"))
        ' These are the fields the script engine sets before calling Main.
        s.GlobalFunctions = New GlobalFunctions
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        s.MyParameters = parametros
        Return s
    End Function

    <Fact>
    Public Sub Main_prints_the_order_its_lines_supplier_and_variables_on_the_named_printer()
        ' Printing to a named printer with PorPantalla=0 must open no window.
        Assert.Empty(Ventanas(Sub() RunScript("ORDEN NTS", Parametros & "?PorPantalla=0?Impresora=P066PRN")))
        Dim texto = File.ReadAllText(Impreso)
        Assert.Contains("totalConLetra: TRESCIENTOS PESOS", texto)
        ' The header data source holds the single order row.
        Assert.Contains("encabezado (1 filas)", texto)
        Assert.Contains("P066A", texto)
        Assert.Contains("P066PROV | Proveedor 66", texto)
    End Sub

    <Fact>
    Public Sub On_screen_or_without_a_printer_the_order_is_shown_not_printed()
        Dim vistas = Ventanas(Sub()
                                  ' Two runs: one with PorPantalla=1, one with PorPantalla=0 but
                                  ' no printer. Both must show the viewer.
                                  RunScript("ORDEN NTS", Parametros & "?PorPantalla=1?Impresora=P066PRN")
                                  RunScript("ORDEN NTS", Parametros & "?PorPantalla=0?Impresora=")
                              End Sub)
        Assert.Equal(2, vistas.Count)
        ' The viewer title is the layout name, Ordenv24.
        Assert.All(vistas, Sub(v) Assert.Contains("ReportViewer:Ordenv24:", v))
        Assert.Contains("Proveedor 66", vistas(0))
        ' Neither run may write the print file.
        Assert.False(File.Exists(Impreso))
    End Sub

    <Fact>
    Public Sub An_order_that_does_not_exist_shows_the_error_message_and_no_report()
        ' Order 9067 does not exist. The script is called directly to see which window it raises.
        Dim s As Object = Script("?Usuario=SUP?Estacion=CAJA1?IdDocumento=9067?PorPantalla=1")
        Dim vistas = Ventanas(Sub() s.Main())
        Assert.Equal(1, vistas.Count)
        Assert.StartsWith("MENSAJE:", vistas(0))
        Assert.Contains("no se puede mostrar el reporte", vistas(0))
    End Sub

    <Fact>
    Public Sub Its_message_on_a_failed_report_runs_MENSAJE_through_the_engine_created_by_its_earlier_COM_name()
        Dim s As Object = Script()
        Dim r As String = Nothing
        ' The engine call must return no error, and the MENSAJE form must appear with the given
        ' text.
        Dim vistas = Ventanas(Sub() r = s.EjecutaNetScript("MENSAJE", "", "SUP", "CAJA1", True, "?Mensaje=Error, no se puede mostrar el reporte?Imagen=4?Titulo=FenriBex POS"))
        Assert.DoesNotContain("Error", r)
        Assert.Contains(vistas, Function(v) v.StartsWith("MENSAJE:") AndAlso v.Contains("no se puede mostrar el reporte"))
    End Sub
End Class
