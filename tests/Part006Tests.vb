Imports System.Windows.Forms

''' <summary>006_part: the FenriBexDelivery account form (DCConfiguracion) and its transaction count from
''' DeliverMessage.asmx (123's proxy, pointed at the stand-in by the setting wsDeliverMessage_DeliverMessage).</summary>
Public Class Part006Tests
    Implements IDisposable
    ''' <summary>
    ''' A random suffix gives each test its own account, so transaction counts on the service start
    ''' from zero. The T006 prefix lets Dispose find it.
    ''' </summary>
    Private ReadOnly Cuenta As String = "T006" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper

    Public Sub New()
        ' The table is emptied first, so the seeded account is the only row the form can load.
        Db("DELETE FROM DCConfiguracion; INSERT INTO DCConfiguracion (Account, AccountKey, AppKey, Comercio, Telefono) VALUES (@p0, 'K1', 'A1', 'Tienda 6', '5512345678')", Cuenta)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM DCConfiguracion WHERE Account LIKE 'T006%'")
    End Sub

    ' 123's proxy, which the host finds beside it in AppPath (this process starts elsewhere), with its address
    ' handed on from the tests' .config as Common does for SQLCloudV24's settings.
    Private Shared ReadOnly Proxy As Type = Carga()

    Private Shared Function Carga() As Type
        ' LoadFrom, not LoadFile, is used so the proxy's dependencies resolve from AppPath too.
        Dim a = Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "wsDeliverMessage.dll"))
        Dim s = CType(a.GetType("wsDeliverMessage.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        ' The first setting value under wsDeliverMessage.My.MySettings in the test .config
        ' overrides the proxy's address through the settings indexer.
        s("wsDeliverMessage_DeliverMessage") = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile).Descendants("wsDeliverMessage.My.MySettings").<setting>.<value>.Value
        Return a.GetType("wsDeliverMessage.DeliverMessage")
    End Function

    ' One WhatsApp text of the account through 123's proxy: a transaction of the account.
    Private Shared Sub Envia(cuenta As String)
        Dim ws As Object = Activator.CreateInstance(Proxy)
        ' Each send counts as one transaction of the account, and the service answers "Ok." when
        ' it takes it.
        Assert.Equal("Ok.", ws.SendWhatsAppText(cuenta, "K1", "A1", "5512345678", "Tienda 6", "hola"))
    End Sub

    ' Shows the form as Main does; drive works it once it is on screen, then Salir closes it.
    Private Shared Sub Run(drive As Action(Of Form))
        ' This fails early if Carga didn't find the proxy type, before the form's Main calls the
        ' service.
        Assert.NotNull(Proxy)
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "006_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        AddHandler CType(f, Form).Shown, Sub(s, e)
                                             drive(CType(s, Form))
                                             ' cmdCerrar closes the form after drive, which ends
                                             ' Main.
                                             CType(CType(s, Form).Controls("cmdCerrar"), Button).PerformClick()
                                         End Sub
        Using CierraMensajes()
            f.Main()
        End Using
    End Sub

    Private Shared Sub Guarda(w As Form, cuenta As String, comercio As String, telefono As String)
        ' The keys are typed in lower case, and the Guardar tests expect them upper case in the
        ' table.
        For Each c In {("txtAccount", cuenta), ("txtAccountKey", "llave-c"), ("txtAppKey", "llave-a"), ("txtCommerceName", comercio), ("txtTelefono", telefono)}
            w.Controls(c.Item1).Text = c.Item2
        Next
        CType(w.Controls("cmdGuardar"), Button).PerformClick()
    End Sub

    Private Function Filas() As String()
        ' Each row is joined with | so a whole row compares as one string. Empty values leave
        ' adjacent bars.
        Return Db("SELECT Account, AccountKey, AppKey, Comercio, Telefono FROM DCConfiguracion").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub Load_shows_the_stored_account_and_its_transactions()
        ' One send before the form opens makes the count loaded on Load 1.
        Envia(Cuenta)
        Dim vistos As String() = Nothing
        Run(Sub(w) vistos = {"txtAccount", "txtCommerceName", "txtTelefono", "txtTransacciones"}.Select(Function(n) w.Controls(n).Text).ToArray)
        Assert.Equal({Cuenta, "Tienda 6", "5512345678", "1"}, vistos)
    End Sub

    <Fact>
    Public Sub Consultar_asks_the_service_again()
        Dim total As String = ""
        Run(Sub(w)
                ' Two sends while the form is already open. The count shown only becomes 2 after
                ' Consultar asks the service again.
                Envia(Cuenta)
                Envia(Cuenta)
                CType(w.Controls("cmdConsultar"), Button).PerformClick()
                total = w.Controls("txtTransacciones").Text
            End Sub)
        Assert.Equal("2", total)
    End Sub

    <Fact>
    Public Sub Guardar_with_a_new_account_replaces_the_stored_one_uppercasing_account_and_keys()
        Dim nueva = Cuenta.Replace("T006", "t006n")
        ' The padding spaces and lower-case t006n must come back trimmed and upper case, and the
        ' old account's row is gone, leaving one row.
        Run(Sub(w) Guarda(w, " " & nueva & " ", "Tienda Nueva", "5598765432"))
        Assert.Equal({nueva.ToUpper & "|LLAVE-C|LLAVE-A|Tienda Nueva|5598765432"}, Filas())
    End Sub

    <Fact>
    Public Sub Guardar_with_the_same_account_updates_it()
        ' An empty phone is accepted and stored empty.
        Run(Sub(w) Guarda(w, Cuenta, "Tienda Seis", ""))
        Assert.Equal({Cuenta & "|LLAVE-C|LLAVE-A|Tienda Seis|"}, Filas())
    End Sub

    <Fact>
    Public Sub Guardar_refuses_a_phone_that_is_not_ten_digits()
        ' 12345 has five digits, so nothing is saved and the seeded row stays as it was.
        Run(Sub(w) Guarda(w, Cuenta, "Otra", "12345"))
        Assert.Equal({Cuenta & "|K1|A1|Tienda 6|5512345678"}, Filas())
    End Sub
End Class
