Imports System.Windows.Forms

''' <summary>119_part (CONFIGOPCION): adds or edits one option of a user's toolbar (what it runs: its kind and
''' object) and answers "REFRESH", or "CANCELAR".</summary>
Public Class Part119Tests
    Implements IDisposable

    ''' <summary>
    ''' Seeds bar VENTAS, its option COBRAR at orden 2 of kind "Programa .NET" running P119OBJ, and
    ''' the catalog entry P119OBJ described as "Objeto P119".
    ''' </summary>
    Public Sub New()
        Dispose()
        Db("INSERT INTO barras (usuario, barra, descripcion, orden) VALUES ('P119', 'VENTAS', 'Ventas', 1);
            INSERT INTO opcionesBarra (usuario, barra, barraTemporal, opcion, descripcion, orden, ordenTemporal, activa, tipoDeObjeto, objetoAEjecutar, modal) VALUES ('P119', 'VENTAS', 'VENTAS', 'COBRAR', 'Cobrar', 2, 2, 1, 'Programa .NET', 'P119OBJ', 0);
            INSERT INTO formatosdelta (formato, codigo, descrip, tipo) VALUES ('P119OBJ', '', 'Objeto P119', 'Programa .NET')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Also removes form P119FRM, which one test adds.
        Db("DELETE FROM barras WHERE usuario = 'P119'; DELETE FROM opcionesBarra WHERE usuario = 'P119'; DELETE FROM formatosdelta WHERE formato = 'P119OBJ'; DELETE FROM formasdelta WHERE forma = 'P119FRM'")
    End Sub

    ' Runs the script as the host does; once its form is up alone, drive works it (outside the timer, which must go
    ' on answering the other forms: BUSQUEDA is accepted on its first row, MENSAJE closed and its text kept).
    Private Shared Function Run(parametros As String, drive As Action(Of Form), Optional mensajes As List(Of String) = Nothing) As String
        ' hecho makes drive start only once, and fallo carries an exception from drive back to be
        ' rethrown after RunScript returns.
        Dim hecho As Boolean, fallo As Exception = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim abiertas = FormasAbiertas().ToList
                                   ' Login is answered by clicking its first button. Every other
                                   ' visible form except frmOpcionBarra is treated as a message:
                                   ' its text is kept and it is closed.
                                   For Each w In abiertas.Where(Function(f) f.Name <> "frmOpcionBarra" AndAlso f.Visible)
                                       If w.Name = "frmLogin" Then
                                           w.Controls.OfType(Of Button).First.PerformClick()
                                       Else
                                           mensajes?.Add(w.Controls("lblMensaje")?.Text)
                                           w.Close()
                                       End If
                                   Next
                                   ' drive waits until frmOpcionBarra is the only open form.
                                   If abiertas.Count = 1 AndAlso abiertas(0).Name = "frmOpcionBarra" AndAlso abiertas(0).Visible AndAlso Not hecho Then
                                       hecho = True
                                       ' Queued on the form's loop so the timer goes on closing
                                       ' the search and message forms that drive opens.
                                       abiertas(0).BeginInvoke(Sub()
                                                                   ' The form reads its parameters when first activated, which a window
                                                                   ' manager does; Xvfb has none.
                                                                   abiertas(0).GetType.GetMethod("frmOpcionBarra_Activated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(abiertas(0), {abiertas(0), EventArgs.Empty})
                                                                   ' The Activated handler is called before drive so
                                                                   ' the form has already read its parameters when
                                                                   ' drive types into it.
                                                                   Try
                                                                       drive(abiertas(0))
                                                                   Catch ex As Exception
                                                                       fallo = ex
                                                                       ' Closing the form ends the script; the exception is
                                                                       ' rethrown after RunScript returns.
                                                                       abiertas(0).Close()
                                                                   End Try
                                                               End Sub)
                                   End If
                               End Sub
            t.Start()
            ' Blocks until the form closes, and returns the script's answer, either REFRESH or
            ' CANCELAR.
            Dim r = RunScript("CONFIGOPCION", "?Usuario=SUP?Estacion=CAJA1?UsuBarra=P119" & parametros)
            If fallo IsNot Nothing Then Throw fallo
            Return r
        End Using
    End Function

    Private Shared Function Control(w As Form, nombre As String) As Control
        ' Searches nested containers too, since fields may sit inside panels. First throws if no
        ' control has that name.
        Return w.Controls.Find(nombre, True).First
    End Function

    ' Goes to a field and types in it, as a user does: the field left behind gets its Leave.
    Private Shared Sub Escribe(w As Form, caja As String, texto As String)
        ' Focus comes before Text so that the previously focused field loses focus and runs its
        ' Leave handler, for example loading a description or an existing option.
        Control(w, caja).Focus()
        Control(w, caja).Text = texto
    End Sub

    Private Shared Sub Busca(w As Form, campo As String, caja As String, texto As String)
        Escribe(w, caja, texto)
        ' The button name is built from campo, for example "btnBuscarTipo" or "btnBuscarObjeto".
        CType(Control(w, "btnBuscar" & campo), Button).PerformClick()
    End Sub

    Private Shared Function Opciones() As String()
        ' Each option becomes "opcion|descripcion|orden|activa|tipoDeObjeto|objetoAEjecutar", in
        ' orden order.
        Return Db("SELECT opcion, descripcion, orden, activa, tipoDeObjeto, objetoAEjecutar FROM opcionesBarra WHERE usuario = 'P119' ORDER BY orden").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub Alta_adds_the_option_last_in_the_bar_with_the_kind_and_object_found_through_BUSQUEDA()
        Dim objeto As String = Nothing
        ' The new option goes last in VENTAS, at orden 3, one past COBRAR's 2. Searching objects
        ' from "P119" accepts the first row, P119OBJ, and loads its description.
        Assert.Equal("REFRESH", Run("?Operacion=ALTA?Barra=VENTAS", Sub(w)
                                                                        Escribe(w, "txtOpcion", "CORTE")
                                                                        Escribe(w, "txtDescripcionOpcion", "Corte de caja")
                                                                        Busca(w, "Tipo", "txtTipoObjeto", "Programa .NET")
                                                                        Busca(w, "Objeto", "txtObjeto", "P119")
                                                                        objeto = Control(w, "txtObjeto").Text & "|" & Control(w, "txtDescripcionObjeto").Text
                                                                        CType(Control(w, "btnAceptar"), Button).PerformClick()
                                                                    End Sub))
        Assert.Equal("P119OBJ|Objeto P119", objeto)
        Assert.Equal({"COBRAR|Cobrar|2|1|Programa .NET|P119OBJ", "CORTE|Corte de caja|3|1|Programa .NET|P119OBJ"}, Opciones())
    End Sub

    <Fact>
    Public Sub Modificacion_loads_the_option_and_saves_it_and_a_wrong_bar_or_kind_is_refused()
        ' The only seeded option, COBRAR. Its id selects it for MODIFICACION.
        Dim id = Db("SELECT id FROM opcionesBarra WHERE usuario = 'P119'").Rows(0)(0)
        Dim mensajes As New List(Of String), cargada As String = Nothing
        Assert.Equal("REFRESH", Run("?Operacion=MODIFICACION?idOpcion=" & id, Sub(w)
                                                                                  ' Snapshot of the loaded bar, option, kind and
                                                                                  ' object description, taken before any edit.
                                                                                  cargada = String.Join("|", {"txtBarra", "txtDescripcionBarra", "txtOpcion", "txtTipoObjeto", "txtDescripcionObjeto"}.Select(Function(c) Control(w, c).Text))
                                                                                  ' Three saves in turn: an unknown kind is refused,
                                                                                  ' then a bar description marked not found is
                                                                                  ' refused, then a valid edit saves. The two messages
                                                                                  ' are recorded in that order.
                                                                                  Control(w, "txtTipoObjeto").Text = "Otro"
                                                                                  CType(Control(w, "btnAceptar"), Button).PerformClick()
                                                                                  Control(w, "txtTipoObjeto").Text = "Programa .NET"
                                                                                  Control(w, "txtDescripcionBarra").Text = "BARRA NO LOCALIZADA"
                                                                                  CType(Control(w, "btnAceptar"), Button).PerformClick()
                                                                                  Control(w, "txtDescripcionBarra").Text = "Ventas"
                                                                                  Control(w, "txtDescripcionOpcion").Text = "Cobrar venta"
                                                                                  CType(Control(w, "btnAceptar"), Button).PerformClick()
                                                                              End Sub, mensajes))
        Assert.Equal("VENTAS|Ventas|COBRAR|Programa .NET|Objeto P119", cargada)
        Assert.Equal({"El tipo de objeto a ejecutar no es válido", "La barra indicada no existe"}, mensajes)
        Assert.Equal({"COBRAR|Cobrar venta|2|1|Programa .NET|P119OBJ"}, Opciones())
    End Sub

    <Fact>
    Public Sub An_existing_form_option_reached_by_its_code_keeps_its_modal_flag_on_save()
        ' A second option of kind Forma with modal 1, and the form P119FRM it runs.
        Db("INSERT INTO opcionesBarra (usuario, barra, barraTemporal, opcion, descripcion, orden, ordenTemporal, activa, tipoDeObjeto, objetoAEjecutar, modal) VALUES ('P119', 'VENTAS', 'VENTAS', 'VENTANA', 'Ventana', 3, 3, 1, 'Forma', 'P119FRM', 1);
            INSERT INTO formasdelta (forma, descrip) VALUES ('P119FRM', 'Forma P119')")
        Assert.Equal("REFRESH", Run("?Operacion=ALTA?Barra=VENTAS", Sub(w)
                                                                        ' Even in ALTA, typing an existing option code and
                                                                        ' moving on loads that option. Aceptar therefore
                                                                        ' updates the same row, which keeps modal at 1 and
                                                                        ' changes only the description.
                                                                        Escribe(w, "txtOpcion", "VENTANA")
                                                                        Escribe(w, "txtDescripcionOpcion", "Ventana flotante")
                                                                        CType(Control(w, "btnAceptar"), Button).PerformClick()
                                                                    End Sub))
        Assert.Equal({"Ventana flotante|1"}, Db("SELECT descripcion, modal FROM opcionesBarra WHERE usuario = 'P119' AND opcion = 'VENTANA'").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)).ToArray)
    End Sub
End Class
