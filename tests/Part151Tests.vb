''' <summary>151_solberix: the catalogue data classes (lineas, marcas, fabricantes, ubicacion, clavesadd, prods) insert a
''' row under its key and update it when the key is there (out/151_solberix.dll, by late binding).</summary>
Public Class Part151Tests
    Implements IDisposable

    ''' <summary>
    ''' Clears rows from earlier runs before each test.
    ''' </summary>
    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The six tables are cleared by the same key, P151, that every call in this file writes
        ' under.
        Db("DELETE FROM lineas WHERE linea = 'P151'; DELETE FROM marcas WHERE marca = 'P151'; DELETE FROM fabricantes WHERE fabricante = 'P151'; DELETE FROM ubicacion WHERE ubicacion = 'P151'; DELETE FROM clavesadd WHERE clave = 'P151'; DELETE FROM prods WHERE articulo = 'P151'")
    End Sub

    Private Shared Function Nueva(clase As String) As Object
        ' The DLL is loaded from AppPath and the class is built with the connection string; its
        ' methods are called late-bound.
        Return Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "151_solberix.dll")).GetType("solberix." & clase), ConnectionString)
    End Function

    <Fact>
    Public Sub Each_catalogue_row_is_inserted_once_then_updated_under_its_key()
        ' There are two passes: "P151 uno" inserts, then "P151 dos" must update the same key.
        For Each d In {"uno", "dos"}
            ' Each class takes its own argument order; here the description comes first and the
            ' key second, while fabricantes and ubicacion take the key first.
            Assert.Equal("Ok.", Nueva("lineas").insertOrUpdate("P151 " & d, "P151", "SUP", Today, "10:00"))
            Assert.Equal("Ok.", Nueva("marcas").insertOrUpdate("P151 " & d, "P151", "SUP", Today, "10:00"))
            Assert.Equal("Ok.", Nueva("fabricantes").insertOrUpdate("P151", "P151 " & d))
            Assert.Equal("Ok.", Nueva("ubicacion").insertOrUpdate("P151", "10:00", "SUP", Today, "P151 " & d))
            ' For clavesadd the key P151 is the third argument and the description the fourth, and
            ' the description is read back from dato1.
            Assert.Equal("Ok.", Nueva("clavesadd").insertOrUpdate("P151A", 6D, "P151", "P151 " & d, "", "CAJA", "SUP", "", Today, "10:00"))
        Next
        ' One row per table holding "P151 dos" shows that each second call updated the row instead
        ' of inserting it again.
        For Each q In {"SELECT descrip FROM lineas WHERE linea = 'P151'", "SELECT descrip FROM marcas WHERE marca = 'P151'", "SELECT nombre FROM fabricantes WHERE fabricante = 'P151'", "SELECT descrip FROM ubicacion WHERE ubicacion = 'P151'", "SELECT dato1 FROM clavesadd WHERE clave = 'P151'"}
            Dim t = Db(q)
            Assert.Equal(1, t.Rows.Count)
            Assert.Equal("P151 dos", t.Rows(0)(0))
        Next
    End Sub

    <Fact>
    Public Sub A_product_is_inserted_then_updated_with_its_cost_in_costo_u()
        Dim guarda = Function(descrip As String, costo As Decimal) As String
                         ' Of the positional arguments, the tests read back descrip, 116 as
                         ' precio1, 1.5 as peso, FAM1 as familia, and costo, which goes to
                         ' costo_u.
                         Return Nueva("prods").insertOrUpdate("P151", 0, 0, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, descrip, 0, 0, "", "IVA", 1, 0, "L1", 0, "M1", "0", "", 1, 116D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 1.5D, 0, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, "U1", "PZA", "SUP", Now, "10:00", "F1", DBNull.Value, "IVA16", 0, costo, "FAM1")
                     End Function
        Assert.Equal("Ok.", guarda("P151 Agua", 50D))
        ' The second call changes only the description and the cost, from 50 to 55.5.
        Assert.Equal("Ok.", guarda("P151 Agua 1L", 55.5D))
        Dim t = Db("SELECT descrip, costo_u, familia, precio1, peso FROM prods WHERE articulo = 'P151'")
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal({CObj("P151 Agua 1L"), 55.5D, "FAM1", 116D, 1.5D}, {t.Rows(0)(0), CDec(t.Rows(0)(1)), t.Rows(0)(2), CDec(t.Rows(0)(3)), CDec(t.Rows(0)(4))})
    End Sub
End Class
