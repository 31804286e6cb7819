''' <summary>102_My: copies the promotions queued for each terminal (terminaltareas 'promo') to the terminal's
''' database, with their rules by day and their items. The terminal is a database of the stand-in here.</summary>
Public Class Part102Tests
    Implements IDisposable

    ''' <summary>
    ''' The terminal is the p102t database on the same server, reached with the central connection
    ''' string and only the catalog changed.
    ''' </summary>
    Private ReadOnly Terminal As String = New SqlConnectionStringBuilder(ConnectionString) With {.InitialCatalog = "p102t"}.ConnectionString
    Private ReadOnly Id As Integer

    Public Sub New()
        Dispose()
        Db("INSERT INTO promociones (guid, codigo, promocion, porcentaje, descripcion, tipo) VALUES ('g-p102', 'P102C', '2x1', 10, 'Promo P102', 'DIA')")
        ' The promotion id is generated by the insert, so it is read back and used to link the
        ' rules, the items and the task.
        Id = CInt(Db("SELECT id FROM promociones WHERE codigo = 'P102C'").Rows(0)(0))
        ' @p0 is the id as a number and @p1 is the same id as text, because the task's guid column
        ' names the promotion to send; mensaje 'promo' marks the task kind.
        Db("INSERT INTO promopordia (idpromo, promocion, fechainicial, fechafinal, lunes, horainicial, articulo, activa, Importe2x3) VALUES (@p0, '2x1', '2026-12-01', '2026-12-31', 1, '08:00', 'P102A', 1, 35.5);
            INSERT INTO promocionesdet (idpromo, articulo) VALUES (@p0, 'P102A'); INSERT INTO promocionesdet (idpromo, articulo) VALUES (@p0, 'P102B');
            INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('T102', '127.0.0.1,1433', 'p102t', 'sa', 'pos');
            INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'promo', @p1, 'T102')", Id, Id.ToString)
        ' The terminal already holds one row matching the promotion's guid, another matching its
        ' code, and an unrelated P102Q. After the sync only one P102C row and P102Q should remain.
        EnTerminal("INSERT INTO promociones (guid, codigo, promocion) VALUES ('g-p102', 'VIEJA', 'por guid'); INSERT INTO promociones (guid, codigo, promocion) VALUES ('otra', 'P102C', 'por codigo');
            INSERT INTO promociones (guid, codigo, promocion) VALUES ('queda', 'P102Q', 'otra promo')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM promopordia WHERE idpromo IN (SELECT id FROM promociones WHERE codigo = 'P102C'); DELETE FROM promociones WHERE codigo = 'P102C';
            DELETE FROM promocionesdet WHERE articulo LIKE 'P102%'; DELETE FROM terminales WHERE terminal LIKE 'T102%'; DELETE FROM terminaltareas WHERE emisor LIKE 'T102%'")
        ' The whole terminal tables are emptied, since that catalog holds only this class's rows.
        EnTerminal("DELETE FROM promociones; DELETE FROM promopordia; DELETE FROM promocionesdet")
    End Sub

    Private Function EnTerminal(sql As String) As DataTable
        Dim t As New DataTable
        ' The adapter opens and closes the connection itself, and Fill also runs statements that
        ' return no rows.
        Using da As New SqlDataAdapter(sql, Terminal)
            da.Fill(t)
        End Using
        Return t
    End Function

    <Fact>
    Public Sub Main_replaces_the_terminals_copy_of_the_promotion_with_its_rules_and_items_and_clears_the_task()
        RunScript("102_My")
        Dim promos = EnTerminal("SELECT id, guid, codigo, promocion, descripcion FROM promociones ORDER BY codigo").Rows.Cast(Of DataRow).ToList
        ' The old copies found by guid and by code are both gone, replaced by one row with the
        ' central values; P102Q is kept untouched.
        Assert.Equal({"P102C|2x1|Promo P102", "P102Q|otra promo|"}, promos.Select(Function(r) r("codigo") & "|" & r("promocion") & "|" & r("descripcion").ToString))
        ' The terminal gives the copy its own id, and the copied rules and items must point to
        ' that id instead of the central one.
        Dim nuevo = promos(0)("id")
        Dim regla = EnTerminal("SELECT idpromo, fechainicial, lunes, horainicial, Importe2x3 FROM promopordia").Rows.Cast(Of DataRow).Single
        ' The amount is formatted with the invariant culture, so 35.5 reads the same on any
        ' machine.
        Assert.Equal({nuevo.ToString, "2026-12-01", "1", "08:00", "35.5"}, {regla("idpromo").ToString, CDate(regla("fechainicial")).ToString("yyyy-MM-dd"), regla("lunes").ToString, regla("horainicial"), CDbl(regla("Importe2x3")).ToString(Globalization.CultureInfo.InvariantCulture)})
        Assert.Equal({"P102A", "P102B"}, EnTerminal("SELECT articulo FROM promocionesdet WHERE idpromo = " & nuevo & " ORDER BY articulo").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
        ' After success the task is deleted, the status is set to "Ok." and the contact time is
        ' stamped.
        Assert.Equal(0, Db("SELECT * FROM terminaltareas WHERE emisor = 'T102'").Rows.Count)
        Dim t = Db("SELECT status, ultimocontacto FROM terminales WHERE terminal = 'T102'").Rows(0)
        Assert.Equal("Ok.", t("status"))
        Assert.False(IsDBNull(t("ultimocontacto")))
    End Sub

    <Fact>
    Public Sub An_unreachable_terminal_keeps_its_task_when_another_gets_the_promotion_and_gets_the_error_as_status()
        ' Port 1 makes the terminal unreachable, so the connection fails.
        Db("UPDATE terminales SET data_source = '127.0.0.1,1' WHERE terminal = 'T102'")
        ' T102B points to the same database and has its own task for the promotion, so it still
        ' gets the promotion while T102 keeps its task, an "Error: " status and a NULL contact.
        Db("INSERT INTO terminales (terminal, data_source, initial_catalog, user_id, password) VALUES ('T102B', '127.0.0.1,1433', 'p102t', 'sa', 'pos'); INSERT INTO terminaltareas (tipo, mensaje, guid, emisor) VALUES ('', 'promo', @p0, 'T102B')", Id.ToString)
        RunScript("102_My")
        Assert.Equal(1, Db("SELECT * FROM terminaltareas WHERE emisor = 'T102'").Rows.Count)
        Dim t = Db("SELECT status, ultimocontacto FROM terminales WHERE terminal = 'T102'").Rows(0)
        Assert.StartsWith("Error: ", CStr(t("status")))
        Assert.True(IsDBNull(t("ultimocontacto")))
    End Sub
End Class
