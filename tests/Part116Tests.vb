''' <summary>116_part: gathers the cash cuts not yet exported from each terminal's database (a database of the
''' stand-in here) into the central corteszx, by Guid, and marks them exported on the terminal.</summary>
Public Class Part116Tests
    Implements IDisposable

    ''' <summary>
    ''' Same server and credentials as ConnectionString, but catalog p116t, which is the catalog
    ''' T116's row in terminales points to.
    ''' </summary>
    Private ReadOnly Terminal As String = New SqlConnectionStringBuilder(ConnectionString) With {.InitialCatalog = "p116t"}.ConnectionString

    Public Sub New()
        Dispose()
        ' T116 is reachable. T116X points at port 1, so connecting to it fails. The central
        ' database already holds G116A as an X cut with numerocorte 7.
        Db("INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('T116', '127.0.0.1,1433', 'p116t', 'sa', 'pos');
            INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('T116X', '127.0.0.1,1', 'p116x', 'sa', 'pos');
            INSERT INTO corteszx (guid, identificador, corte, totalventas, numerocorte, terminal) VALUES ('G116A', 'I1', 'X', 10, 7, 'T116')")
        ' Three terminal rows: G116A is already known centrally by its guid, I2 has no guid, and
        ' G116C is already marked exported.
        EnTerminal("INSERT INTO corteszx (guid, identificador, corte, totalventas, numerocorte, importeCajero) VALUES ('G116A', 'I1', 'Z', 500, 3, 480);
            INSERT INTO corteszx (identificador, corte, totalventas, numerocorte) VALUES ('I2', 'X', 120, 4);
            INSERT INTO corteszx (guid, identificador, corte, totalventas, exportado) VALUES ('G116C', 'I3', 'X', 99, 1)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM terminales WHERE terminal LIKE 'T116%'; DELETE FROM corteszx WHERE terminal = 'T116'")
        ' The terminal catalog is used only here, so every row in it is cleared.
        EnTerminal("DELETE FROM corteszx")
    End Sub

    Private Function EnTerminal(sql As String) As DataTable
        Dim t As New DataTable
        Using da As New SqlDataAdapter(sql, Terminal)
            da.Fill(t)
        End Using
        Return t
    End Function

    <Fact>
    Public Sub Main_imports_the_new_cuts_by_guid_and_an_unreachable_terminal_only_gets_its_error()
        ' FirstOrDefault yields 0 when there is no consec row, so the new cut is expected to be
        ' numbered consec + 1.
        Dim consec = Db("SELECT consec FROM consec WHERE dato = 'corteszx'").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).FirstOrDefault
        RunScript("116_part")
        ' The cut without a Guid gets one on the terminal, and a central number of its own.
        Dim nuevo = CStr(EnTerminal("SELECT guid FROM corteszx WHERE identificador = 'I2'").Rows(0)(0))
        ' G116A is updated in place: it keeps central number 7 and stores the terminal's 3 in
        ' numerocorte_terminal. I2 gets consec + 1 with importeCajero 0. G116C, already exported,
        ' is not imported.
        Assert.Equal({"G116A|I1|Z|500|480|7|3", nuevo & "|I2|X|120|0|" & (consec + 1) & "|4"},
                     Db("SELECT * FROM corteszx WHERE terminal = 'T116' ORDER BY identificador").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", {r("guid"), r("identificador"), r("corte"), CDbl(r("totalventas")), CDbl(r("importeCajero")), r("numerocorte"), r("numerocorte_terminal")})))
        ' Afterwards all three terminal rows read exportado 1.
        Assert.Equal({"1", "1", "1"}, EnTerminal("SELECT exportado FROM corteszx ORDER BY identificador").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
        Assert.Equal("Ok.", Db("SELECT status FROM terminales WHERE terminal = 'T116'").Rows(0)(0))
        Assert.StartsWith("Error: ", CStr(Db("SELECT status FROM terminales WHERE terminal = 'T116X'").Rows(0)(0)))
    End Sub
End Class
