Imports System.Windows.Forms

''' <summary>125_My: the user login through FenriBexLogin.usuariologin, which runs the login script LOGIN.</summary>
Public Class Part125Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' The password as LOGIN keeps it, written by LOGIN's own Encrypta.
        Dim login As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "LOGIN.dll")).GetType("MainClass"))
        Db("INSERT INTO usuarios (usuario, nombre, clave, area) VALUES ('P125U', 'Usuario 125', @p0, 'CAJERO'); INSERT INTO estaciones (estacion) VALUES ('P125CAJA')", login.Encrypta("P125PW", 777))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM usuarios WHERE usuario = 'P125U'; DELETE FROM estaciones WHERE estacion = 'P125CAJA'")
    End Sub

    <Fact>
    Public Sub Main_answers_the_user_area_and_station_that_signed_in()
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            ' LOGIN's form is filled and confirmed once; whatever stays open after that is closed.
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       If hecho Then
                                           w.Close()
                                       Else
                                           hecho = True
                                           w.Controls("txtUsuario").Text = "p125u"
                                           w.Controls("txtPassword").Text = "p125pw"
                                           w.Controls("txtEstacion").Text = "p125caja"
                                           CType(w.Controls.Find("btnConfirm", True)(0), Button).PerformClick()
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' The host finds FenriBexLogin.dll beside it in AppPath; this process starts elsewhere.
            Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "FenriBexLogin.dll"))
            Assert.Equal("Ok.>>P125U>>CAJERO>>P125CAJA", RunScript("125_My"))
        End Using
    End Sub
End Class
