Imports System.Reflection

''' <summary>136_solberix: the data classes solberix.clients, cobrad, tipos, vends and zonas save one row by its key (insert, update, insertOrUpdate).</summary>
Public Class Part136Tests
    Implements IDisposable
    ''' <summary>
    ''' The library is loaded once and shared by every test in the class.
    ''' </summary>
    Private Shared ReadOnly Libreria As Assembly = Assembly.LoadFrom(Path.Combine(AppPath, "136_solberix.dll"))

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM clients WHERE cliente LIKE 'P136%'; DELETE FROM cobrad WHERE cobrador LIKE 'P136%'; DELETE FROM tipos WHERE tipo LIKE 'P136%'; " &
           "DELETE FROM vends WHERE vend LIKE 'P136%'; DELETE FROM zonas WHERE zona LIKE 'P136%'")
    End Sub

    ' Calls a method of a new instance of the class with the named values; the other parameters get a plain value of their type.
    Private Shared Function Llama(clase As String, metodo As String, valores As Dictionary(Of String, Object)) As String
        ' Each class is built with the connection string as its only argument.
        Dim o = Activator.CreateInstance(Libreria.GetType("solberix." & clase), ConnectionString)
        Dim m = o.GetType().GetMethod(metodo)
        ' A parameter whose name is in valores gets that value. A string gets "", a Date gets a
        ' fixed date, an Object gets DBNull, and any other type gets the instance CreateInstance
        ' builds, so a missing Decimal is 0. The method's answer is returned as a string.
        Return CStr(m.Invoke(o, m.GetParameters().Select(Function(p) If(valores.ContainsKey(p.Name), valores(p.Name), If(p.ParameterType Is GetType(String), "", If(p.ParameterType Is GetType(Date), CObj(New Date(2026, 12, 15)), If(p.ParameterType Is GetType(Object), CObj(DBNull.Value), Activator.CreateInstance(p.ParameterType)))))).ToArray))
    End Function

    Private Shared Function Filas(sql As String) As String()
        ' Decimals are written "0.##", so 750.00 reads 750.
        Return Db(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0.##"), v.ToString)))).ToArray
    End Function

    <Fact>
    Public Sub clients_insertOrUpdate_adds_the_customer_then_updates_it_by_its_code()
        ' The code holds an apostrophe, and the check below finds the row by that exact code, with
        ' the quote stored as given.
        Assert.Equal("Ok.", Llama("clients", "insertOrUpdate", New Dictionary(Of String, Object) From {{"CLIENTE", "P136'C"}, {"NOMBRE", "Cliente uno"}, {"CREDITO", 500D}}))
        ' A second call with the same code changes the row, and only one row is expected.
        Assert.Equal("Ok.", Llama("clients", "insertOrUpdate", New Dictionary(Of String, Object) From {{"CLIENTE", "P136'C"}, {"NOMBRE", "Cliente dos"}, {"CREDITO", 750D}}))
        Assert.Equal({"Cliente dos|750"}, Filas("SELECT nombre, credito FROM clients WHERE cliente = 'P136''C'"))
    End Sub

    <Theory>
    <InlineData("cobrad", "Cobrador", "Nombre", "cobrad")>
    <InlineData("tipos", "Tipo", "Descrip", "tipos")>
    <InlineData("vends", "Vend", "Nombre", "vends")>
    <InlineData("zonas", "Zona", "Descrip", "zonas")>
    Public Sub insertOrUpdate_adds_the_row_then_updates_it_by_its_key(clase As String, clave As String, texto As String, tabla As String)
        Assert.Equal("Ok.", Llama(clase, "insertOrUpdate", New Dictionary(Of String, Object) From {{clave, "P136K"}, {texto, "uno"}}))
        Assert.Equal("Ok.", Llama(clase, "insertOrUpdate", New Dictionary(Of String, Object) From {{clave, "P136K"}, {texto, "dos"}}))
        Assert.Equal({"dos"}, Filas("SELECT " & texto & " FROM " & tabla & " WHERE " & clave & " = 'P136K'"))
    End Sub
End Class
