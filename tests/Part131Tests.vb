''' <summary>131_part: sends the products of each terminal's pending tasks, with the catalogues and kit parts, through a linked server.</summary>
Public Class Part131Tests
    Implements IDisposable

    ' The terminal's own database: another database of the SQL Server stand-in.
    Private Shared Function Terminal(sql As String) As DataTable
        Dim t As New DataTable
        ' This is the same connection string with the catalog pos swapped for term131. If the
        ' string did not hold that exact text, Replace would leave it pointing at pos.
        Using da As New SqlDataAdapter(sql, ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=term131"))
            da.Fill(t)
        End Using
        Return t
    End Function

    Public Sub New()
        Dispose()
        ' On pos are a kit with line and Misc01, its part (2 of them) with a component note, and
        ' two pending tasks for terminal P131T, one naming a product that does not exist. The
        ' terminal row holds the connection to term131.
        Db("INSERT INTO lineas (linea, descrip) VALUES ('P131L', 'Linea 131'); " &
           "INSERT INTO prods (articulo, descrip, linea, precio1, Misc01) VALUES ('P131KIT', 'Kit nuevo', 'P131L', 50, 'm1'); " &
           "INSERT INTO prods (articulo, descrip, precio1) VALUES ('P131PARTE', 'Parte', 5); " &
           "INSERT INTO comppart (articulo, componente, cantidad, idpartida) VALUES ('P131KIT', 'P131PARTE', 2, 9131); " &
           "INSERT INTO componen (articulo, Coment, minimo) VALUES ('P131PARTE', 'Sin hielo', 1); " &
           "INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'sku', 'P131KIT', 'P131T'); " &
           "INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'sku', 'P131NOEXISTE', 'P131T'); " &
           "INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('P131T', '127.0.0.1,1433', 'term131', 'sa', 'pos')")
        ' The terminal is reset to hold only an older P131KIT, so the run has to overwrite that
        ' row. Its line, parts and components can reach the terminal only through the run.
        Terminal("DELETE FROM prods WHERE articulo LIKE 'P131%'; DELETE FROM comppart WHERE articulo LIKE 'P131%'; DELETE FROM componen WHERE articulo LIKE 'P131%'; DELETE FROM lineas WHERE linea = 'P131L'; " &
                 "INSERT INTO prods (articulo, descrip, precio1) VALUES ('P131KIT', 'Kit viejo', 1)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only pos is cleaned here. term131 is cleared by the next constructor.
        Db("DELETE FROM lineas WHERE linea = 'P131L'; DELETE FROM prods WHERE articulo LIKE 'P131%'; DELETE FROM comppart WHERE articulo LIKE 'P131%'; DELETE FROM componen WHERE articulo LIKE 'P131%'; " &
           "DELETE FROM terminaltareas WHERE emisor = 'P131T'; DELETE FROM terminales WHERE terminal = 'P131T'")
    End Sub

    Private Shared Function Filas(t As DataTable) As String()
        ' Decimals are written "0.##", so 50.00 reads 50. DBNull.ToString gives "", so the part's
        ' null line and Misc01 show as empty fields.
        Return t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0.##"), v.ToString)))).ToArray
    End Function

    <Fact>
    Public Sub Main_sends_the_tasks_products_with_their_kit_parts_and_clears_the_sent_tasks()
        Assert.Equal("", RunScript("131_part"))
        ' The part has no task of its own and arrives only as a part of the kit.
        Assert.Equal({"P131KIT|Kit nuevo|P131L|50|m1", "P131PARTE|Parte||5|"}, Filas(Terminal("SELECT articulo, descrip, linea, precio1, Misc01 FROM prods WHERE articulo LIKE 'P131%' ORDER BY articulo")))
        Assert.Equal({"Linea 131"}, Filas(Terminal("SELECT descrip FROM lineas WHERE linea = 'P131L'")))
        Assert.Equal({"P131PARTE|2"}, Filas(Terminal("SELECT componente, cantidad FROM comppart WHERE articulo = 'P131KIT'")))
        Assert.Equal({"Sin hielo|1"}, Filas(Terminal("SELECT Coment, minimo FROM componen WHERE articulo = 'P131PARTE'")))
        ' A task whose product does not exist is set aside (tipo 0), not sent.
        Assert.Equal({"0|P131NOEXISTE"}, Filas(Db("SELECT tipo, guid FROM terminaltareas WHERE emisor = 'P131T'")))
        Assert.Equal("Ok.", Db("SELECT status FROM terminales WHERE terminal = 'P131T'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub A_terminal_that_does_not_answer_gets_the_error_as_status_and_keeps_its_tasks()
        ' Port 1 with a one-second timeout makes the connection to the terminal fail quickly.
        Db("UPDATE terminales SET data_source = '127.0.0.1,1;Connect Timeout=1' WHERE terminal = 'P131T'")
        RunScript("131_part")
        Assert.StartsWith("Error: ", CStr(Db("SELECT status FROM terminales WHERE terminal = 'P131T'").Rows(0)(0)))
        ' Both tasks stay: none was sent or set aside.
        Assert.Equal(2, Db("SELECT COUNT(*) FROM terminaltareas WHERE emisor = 'P131T'").Rows(0)(0))
        ' The terminal still holds the old kit row untouched.
        Assert.Equal({"Kit viejo"}, Filas(Terminal("SELECT descrip FROM prods WHERE articulo LIKE 'P131%'")))
    End Sub
End Class
