''' <summary>138_My: sends the forms of each terminal's pending tasks (formasdelta) to the terminal through a linked server.</summary>
Public Class Part138Tests
    Implements IDisposable
    ' A central database of its own, so that only this test's terminals are in terminales, and the terminal's database.
    Private Shared ReadOnly Central As String = ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=p138central")
    ''' <summary>
    ''' Both catalogs sit on the server of ConnectionString and only the catalog name is swapped, so
    ''' the terminal row inserted below can point back at term138 on the local port.
    ''' </summary>
    Private Shared ReadOnly Remota As String = ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=term138")

    ''' <summary>
    ''' Runs any batch through a data adapter and turns each row of its result into its values
    ''' joined by "|". For example, the row (Forma nueva, codigo, 1) becomes "Forma nueva|codigo|1".
    ''' A batch that returns no rows gives an empty array.
    ''' </summary>
    Private Shared Function Sql(cn As String, texto As String) As String()
        Dim t As New DataTable
        Using da As New SqlDataAdapter(texto, cn)
            da.Fill(t)
        End Using
        Return t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    Public Sub New()
        ' Cleans up first, so rows left by a run that failed before Dispose cannot change the
        ' counts asserted below.
        Dispose()
        Sql(Central, "INSERT INTO formasdelta (forma, descrip, codigo, sincronizado1) VALUES ('P138F', 'Forma nueva', 'codigo', 1); " &
            "INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'formas', 'P138F', 'P138T'); " &
            "INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'formas', 'P138NOEXISTE', 'P138T'); " &
            "INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('P138T', '127.0.0.1,1433', 'term138', 'sa', 'pos')")
        ' The terminal already holds an older version of the form, so a correct send must replace
        ' that row rather than add a second one.
        Sql(Remota, "INSERT INTO formasdelta (forma, descrip) VALUES ('P138F', 'Forma vieja')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Sql(Central, "DELETE FROM formasdelta; DELETE FROM terminaltareas; DELETE FROM terminales")
        Sql(Remota, "DELETE FROM formasdelta WHERE forma LIKE 'P138%'")
    End Sub

    Private Shared Sub Run()
        ' The compiled script is loaded by reflection and driven late bound; ConnectionString and
        ' AppPath are set before Main is called.
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "138_My.dll")).GetType("MainClass"))
        s.ConnectionString = Central
        s.AppPath = AppPath
        s.Main()
    End Sub

    <Fact>
    Public Sub Main_sends_the_tasks_forms_and_clears_the_sent_tasks()
        Run()
        ' A single row with the new description shows that the old row was overwritten, not
        ' duplicated.
        Assert.Equal({"Forma nueva|codigo|1"}, Sql(Remota, "SELECT descrip, codigo, sincronizado1 FROM formasdelta WHERE forma LIKE 'P138%'"))
        ' A task whose form does not exist is set aside (tipo 0), not sent.
        Assert.Equal({"0|P138NOEXISTE"}, Sql(Central, "SELECT tipo, guid FROM terminaltareas"))
        Assert.Equal({"Ok."}, Sql(Central, "SELECT status FROM terminales"))
    End Sub

    <Fact>
    Public Sub A_terminal_that_does_not_answer_keeps_its_tasks_and_the_next_terminal_is_served()
        ' The UPDATE runs before the second terminal exists, so only P138T is pointed at a port
        ' that refuses connections, and the one-second timeout keeps the failure quick.
        Sql(Central, "UPDATE terminales SET data_source = '127.0.0.1,1;Connect Timeout=1'; " &
            "INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('P138U', '127.0.0.1,1433', 'term138', 'sa', 'pos')")
        Run()
        ' Both tasks of the failed terminal stay queued; P138U is the emitter of no task, so the
        ' terminal database it shares keeps the old form.
        Assert.Equal(2, Sql(Central, "SELECT guid FROM terminaltareas").Length)
        Assert.Equal({"Forma vieja"}, Sql(Remota, "SELECT descrip FROM formasdelta WHERE forma LIKE 'P138%'"))
        Assert.StartsWith("Error", Sql(Central, "SELECT status FROM terminales WHERE terminal = 'P138T'").Single)
        ' P138U comes after the failing terminal and still ends with Ok., so one failure does not
        ' stop the loop over terminals.
        Assert.Equal({"Ok."}, Sql(Central, "SELECT status FROM terminales WHERE terminal = 'P138U'"))
    End Sub
End Class
