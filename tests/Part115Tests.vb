Imports System.Reflection

''' <summary>115_solberix: the data classes ventas and partvta, which write a sale and its lines by Guid / Puid
''' (insert when new, update when known). Loaded from out/115_solberix.dll as their callers would.</summary>
Public Class Part115Tests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ' No constructor seeds anything. After each test this removes the fixed sale and sale
        ' line, both in one batch.
        Db("DELETE FROM ventas WHERE guid = 'P115-G'; DELETE FROM partvta WHERE puid = 'P115-P'")
    End Sub

    Private Shared Function Nuevo(clase As String) As Object
        ' Loads the compiled library from AppPath and builds the named class in namespace
        ' solberix, passing the connection string as its only constructor argument.
        Return Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "115_solberix.dll")).GetType("solberix." & clase), ConnectionString)
    End Function

    ' Calls insertOrUpdate with every column: those named here, the others empty, 0 or today.
    Private Shared Function Guarda(o As Object, valores As Dictionary(Of String, Object)) As String
        Dim m = o.GetType.GetMethod("insertOrUpdate")
        ' Parameters are matched by lower-cased name. Any that are not given get "" for String,
        ' Today for Date, or 0 converted to the parameter's type (for example 0D for Decimal). The
        ' result is read as a String.
        Return CStr(m.Invoke(o, m.GetParameters.Select(Function(p) If(valores.ContainsKey(p.Name.ToLower), valores(p.Name.ToLower),
                If(p.ParameterType Is GetType(String), "", If(p.ParameterType Is GetType(Date), CObj(Today), Convert.ChangeType(0, p.ParameterType))))).ToArray))
    End Function

    <Fact>
    Public Sub A_sale_is_inserted_with_a_new_number_then_updated_by_its_guid_keeping_it()
        Dim v = Nuevo("ventas")
        Dim r = Guarda(v, New Dictionary(Of String, Object) From {{"guid", "P115-G"}, {"importe", 100D}, {"cliente", "C115"}, {"tipo_doc", "TIC"}})
        Assert.StartsWith("Ok.", r)
        ' Reads VENTA late-bound after the insert. The reply is "Ok." followed by the new number,
        ' so for "Ok.1234", Substring(3) gives "1234".
        Dim numero As Integer = v.VENTA
        Assert.Equal(r.Substring(3), numero.ToString)
        ' A fresh instance with the same guid and venta 0 updates the existing row. It answers a
        ' bare "Ok." and keeps the original number, while tipo_doc, not given here, is written as
        ' "".
        Assert.Equal("Ok.", Guarda(Nuevo("ventas"), New Dictionary(Of String, Object) From {{"guid", "P115-G"}, {"importe", 150D}, {"cliente", "C115"}, {"venta", 0}}))
        Dim t = Db("SELECT venta, importe, cliente, tipo_doc FROM ventas WHERE guid = 'P115-G'").Rows.Cast(Of DataRow).Single
        Assert.Equal({numero.ToString, "150", "C115", ""}, {t("venta").ToString, CDbl(t("importe")).ToString, t("cliente"), t("tipo_doc").ToString})
    End Sub

    <Fact>
    Public Sub A_sale_line_is_inserted_then_updated_by_its_puid()
        Assert.Equal("Ok.", Guarda(Nuevo("partvta"), New Dictionary(Of String, Object) From {{"puid", "P115-P"}, {"articulo", "A115"}, {"cantidad", 2D}, {"precio", 10D}, {"venta", 115}}))
        ' The same puid a second time updates the single row, so cantidad goes from 2 to 3 without
        ' adding a line.
        Assert.Equal("Ok.", Guarda(Nuevo("partvta"), New Dictionary(Of String, Object) From {{"puid", "P115-P"}, {"articulo", "A115"}, {"cantidad", 3D}, {"precio", 10D}, {"venta", 115}}))
        Dim t = Db("SELECT articulo, cantidad, venta FROM partvta WHERE puid = 'P115-P'").Rows.Cast(Of DataRow).Single
        Assert.Equal({"A115", "3", "115"}, {t("articulo"), CDbl(t("cantidad")).ToString, t("venta").ToString})
    End Sub
End Class
