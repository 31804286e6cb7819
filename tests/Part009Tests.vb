''' <summary>009_part (ENVIACOMPRAS): sends purchases and their lines to the account's cloud database. Run from the
''' start it stops at the licence check; these tests begin behind it (see Part008Tests.Script).</summary>
Public Class Part009Tests
    Implements IDisposable
    ''' <summary>
    ''' RFC that keys this file's cloud rows.
    ''' </summary>
    Private Const Rfc As String = "PART009"

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Lines are removed by article A009 and purchases by supplier P009; cloud rows stay, so
        ' each purchase gets a new guid.
        Db("DELETE FROM partcomp WHERE articulo = 'A009'; DELETE FROM compras WHERE proveedor = 'P009'")
    End Sub

    ' A purchase of supplier P009 with two lines; its guid.
    Private Shared Function Compra(numero As Integer, estado As String, almacen As Object) As String
        Dim g = Guid.NewGuid.ToString
        ' almacen and estado come from the caller, so tests can build a closed purchase ('CO'), a
        ' pending one ('PE') or one without a warehouse.
        Db("INSERT INTO compras (compra, tipo_doc, factura, f_emision, proveedor, importe, impuesto, almacen, estado, moneda, usufecha, usuhora, guid) VALUES (@p0, 'COM', 'F-9', '2024-04-10', 'P009', 1160, 160, @p1, @p2, 'MXN', '2024-04-10', '09:30:00', @p3)", numero, almacen, estado, g)
        For p = 1 To 2
            ' p serves as both cantidad and partida, giving lines of 1 and 2 pieces at price 100,
            ' so piezas in the cloud totals 3.
            Db("INSERT INTO partcomp (compra, puid, tipo_doc, no_referen, articulo, cantidad, precio, partida, id_entrada, usufecha) VALUES (@p0, @p1, 'COM', 9, 'A009', @p2, 100, @p2, 0, '2024-04-10')", numero, Guid.NewGuid.ToString, p)
        Next
        Return g
    End Function

    Private Shared Function Nube(m As Object, guid As String) As DataRow
        ' piezas sums the cantidad of the cloud lines that share the purchase's rfc and guid; the
        ' guid is matched in upper case.
        Dim t As DataTable = m.sqlite.SQLSelectAsDataTable("SELECT c.compra, c.f_emision, c.almacen, (SELECT SUM(cantidad) FROM partCompAcumuladas p WHERE p.rfc = c.rfc AND p.guid = c.guid) AS piezas FROM comprasacumuladas c WHERE c.rfc = '" & Rfc & "' AND c.guid = '" & guid.ToUpper & "'")
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0))
    End Function

    <Fact>
    Public Sub ActualizaBasesDeDatos_creates_the_cloud_tables_and_their_unique_indexes()
        Dim m = Part008Tests.Script("009_part.dll", Rfc)
        ' The drop makes the test show the tables and indexes being created.
        m.sqlite.SQLExec("DROP TABLE IF EXISTS comprasAcumuladas; DROP TABLE IF EXISTS partCompAcumuladas")
        Assert.True(m.ActualizaBasesDeDatos())
        Dim t As DataTable = m.sqlite.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE tbl_name IN ('comprasAcumuladas', 'partCompAcumuladas') ORDER BY name")
        ' Binary ordering puts 'A' and 'C' ahead of 'a' and 'c', which gives the expected order of
        ' the tables and their indexes.
        Assert.Equal({"comprasAcumuladas", "comprasacumuladas_rfc_guid_unique", "partCompAcumuladas", "partcompacumuladas_rfc_guid_puid_unique"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray)
    End Sub

    <Fact>
    Public Sub EnviaComprasALaNube_sends_closed_purchases_with_their_lines_and_leaves_pending_ones()
        Dim m = Part008Tests.Script("009_part.dll", Rfc)
        ' Both purchases use warehouse 2; only estado differs.
        Dim cerrada = Compra(90091, "CO", 2), pendiente = Compra(90092, "PE", 2)
        Assert.True(m.ActualizaBasesDeDatos())
        Assert.True(m.EnviaComprasALaNube(Rfc, "DISP-1"))
        ' Number 90091, date 20240410, warehouse 2 and 3 pieces (1 + 2).
        Assert.Equal({"90091", "20240410", "2", "3"}, Nube(m, cerrada).ItemArray.Select(Function(v) Convert.ToString(v)).ToArray)
        Assert.Null(Nube(m, pendiente))
        ' DBNull.ToString gives "", so the pending purchase shows no status.
        Assert.Equal({"Ok.", ""}, {cerrada, pendiente}.Select(Function(g) Db("SELECT statusazure FROM compras WHERE guid = @p0", g).Rows(0)(0).ToString).ToArray)
    End Sub

    <Fact>
    Public Sub A_purchase_without_warehouse_stops_the_batch_and_stays_pending()
        Dim m = Part008Tests.Script("009_part.dll", Rfc)
        ' A closed purchase with a null almacen.
        Dim g = Compra(90093, "CO", DBNull.Value)
        Assert.True(m.ActualizaBasesDeDatos())
        Assert.False(m.EnviaComprasALaNube(Rfc, "DISP-1"))
        Assert.Null(Nube(m, g))
        Assert.Equal(DBNull.Value, Db("SELECT statusazure FROM compras WHERE guid = @p0", g).Rows(0)(0))
    End Sub
End Class
