Imports System.Windows.Forms

''' <summary>113_part (CONFIGBARRA): adds or edits one bar of a user's toolbar and answers "REFRESH", or "CANCELAR".</summary>
Public Class Part113Tests
    Implements IDisposable

    ''' <summary>
    ''' Dispose runs first so rows left by an interrupted run cannot turn the insert into a
    ''' duplicate. It then seeds user P113 with one bar, VENTAS, at orden 4, active and closed; the
    ''' tests rely on this, for example that a new bar lands at orden 5.
    ''' </summary>
    Public Sub New()
        Dispose()
        Db("INSERT INTO barras (usuario, barra, descripcion, orden, ordenTemporal, expand, activa, abierta) VALUES ('P113', 'VENTAS', 'Ventas', 4, 4, 1, 1, 0)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletes every bar of user P113, including those the script adds, so each test starts
        ' from the seed alone.
        Db("DELETE FROM barras WHERE usuario = 'P113'")
    End Sub

    ' Runs the script as the host does; once its form is up alone, drive works it (outside the timer, which must go
    ' on answering the other forms: BUSQUEDA is accepted on its first row, MENSAJE closed and its text kept).
    Private Shared Function Run(parametros As String, drive As Action(Of Form), Optional mensajes As List(Of String) = Nothing) As String
        ' hecho makes drive start only once, even though the timer fires every 100 ms. fallo
        ' carries an exception from drive back to the test thread, where it is rethrown after
        ' RunScript returns.
        Dim hecho As Boolean, fallo As Exception = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' Taking a snapshot lets forms be closed inside the loop
                                   ' without disturbing the enumeration, and the check below uses
                                   ' the same snapshot.
                                   Dim abiertas = FormasAbiertas().ToList
                                   For Each w In abiertas.Where(Function(f) f.Name <> "frmBarra" AndAlso f.Visible)
                                       If w.Name = "frmLogin" Then
                                           ' The login form is answered by clicking its first
                                           ' button.
                                           w.Controls.OfType(Of Button).First.PerformClick()
                                       Else
                                           ' mensajes may be Nothing, and a form without
                                           ' lblMensaje adds Nothing to the list.
                                           mensajes?.Add(w.Controls("lblMensaje")?.Text)
                                           w.Close()
                                       End If
                                   Next
                                   ' drive waits until frmBarra is the only open form. A message
                                   ' closed during this tick is still in the snapshot, so drive
                                   ' then starts on a later tick.
                                   If abiertas.Count = 1 AndAlso abiertas(0).Name = "frmBarra" AndAlso abiertas(0).Visible AndAlso Not hecho Then
                                       hecho = True
                                       ' BeginInvoke queues drive on the form's message loop
                                       ' instead of running it inside Tick. The timer therefore
                                       ' keeps ticking and can close the dialogs that drive's
                                       ' clicks open.
                                       abiertas(0).BeginInvoke(Sub()
                                                                   Try
                                                                       drive(abiertas(0))
                                                                   Catch ex As Exception
                                                                       fallo = ex
                                                                       ' Closing the form ends the script so RunScript can
                                                                       ' return, and the saved exception is rethrown below.
                                                                       abiertas(0).Close()
                                                                   End Try
                                                               End Sub)
                                   End If
                               End Sub
            t.Start()
            ' The call blocks until the script finishes. The host's parameters come first, and
            ' each parametros string starts with its own "?".
            Dim r = RunScript("CONFIGBARRA", "?Usuario=SUP?Estacion=CAJA1?UsuBarra=P113" & parametros)
            If fallo IsNot Nothing Then Throw fallo
            Return r
        End Using
    End Function

    Private Shared Sub Aceptar(w As Form, Optional barra As String = Nothing, Optional descripcion As String = Nothing)
        ' Nothing leaves a field as it is, while "" clears it; the Alta test uses this to submit
        ' an empty description.
        If barra IsNot Nothing Then w.Controls("txtBarra").Text = barra
        If descripcion IsNot Nothing Then w.Controls("txtDescripcion").Text = descripcion
        CType(w.Controls("btnAceptar"), Button).PerformClick()
    End Sub

    Private Shared Function Barras() As String()
        ' Each row becomes "barra|descripcion|orden|activa|abierta" in orden order; for example
        ' the seed reads "VENTAS|Ventas|4|1|0".
        Return Db("SELECT barra, descripcion, orden, activa, abierta FROM barras WHERE usuario = 'P113' ORDER BY orden").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub Alta_adds_the_bar_after_the_users_last_and_a_missing_description_is_asked_for()
        Dim mensajes As New List(Of String)
        ' The first Aceptar has an empty description and is refused with a message, which the
        ' timer closes and records. The second supplies the description and saves. The new bar
        ' gets orden 5, one past the seed's 4, and is stored active and open.
        Assert.Equal("REFRESH", Run("?Operacion=ALTA", Sub(w)
                                                           Aceptar(w, "COMPRAS", "")
                                                           Aceptar(w, descripcion:="Compras")
                                                       End Sub, mensajes))
        Assert.Equal({"Debe capturar la descripción de la barra a crear"}, mensajes)
        Assert.Equal({"VENTAS|Ventas|4|1|0", "COMPRAS|Compras|5|1|1"}, Barras())
    End Sub

    <Fact>
    Public Sub Modificacion_of_the_callers_bar_updates_it_and_Salir_answers_CANCELAR()
        Dim cargada As String = Nothing
        Assert.Equal("REFRESH", Run("?Operacion=MODIFICACION?Barra=VENTAS", Sub(w)
                                                                                ' Records the loaded description and whether the
                                                                                ' code field is enabled. The expected "Ventas|False"
                                                                                ' means the key cannot be edited in MODIFICACION.
                                                                                cargada = w.Controls("txtDescripcion").Text & "|" & w.Controls("txtBarra").Enabled
                                                                                CType(w.Controls("chkActiva"), CheckBox).Checked = False
                                                                                Aceptar(w, descripcion:="Ventas del día")
                                                                            End Sub))
        Assert.Equal("Ventas|False", cargada)
        Assert.Equal({"VENTAS|Ventas del día|4|0|0"}, Barras())
        ' Without Barra the form opens with no bar loaded, and Salir answers CANCELAR.
        Assert.Equal("CANCELAR", Run("?Operacion=MODIFICACION", Sub(w) CType(w.Controls("btnSalir"), Button).PerformClick()))
    End Sub

    <Fact>
    Public Sub Buscar_finds_the_bar_through_BUSQUEDA_and_loads_it()
        Dim cargada As String = Nothing
        Run("?Operacion=MODIFICACION", Sub(w)
                                           ' Only part of the code is typed, in lower case. Buscar
                                           ' opens BUSQUEDA, which the timer accepts on its first
                                           ' row. The fields are read right after the click, so
                                           ' the check relies on the click returning with VENTAS
                                           ' already loaded.
                                           w.Controls("txtBarra").Text = "vent"
                                           CType(w.Controls("btnBuscar"), Button).PerformClick()
                                           cargada = w.Controls("txtBarra").Text & "|" & w.Controls("txtDescripcion").Text
                                           CType(w.Controls("btnSalir"), Button).PerformClick()
                                       End Sub)
        Assert.Equal("VENTAS|Ventas", cargada)
    End Sub
End Class
