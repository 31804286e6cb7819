Imports System.Reflection
Imports System.Windows.Forms

''' <summary>163_part: users of the web reports (RV_usuarios), the WR_ reports each may see and their picture.
''' Run from the start it stops at the cloud check (no licence); the form's jobs are driven behind it.</summary>
Public Class Part163Tests
    Implements IDisposable

    ''' <summary>
    ''' The same temporary path serves every test, and the constructor rewrites the file each time.
    ''' </summary>
    Private ReadOnly Foto As String = Path.Combine(Path.GetTempPath, "p163.png")

    Public Sub New()
        Dispose()
        Db("INSERT INTO formatosdelta (formato, descrip) VALUES ('WR_P163', 'P163 Ventas')")
        ' Four bytes of content. The first save test compares their Base64 text with what is
        ' stored.
        File.WriteAllBytes(Foto, {137, 80, 78, 71})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The LIKE on usuario also covers names that were upper-cased when saved.
        Db("DELETE FROM formatosdelta WHERE formato = 'WR_P163'; DELETE FROM cfd_datos WHERE rfcAzure = 'P163XAXX';
            DELETE FROM RV_usuarios WHERE usuario LIKE 'P163%'; DELETE FROM RV_reportes WHERE usuario LIKE 'P163%'; DELETE FROM RV_image WHERE usuario LIKE 'P163%'")
    End Sub

    <Fact>
    Public Sub From_the_start_it_stops_at_the_cloud_check()
        ' A cloud account row exists, yet the run must still stop at the check with a refusal.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, rfcAzure) VALUES ('p163@ejemplo.mx', 'clave', 'P163XAXX')")
        Dim vistos As New List(Of String)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' Records each form's name with the first control text
                                       ' containing "Acceso". When none has it, FirstOrDefault
                                       ' gives Nothing and the entry ends at the colon.
                                       vistos.Add(w.Name & ":" & w.Controls.Cast(Of Control).Select(Function(c) c.Text).FirstOrDefault(Function(s) s.Contains("Acceso")))
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            Assert.Equal("", RunScript("163_part"))
        End Using
        ' Distinct, because a form may be seen on more than one tick before it closes. Only
        ' MENSAJE with that text is expected.
        Assert.Equal({"MENSAJE:Acceso no autorizado"}, vistos.Distinct)
    End Sub

    Private Shared Function Llama(f As Object, metodo As String, ParamArray args As Object()) As Object
        ' NonPublic is included so that private members such as InitializeComponent can be called.
        ' If the name is missing, GetMethod gives Nothing and Invoke throws.
        Return f.GetType.GetMethod(metodo, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(f, args)
    End Function

    ' The form as Main shows it once the cloud check has passed (its SQLite tables live in the cloud and are left
    ' out); drive works it, any other form (MENSAJE) is closed as a user would, then Cancelar closes it.
    Private Shared Sub Run(drive As Action(Of Form))
        ' The compiled script's MainClass is the form itself, created without running its Main.
        Dim f As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "163_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPAth = AppPath
        f.uid = "SUP"
        ' The form's own sql object needs the connection too, since it reads and writes the
        ' tables.
        f.sql.SetConnection(ConnectionString)
        ' Calling InitializeComponent instead of Main builds the controls but never runs the cloud
        ' check.
        Llama(f, "InitializeComponent")
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' ACTIVAUSUARIOSV is the form under test, so it is left to the
                                   ' Shown handler. Everything else is closed.
                                   For Each w In FormasAbiertas().Where(Function(x) x.Name <> "ACTIVAUSUARIOSV").ToList
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            ' Shown fires once the form is up. Cancelar then closes the dialog so that ShowDialog
            ' returns.
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(s)
                                                 CType(CType(s, Form).Controls("btnCancelar"), Button).PerformClick()
                                             End Sub
            ' ShowDialog runs a modal loop that keeps the timer ticking while drive works.
            CType(f, Form).ShowDialog()
        End Using
    End Sub

    Private Shared Sub Captura(w As Form, usuario As String, nombre As String, pass As String, foto As String)
        w.Controls("txtUsuario").Text = usuario
        w.Controls("txtNombre").Text = nombre
        w.Controls("txtPass").Text = pass
        w.Controls("txtImgPerfil").Text = foto
        CType(w.Controls("chkActiva"), CheckBox).Checked = True
        ' Ticks the WR_P163 report seeded by the constructor before saving.
        Reporte(w).Checked = True
        CType(w.Controls("btnAceptar"), Button).PerformClick()
    End Sub

    Private Shared Function Reporte(w As Form) As ListViewItem
        ' Single requires exactly one list item with that text.
        Return CType(w.Controls("lsvReportes"), ListView).Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "WR_P163")
    End Function

    <Fact>
    Public Sub Aceptar_saves_the_user_the_reports_and_the_picture_and_clears_the_form()
        Dim limpio As String = Nothing
        Run(Sub(w)
                ' The account is typed in lower case, and the row is then found as P163U.
                Captura(w, "p163u", "Ana Ruiz", "abc", Foto)
                limpio = w.Controls("txtUsuario").Text
            End Sub)
        Assert.Equal("", limpio)
        Dim u = Db("SELECT nombre, activa, password, usuario1, version FROM RV_usuarios WHERE usuario = 'P163U'")
        Assert.Equal(1, u.Rows.Count)
        ' A first save gives an upper-cased name, activa 1, usuario1 SUP and version 0.
        Assert.Equal({"ANA RUIZ", "1", "SUP", "0"}, {u.Rows(0)("nombre"), CStr(u.Rows(0)("activa")), u.Rows(0)("usuario1"), CStr(u.Rows(0)("version"))})
        ' The password is not stored as the upper-cased typed text.
        Assert.NotEqual("ABC", u.Rows(0)("password"))
        Assert.Equal(1, Db("SELECT * FROM RV_reportes WHERE usuario = 'P163U' AND reporte = 'WR_P163' AND activareporte = 1").Rows.Count)
        ' imagen holds the picture file's bytes as Base64.
        Assert.Equal(Convert.ToBase64String(File.ReadAllBytes(Foto)), Db("SELECT imagen FROM RV_image WHERE usuario = 'P163U'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub A_user_without_a_picture_is_saved_whole_and_the_form_cleared()
        Dim limpio As String = Nothing
        Run(Sub(w)
                Captura(w, "P163U", "Ana", "abc", "")
                limpio = w.Controls("txtUsuario").Text
            End Sub)
        Assert.Equal("", limpio)
        ' Even without a picture, exactly one RV_image row is written. Its rutaImagen and imagen
        ' are both empty or null (DBNull joins as empty), so the join is "|".
        Assert.Equal({"|"}, Db("SELECT rutaImagen, imagen FROM RV_image WHERE usuario = 'P163U'").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub

    <Fact>
    Public Sub A_saved_user_is_shown_back_and_saving_again_updates_it_with_the_next_version()
        Dim visto As String = Nothing
        Run(Sub(w)
                Captura(w, "P163U", "Ana", "abc", Foto)
                ' Aceptar has already cleared the form, so LlenaUsuario reloads the saved user
                ' into it.
                Llama(w, "LlenaUsuario", "P163U")
                visto = String.Join("|", w.Controls("txtNombre").Text, w.Controls("txtPass").Text, CType(w.Controls("txtPass"), TextBox).UseSystemPasswordChar, w.Controls("txtImgPerfil").Text, CType(w.Controls("chkActiva"), CheckBox).Checked, Reporte(w).Checked)
                CType(w.Controls("btnAceptar"), Button).PerformClick()
            End Sub)
        ' The password comes back as the upper-cased typed text and masked. The picture path comes
        ' back as given, and the box and report stay ticked.
        Assert.Equal(String.Join("|", "ANA", "ABC", True, Foto, True, True), visto)
        Dim u = Db("SELECT version FROM RV_usuarios WHERE usuario = 'P163U'")
        Assert.Equal(1, u.Rows.Count)
        ' Saving again updates in place: still one user row, version raised from 0 to 1, and one
        ' report row.
        Assert.Equal("1", CStr(u.Rows(0)(0)))
        Assert.Equal(1, Db("SELECT * FROM RV_reportes WHERE usuario = 'P163U' AND reporte = 'WR_P163'").Rows.Count)
    End Sub

    <Fact>
    Public Sub A_short_password_or_an_unknown_user_is_not_saved()
        Dim nombre As String = Nothing
        Run(Sub(w)
                ' A two-character password is refused, so nothing is saved.
                Captura(w, "P163U", "Ana", "ab", Foto)
                Llama(w, "LlenaUsuario", "P163X")
                ' An unknown user puts "Usuario no localizado" in the name box. The later Aceptar
                ' with a four-character password still saves nothing.
                nombre = w.Controls("txtNombre").Text
                w.Controls("txtPass").Text = "abcd"
                CType(w.Controls("btnAceptar"), Button).PerformClick()
            End Sub)
        Assert.Equal("Usuario no localizado", nombre)
        Assert.Equal(0, Db("SELECT * FROM RV_usuarios WHERE usuario LIKE 'P163%'").Rows.Count)
    End Sub
End Class
