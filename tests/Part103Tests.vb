''' <summary>103_part: copies the scripts queued for each terminal (terminaltareas 'formatos') to the terminal's
''' formatosdelta through a linked server. The terminal is a database of the stand-in here.</summary>
Public Class Part103Tests
    Implements IDisposable

    ''' <summary>
    ''' The terminal is the p103t database on the same server, reached with the central connection
    ''' string and only the catalog changed.
    ''' </summary>
    Private ReadOnly Terminal As String = New SqlConnectionStringBuilder(ConnectionString) With {.InitialCatalog = "p103t"}.ConnectionString

    Public Sub New()
        Dispose()
        ' P103A has every column filled and P103B only a few. P103B is queued twice, and P103X is
        ' queued although no script of that name exists centrally.
        Db("INSERT INTO formatosdelta (formato, codigo, descrip, tipo, catalogo, usuario, usufecha, usuhora, sincronizado1) VALUES ('P103A', 'nuevo A', 'Nuevo A', 'Programa .NET', 'cat', 'SUP', '2026-12-10', '10:00', 1);
            INSERT INTO formatosdelta (formato, codigo, descrip, tipo) VALUES ('P103B', 'nuevo B', 'Nuevo B', 'Reporte');
            INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('T103', '127.0.0.1,1433', 'p103t', 'sa', 'pos');
            INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'formatos', 'P103A', 'T103'); INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'formatos', 'P103B', 'T103');
            INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'formatos', 'P103B', 'T103'); INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'formatos', 'P103X', 'T103')")
        ' The terminal starts with an old P103A to be replaced and its own P103Z, which no task
        ' names.
        EnTerminal("INSERT INTO formatosdelta (formato, codigo, descrip) VALUES ('P103A', 'viejo A', 'Viejo A'); INSERT INTO formatosdelta (formato, codigo, descrip) VALUES ('P103Z', 'propio', 'Propio')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM formatosdelta WHERE formato LIKE 'P103%'; DELETE FROM terminales WHERE terminal = 'T103'; DELETE FROM terminaltareas WHERE emisor = 'T103'")
        ' Only P103 rows are removed on the terminal.
        EnTerminal("DELETE FROM formatosdelta WHERE formato LIKE 'P103%'")
    End Sub

    Private Function EnTerminal(sql As String) As DataTable
        Dim t As New DataTable
        Using da As New SqlDataAdapter(sql, Terminal)
            da.Fill(t)
        End Using
        Return t
    End Function

    <Fact>
    Public Sub Main_updates_and_adds_the_queued_scripts_on_the_terminal_and_keeps_the_tasks_without_a_script()
        RunScript("103_part")
        ' P103A gets the central values, and P103B is added with its NULL columns joined as empty
        ' text. P103Z is untouched; usufecha is not compared.
        Assert.Equal({"P103A|nuevo A|Nuevo A|Programa .NET|cat|SUP|10:00|1", "P103B|nuevo B|Nuevo B|Reporte||||", "P103Z|propio|Propio|||||"},
                     EnTerminal("SELECT * FROM formatosdelta WHERE formato LIKE 'P103%' ORDER BY formato").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", {r("formato"), r("codigo"), r("descrip"), r("tipo"), r("catalogo"), r("usuario"), r("usuhora"), r("sincronizado1")})))
        ' Both tasks for P103B, the duplicate included, and the one for P103A are removed. The
        ' task for P103X stays, with tipo set to 0.
        Assert.Equal({"0|P103X"}, Db("SELECT tipo, guid FROM terminaltareas WHERE emisor = 'T103'").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)))
        Assert.Equal("Ok.", Db("SELECT status FROM terminales WHERE terminal = 'T103'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub An_unreachable_terminal_gets_an_error_status_and_is_logged()
        Db("UPDATE terminales SET data_source = '127.0.0.1,1' WHERE terminal = 'T103'")
        ' The day's log is deleted first, so the check below only sees what this run writes.
        File.Delete(Path.Combine(AppPath, "Temp", "Concentrador_Formato" & Now.ToString("yyyyMMdd") & ".txt"))
        RunScript("103_part")
        ' With the terminal unreachable, all four tasks stay queued with tipo still empty.
        Assert.Equal(4, Db("SELECT * FROM terminaltareas WHERE emisor = 'T103' AND tipo = ''").Rows.Count)
        Assert.StartsWith("Error: ", Db("SELECT status FROM terminales WHERE terminal = 'T103'").Rows(0)(0).ToString)
        Assert.Contains("Error: ", File.ReadAllText(Path.Combine(AppPath, "Temp", "Concentrador_Formato" & Now.ToString("yyyyMMdd") & ".txt")))
    End Sub
End Class
