Imports System.Windows.Forms

''' <summary>161_part: per-user permissions for the touch "Z" commands (table permisostouchZ).</summary>
Public Class Part161Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' The command texts Z1, Z10 and Z2 become the checkbox captions that Caja looks up. P161U
        ' is the one known user.
        Db("INSERT INTO configuracionmenuayuda (comando, descripcion) VALUES ('Z1', 'P161 Cancelar partida'), ('Z10', 'P161 Abrir cajon'), ('Z2', 'P161 Aplicar descuento');
            INSERT INTO usuarios (usuario, nombre) VALUES ('P161U', 'P161 Juana Perez')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM configuracionmenuayuda WHERE descripcion LIKE 'P161%'; DELETE FROM usuarios WHERE usuario LIKE 'P161%'")
        Try
            ' Cleanup is keyed on the P161 prefix, so a row saved for any P161 user is removed.
            Db("DELETE FROM permisostouchZ WHERE usuario LIKE 'P161%'")
        Catch ex As SqlException ' the script makes the table on its first run
        End Try
    End Sub

    ' Runs the script as the host does; once its form is up, fill drives it (outside the timer's tick, which
    ' goes on meanwhile) and Cancelar closes it. Any other form (a message box) is closed as a user would.
    Private Shared Sub Run(fill As Action(Of Form))
        ' Set once the permissions form has been seen, so fill runs only once while the timer
        ' keeps ticking.
        Dim hecho As Boolean
        ' A Windows Forms timer ticks on the UI thread, and the script's form keeps that thread's
        ' messages flowing. The handler can therefore find and close forms while RunScript waits.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       If w.Name <> "frmpermisosT" Then
                                           ' Any form other than the permissions form, such as a
                                           ' message box, is closed.
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           w.BeginInvoke(Sub()
                                                             fill(w)
                                                             ' Cancelar closes the form, which lets RunScript
                                                             ' return. Its result must be empty.
                                                             CType(w.Controls("btnCancelar"), Button).PerformClick()
                                                         End Sub)
                                       End If
                                   Next
                               End Sub
            t.Start()
            Assert.Equal("", RunScript("161_part"))
        End Using
    End Sub

    ' The user typed and Enter pressed (the script's KeyDown calls llenaCampos).
    Private Shared Sub Usuario(w As Object, usuario As String)
        w.Controls("txtUsuario").Text = usuario
        ' Setting Text raises no KeyDown, so llenaCampos is called directly, as Enter would do.
        w.llenaCampos(usuario)
    End Sub

    Private Shared Function Caja(w As Form, comando As String) As CheckBox
        ' Single throws if no checkbox, or more than one, has that caption. The exact match keeps
        ' Z1 apart from Z10.
        Return w.Controls.OfType(Of CheckBox).Single(Function(c) c.Text = comando)
    End Function

    Private Shared Sub Aceptar(w As Form)
        CType(w.Controls("btnAceptar"), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub Aceptar_saves_each_checked_command_in_the_column_of_its_number()
        Dim limpio As String = Nothing
        Run(Sub(w)
                Usuario(w, "P161U")
                ' Z10 and Z2 are checked and Z1 is not. The row must read PERMISO1 "0", PERMISO2
                ' "1" and PERMISO10 "1", so Z10 lands in column 10 and not in column 1.
                Caja(w, "Z10").Checked = True
                Caja(w, "Z2").Checked = True
                Aceptar(w)
                ' Read after Aceptar, because saving clears the user box.
                limpio = w.Controls("txtUsuario").Text
            End Sub)
        Assert.Equal("", limpio)
        Dim t = Db("SELECT usuUsuario, PERMISO1, PERMISO2, PERMISO10 FROM permisostouchZ WHERE usuario = 'P161U'")
        Assert.Equal(1, t.Rows.Count)
        ' usuUsuario holds the account running the script, expected to be SUP, not the user being
        ' edited.
        Assert.Equal({"SUP", "0", "1", "1"}, t.Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray)
    End Sub

    <Fact>
    Public Sub A_users_saved_row_is_shown_and_saving_again_updates_it()
        Dim vistos As Boolean() = Nothing
        Run(Sub(w)
                ' Inserted inside fill, after the script has started, because the script creates
                ' the table on its first run. The row was saved by OTRO with Z1 and Z10 on.
                Db("INSERT INTO permisostouchZ (usuario, usuUsuario, usuFecha, usuHora, PERMISO1, PERMISO2, PERMISO10) VALUES ('P161U', 'OTRO', '20200101', '10:00:00', 1, 0, 1)")
                Usuario(w, "P161U")
                vistos = {Caja(w, "Z1").Checked, Caja(w, "Z2").Checked, Caja(w, "Z10").Checked}
                ' Unchecking Z10 and saving again must update that same row. It stays one row,
                ' with PERMISO10 "0" and usuUsuario now SUP.
                Caja(w, "Z10").Checked = False
                Aceptar(w)
            End Sub)
        Assert.Equal({True, False, True}, vistos)
        Dim t = Db("SELECT PERMISO1, PERMISO10, usuUsuario FROM permisostouchZ WHERE usuario = 'P161U'")
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal({"1", "0", "SUP"}, t.Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray)
    End Sub

    <Fact>
    Public Sub A_permission_left_empty_in_the_saved_row_does_not_hide_the_others()
        Dim vistos As Boolean() = Nothing
        Run(Sub(w)
                ' PERMISO1 is left out, so it is NULL. Z2 and Z10 must still show as checked.
                Db("INSERT INTO permisostouchZ (usuario, usuUsuario, usuFecha, usuHora, PERMISO2, PERMISO10) VALUES ('P161U', 'OTRO', '20200101', '10:00:00', 1, 1)")
                Usuario(w, "P161U")
                vistos = {Caja(w, "Z1").Checked, Caja(w, "Z2").Checked, Caja(w, "Z10").Checked}
            End Sub)
        Assert.Equal({False, True, True}, vistos)
    End Sub

    <Fact>
    Public Sub An_empty_or_unknown_user_is_not_saved()
        Dim nombre As String = Nothing
        Run(Sub(w)
                Caja(w, "Z1").Checked = True
                ' Aceptar with the user box still empty must save nothing.
                Aceptar(w)
                Usuario(w, "P161X")
                ' For an unknown user the name box shows "NO", and the Aceptar after it saves
                ' nothing either.
                nombre = w.Controls("txtNomUsuario").Text
                Caja(w, "Z1").Checked = True
                Aceptar(w)
            End Sub)
        Assert.Equal("NO", nombre)
        Assert.Equal(0, Db("SELECT * FROM permisostouchZ WHERE usuario LIKE 'P161%'").Rows.Count)
    End Sub
End Class
