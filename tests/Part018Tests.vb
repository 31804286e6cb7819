''' <summary>018_My (C#): sends the pending payment forms (concxc) to each branch terminal through a linked server.</summary>
Public Class Part018Tests
    Implements IDisposable

    ' The terminal's own database: another database of the SQL Server stand-in.
    Private Shared Function Terminal(sql As String) As DataTable
        ' Uses the same server and credentials as the main connection, with only the catalog
        ' switched from pos to term018. The Replace needs that exact text in ConnectionString.
        Dim t As New DataTable
        Using da As New SqlDataAdapter(sql, ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=term018"))
            da.Fill(t)
        End Using
        Return t
    End Function

    ''' <summary>
    ''' Clears whatever an earlier run may have left before inserting.
    ''' </summary>
    Public Sub New()
        Dispose()
        Dim forma = "INSERT INTO concxc (clave_con, clave_com, descrip, comision, imagen, Orden) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)"
        Db(forma, "T18A", "T18A", "Tarjeta", 3.5D, "tarjeta.png", 2)
        Db(forma, "T18B", "T18B", "Efectivo", 0D, "efectivo.png", 1)
        ' T18C has an empty clave_com, so no task guid can match it.
        Db(forma, "T18C", "", "Cheque", 0D, "cheque.png", 3)
        ' Four tasks from terminal T018. T18B is queued twice, and T18C's guid matches no
        ' clave_com.
        For Each g In {"T18A", "T18B", "T18B", "T18C"}
            Db("INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'FPago', @p0, 'T018')", g)
        Next
        ' The terminal points back at the local server's term018 catalog, so the linked server the
        ' script creates reaches the database that Terminal reads.
        Db("INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('T018', '127.0.0.1,1433', 'term018', 'sa', 'pos')")
        ' The terminal starts with a stale T18A (old description and a comision of 5) and with
        ' OTRA, which the local table lacks. The run must update T18A, insert T18B and leave OTRA
        ' alone.
        Terminal("DELETE FROM concxc; INSERT INTO concxc (clave_con, descrip, comision) VALUES ('T18A', 'Tarjeta vieja', 5); INSERT INTO concxc (clave_con, descrip) VALUES ('OTRA', 'Otra')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deleting by prefix also catches the T018X rows that the failing-server test renames.
        ' consec P018 is reset so that TraeSiguiente starts again at 1.
        Db("DELETE FROM concxc WHERE clave_con LIKE 'T18%'; DELETE FROM terminaltareas WHERE emisor LIKE 'T018%'; DELETE FROM terminales WHERE terminal LIKE 'T018%'; DELETE FROM consec WHERE dato = 'P018'")
    End Sub

    <Fact>
    Public Sub Main_updates_and_adds_the_payment_forms_on_the_terminal_and_clears_its_tasks()
        Assert.Equal("", RunScript("018_My"))
        Dim t = Terminal("SELECT clave_con, descrip, comision FROM concxc ORDER BY clave_con")
        ' Each row reads clave|descrip|comision, with comision formatted as 0.## so that 3.5 stays
        ' 3.5 and 0 shows as 0. OTRA's null comision prints empty.
        Assert.Equal({"OTRA|Otra|", "T18A|Tarjeta|3.5", "T18B|Efectivo|0"}, t.Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1) & "|" & If(IsDBNull(r(2)), "", CDec(r(2)).ToString("0.##"))).ToArray)
        ' The cheque's guid is not a clave_com: its task is left at version 0, not sent.
        Assert.Equal({"0|T18C"}, Db("SELECT tipo, guid FROM terminaltareas WHERE emisor = 'T018'").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)).ToArray)
        Dim term = Db("SELECT status, ultimocontacto FROM terminales WHERE terminal = 'T018'").Rows(0)
        Assert.Equal("Ok.", term("status"))
        Assert.False(IsDBNull(term("ultimocontacto")))
        ' A linked server named after the terminal is left in sys.servers.
        Assert.Equal(1, Db("SELECT COUNT(*) FROM sys.servers WHERE name = 'T018'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub A_terminal_whose_linked_server_fails_keeps_its_tasks_and_gets_the_error_as_status()
        ' Renames the terminal and moves its tasks with it, so the script meets a name whose
        ' linked server is set up on the next line.
        Db("UPDATE terminales SET terminal = 'T018X' WHERE terminal = 'T018'; UPDATE terminaltareas SET emisor = 'T018X' WHERE emisor = 'T018'")
        ' Created beforehand and pointed at a data source named sucursal9 instead of the local
        ' server, so the script's update through it fails.
        Db("IF NOT EXISTS (SELECT 1 FROM sys.servers WHERE name = 'T018X') EXEC sp_addlinkedserver @server = 'T018X', @srvproduct = '', @provider = 'SQLNCLI', @datasrc = 'sucursal9'")
        RunScript("018_My")
        Assert.StartsWith("Error: concxc Update", CStr(Db("SELECT status FROM terminales WHERE terminal = 'T018X'").Rows(0)(0)))
        ' All four tasks stay queued, and the terminal's own copy is unchanged.
        Assert.Equal(4, Db("SELECT COUNT(*) FROM terminaltareas WHERE emisor = 'T018X'").Rows(0)(0))
        Assert.Equal("Tarjeta vieja", Terminal("SELECT descrip FROM concxc WHERE clave_con = 'T18A'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub TraeSiguiente_starts_a_counter_at_1_and_adds_1_each_time()
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "018_My.dll")).GetType("MainClass"))
        s.sql.SetConnection(ConnectionString)
        ' Two calls on one instance give 1 on a counter with no consec row, then 2.
        Assert.Equal({1, 2}, {CInt(s.TraeSiguiente("P018")), CInt(s.TraeSiguiente("P018"))})
    End Sub
End Class
