''' <summary>170_part: pushes the users named in the pending "usuarios" tasks, with their bars, options, reports,
''' till rights, rights, picture and fingerprint, to each terminal's database through a linked server (here a
''' database of the stand-in on this machine), then clears the tasks and marks the terminal.</summary>
Public Class Part170Tests
    Implements IDisposable

    ''' <summary>
    ''' The terminal uses the same server and credentials as the main connection, with only the
    ''' catalog switched to p170term, which the seeded terminales row also names.
    ''' </summary>
    Private Shared ReadOnly Terminal As String = ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=p170term")
    ''' <summary>
    ''' These are the tables copied to the terminal, each filtered by usuario. The main test expects
    ''' one row per table there.
    ''' </summary>
    Private Shared ReadOnly Tablas As String() = {"usuarios", "barras", "opcionesBarra", "usurep", "usuventas", "derechos", "usuariosfoto", "usuarioshuella"}

    Public Sub New()
        Dispose()
        ' The seed is one terminal, one user and one pending "usuarios" task whose guid holds that
        ' user, plus exactly one row for the user in each of the other seven tables.
        Db("INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('P170T', '127.0.0.1,1433', 'p170term', 'sa', 'pos');
            INSERT INTO usuarios (usuario, nombre, area, supervisor, clave, activos, vendedor) VALUES ('P170U', 'P170 Ana', 'CAJEROS', 1, 'xyz', 1, 'V1');
            INSERT INTO terminaltareas (mensaje, tipo, emisor, guid) VALUES ('usuarios', '', 'P170T', 'P170U');
            INSERT INTO barras (usuario, barra, descripcion, orden) VALUES ('P170U', 'VENTAS', 'Ventas', 1);
            INSERT INTO opcionesBarra (usuario, barra, descripcion, opcion, orden) VALUES ('P170U', 'VENTAS', 'Cobrar', 'COBRAR', 1);
            INSERT INTO usurep (usuario, formato, descrip, grupo) VALUES ('P170U', 'WR_P170', 'Ventas', 'G1');
            INSERT INTO usuventas (usuario, descuento, precio) VALUES ('P170U', 1, 1);
            INSERT INTO derechos (USUARIO, ID, LLAVE, TEXTO, PERMISO) VALUES ('P170U', 1, 'K1', 'Ventas', 1);
            INSERT INTO usuariosfoto (USUARIO, foto) VALUES ('P170U', 'iVBOR');
            INSERT INTO usuarioshuella (usuario, huella, dedo) VALUES ('P170U', 'h1', 2)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM terminales WHERE terminal LIKE 'P170%'; DELETE FROM terminaltareas WHERE emisor LIKE 'P170%'")
        For Each t In Tablas
            ' The same delete runs on both the main database and the terminal database, so copies
            ' from an earlier run do not count.
            Db("DELETE FROM " & t & " WHERE usuario LIKE 'P170%'")
            DbTerminal("DELETE FROM " & t & " WHERE usuario LIKE 'P170%'")
        Next
    End Sub

    Private Shared Function DbTerminal(sql As String) As DataTable
        Dim t As New DataTable
        ' SqlDataAdapter.Fill opens and closes the connection itself. It is also used for DELETE
        ' statements, which leave t empty.
        Using da As New SqlDataAdapter(sql, Terminal)
            da.Fill(t)
        End Using
        Return t
    End Function

    Private Shared Function Version() As Integer
        ' The vUsuarios counter lives in consec; a missing row is read as 0.
        Dim t = Db("SELECT consec FROM consec WHERE dato = 'vUsuarios'")
        Return If(t.Rows.Count = 0, 0, CInt(t.Rows(0)(0)))
    End Function

    <Fact>
    Public Sub A_pending_user_is_copied_to_the_terminal_with_all_its_rows_and_a_later_change_updates_it()
        Dim antes = Version()
        Assert.Equal("", RunScript("170_part"))
        ' One run must raise the counter by exactly one.
        Assert.Equal(antes + 1, Version())
        Assert.Equal({"P170 Ana|CAJEROS|xyz|V1"}, DbTerminal("SELECT nombre, area, clave, vendedor FROM usuarios WHERE usuario = 'P170U'").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        ' Every copied table must hold exactly one row for the user on the terminal.
        Assert.Equal(Enumerable.Repeat(1, Tablas.Length), Tablas.Select(Function(t) DbTerminal("SELECT * FROM " & t & " WHERE usuario = 'P170U'").Rows.Count))
        Assert.Equal(0, Db("SELECT * FROM terminaltareas WHERE emisor = 'P170T'").Rows.Count)
        ' A successful push removes the task and sets the terminal's status to "Ok.".
        Assert.Equal("Ok.", Db("SELECT status FROM terminales WHERE terminal = 'P170T'").Rows(0)(0))

        ' In the second pass the name is changed and a new task is queued. The terminal row must
        ' change, while barras must still hold one row, not two.
        Db("UPDATE usuarios SET nombre = 'P170 Ana Maria' WHERE usuario = 'P170U'; INSERT INTO terminaltareas (mensaje, tipo, emisor, guid) VALUES ('usuarios', '', 'P170T', 'P170U')")
        RunScript("170_part")
        Assert.Equal("P170 Ana Maria", DbTerminal("SELECT nombre FROM usuarios WHERE usuario = 'P170U'").Rows(0)(0))
        Assert.Equal(1, DbTerminal("SELECT * FROM barras WHERE usuario = 'P170U'").Rows.Count)
    End Sub

    <Fact>
    Public Sub An_unreachable_terminal_is_marked_with_the_error_and_keeps_its_task()
        ' The data source points to port 1 on loopback, which the test expects to fail. Two tasks
        ' are queued: one for the seeded user and one for a user that does not exist.
        Db("INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('P170X', '127.0.0.1,1', 'p170x', 'sa', 'pos');
            INSERT INTO terminaltareas (mensaje, tipo, emisor, guid) VALUES ('usuarios', '', 'P170X', 'P170U'), ('usuarios', '', 'P170X', 'P170NADIE')")
        RunScript("170_part")
        Assert.StartsWith("Error:", CStr(Db("SELECT status FROM terminales WHERE terminal = 'P170X'").Rows(0)(0)))
        ' After the failure both tasks must remain. The real user's task is expected to carry the
        ' current vUsuarios counter in tipo, and the unknown user's task 0.
        Assert.Equal({"P170NADIE|0", "P170U|" & Version()}, Db("SELECT guid, tipo FROM terminaltareas WHERE emisor = 'P170X' ORDER BY guid").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)))
    End Sub
End Class
