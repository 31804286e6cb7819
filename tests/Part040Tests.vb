Imports System.Drawing
Imports System.Windows.Forms

''' <summary>040_part: compares each terminal's sales and cash flow of a date range, as the server holds them,
''' with the same figures read from the terminal's own database (here databases of the stand-in).</summary>
Public Class Part040Tests
    Implements IDisposable

    ''' <summary>
    ''' The terminal's connection string is the server's with only the catalog swapped, so both sets
    ''' of figures live on the same server. If ConnectionString does not contain exactly "Initial
    ''' Catalog=pos", Replace changes nothing and both point at one database.
    ''' </summary>
    Private Shared ReadOnly Terminal As String = ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=term040")
    Private ReadOnly hoy As String = Today.ToString("yyyyMMdd")

    Public Sub New()
        ' Clearing first removes rows left by an interrupted run, which would otherwise double the
        ' totals or collide with venta 94001.
        Dispose()
        ' Days are written as the script compares them, yyyyMMdd; an unreachable terminal answers at once.
        Db("INSERT INTO terminales (terminal, description, status, ultimocontacto, data_source, initial_catalog, user_id, password) VALUES ('T040', 'Caja 40', 'Ok.', '2026-12-15 10:00:00', '127.0.0.1,1433', 'term040', 'sa', 'pos');
            INSERT INTO terminales (terminal, description, status, data_source, initial_catalog, user_id, password) VALUES ('T041', 'Caja 41', 'Ok.', '127.0.0.1,1;Connect Timeout=1', 'term041', 'sa', 'pos');
            SET IDENTITY_INSERT ventas ON; INSERT INTO ventas (venta, estado, cierre, f_emision, terminal) VALUES (94001, 'CO', 0, @p0, 'T040');
            INSERT INTO partvta (venta, cantidad, prcantidad, precio, descuento, impuesto) VALUES (94001, 2, 1, 100, 0, 0);
            INSERT INTO flujo (fecha, terminal, ing_eg, importe) VALUES (@p0, 'T040', 'I', 250); INSERT INTO flujo (fecha, terminal, ing_eg, importe) VALUES (@p0, 'T040', 'E', 50)", hoy)
        ' The terminal gets the same sale but only one 'I' flow of 190, against the server's 250
        ' in and 50 out. The last three values the refresh test expects (200, 190, 10) line up
        ' with 250 − 50, the terminal's 190, and their difference.
        EnTerminal("SET IDENTITY_INSERT ventas ON; INSERT INTO ventas (venta, estado, cierre, f_emision, terminal) VALUES (94001, 'CO', 0, @p0, 'T040');
            INSERT INTO partvta (venta, cantidad, prcantidad, precio, descuento, impuesto) VALUES (94001, 2, 1, 100, 0, 0);
            INSERT INTO flujo (fecha, terminal, ing_eg, importe) VALUES (@p0, 'T040', 'I', 190)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Shared by the constructor and xUnit teardown, so every statement must succeed when the
        ' rows are already gone.
        Db("DELETE FROM terminales WHERE terminal IN ('T040', 'T041'); DELETE FROM ventas WHERE venta = 94001; DELETE FROM partvta WHERE venta = 94001; DELETE FROM flujo WHERE terminal = 'T040'")
        ' Mirrors the server deletes for the rows the constructor wrote to the terminal database.
        ' The @p0 that EnTerminal binds goes unused here.
        EnTerminal("DELETE FROM ventas WHERE venta = 94001; DELETE FROM partvta WHERE venta = 94001; DELETE FROM flujo WHERE terminal = 'T040'")
        Dim carpeta = Path.Combine(AppPath, "estatusterminales")
        ' The export test reads the CSV with Single, so a file left by an earlier run would make
        ' it throw. The whole folder is deleted recursively.
        If Directory.Exists(carpeta) Then Directory.Delete(carpeta, True)
    End Sub

    Private Sub EnTerminal(sql As String)
        Using cn As New SqlConnection(Terminal), cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@p0", hoy)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' Shows the monitor as Main does; drive works it, then it is closed.
    Private Shared Sub Run(drive As Action(Of Form))
        ' Declared As Object so ConnectionString, AppPath and Main are resolved by late binding at
        ' run time.
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "040_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.AppPath = AppPath
        ' drive runs only once the form is on screen, so its controls and grid exist. The Close
        ' that follows is what the test relies on for f.Main to return.
        AddHandler CType(f, Form).Shown, Sub(s, e)
                                             drive(CType(s, Form))
                                             CType(s, Form).Close()
                                         End Sub
        f.Main()
    End Sub

    Private Shared Function Fila(w As Form, terminal As String) As DataGridViewRow
        ' Searches nested controls (the True argument) and matches on the first cell. First throws
        ' if no row carries that terminal.
        Return CType(w.Controls.Find("DataGridView1", True)(0), DataGridView).Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = terminal)
    End Function

    <Fact>
    Public Sub Main_lists_the_terminals_with_their_state()
        Dim vista As String() = Nothing
        ' The first three cells are terminal, description and status, in the order the constructor
        ' inserted them.
        Run(Sub(w) vista = Fila(w, "T040").Cells.Cast(Of DataGridViewCell).Take(3).Select(Function(c) CStr(c.Value)).ToArray)
        Assert.Equal({"T040", "Caja 40", "Ok."}, vista)
    End Sub

    <Fact>
    Public Sub Actualizar_sets_server_and_terminal_figures_side_by_side_and_colours_by_the_differences()
        ' Filled inside the Shown handler and read only after Run returns, when the form is
        ' already closed.
        Dim t040 As Object() = Nothing, t041 As Object() = Nothing, colores As Color() = Nothing
        Run(Sub(w)
                ' Refresh is clicked first; the figures read below appear only after it.
                CType(w.Controls.Find("btnActualizar", True)(0), Button).PerformClick()
                t040 = Fila(w, "T040").Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value).ToArray
                t041 = Fila(w, "T041").Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value).ToArray
                colores = {Fila(w, "T040").DefaultCellStyle.BackColor, Fila(w, "T041").DefaultCellStyle.BackColor}
            End Sub)
        ' Skip(4) passes over the terminal, description, status and date columns (the CSV header
        ' shows the same order). CDec plus rounding to two places makes cells of any numeric type
        ' compare as Decimals.
        Assert.Equal({1D, 1D, 200D, 200D, 0D, 2D, 1D, 200D, 190D, 10D}, t040.Skip(4).Select(Function(v) Math.Round(CDec(v), 2)).ToArray)
        ' T040's sales agree (200 and 200) but its cash flow differs by 10, and the row turns
        ' yellow.
        Assert.Equal(Color.Yellow, colores(0))
        ' Cell 2 is the status column, which for the unreachable T041 holds the error text instead
        ' of its stored status.
        Assert.Equal("Error: Problema de comunicación (VPN)", t041(2))
        Assert.Equal(Color.Red, colores(1))
    End Sub

    <Fact>
    Public Sub Exportar_writes_the_grid_as_csv_under_estatusterminales()
        Run(Sub(w)
                CType(w.Controls.Find("btnActualizar", True)(0), Button).PerformClick()
                ' Refresh comes first so the export writes the filled grid.
                CType(w.Controls.Find("btnExportar", True)(0), Button).PerformClick()
            End Sub)
        ' Single demands exactly one Estatus*.csv in the folder. That is why Dispose deletes the
        ' folder between tests.
        Dim lineas = File.ReadAllLines(Directory.GetFiles(Path.Combine(AppPath, "estatusterminales"), "Estatus*.csv").Single)
        Assert.StartsWith("Terminal,Descripción,Estado,Fecha,", lineas(0))
        ' The row repeats the grid's cells in order, comma-joined, with whole numbers written
        ' without decimals and the contact time as yyyy-MM-dd HH:mm:ss.
        Assert.Contains(lineas, Function(l) l.StartsWith("T040,Caja 40,Ok.,2026-12-15 10:00:00,1,1,200,200,0,2,1,200,190,10"))
    End Sub
End Class
