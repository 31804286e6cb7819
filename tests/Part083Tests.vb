''' <summary>083_solberix: the data classes solberix.orden and solberix.ordpar save a purchase order's header and
''' lines keyed by guid (out/083_solberix.dll, driven by late binding as its callers would).</summary>
Public Class Part083Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Rows are found by the P083 prefix on guid, which every test uses.
        Db("DELETE FROM orden WHERE guid LIKE 'P083%'")
        Db("DELETE FROM ordpar WHERE guid LIKE 'P083%'")
    End Sub

    Private Shared Function Nueva(clase As String) As Object
        ' Builds solberix.<clase> from the 083_solberix assembly in AppPath, passing the
        ' connection string to its constructor.
        Return Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "083_solberix.dll")).GetType("solberix." & clase), ConnectionString)
    End Function

    Private Shared Function Orden(o As Object, guid As String, estado As String) As String
        ' All values are fixed but guid and estado, so two calls differ only in the state the test
        ' checks.
        Return o.insertOrUpdate(1, 10D, "", 0D, 0D, 0D, 0D, 0D, 0D, 1, Today, estado, 0, Today, guid, 100D, 16D, "MN", "", 5, "OP5", 0, "1", "PROV1", "MATRIZ", "O", 1D, "SUP", Today, "10:00:00")
    End Function

    <Fact>
    Public Sub An_order_header_is_inserted_once_and_then_updated_by_its_guid()
        Dim o = Nueva("orden")
        ' The guid holds an apostrophe; the lookup below doubles it, as SQL literals need.
        Assert.Equal("Ok.", Orden(o, "P083-O'1", "PE"))
        ' The same guid a second time updates the header instead of adding a second row.
        Assert.Equal("Ok.", Orden(o, "P083-O'1", "CO"))
        Dim t = Db("SELECT estado, proveedor, importe FROM orden WHERE guid = 'P083-O''1'")
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal({"CO", "PROV1"}, {t.Rows(0)("estado"), t.Rows(0)("proveedor")})
    End Sub

    <Fact>
    Public Sub An_order_line_is_inserted_once_and_then_updated_by_its_guid()
        Dim p = Nueva("ordpar")
        For Each cantidad In {3D, 7D}
            ' The same line guid saved with 3 and then 7 must leave one row holding 7.
            Assert.Equal("Ok.", p.insertOrUpdate("ART1", 0, cantidad, "", 0D, 0D, Today, 0D, "P083-L1", "P083-O1", 0, 0D, 16D, "", 5, 1, cantidad, 1D, 9.5D, 0D, "SUP", Today, "10:00:00"))
        Next
        Dim t = Db("SELECT cantidad, guidorden FROM ordpar WHERE guid = 'P083-L1'")
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(7D, CDec(t.Rows(0)("cantidad")))
        Assert.Equal("P083-O1", t.Rows(0)("guidorden"))
    End Sub
End Class
