''' <summary>067_part: the station service; copies the stations named by each terminal's tasks to the
''' terminal's database through a linked server (terminals here are databases of the stand-in).</summary>
Public Class Part067Tests
    Implements IDisposable

    ''' <summary>
    ''' The builder keeps the server and credentials and only switches the catalog to p067term.
    ''' </summary>
    Private Shared ReadOnly Terminal As String = New SqlConnectionStringBuilder(ConnectionString) With {.InitialCatalog = "p067term"}.ConnectionString

    Public Sub New()
        Dispose()
        ' The terminal row takes this server's own data source and password, so the linked server
        ' reaches the p067term database on the same instance. P067NADA has no estaciones row.
        Db("INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('P067T', @p0, 'p067term', 'sa', @p1);
            INSERT INTO estaciones (estacion, Moneda, Almacen, pticket, Imagen, TecladoCobro, cajadecobro, FreeCommerce) VALUES ('P067A', 'MN', '2', 'TICKETS', 'img', 'T1', 'C1', '1'); INSERT INTO estaciones (estacion, Moneda) VALUES ('P067B', 'USD');
            INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'estaciones', 'P067A', 'P067T'); INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'estaciones', 'P067B', 'P067T');
            INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'estaciones', 'P067NADA', 'P067T')", New SqlConnectionStringBuilder(ConnectionString).DataSource, New SqlConnectionStringBuilder(ConnectionString).Password)
        ' The terminal already has P067B with MN, so the run must update that row rather than
        ' insert it.
        Remota("INSERT INTO estaciones (estacion, Moneda) VALUES ('P067B', 'MN')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM terminales WHERE terminal LIKE 'P067%'; DELETE FROM estaciones WHERE estacion LIKE 'P067%'; DELETE FROM terminaltareas WHERE emisor LIKE 'P067%'")
        ' Dispose also cleans the terminal's database, since the script writes there.
        Remota("DELETE FROM estaciones WHERE estacion LIKE 'P067%'")
    End Sub

    Private Shared Function Remota(sql As String) As DataTable
        Dim t As New DataTable
        Using cn As New SqlConnection(Terminal), da As New SqlDataAdapter(sql, cn)
            da.Fill(t)
        End Using
        Return t
    End Function

    Private Shared Function Filas(t As DataTable) As String()
        ' DBNull joins as an empty string, which gives rows such as "P067B|USD||||||".
        Return t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub Main_updates_the_stations_the_terminal_has_inserts_the_others_and_clears_their_tasks()
        RunScript("067_part")
        ' P067A arrives with every column. The existing P067B now has Moneda USD, taken from the
        ' central row.
        Assert.Equal({"P067A|MN|2|TICKETS|img|T1|C1|1", "P067B|USD||||||"}, Filas(Remota("SELECT estacion, Moneda, Almacen, pticket, Imagen, TecladoCobro, cajadecobro, FreeCommerce FROM estaciones WHERE estacion LIKE 'P067%' ORDER BY estacion")))
        ' The task of a station that does not exist centrally is set aside (tipo 0), not sent.
        Assert.Equal({"0|P067NADA"}, Filas(Db("SELECT tipo, guid FROM terminaltareas WHERE emisor = 'P067T'")))
        Assert.Equal("Ok.", Db("SELECT status FROM terminales WHERE terminal = 'P067T'").Rows(0)(0))
        ' A second run must not duplicate the stations on the terminal.
        RunScript("067_part")
        Assert.Equal(2, Remota("SELECT * FROM estaciones WHERE estacion LIKE 'P067%'").Rows.Count)
    End Sub

    <Fact>
    Public Sub An_unreachable_terminal_gets_an_error_status_and_keeps_its_tasks()
        ' Port 1 makes the terminal unreachable.
        Db("UPDATE terminales SET data_source = '127.0.0.1,1' WHERE terminal = 'P067T'")
        RunScript("067_part")
        Assert.StartsWith("Error", CStr(Db("SELECT status FROM terminales WHERE terminal = 'P067T'").Rows(0)(0)))
        ' Two of the three tasks must still have a tipo other than '0'.
        Assert.Equal(2, Db("SELECT * FROM terminaltareas WHERE emisor = 'P067T' AND tipo <> '0'").Rows.Count)
        ' The terminal's table is untouched: only the P067B row with MN is there.
        Assert.Equal({"P067B|MN"}, Filas(Remota("SELECT estacion, Moneda FROM estaciones WHERE estacion LIKE 'P067%'")))
    End Sub
End Class
