Imports System.Windows.Forms

''' <summary>123_wsDeliverMessage: sends a file by WhatsApp through the DeliverMessage service with the account of DCConfiguracion.</summary>
Public Class Part123Tests
    Implements IDisposable
    Private ReadOnly Cuenta As String = "P123" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper
    Private ReadOnly Archivo As String = Path.Combine(Path.GetTempPath(), Cuenta & ".pdf")

    Public Sub New()
        Db("DELETE FROM DCConfiguracion; INSERT INTO DCConfiguracion (Account, AccountKey, AppKey, Comercio, Telefono) VALUES (@p0, 'K1', 'A1', 'Tienda 123', '')", Cuenta)
        File.WriteAllText(Archivo, "ticket")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM DCConfiguracion WHERE Account LIKE 'P123%'")
        File.Delete(Archivo)
    End Sub

    ' The part's own proxy, which the host finds beside it in AppPath (this process starts elsewhere), with the address of the tests' .config.
    Private Shared ReadOnly Proxy As Type = Carga()

    Private Shared Function Carga() As Type
        Dim a = Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "wsDeliverMessage.dll"))
        Dim s = CType(a.GetType("wsDeliverMessage.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        s("wsDeliverMessage_DeliverMessage") = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile).Descendants("wsDeliverMessage.My.MySettings").<setting>.<value>.Value
        Return a.GetType("wsDeliverMessage.DeliverMessage")
    End Function

    ' The messages of the account that the service holds.
    Private Function Enviados() As Long
        Dim ws As Object = Activator.CreateInstance(Proxy)
        Return ws.TransactionC(Cuenta)
    End Function

    ' Runs the script as the host does and closes the message it shows (MENSAJE), as a user would; returns its text.
    Private Function Run(telefono As String) As String
        Dim texto As String = ""
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       texto = w.Controls("lblMensaje").Text
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            RunScript("123_wsDeliverMessage", "?PhoneNumber=" & telefono & "?TipoDoc=PDF?FileName=ticket.pdf?PathFile=" & Archivo & "?FileDelete=SI")
        End Using
        Return texto
    End Function

    <Fact>
    Public Sub Main_sends_the_file_with_the_account_and_deletes_it()
        Assert.Equal("Mensaje enviado.", Run("5512345678"))
        Assert.Equal(1, Enviados())
        Assert.False(File.Exists(Archivo))
    End Sub

    <Fact>
    Public Sub An_error_reply_is_shown_and_the_file_is_kept()
        Assert.StartsWith("Error WS ERROR", Run(""))
        Assert.Equal(0, Enviados())
        Assert.True(File.Exists(Archivo))
    End Sub

    <Fact>
    Public Sub An_account_without_its_application_key_sends_nothing()
        Db("UPDATE DCConfiguracion SET AppKey = '' WHERE Account = @p0", Cuenta)
        Assert.Equal("La llave de la aplicación es requerida.", Run("5512345678"))
        Assert.Equal(0, Enviados())
        Assert.True(File.Exists(Archivo))
    End Sub
End Class
