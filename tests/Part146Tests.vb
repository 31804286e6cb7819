''' <summary>146_solberix: the data classes solberix.cobranza and solberix.cobdet save a collection record (by its
''' number) and its detail lines (by id), taking the new numbers from the inserts (out/146_solberix.dll, by late binding).</summary>
Public Class Part146Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so calling Dispose here clears rows an earlier or
    ''' failed run left under client P146C before this test inserts its own.
    ''' </summary>
    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Both tables are filtered on the client code every insert in this file uses, so the row
        ' counts below see only this test's rows.
        Db("DELETE FROM cobranza WHERE cliente = 'P146C'; DELETE FROM cobdet WHERE cliente = 'P146C'")
    End Sub

    Private Shared Function Nueva(clase As String) As Object
        ' The DLL is loaded from AppPath and the named class is built with the connection string
        ' as its one constructor argument; the result is typed Object, so its members are called
        ' late-bound.
        Return Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "146_solberix.dll")).GetType("solberix." & clase), ConnectionString)
    End Function

    <Fact>
    Public Sub A_collection_is_inserted_with_a_new_number_then_updated_under_it()
        Dim c = Nueva("cobranza")
        ' n is the collection number: with 0 the call inserts, and with the number it returned the
        ' call updates that record; saldo is the only value changed between the two calls.
        Dim guarda = Function(n As Integer, saldo As Decimal) As String
                         Return c.insertOrUpdate("P146C", "COB1", n, 0, "PE", Today, Today.AddDays(30), 100D, "", "MN", 7, "", saldo, "REM", 1D, "SUP", Today, "10:00:00", 7, "F1", "A", "REM", "", "U146", 0)
                     End Function
        Dim r As String = guarda(0, 100D)
        Assert.StartsWith("Ok.", r)
        ' After the insert, COBRANZA holds the new number, and the returned text carries the same
        ' number, e.g. "Ok.57" for 57; the update below returns a bare "Ok.".
        Dim numero As Integer = c.COBRANZA
        Assert.Equal("Ok." & numero, r)
        Assert.Equal("Ok.", guarda(numero, 40D))
        Dim t = Db("SELECT cobranza, saldo, folio, uuid FROM cobranza WHERE cliente = 'P146C'")
        ' A single row shows the second call updated the record rather than adding one; saldo 40
        ' shows the new value was written, and folio and uuid are unchanged.
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal({CObj(numero), 40D, "F1", "U146"}, {t.Rows(0)(0), CDec(t.Rows(0)(1)), t.Rows(0)(2), t.Rows(0)(3)})
    End Sub

    <Fact>
    Public Sub A_detail_line_is_inserted_with_a_new_id_then_updated_keeping_its_puid_and_uuid()
        Dim d = Nueva("cobdet")
        Dim guarda = Function(k As Integer, abono As Integer) As String
                         ' The first argument is the abono amount, and k is the line id: 0
                         ' inserts, and the id from the insert updates that line.
                         Return d.insertOrUpdate(abono, "P146C", "COB1", 5, 0, "A", Today, 100D, "MN", "7", "", "REM", 1D, "SUP", Today, "10:00:00", 7, "ABONO", "F1", k, "P146-PUID", "A", "REM", "", "P146-UUID", 0)
                     End Function
        Assert.StartsWith("Ok.", guarda(0, 30))
        ' id is read from the object after the insert, the same way COBRANZA is read in the
        ' collection test.
        Dim id As Integer = d.id
        Assert.Equal("Ok.", guarda(id, 60))
        Dim t = Db("SELECT id, abono, puid, uuid FROM cobdet WHERE cliente = 'P146C'")
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal({CObj(id), 60D, "P146-PUID", "P146-UUID"}, {t.Rows(0)(0), CDec(t.Rows(0)(1)), t.Rows(0)(2), t.Rows(0)(3)})
    End Sub
End Class
