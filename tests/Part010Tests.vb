Imports System.Windows.Forms

''' <summary>010_part (ENVIARCORREO): e-mails the self-invoicing link of a sale and keeps the recent addresses.
''' The send signs in to the cloud first and stops there (no licence); what follows a confirmed send is
''' called behind that check.</summary>
Public Class Part010Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' Recent addresses are b then a. Customer C010 has addresses c and a, and a is also a
        ' recent one, so the Load test checks it is suggested only once.
        Db("INSERT INTO correosRecientes (orden, correo) VALUES (1, 'b@p010.example'); INSERT INTO correosRecientes (orden, correo) VALUES (2, 'a@p010.example');
            INSERT INTO clients (cliente, nombre, correo) VALUES ('C010', 'Uno', 'c@p010.example'); INSERT INTO clients (cliente, nombre, correo) VALUES ('C010', 'Dos', 'a@p010.example')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every recent address is removed, not just this test's.
        Db("DELETE FROM correosRecientes; DELETE FROM clients WHERE cliente = 'C010'")
    End Sub

    Private Shared Function Script() As Form
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "ENVIARCORREO.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        ' A fresh SQLCloud, with no access granted, is why Enviar stops at the cloud sign-in.
        f.SQLCloud = New SQLCloud
        ' Parameters are ?key=value pairs: user, station and the sale's guid.
        f.MyParameters = "?Usuario=SUP?Estacion=CAJA1?guid=0f8fad5b-d9cb-469f-a165-70867728950e"
        Return f
    End Function

    ' Shows the form as Main does; drive works it once it is on screen, then Salir closes it.
    Private Shared Sub Run(drive As Action(Of Form))
        Dim f As Object = Script()
        ' Shown fires once the form is on screen. After drive, Salir is clicked so the form closes
        ' and f.Main returns.
        AddHandler CType(f, Form).Shown, Sub(s, e)
                                             drive(CType(s, Form))
                                             CType(CType(s, Form).Controls("btnSalir"), Button).PerformClick()
                                         End Sub
        Using CierraMensajes()
            f.Main()
        End Using
    End Sub

    Private Shared Function Recientes() As String()
        ' orden gives the order in which the recent addresses are suggested.
        Return Db("SELECT correo FROM correosRecientes ORDER BY orden").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray
    End Function

    <Fact>
    Public Sub Load_suggests_recent_addresses_first_then_the_other_customers_addresses()
        Dim lista As String() = Nothing
        ' Only this test's addresses are kept, since the suggestions also hold addresses from
        ' other data in the database.
        Run(Sub(w) lista = CType(w.Controls("txtReceptor"), TextBox).AutoCompleteCustomSource.Cast(Of String).Where(Function(c) c.EndsWith("@p010.example")).ToArray)
        ' Recent addresses come first in orden order, then c from the customers; a appears once.
        Assert.Equal({"b@p010.example", "a@p010.example", "c@p010.example"}, lista)
    End Sub

    <Fact>
    Public Sub Enviar_stops_at_the_cloud_sign_in_and_keeps_the_form_open_for_a_retry()
        Dim estado As Boolean() = Nothing
        Run(Sub(w)
                w.Controls("txtReceptor").Text = "n@p010.example"
                CType(w.Controls("btnAceptar"), Button).PerformClick()
                ' Read inside the handler, before Salir closes the form.
                estado = {w.Controls("btnAceptar").Enabled, w.Visible}
            End Sub)
        Assert.Equal({True, True}, estado)
        ' No address was saved, because the send was never confirmed.
        Assert.Equal({"b@p010.example", "a@p010.example"}, Recientes())
    End Sub

    <Fact>
    Public Sub GuardaCorreo_appends_a_new_address_and_moves_a_known_one_to_the_front()
        Dim f = Script()
        ' GuardaCorreo is private, so it is invoked by reflection without showing the form.
        Dim guarda = Sub(c As String) f.GetType.GetMethod("GuardaCorreo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {c})
        guarda("n@p010.example")
        ' A new address goes to the end of the list.
        Assert.Equal({"b@p010.example", "a@p010.example", "n@p010.example"}, Recientes())
        guarda("a@p010.example")
        ' Saving a known address moves it to the front and keeps the others in their order.
        Assert.Equal({"a@p010.example", "b@p010.example", "n@p010.example"}, Recientes())
    End Sub
End Class
