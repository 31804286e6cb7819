''' <summary>092_part: sends the customers the central database queued (terminaltareas 'clientes', emisor = the terminal),
''' with the customer types, salespeople, collectors and zones, to that terminal's database through a linked server.</summary>
Public Class Part092Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' The terminal points at the catalog term092 on the local server. Both queued clientes
        ' tasks carry the customer P092C1 in guid but differ in emisor, so only one belongs to
        ' P092T.
        Db("INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('P092T', '127.0.0.1,1433', 'term092', 'sa', 'pos');
            INSERT INTO terminaltareas (mensaje, tipo, emisor, guid) VALUES ('clientes', 'x', 'P092T', 'P092C1'), ('clientes', 'x', 'P092OTRA', 'P092C1');
            INSERT INTO clients (cliente, nombre, tipo, guid) VALUES ('P092C1', 'Cliente Central', 'P92', 'G92');
            INSERT INTO tipos (tipo, descrip) VALUES ('P92', 'Mayoreo');
            INSERT INTO contactos (cliente, nombre) VALUES ('P092C1', 'Contacto Central')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The same cleanup runs on the central database and on the terminal's catalog.
        Dim s = "DELETE FROM terminaltareas WHERE guid LIKE 'P092%'; DELETE FROM clients WHERE cliente LIKE 'P092%'; DELETE FROM tipos WHERE tipo = 'P92';
                 DELETE FROM contactos WHERE cliente LIKE 'P092%'; DELETE FROM terminales WHERE terminal LIKE 'P092%'"
        Db(s)
        T(s)
    End Sub

    ' The terminal's own database, a database of the stand-in on this machine.
    Private Shared Function T(sql As String) As DataTable
        ' Keeps the server and credentials of the central connection and changes only the catalog.
        Dim b As New SqlConnectionStringBuilder(ConnectionString) With {.InitialCatalog = "term092"}
        Return New SQLServerTools().SQLTable(sql, b.ConnectionString)
    End Function

    Private Shared Function Filas(t As DataTable) As String()
        Return t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub A_queued_customer_reaches_its_terminal_with_its_catalogs_and_leaves_the_queue()
        ' The terminal already holds this customer and a contact with other values, so the test
        ' can see them replaced rather than merely added.
        T("INSERT INTO clients (cliente, nombre) VALUES ('P092C1', 'Nombre Viejo'); INSERT INTO contactos (cliente, nombre) VALUES ('P092C1', 'Contacto Viejo')")
        RunScript("092_part")
        ' A single row with the central name and type shows that the old row was overwritten, not
        ' duplicated.
        Assert.Equal({"P092C1|Cliente Central|P92"}, Filas(T("SELECT cliente, nombre, tipo FROM clients WHERE cliente LIKE 'P092%'")))
        Assert.Equal({"Mayoreo"}, Filas(T("SELECT descrip FROM tipos WHERE tipo = 'P92'")))
        Assert.Equal({"Contacto Central"}, Filas(T("SELECT nombre FROM contactos WHERE cliente = 'P092C1'")))
        ' Only this terminal's task is done; the one for another terminal stays.
        Assert.Equal({"P092OTRA"}, Filas(Db("SELECT emisor FROM terminaltareas WHERE guid LIKE 'P092%'")))
        ' A successful send sets the terminal's status to Ok.
        Assert.Equal({"Ok."}, Filas(Db("SELECT status FROM terminales WHERE terminal = 'P092T'")))
    End Sub

    <Fact>
    Public Sub An_unreachable_terminal_keeps_its_tasks_and_gets_the_error_as_its_status()
        ' Pointing the terminal at port 1 on localhost makes the connection fail.
        Db("UPDATE terminales SET data_source = '127.0.0.1,1' WHERE terminal = 'P092T'")
        RunScript("092_part")
        ' After the failure both tasks are still queued; none is removed.
        Assert.Equal(2, Db("SELECT * FROM terminaltareas WHERE guid LIKE 'P092%'").Rows.Count)
        Assert.StartsWith("Error: al enviar por los métodos clientes", Filas(Db("SELECT status FROM terminales WHERE terminal = 'P092T'"))(0))
    End Sub
End Class
