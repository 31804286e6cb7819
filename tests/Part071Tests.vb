Imports System.Windows.Forms

''' <summary>071_part (LOGIN): the V24 login form; answers "Ok.>>USER>>AREA>>STATION" or "ABORTAR". The
''' fingerprint reader is a device with no stand-in attached.</summary>
Public Class Part071Tests
    Implements IDisposable

    ''' <summary>
    ''' The station file sits under configuracion in AppPath, and when it is present the form takes
    ''' its station from it. Dispose deletes it, so only the test that writes it sees it.
    ''' </summary>
    Private ReadOnly MiEstacion As String = Path.Combine(AppPath, "configuracion", "MiEstacion.txt")
    ' A database of its own for the first start, when no user exists yet.
    Private Shared ReadOnly Vacia As String = New SqlConnectionStringBuilder(ConnectionString) With {.InitialCatalog = "p071vacia"}.ConnectionString

    ''' <summary>
    ''' Leftovers of an interrupted earlier run are cleared before P071CAJA is added, the station
    ''' both sign-in tests name.
    ''' </summary>
    Public Sub New()
        Dispose()
        Db("INSERT INTO estaciones (estacion) VALUES ('P071CAJA')")
    End Sub

    ''' <summary>
    ''' File.Delete does not throw when the file is absent, which is the usual case here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM usuarios WHERE usuario = 'P071U'; DELETE FROM estaciones WHERE estacion = 'P071CAJA'")
        File.Delete(MiEstacion)
    End Sub

    ' Shows the form as Main does and works it once it is on screen. Returns ReturnValue.
    Private Shared Function Run(cn As String, drive As Action(Of Form)) As String
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "LOGIN.dll")).GetType("MainClass"))
        f.ConnectionString = cn
        f.AppPAth = AppPath
        ' Each test calls Run once, and the constructor's cleanup has already removed P071U, so
        ' this insert does not meet an existing row. The password goes through the form's own
        ' Encrypta so the stored value has the form the login compares against.
        Db("INSERT INTO usuarios (usuario, nombre, clave, area) VALUES ('P071U', 'Usuario 71', @p0, 'CAJERO')", f.Encrypta("P071PW", 777))
        ' drive runs from the Shown event inside Main, so by the time Main returns the form has
        ' been worked and ReturnValue holds its answer.
        AddHandler CType(f, Form).Shown, Sub(s, e) drive(CType(s, Form))
        f.Main()
        Return f.ReturnValue
    End Function

    ''' <summary>
    ''' Controls.Find with True also searches nested containers; indexing the result fails when no
    ''' control has that name.
    ''' </summary>
    Private Shared Function C(w As Form, nombre As String) As Control
        Return w.Controls.Find(nombre, True)(0)
    End Function

    ''' <summary>
    ''' With estacion left as Nothing, the station field keeps whatever the form put there. The
    ''' result is True while the form stays open, that is, when the sign-in was refused.
    ''' </summary>
    Private Shared Function Entra(w As Form, usuario As String, clave As String, Optional estacion As String = Nothing) As Boolean
        C(w, "txtUsuario").Text = usuario
        C(w, "txtPassword").Text = clave
        If estacion IsNot Nothing Then C(w, "txtEstacion").Text = estacion
        CType(C(w, "btnConfirm"), Button).PerformClick()
        Return w.Visible
    End Function

    <Fact>
    Public Sub Aceptar_returns_user_area_and_the_station_named_in_MiEstacion()
        Directory.CreateDirectory(Path.GetDirectoryName(MiEstacion))
        ' The station is written in lower case, like the user and password typed below, and the
        ' expected answer carries both in upper case.
        File.WriteAllText(MiEstacion, "p071caja")
        Dim fija As Boolean
        Assert.Equal("Ok.>>P071U>>CAJERO>>P071CAJA", Run(ConnectionString, Sub(w)
                                                                             ' This is read before signing in: a disabled station
                                                                             ' field shows the form took the station from the
                                                                             ' file.
                                                                             fija = Not C(w, "txtEstacion").Enabled
                                                                             Entra(w, "p071u", "p071pw")
                                                                         End Sub))
        Assert.True(fija)
    End Sub

    <Fact>
    Public Sub An_unknown_station_or_a_wrong_password_is_refused_and_Cancelar_aborts()
        Dim abierta As New List(Of Boolean), mensajes As String = ""
        ' The first attempt has the right credentials with an unknown station, and the second has
        ' the right station with a wrong password; both leave the form open.
        Assert.Equal("ABORTAR", Run(ConnectionString, Sub(w)
                                                          abierta.Add(Entra(w, "p071u", "p071pw", "P071NOEXISTE"))
                                                          abierta.Add(Entra(w, "p071u", "otra", "P071CAJA"))
                                                          mensajes = C(w, "txtMensajes").Text
                                                          CType(C(w, "btnOut"), Button).PerformClick()
                                                      End Sub))
        Assert.Equal({True, True}, abierta)
        Assert.Contains("La estación de trabajo no existe", mensajes)
        Assert.Contains("Datos incorrectos de la cuenta (password)", mensajes)
    End Sub

    <Fact>
    Public Sub On_a_database_without_users_Default_creates_the_supervisor_and_signs_in()
        ' p071vacia is left with no users and a single station, so the form sees a first start.
        Using cn As New SqlConnection(Vacia), cmd As New SqlCommand("DELETE FROM usuarios; DELETE FROM estaciones; INSERT INTO estaciones (estacion) VALUES ('P071CAJA')", cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        ' No user or password is typed; Default alone yields SUP with area ADMIN at the station
        ' typed.
        Assert.Equal("Ok.>>SUP>>ADMIN>>P071CAJA", Run(Vacia, Sub(w)
                                                              C(w, "txtEstacion").Text = "P071CAJA"
                                                              CType(C(w, "btnDefault"), Button).PerformClick()
                                                          End Sub))
    End Sub
End Class
