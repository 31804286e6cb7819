''' <summary>082_part: the sales concentrator copies the terminals' closed sales into the central database and
''' posts their stock through Inventario (lib/Inventario, out/Inventario.dll).</summary>
Public Class Part082Tests
    Implements IDisposable

    ''' <summary>
    ''' The catalog name of the terminal's database, stored in terminales.initial_catalog and used
    ''' by T to reach it.
    ''' </summary>
    Private Const Terminal As String = "term082"

    Public Sub New()
        Dispose()
        ' Registers terminal P082T as a database on the local server whose catalog is Terminal,
        ' passed as the @p0 parameter.
        Db("INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('P082T', '127.0.0.1,1433', @p0, 'sa', 'pos')", Terminal)
        ' Central stock starts at 10 with cost 5, the base for the later stock and cost numbers.
        Db("INSERT INTO prods (articulo, descrip, invent, costo, costo_u, existencia) VALUES ('P082A', 'Refresco', 1, 5, 5, 10)")
        T("INSERT INTO clients (cliente, nombre) VALUES ('P082C', 'Cliente de la sucursal')")
        ' A closed (CO) and not yet exported sale number 7 at the terminal, the kind the
        ' concentrator copies.
        T("INSERT INTO ventas (venta, tipo_doc, no_referen, f_emision, cliente, importe, estado, exportado, guid, usufecha, usuhora) VALUES (7, 'REM', '15', '2026-12-14', 'P082C', 100, 'CO', 0, 'P082-G1', '2026-12-14', '10:00:00')")
        T("INSERT INTO ventaspagos (venta, pago, concepto, guid) VALUES (7, 116, 'EFE', 'P082-P1')")
        ' The line sells 3 units, which is why central stock goes from 10 to 7.
        T("INSERT INTO partvta (id_salida, venta, articulo, cantidad, precio, almacen, puid, usufecha, usuhora) VALUES (70, 7, 'P082A', 3, 33, 1, 'P082-L1', '2026-12-14', '10:00:00')")
        ' The option row is keyed by the terminal's id_salida 70 and must end up under the central
        ' line's id_salida.
        T("INSERT INTO partvtaopciones (id_salida, articulo, idopcion, original) VALUES (70, 'P082A', 1, 'P082B')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Option rows are deleted first because their subquery finds the ids through partvta's
        ' puid; each statement runs on both the central and the terminal database.
        For Each s In {"DELETE FROM partvtaopciones WHERE id_salida IN (SELECT id_salida FROM partvta WHERE puid LIKE 'P082%')", "DELETE FROM ventas WHERE guid LIKE 'P082%'", "DELETE FROM partvta WHERE puid LIKE 'P082%'",
                       "DELETE FROM ventaspagos WHERE guid LIKE 'P082%'", "DELETE FROM clients WHERE cliente LIKE 'P082%'", "DELETE FROM movsinv WHERE articulo LIKE 'P082%'"}
            Db(s)
            T(s)
        Next
        ' Each fragment is completed with LIKE 'P082%' and runs on the central database only; the
        ' tipominv entry removes the movement type the cost test adds.
        For Each s In {"terminales WHERE terminal", "prods WHERE articulo", "existenciaalmacen WHERE articulo", "articulosServicio WHERE articulo", "comppart WHERE articulo", "componen WHERE articulo", "tipominv WHERE tipo_movim"}
            Db("DELETE FROM " & s & " LIKE 'P082%'")
        Next
    End Sub

    ' The terminal's own database, a database of the stand-in on this machine.
    Private Shared Function T(sql As String) As DataTable
        ' Copies the central connection string and changes only the catalog.
        Dim b As New SqlConnectionStringBuilder(ConnectionString) With {.InitialCatalog = Terminal}
        Return New SQLServerTools().SQLTable(sql, b.ConnectionString)
    End Function

    ' A movement of Inventario as the scripts post it, loaded from out/ and driven by late binding.
    Private Shared Function Movimiento(articulo As String, es As String, cantidad As Decimal, precio As Decimal, tipo As String) As String
        ' Inventario takes the connection string in its constructor and is loaded from AppPath.
        Dim m As Object = Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "Inventario.dll")).GetType("Inventario"), ConnectionString)
        m.EntradaSalida = es : m.cArticulo = articulo : m.nCantidad = cantidad : m.nPrecio = precio : m.nAlmacen = 1
        m.TipoMovim = tipo : m.FechaMov = Today : m.usufecha = Today : m.guid = Guid.NewGuid.ToString
        ' The result is "Ok." on success or a text starting with "Error:", as the tests check.
        Return m.AfectaInventario()
    End Function

    <Fact>
    Public Sub A_closed_sale_of_a_terminal_is_copied_with_its_payment_lines_options_and_stock()
        RunScript("082_part")
        Dim v = Db("SELECT venta, venta_terminal, terminal, exportado FROM ventas WHERE guid = 'P082-G1'")
        Assert.Equal(1, v.Rows.Count)
        ' The central sale keeps the terminal's number in venta_terminal and the terminal's name,
        ' while its own exportado stays 0.
        Assert.Equal({7, "P082T", 0}, {v.Rows(0)("venta_terminal"), v.Rows(0)("terminal"), v.Rows(0)("exportado")})
        ' The central sale number is used to find the payment and line, which are rekeyed to it.
        Dim venta = v.Rows(0)("venta")
        Assert.Equal(venta, Db("SELECT venta FROM ventaspagos WHERE guid = 'P082-P1'").Rows(0)(0))
        Dim l = Db("SELECT id_salida FROM partvta WHERE puid = 'P082-L1' AND venta = @p0", venta)
        Assert.Equal("P082B", Db("SELECT original FROM partvtaopciones WHERE id_salida = @p0", l.Rows(0)(0)).Rows(0)(0))
        Assert.Equal(1, Db("SELECT * FROM clients WHERE cliente = 'P082C'").Rows.Count)
        ' The central stock is 10 less 3; the warehouse row did not exist before, so it ends at
        ' -3.
        Assert.Equal(7D, CDec(Db("SELECT existencia FROM prods WHERE articulo = 'P082A'").Rows(0)(0)))
        Assert.Equal(-3D, CDec(Db("SELECT existencia FROM existenciaalmacen WHERE articulo = 'P082A' AND almacen = 1").Rows(0)(0)))
        ' Only after the copy succeeds is the sale marked exported at the terminal.
        Assert.Equal(1, T("SELECT exportado FROM ventas WHERE guid = 'P082-G1'").Rows(0)(0))
        Assert.Equal("Ok.", Db("SELECT status FROM terminales WHERE terminal = 'P082T'").Rows(0)(0))

        ' Sent again (the terminal lost its mark): the same rows are updated and the stock is not moved twice.
        T("UPDATE ventas SET exportado = 0, importe = 120 WHERE guid = 'P082-G1'")
        ' A second run with the mark cleared and a new amount must update the copied rows, not add
        ' new ones.
        RunScript("082_part")
        Assert.Equal(120D, CDec(Db("SELECT importe FROM ventas WHERE guid = 'P082-G1'").Rows(0)(0)))
        Assert.Equal(1, Db("SELECT * FROM partvta WHERE puid = 'P082-L1'").Rows.Count)
        ' A single movsinv row proves the stock was not moved twice.
        Assert.Equal(1, Db("SELECT * FROM movsinv WHERE articulo = 'P082A'").Rows.Count)
        Assert.Equal(7D, CDec(Db("SELECT existencia FROM prods WHERE articulo = 'P082A'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub A_sale_of_an_unknown_article_stays_at_the_terminal_and_the_terminal_shows_the_error()
        ' An article missing from prods makes the copy fail, so the sale stays unexported and the
        ' terminal's status carries the message.
        T("UPDATE partvta SET articulo = 'P082ZZ' WHERE puid = 'P082-L1'")
        RunScript("082_part")
        Assert.Equal(0, T("SELECT exportado FROM ventas WHERE guid = 'P082-G1'").Rows(0)(0))
        Assert.Contains("no existe: P082ZZ", Db("SELECT status FROM terminales WHERE terminal = 'P082T'").Rows(0)(0).ToString)
    End Sub

    <Fact>
    Public Sub A_cost_affecting_entry_sets_the_weighted_average_cost_and_a_repeated_guid_is_refused()
        ' A movement type with afectacosto 1, so its entries change the average cost.
        Db("INSERT INTO tipominv (tipo_movim, afectacosto) VALUES ('P082', 1)")
        ' An entry of 5 at 8 onto 10 at 5 gives (10 × 5 + 5 × 8) / 15 = 90 / 15 = 6 as costo, 8 as
        ' the last costo_u and 15 units.
        Assert.Equal("Ok.", Movimiento("P082A", "E", 5, 8, "P082"))
        Dim p = Db("SELECT costo, costo_u, existencia FROM prods WHERE articulo = 'P082A'").Rows(0)
        Assert.Equal({6D, 8D, 15D}, {p("costo"), p("costo_u"), p("existencia")})
        Dim m As Object = Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "Inventario.dll")).GetType("Inventario"), ConnectionString)
        ' A new Inventario is given the guid of the movement already posted, with nothing else
        ' set.
        m.cArticulo = "P082A" : m.guid = Db("SELECT guid FROM movsinv WHERE articulo = 'P082A'").Rows(0)(0)
        Assert.StartsWith("Error: Este movimiento ya afecto inventario", CStr(m.AfectaInventario()))
    End Sub

    <Fact>
    Public Sub Selling_an_in_line_kit_without_stock_assembles_it_from_its_components_first()
        ' Kit P082K is assembled in line and has no stock; its component P082X has 20 units at
        ' cost 2.
        Db("INSERT INTO prods (articulo, invent, kit, ensambladoenlinea, costo, existencia) VALUES ('P082K', 1, 1, 1, 0, 0), ('P082X', 1, 0, 0, 2, 20)")
        ' The recipe takes 3 units of P082X.
        Db("INSERT INTO comppart (articulo, componente, almacen, cantidad) VALUES ('P082K', 'P082X', 0, 3)")
        ' minimo 1 sets the batch the recipe makes, so each kit takes all 3 units.
        Db("INSERT INTO componen (articulo, minimo) VALUES ('P082K', 1)")
        ' Selling 2 kits uses 2 × 3 = 6 units (20 to 14) and costs each kit 3 × 2 = 6; the kit is
        ' entered and then sold, so it ends at 0 with one E and one S movement.
        Assert.Equal("Ok.", Movimiento("P082K", "S", 2, 50, "REM"))
        Assert.Equal(14D, CDec(Db("SELECT existencia FROM prods WHERE articulo = 'P082X'").Rows(0)(0)))
        Dim k = Db("SELECT costo, existencia FROM prods WHERE articulo = 'P082K'").Rows(0)
        Assert.Equal({6D, 0D}, {k("costo"), k("existencia")})
        Assert.Equal(0D, CDec(Db("SELECT existencia FROM existenciaalmacen WHERE articulo = 'P082K' AND almacen = 1").Rows(0)(0)))
        Assert.Equal({"E", "S"}, Db("SELECT ent_sal FROM movsinv WHERE articulo = 'P082K' ORDER BY ent_sal").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
    End Sub

    <Fact>
    Public Sub A_kit_whose_recipe_is_for_a_batch_of_two_costs_its_components_per_kit()
        Db("INSERT INTO prods (articulo, invent, kit, ensambladoenlinea, costo, existencia) VALUES ('P082K', 1, 1, 1, 0, 0), ('P082X', 1, 0, 0, 2, 20)")
        Db("INSERT INTO comppart (articulo, componente, almacen, cantidad) VALUES ('P082K', 'P082X', 0, 3)")
        ' minimo 2: the 3-unit recipe makes 2 kits.
        Db("INSERT INTO componen (articulo, minimo) VALUES ('P082K', 2)")
        Assert.Equal("Ok.", Movimiento("P082K", "S", 2, 50, "REM"))
        ' 3 units of 2 make 2 kits: 3 units go out, and each kit costs 1.5 units of 2.
        Assert.Equal(17D, CDec(Db("SELECT existencia FROM prods WHERE articulo = 'P082X'").Rows(0)(0)))
        ' Selling 2 kits uses 3 units (20 to 17), and each kit costs 1.5 units × 2 = 3.
        Assert.Equal(3D, CDec(Db("SELECT costo FROM prods WHERE articulo = 'P082K'").Rows(0)(0)))
    End Sub
End Class
