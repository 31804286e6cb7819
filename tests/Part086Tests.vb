''' <summary>086_part: copies the customers a terminal changed (its terminaltareas 'clientes'), with its customer
''' types, salespeople, collectors and zones, into the central database through a linked server, and queues them
''' for the terminals the terminal lists.</summary>
Public Class Part086Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' Terminal P086T points at the term086 catalog on the local server.
        Db("INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('P086T', '127.0.0.1,1433', 'term086', 'sa', 'pos')")
        ' Two tasks: P086C1 exists in the terminal's clients, P086C9 does not; the terminal's own
        ' terminales list names P086T and P086U.
        T("INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('x', 'clientes', 'P086C1', 'P086T'), ('x', 'clientes', 'P086C9', 'P086T');
           INSERT INTO clients (cliente, nombre, tipo, vend, guid) VALUES ('P086C1', 'Cliente Nuevo', 'P86', 'P86V', 'G1');
           INSERT INTO tipos (tipo, descrip) VALUES ('P86', 'Mayoreo');
           INSERT INTO vends (vend, nombre, Activo) VALUES ('P86V', 'Vendedor 86', 1);
           INSERT INTO contactos (cliente, nombre) VALUES ('P086C1', 'Contacto 1');
           INSERT INTO terminales (terminal) VALUES ('P086T'), ('P086U')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The same statements clean both the central and the terminal database.
        Dim s = "DELETE FROM terminaltareas WHERE guid LIKE 'P086%'; DELETE FROM clients WHERE cliente LIKE 'P086%'; DELETE FROM tipos WHERE tipo = 'P86';
                 DELETE FROM vends WHERE vend = 'P86V'; DELETE FROM contactos WHERE cliente LIKE 'P086%'; DELETE FROM terminales WHERE terminal LIKE 'P086%'"
        Db(s)
        T(s)
    End Sub

    ' The terminal's own database, a database of the stand-in on this machine.
    Private Shared Function T(sql As String) As DataTable
        ' Copies the central connection string and changes only the catalog.
        Dim b As New SqlConnectionStringBuilder(ConnectionString) With {.InitialCatalog = "term086"}
        Return New SQLServerTools().SQLTable(sql, b.ConnectionString)
    End Function

    Private Shared Function Filas(sql As String) As String()
        ' Turns each row into its columns joined by "|", so whole rows compare as strings.
        Return Db(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub A_changed_customer_and_the_catalogs_reach_the_central_database_and_are_queued_for_the_listed_terminals()
        RunScript("086_part")
        Assert.Equal({"P086C1|Cliente Nuevo|P86|G1"}, Filas("SELECT cliente, nombre, tipo, guid FROM clients WHERE cliente LIKE 'P086%'"))
        Assert.Equal({"Mayoreo"}, Filas("SELECT descrip FROM tipos WHERE tipo = 'P86'"))
        Assert.Equal({"Vendedor 86"}, Filas("SELECT nombre FROM vends WHERE vend = 'P86V'"))
        Assert.Equal({"Contacto 1"}, Filas("SELECT nombre FROM contactos WHERE cliente = 'P086C1'"))
        ' The customer is queued once for each terminal the terminal lists, its own name included.
        Assert.Equal({"P086T|P086C1", "P086U|P086C1"}, Filas("SELECT emisor, guid FROM terminaltareas WHERE guid LIKE 'P086%' AND mensaje = 'clientes' ORDER BY emisor"))
        ' The copied task is gone from the terminal; the one of a customer it does not hold stays, set to 0.
        Assert.Equal({"0|P086C9"}, T("SELECT tipo, guid FROM terminaltareas WHERE guid LIKE 'P086%'").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)))
        Assert.Equal({"Ok."}, Filas("SELECT status FROM terminales WHERE terminal = 'P086T'"))
    End Sub

    <Fact>
    Public Sub A_customer_the_central_database_already_has_is_updated_with_its_contacts_replaced()
        ' The central database already holds P086C1 with an old name and contact, and type P86
        ' with another description.
        Db("INSERT INTO clients (cliente, nombre) VALUES ('P086C1', 'Nombre Viejo'); INSERT INTO contactos (cliente, nombre) VALUES ('P086C1', 'Contacto Viejo')")
        Db("INSERT INTO tipos (tipo, descrip) VALUES ('P86', 'Menudeo')")
        RunScript("086_part")
        Assert.Equal({"Cliente Nuevo"}, Filas("SELECT nombre FROM clients WHERE cliente = 'P086C1'"))
        Assert.Equal({"Contacto 1"}, Filas("SELECT nombre FROM contactos WHERE cliente = 'P086C1'"))
        ' The type's description is overwritten with the terminal's as well.
        Assert.Equal({"Mayoreo"}, Filas("SELECT descrip FROM tipos WHERE tipo = 'P86'"))
    End Sub

    <Fact>
    Public Sub An_unreachable_terminal_gets_the_error_as_its_status_and_nothing_is_copied()
        ' Port 1 makes the terminal unreachable, so no connection can be opened.
        Db("UPDATE terminales SET data_source = '127.0.0.1,1' WHERE terminal = 'P086T'")
        RunScript("086_part")
        ' Nothing reaches the central database, and the status carries the error.
        Assert.Empty(Filas("SELECT * FROM clients WHERE cliente LIKE 'P086%'"))
        Assert.StartsWith("Error: al enviar por los métodos clientes", Filas("SELECT status FROM terminales WHERE terminal = 'P086T'")(0))
    End Sub
End Class
