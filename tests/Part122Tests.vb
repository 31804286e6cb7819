''' <summary>122_My: gathers each terminal's cash flow (flujo) into the central one through a linked server.</summary>
Public Class Part122Tests
    Implements IDisposable

    ' The terminal's own database: another database of the SQL Server stand-in.
    Private Shared Function Terminal(sql As String) As DataTable
        Dim t As New DataTable
        ' The terminal's database is reached by swapping Initial Catalog=pos for term122; that
        ' holds only while ConnectionString contains exactly that text.
        Using da As New SqlDataAdapter(sql, ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=term122"))
            da.Fill(t)
        End Using
        Return t
    End Function

    Public Sub New()
        Dispose()
        ' Flujo 1 (exportado 0) and 2 (NULL) are pending, and flujo 3 is already exported, so only
        ' the first two should reach the central table.
        Terminal("DELETE FROM flujo; INSERT INTO flujo (flujo, guid, concepto, importe, estacion, exportado) VALUES (1, 'P122-A', 'VENTA', 150, 'CAJA2', 0); " &
                 "INSERT INTO flujo (flujo, guid, concepto, importe, estacion, exportado) VALUES (2, 'P122-B', 'RETIRO', -40, 'CAJA2', NULL); " &
                 "INSERT INTO flujo (flujo, guid, concepto, importe, exportado) VALUES (3, 'P122-C', 'YA', 1, 1)")
        ' The central table already holds guid P122-A, so the run must update it rather than
        ' insert a duplicate.
        Db("INSERT INTO flujo (guid, concepto, importe) VALUES ('P122-A', 'VIEJO', 10)")
        ' Status 'antes' marks a status the run has not touched.
        Db("INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password, status) VALUES ('P122T', '127.0.0.1,1433', 'term122', 'sa', 'pos', 'antes')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing the importaFlujo counter lets every test draw batch numbers from the start.
        Db("DELETE FROM flujo WHERE guid LIKE 'P122%'; DELETE FROM terminales WHERE terminal LIKE 'P122%'; DELETE FROM consec WHERE dato = 'importaFlujo'")
    End Sub

    Private Shared Function Central() As String()
        ' Decimals are printed with "0.##", so 150.00 becomes "150", and a NULL terminal or
        ' flujo_terminal becomes an empty field, as in "P122-A|VIEJO|10||".
        Return Db("SELECT guid, concepto, importe, terminal, flujo_terminal FROM flujo WHERE guid LIKE 'P122%' ORDER BY guid").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0.##"), v.ToString)))).ToArray
    End Function

    <Fact>
    Public Sub Main_updates_known_guids_adds_new_ones_and_marks_them_exported_on_the_terminal()
        Assert.Equal("", RunScript("122_My"))
        ' P122-A was updated in place and P122-B added, both tagged with terminal P122T and their
        ' flujo number; P122-C, already exported, was not copied.
        Assert.Equal({"P122-A|VENTA|150|P122T|1", "P122-B|RETIRO|-40|P122T|2"}, Central())
        Assert.Equal({1, 1, 1}, Terminal("SELECT exportado FROM flujo ORDER BY flujo").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray)
        Dim term = Db("SELECT status, ultimocontacto FROM terminales WHERE terminal = 'P122T'").Rows(0)
        Assert.Equal("Ok.", term("status"))
        Assert.False(IsDBNull(term("ultimocontacto")))
        ' The first batch number, 1, means "exported": the run drew a second one.
        Assert.Equal(2, Db("SELECT consec FROM consec WHERE dato = 'importaFlujo'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub A_terminal_that_does_not_answer_is_skipped_and_keeps_its_status()
        ' Port 1 with a one-second timeout makes the connection fail quickly.
        Db("UPDATE terminales SET data_source = '127.0.0.1,1;Connect Timeout=1' WHERE terminal = 'P122T'")
        RunScript("122_My")
        ' The central row is left as seeded.
        Assert.Equal({"P122-A|VIEJO|10||"}, Central())
        Assert.Equal("antes", Db("SELECT status FROM terminales WHERE terminal = 'P122T'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub A_failed_copy_is_written_as_the_terminals_status_and_its_rows_stay_pending()
        Db("UPDATE terminales SET terminal = 'P122X' WHERE terminal = 'P122T'")
        ' Under the name P122X, a linked server pointing at sucursal9 rather than at the
        ' terminal's database makes the copy fail while the direct connection still works.
        Db("IF NOT EXISTS (SELECT 1 FROM sys.servers WHERE name = 'P122X') EXEC sp_addlinkedserver @server = 'P122X', @srvproduct = '', @provider = 'SQLNCLI', @datasrc = 'sucursal9'")
        RunScript("122_My")
        Assert.StartsWith("Error: flujo Update: ", CStr(Db("SELECT status FROM terminales WHERE terminal = 'P122X'").Rows(0)(0)))
        Assert.Equal({"P122-A|VIEJO|10||"}, Central())
        ' Neither pending row (flujo 1 or 2) was marked exported.
        Assert.Equal(0, Terminal("SELECT COUNT(*) FROM flujo WHERE exportado = 1 AND flujo < 3").Rows(0)(0))
    End Sub
End Class
