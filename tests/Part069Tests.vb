Imports System.Windows.Forms

''' <summary>069_part: the V20 login form (user and password; the fingerprint reader is a device with no stand-in
''' attached, so the form says it found none).</summary>
Public Class Part069Tests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM usuarios WHERE usuario = 'P069U'")
    End Sub

    ' Shows the form as Main does and works it once it is on screen. Returns ReturnValue.
    Private Shared Function Run(drive As Action(Of Form)) As String
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "069_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.AppPAth = AppPath
        ' The stored password is kept shifted by the form's own Encrypta, as a user's row holds it.
        Db("DELETE FROM usuarios WHERE usuario = 'P069U'; INSERT INTO usuarios (usuario, nombre, clave) VALUES ('P069U', 'Usuario 69', @p0)", f.Encrypta("P069PW", 777))
        AddHandler CType(f, Form).Shown, Sub(s, e) drive(CType(s, Form))
        f.Main()
        Return f.ReturnValue
    End Function

    Private Shared Function Entra(w As Form, usuario As String, clave As String) As Boolean
        w.Controls("txtUsuario").Text = usuario
        w.Controls("txtPassword").Text = clave
        CType(w.Controls("btnConfirm"), Button).PerformClick()
        Return w.Visible
    End Function

    <Fact>
    Public Sub Aceptar_with_the_users_password_returns_the_user()
        Dim mensajes As String = ""
        Assert.Equal("P069U", Run(Sub(w)
                                      mensajes = w.Controls("txtMensajes").Text
                                      Entra(w, "p069u", "p069pw")
                                  End Sub))
        Assert.Contains("No se encontró el lector", mensajes)
    End Sub

    <Fact>
    Public Sub A_wrong_password_an_unknown_user_or_a_semicolon_is_refused_and_Cancelar_returns_nothing()
        Dim abierta As New List(Of Boolean), mensajes As String = ""
        Assert.Equal("", Run(Sub(w)
                                 abierta.Add(Entra(w, "p069u", "otra"))
                                 abierta.Add(Entra(w, "p069x", "p069pw"))
                                 abierta.Add(Entra(w, "p069u;", "p069pw"))
                                 mensajes = w.Controls("txtMensajes").Text
                                 CType(w.Controls("btnOut"), Button).PerformClick()
                             End Sub))
        Assert.Equal({True, True, True}, abierta)
        Assert.Contains("Datos incorrectos de la cuenta (password)", mensajes)
        Assert.Equal(3, mensajes.Split({"Datos incorrectos de la cuenta"}, StringSplitOptions.None).Length - 1)
    End Sub
End Class
