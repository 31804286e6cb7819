Imports System.Windows.Forms

''' <summary>072_part (COPIARDERECHOS): copies a user's rights (task bar, Business Manager, sales, reports) to another user.</summary>
Public Class Part072Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' There are three users. P072A owns one bar with one option, a root right (parent X, padre
        ' 0) with a child right, sale settings and a report. P072B is the receiver and starts with
        ' bar VIEJA, which a copy must replace. P072C has no rights at all.
        Db("INSERT INTO usuarios (usuario, nombre) VALUES ('P072A', 'Origen'); INSERT INTO usuarios (usuario, nombre) VALUES ('P072B', 'Destino'); INSERT INTO usuarios (usuario, nombre) VALUES ('P072C', 'Sin derechos');
            INSERT INTO barras (barra, descripcion, usuario, activa, orden) VALUES ('B1', 'Ventas', 'P072A', 1, 1); INSERT INTO opcionesBarra (opcion, descripcion, barra, usuario, activa, orden) VALUES ('O1', 'Cobrar', 'B1', 'P072A', 1, 1);
            INSERT INTO barras (barra, descripcion, usuario, activa, orden) VALUES ('VIEJA', 'Vieja', 'P072B', 1, 1);
            INSERT INTO derechos (usuario, id, llave, texto, parent, tipo, permiso, padre) VALUES ('P072A', 907201, 'Business', 'BM', 'X', 'M', 1, 0); INSERT INTO derechos (usuario, id, llave, texto, parent, tipo, permiso, padre) VALUES ('P072A', 907202, 'Ventas', 'Ventas', 'Business', 'O', 1, 1);
            INSERT INTO usuventas (usuario, precio, almacen, cortex) VALUES ('P072A', 1, 2, 1); INSERT INTO usurep (usuario, formato, descrip) VALUES ('P072A', 'P072REP', 'Rep')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' LIKE 'P072%' covers all three users, the unknown P072X and every row copied to them.
        Db("DELETE FROM usuarios WHERE usuario LIKE 'P072%'; DELETE FROM barras WHERE usuario LIKE 'P072%'; DELETE FROM opcionesBarra WHERE usuario LIKE 'P072%'; DELETE FROM derechos WHERE usuario LIKE 'P072%';
            DELETE FROM usuventas WHERE usuario LIKE 'P072%'; DELETE FROM usurep WHERE usuario LIKE 'P072%'")
    End Sub

    ' Shows the form as Main does and works it once it is on screen; any MENSAJE is closed as a user would.
    Private Shared Sub Run(drive As Action(Of Form))
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "COPIARDERECHOS.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        ' UsuBarra names the user receiving the rights, and Usuario names the one doing the copy,
        ' whose name the copied bars record (SUP in usuUsuario).
        f.MyParameters = "?Usuario=SUP?Estacion=CAJA1?UsuBarra=P072B"
        ' A Windows Forms timer ticks on the UI thread while the form is up. Every 100 ms it
        ' closes any other open form, such as a message, that would otherwise block the driving
        ' code. Using disposes it after Main returns.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().Where(Function(x) x.Name <> "frmCopiarDerechos").ToList
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            AddHandler CType(f, Form).Shown, Sub(s, e) drive(CType(s, Form))
            f.Main()
        End Using
    End Sub

    ' Names the owner as a user does (leaving the field fills the name), ticks the rights and presses Aceptar.
    Private Shared Function Copia(w As Form, origen As String, ParamArray derechos As String()) As Boolean
        w.Controls("txtUsuario1").Text = origen
        ' Setting Text does not raise Leave, so the private handler is called by reflection to
        ' fill the owner's name as leaving the field would. If the handler is renamed, GetMethod
        ' returns Nothing and the call fails.
        w.GetType.GetMethod("txtUsuario1_Leave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(w, {w, EventArgs.Empty})
        ' Every box is set, either ticked or cleared, so a box ticked by an earlier call on the
        ' same form does not carry over.
        For Each c In {"chkDerechosBarra", "chkDerechosBM", "chkDerechosVentas", "chkDerechosReportes"}
            CType(w.Controls(c), CheckBox).Checked = derechos.Contains(c)
        Next
        CType(w.Controls("btnAceptar"), Button).PerformClick()
        ' The form closing is taken as a copy made, and staying open as a refusal.
        Return w.Visible
    End Function

    Private Shared Function Filas(sql As String) As String()
        ' Columns are joined with |, and a DBNull value becomes an empty string, so a NULL parent
        ' reads as Business||M.
        Return Db(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub Aceptar_replaces_the_users_rights_with_the_owners_in_each_ticked_category()
        Dim abierta As Boolean = True
        Run(Sub(w) abierta = Copia(w, "P072A", "chkDerechosBarra", "chkDerechosBM", "chkDerechosVentas", "chkDerechosReportes"))
        Assert.False(abierta)
        ' VIEJA is gone and B1 came over, with SUP, from Usuario in MyParameters, recorded as the
        ' user who copied it.
        Assert.Equal({"B1|Ventas|SUP"}, Filas("SELECT barra, descripcion, usuUsuario FROM barras WHERE usuario = 'P072B'"))
        Assert.Equal({"O1|B1"}, Filas("SELECT opcion, barra FROM opcionesBarra WHERE usuario = 'P072B'"))
        ' Each right gets a new id; the root (Business) keeps no parent.
        Assert.Equal({"Business||M", "Ventas|Business|O"}, Filas("SELECT llave, parent, tipo FROM derechos WHERE usuario = 'P072B' ORDER BY llave"))
        ' The empty join shows that no copied right reuses the owner's ids 907201 or 907202.
        Assert.Empty(Filas("SELECT d.id FROM derechos d INNER JOIN derechos o ON o.id = d.id AND o.usuario = 'P072A' WHERE d.usuario = 'P072B'"))
        Assert.Equal({"2|1"}, Filas("SELECT almacen, cortex FROM usuventas WHERE usuario = 'P072B'"))
        Assert.Equal({"P072REP"}, Filas("SELECT formato FROM usurep WHERE usuario = 'P072B'"))
    End Sub

    <Fact>
    Public Sub Nothing_is_copied_without_a_ticked_right_from_the_same_or_an_unknown_user_or_from_one_without_those_rights()
        Dim abierta As New List(Of Boolean)
        Run(Sub(w)
                ' There are four refusals on one form: nothing ticked, the receiver itself as
                ' owner, an unknown user, and a user lacking the ticked category.
                abierta.Add(Copia(w, "P072A"))
                abierta.Add(Copia(w, "P072B", "chkDerechosBarra"))
                abierta.Add(Copia(w, "P072X", "chkDerechosBarra"))
                abierta.Add(Copia(w, "P072C", "chkDerechosReportes"))
                CType(w.Controls("btnSalir"), Button).PerformClick()
            End Sub)
        Assert.Equal({True, True, True, True}, abierta)
        ' VIEJA still present and no report row together show that none of the four attempts wrote
        ' to P072B.
        Assert.Equal({"VIEJA"}, Filas("SELECT barra FROM barras WHERE usuario = 'P072B'"))
        Assert.Empty(Filas("SELECT formato FROM usurep WHERE usuario = 'P072B'"))
    End Sub
End Class
