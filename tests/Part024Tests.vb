''' <summary>024_solberix: the data classes solberix.pedidos and solberix.pedpar save a sales order's header (by
''' guid) and lines (by PUID), taking the new numbers from the inserts (out/024_solberix.dll, by late binding).</summary>
Public Class Part024Tests
    Implements IDisposable

    ''' <summary>
    ''' xunit builds a new instance for each test, so calling Dispose here first clears any P024
    ''' rows left by an earlier run before the test inserts its own.
    ''' </summary>
    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every guid and puid used below begins with P024, so these two prefix deletes remove each
        ' row the tests write, including the one the failing insert tries to write.
        Db("DELETE FROM pedidos WHERE guid LIKE 'P024%'; DELETE FROM pedpar WHERE puid LIKE 'P024%'")
    End Sub

    Private Shared Function Nueva(clase As String) As Object
        Return Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "024_solberix.dll")).GetType("solberix." & clase), ConnectionString)
    End Function

    ''' <summary>
    ''' The guid, status and amount are the arguments a test varies; the customer C024 and the other
    ''' values stay fixed, and the first test reads cliente back as C024.
    ''' </summary>
    Private Shared Function Pedido(p As Object, guid As String, estado As String, importe As Decimal) As String
        Return p.insertOrUpdate(1, "C024", 50D, "", 0D, 0D, 0D, 0D, 0D, 0D, estado, Today, guid, importe, 16D, "MN", 7, "", "PC7", 0, "1", "", "P", 1D, "SUP", Today, "10:00:00", "V1")
    End Function

    <Fact>
    Public Sub An_order_is_inserted_with_a_new_number_then_updated_by_its_guid_keeping_it()
        Dim p = Nueva("pedidos")
        ' The insert's answer is only checked to begin with "Ok.", while the later update must
        ' answer exactly "Ok.".
        Assert.StartsWith("Ok.", Pedido(p, "P024-O'1", "PE", 100D))
        Dim numero As Integer = p.pedido
        Assert.True(numero > 0)
        ' A fresh instance with the same guid updates the existing row: afterwards there is one
        ' row, with the first number kept and the new status and amount (PE, 100 becomes CO, 150).
        Assert.Equal("Ok.", Pedido(Nueva("pedidos"), "P024-O'1", "CO", 150D))
        ' The apostrophe in the guid is written doubled in this SQL literal, so the test also
        ' shows that the class saves a quoted guid and finds it again.
        Dim t = Db("SELECT pedido, estado, importe, cliente FROM pedidos WHERE guid = 'P024-O''1'")
        Assert.Equal(1, t.Rows.Count)
        ' CObj makes both arrays Object(), so the row's raw values compare one by one against the
        ' expected ones.
        Assert.Equal({CObj(numero), "CO", 150D, "C024"}, {t.Rows(0)(0), t.Rows(0)(1), CDec(t.Rows(0)(2)), t.Rows(0)(3)})
    End Sub

    <Fact>
    Public Sub An_order_line_is_inserted_with_a_new_number_then_updated_by_its_puid()
        ' The quantity goes in twice, and the test reads it back as both cantidad and por_surt; 77
        ' comes back as pedido.
        Dim linea = Function(o As Object, cantidad As Decimal) As String
                        Return o.insertOrUpdate(1, "ART1", cantidad, "", 0D, 0, 16D, 1, "", 77, cantidad, 1, "Pieza", 9.5D, "P024-L1", 0D, "SUP", Today, "10:00:00")
                    End Function
        Dim l = Nueva("pedpar")
        Assert.StartsWith("Ok.", linea(l, 3D))
        Dim numero As Integer = l.ID_SALIDA
        Assert.Equal("Ok.", linea(Nueva("pedpar"), 7D))
        Dim t = Db("SELECT id_salida, cantidad, por_surt, pedido FROM pedpar WHERE puid = 'P024-L1'")
        Assert.Equal(1, t.Rows.Count)
        ' All four columns are read back as Decimal, so the saved ID_SALIDA is converted too: 3
        ' becomes 7 in both quantities, 77 stays, and the number is unchanged.
        Assert.Equal({CDec(numero), 7D, 7D, 77D}, t.Rows(0).ItemArray.Select(Function(x) CDec(x)).ToArray)
    End Sub

    <Fact>
    Public Sub A_failed_insert_answers_the_error_and_leaves_the_number_as_given()
        ' Pointing the server at port 1 with a one-second connect timeout makes the insert fail
        ' quickly instead of reaching the database.
        Dim p = Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "024_solberix.dll")).GetType("solberix.pedidos"), ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=pos;Connect Timeout=1").Replace("1433", "1"))
        Dim r As String = p.insert(1, "C024", 50D, "", 0D, 0D, 0D, 0D, 0D, 0D, "PE", Today, "P024-X", 1D, 0D, "MN", 7, "", "", 5, "1", "", "P", 1D, "SUP", Today, "10:00:00", "V1")
        Assert.False(r.StartsWith("Ok."))
        ' After the failure, pedido still holds the 5 that was passed in.
        Assert.Equal(5, CInt(p.pedido))
    End Sub
End Class
