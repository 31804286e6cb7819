''' <summary>060_My (C#): sends the pending currencies (monedas) to each branch terminal through a linked server.</summary>
Public Class Part060Tests
    Implements IDisposable

    ' The terminal's own database: another database of the SQL Server stand-in.
    Private Shared Function Terminal(sql As String) As DataTable
        Dim t As New DataTable
        ' Terminal reaches the term060 database on the same server by rewriting the catalog in
        ' ConnectionString. If the text "Initial Catalog=pos" is not in it exactly, Replace
        ' changes nothing and these queries run against the main database.
        Using da As New SqlDataAdapter(sql, ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=term060"))
            da.Fill(t)
        End Using
        Return t
    End Function

    Public Sub New()
        ' Clearing first removes rows left by an earlier aborted run, so the inserts below start
        ' from a known state.
        Dispose()
        Db("INSERT INTO monedas (moneda, nombre, descrip, tc, base) VALUES ('P60E', 'Euro', 'Euro', 20.5, 0); INSERT INTO monedas (moneda, nombre, descrip, tc, base) VALUES ('P60U', 'Dolar', 'Dolar', 17.25, 0)")
        ' The task list holds P60U twice and P60X, which has no monedas row. This covers a
        ' duplicate task and a task whose currency is missing.
        For Each g In {"P60E", "P60U", "P60U", "P60X"}
            Db("INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'moneda', @p0, 'T060')", g)
        Next
        ' The terminal row points at the term060 database on this same server, so the script's
        ' linked-server writes can be read back through Terminal.
        Db("INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('T060', '127.0.0.1,1433', 'term060', 'sa', 'pos')")
        ' The terminal starts with an outdated P60U (tc 18) to be updated and an unrelated OTRA to
        ' be left alone. Dispose does not clean term060, so this DELETE is what resets it before
        ' each test.
        Terminal("DELETE FROM monedas; INSERT INTO monedas (moneda, nombre, tc) VALUES ('P60U', 'Dolar viejo', 18); INSERT INTO monedas (moneda, nombre, tc) VALUES ('OTRA', 'Otra', 1)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM monedas WHERE moneda LIKE 'P60%'; DELETE FROM terminaltareas WHERE emisor = 'T060'; DELETE FROM terminales WHERE terminal = 'T060'")
    End Sub

    <Fact>
    Public Sub Main_updates_and_adds_the_currencies_on_the_terminal_and_clears_its_tasks()
        ' An empty return value is what the script gives when its run finishes.
        Assert.Equal("", RunScript("060_My"))
        Dim t = Terminal("SELECT moneda, nombre, tc FROM monedas ORDER BY moneda")
        ' Formatting tc with "0.##" drops the column's trailing zeros: 20.50 compares as 20.5 and
        ' 1.00 as 1.
        Assert.Equal({"OTRA|Otra|1", "P60E|Euro|20.5", "P60U|Dolar|17.25"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & "|" & r(1) & "|" & CDec(r(2)).ToString("0.##"))).ToArray)
        ' A task whose currency no longer exists is left at version 0, not sent.
        Assert.Equal({"0|P60X"}, Db("SELECT tipo, guid FROM terminaltareas WHERE emisor = 'T060'").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & "|" & r(1))).ToArray)
        ' After a successful send the terminal's status is set to the literal "Ok.".
        Assert.Equal("Ok.", Db("SELECT status FROM terminales WHERE terminal = 'T060'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub An_unreachable_terminal_keeps_its_tasks_and_gets_the_error_as_status()
        ' Port 1 makes the connection fail. The extra Connect Timeout key, carried in data_source,
        ' keeps the wait short.
        Db("UPDATE terminales SET data_source = '127.0.0.1,1;Connect Timeout=1' WHERE terminal = 'T060'")
        RunScript("060_My")
        Assert.StartsWith("Error al enviar la moneda", CStr(Db("SELECT status FROM terminales WHERE terminal = 'T060'").Rows(0)(0)))
        ' Three of the four queued tasks must still have a tipo other than '0' after the failed
        ' run.
        Assert.Equal(3, Db("SELECT COUNT(*) FROM terminaltareas WHERE emisor = 'T060' AND tipo <> '0'").Rows(0)(0))
        ' The terminal's P60U keeps its old name, so nothing was written there.
        Assert.Equal("Dolar viejo", Terminal("SELECT nombre FROM monedas WHERE moneda = 'P60U'").Rows(0)(0))
    End Sub
End Class
