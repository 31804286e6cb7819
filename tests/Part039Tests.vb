Imports System.Windows.Forms

''' <summary>039_part: maintenance of the help menu's groups and buttons (configuracionmenuayuda).</summary>
Public Class Part039Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' One group P39G marked esgrupo 1, and buttons A and B in it with orders 1 and 2, which
        ' the order check collides with.
        Db("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) VALUES ('P39G', 'Grupo 39', 1, 'P39G', 1, 0, 'g.png', 'SUP');
            INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) VALUES ('P39A', 'Boton A', 1, 'P39G', 0, 0, 'a.png', 'SUP');
            INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) VALUES ('P39B', 'Boton B', 2, 'P39G', 0, 0, 'b.png', 'SUP')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Rows are matched by command or by group, so buttons the tests add to P39G are removed
        ' too.
        Db("DELETE FROM configuracionmenuayuda WHERE comando LIKE 'P39%' OR grupo LIKE 'P39%'")
    End Sub

    ' Shows the form as Main does; drive works it, any other window (MsgBox, the group question) is closed
    ' as a user would; the texts of the messages land in mensajes.
    Private Shared Sub Run(drive As Action(Of Form), Optional mensajes As List(Of String) = Nothing)
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "039_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.AppPath = AppPath
        ' uid is what the form writes as usuario, as the insert test checks.
        f.uid = "U039"
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' Every window but Form3, the form being driven, is closed each
                                   ' 100 ms so a MsgBox or the group question cannot block the
                                   ' run.
                                   For Each w In FormasAbiertas().Where(Function(x) x.Name <> "Form3").ToList
                                       ' The null-conditional call keeps windows without a
                                       ' msgbox_text field from throwing here.
                                       If mensajes IsNot Nothing Then mensajes.Add(CStr(w.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(w)))
                                       w.Close()
                                   Next
                               End Sub
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(CType(s, Form))
                                                 ' Closing the form after drive is what lets Main
                                                 ' return.
                                                 CType(s, Form).Close()
                                             End Sub
            t.Start()
            f.Main()
        End Using
    End Sub

    Private Shared Function Control(w As Form, nombre As String) As Control
        ' The search goes into nested containers, and indexing the first match throws when no
        ' control has that name.
        Return w.Controls.Find(nombre, True)(0)
    End Function

    Private Shared Sub Captura(w As Form, comando As String, descripcion As String, orden As String, grupo As String, imagen As String, Optional esGrupo As Boolean = False)
        CType(Control(w, "CheckBox2"), CheckBox).Checked = esGrupo
        Control(w, "txtComando").Text = comando
        Control(w, "txtDescrip").Text = descripcion
        Control(w, "txtOrden").Text = orden
        Control(w, "txtGrupo").Text = grupo
        Control(w, "txtImagen").Text = imagen
        CType(Control(w, "btnAgregar"), Button).PerformClick()
    End Sub

    ' Picks the row of a command in the list, as a click on it does.
    Private Shared Sub Elige(w As Form, comando As String)
        Dim lista = CType(Control(w, "ListView1"), ListView)
        For Each i As ListViewItem In lista.Items
            ' The command sits in the second column; every other row is deselected, so exactly one
            ' row is picked.
            i.Selected = i.SubItems(1).Text = comando
        Next
        ' Setting Selected does not raise Click, so the form's private handler is invoked as a
        ' click would do.
        w.GetType.GetMethod("ListView1_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(w, {lista, EventArgs.Empty})
    End Sub

    Private Shared Function Filas() As String()
        ' Values are trimmed so padding the database returns does not change the comparisons.
        Return Db("SELECT comando, descripcion, orden, grupo, esgrupo, imagen FROM configuracionmenuayuda WHERE comando LIKE 'P39%' OR grupo LIKE 'P39%' ORDER BY comando").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(x) x.ToString.Trim))).ToArray
    End Function

    <Fact>
    Public Sub Load_lists_every_button_and_a_click_loads_the_row_into_the_inputs()
        Dim vista As String() = Nothing
        Run(Sub(w)
                Elige(w, "P39B")
                vista = {Control(w, "txtComando").Text.Trim, Control(w, "txtDescrip").Text, Control(w, "txtOrden").Text, Control(w, "txtGrupo").Text.Trim, CStr(CType(Control(w, "CheckBox2"), CheckBox).Checked)}
            End Sub)
        ' A button row loads with CheckBox2 off, since its esgrupo is 0.
        Assert.Equal({"P39B", "Boton B", "2", "P39G", "False"}, vista)
    End Sub

    <Fact>
    Public Sub Agregar_inserts_a_new_command_and_updates_a_known_one_by_its_code()
        Run(Sub(w)
                ' The image path is stored as typed, {AppPath} included.
                Captura(w, "P39C", "Boton C", "3", "P39G", "{AppPath}/c.png")
                ' P39A already exists, so its row is updated in place and the table ends with four
                ' rows, not five.
                Captura(w, "P39A", "Boton A nuevo", "5", "P39G", "a2.png")
            End Sub)
        Assert.Equal({"P39A|Boton A nuevo|5|P39G|0|a2.png", "P39B|Boton B|2|P39G|0|b.png", "P39C|Boton C|3|P39G|0|{AppPath}/c.png", "P39G|Grupo 39|1|P39G|1|g.png"}, Filas())
        Assert.Equal("U039", Db("SELECT usuario FROM configuracionmenuayuda WHERE comando = 'P39C'").Rows(0)(0).ToString.Trim)
    End Sub

    <Fact>
    Public Sub A_missing_field_a_taken_order_or_a_long_group_name_is_refused()
        Dim mensajes As New List(Of String)
        Run(Sub(w)
                ' No image: the first refusal.
                Captura(w, "P39D", "Boton D", "4", "P39G", "")
                ' Order 2 is taken by P39B in P39G: the second refusal.
                Captura(w, "P39D", "Boton D", "2", "P39G", "d.png")
                ' With CheckBox2 on, the 43-character description exceeds the 30 allowed for a
                ' group: the third refusal.
                Captura(w, "P39H", "Un nombre de grupo de mas de treinta letras", "9", "", "h.png", True)
            End Sub, mensajes)
        ' Still the three seeded rows, so none of the attempts was saved.
        Assert.Equal(3, Filas().Length)
        Assert.Equal({"Debe seleccionar una imagen para el botón", "El orden que selecciono ya existe, debe modificar el orden para poder guardar los datos", "Como el comando será un grupo la longitud de la cadena no debe exceder los 30 caracteres"}, mensajes)
    End Sub

    <Fact>
    Public Sub Eliminar_deletes_the_picked_button_or_with_Es_grupo_the_whole_group()
        Dim mensajes As New List(Of String)
        Run(Sub(w)
                ' Eliminar with nothing picked only shows its message and deletes nothing.
                CType(Control(w, "btnEliminar"), Button).PerformClick()
                Elige(w, "P39A")
                CType(Control(w, "btnEliminar"), Button).PerformClick()
            End Sub, mensajes)
        Assert.Equal({"Debe seleccionar un registro"}, mensajes)
        Assert.Equal({"P39B", "P39G"}, Filas().Select(Function(f) f.Split("|"c)(0)).ToArray)
        Run(Sub(w)
                ' Picking the group row loads its esgrupo flag into CheckBox2, so Eliminar removes
                ' the group together with its remaining button P39B.
                Elige(w, "P39G")
                CType(Control(w, "btnEliminar"), Button).PerformClick()
            End Sub)
        Assert.Empty(Filas())
    End Sub
End Class
