Imports System.Windows.Forms

''' <summary>059_part (R_PREFERENCIAS): the diner's choice for each component of an ordered dish.</summary>
Public Class Part059Tests
    Implements IDisposable

    ''' <summary>
    ''' Id of the order line inserted for table P059, passed to the script and used to read back its
    ''' choices.
    ''' </summary>
    Private ReadOnly Comanda As Integer

    Public Sub New()
        Dispose()
        ' Sets up three components of menu 5901, where only the names starting with 0 are expected
        ' on screen; placeholder options written Opción n are expected hidden, and the order line
        ' starts with actualizado = 1.
        Db("INSERT INTO r_componentes (id_menu, articulo, opcion1, opcion2, opcion3) VALUES (5901, '0P059 Salsa', 'Verde', 'Roja', 'Opción 3');
            INSERT INTO r_componentes (id_menu, articulo, opcion1, opcion2, opcion3) VALUES (5901, '0P059 Tortilla', 'Opción 1', 'Maiz', 'Harina');
            INSERT INTO r_componentes (id_menu, articulo, opcion1, opcion2, opcion3) VALUES (5901, 'XP059 Oculto', 'a', 'b', 'c');
            INSERT INTO r_comandas (mesa, articulo, comensal, confirmado, actualizado) VALUES ('P059', 'P059PLAT', 1, 0, 1)")
        ' The order line's id is generated, so MAX reads it back.
        Comanda = CInt(Db("SELECT MAX(id) FROM r_comandas WHERE mesa = 'P059'").Rows(0)(0))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the saved choices, the components and the order line in that order.
        Db("DELETE FROM r_seleccioncomensal WHERE id_menu = 5901; DELETE FROM r_componentes WHERE id_menu = 5901; DELETE FROM r_comandas WHERE mesa = 'P059'")
    End Sub

    ' Runs the script as the host does for the order line; once its form is up, drive works it (outside
    ' the timer's tick, which meanwhile closes any other form, such as MENSAJE), then it is closed.
    Private Sub Run(drive As Action(Of Form))
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       If w.Name <> "RPREFERENCIAS" Then
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           ' BeginInvoke runs drive after the tick returns, so
                                           ' later ticks can still close the boxes that drive
                                           ' opens.
                                           w.BeginInvoke(New MethodInvoker(Sub()
                                                                               drive(w)
                                                                               If w.Visible Then w.Close()
                                                                           End Sub))
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' Passes the menu id and the order line id to the script in ?name=value form.
            RunScript("R_PREFERENCIAS", "?R_PREFERENCIAS=5901?R_IDPLATILLOCOMANDA=" & Comanda)
        End Using
    End Sub

    Private Shared Sub Clic(w As Form, boton As String)
        CType(w.Controls(boton), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub Salvar_refuses_a_row_without_choice_then_saves_the_choices_and_marks_the_order_changed()
        Dim abierta As Boolean
        Run(Sub(w)
                ' Chooses Roja (option 2 of row 1) only; the second component still has no choice,
                ' so Aceptar must refuse and leave the form open.
                Clic(w, "btnOpcion12")
                Clic(w, "btnAceptar")
                abierta = w.Visible
                ' Option 2 of row 2 is Harina, because the placeholder Opción 1 is dropped and the
                ' real options shift left.
                Clic(w, "btnOpcion22")
                Clic(w, "btnAceptar")
            End Sub)
        Assert.True(abierta)
        ' Lists the non-empty saved choices as componente=seleccion, sorted by component.
        Dim elegidas = Db("SELECT componente, seleccion FROM r_seleccioncomensal WHERE id_comanda = @p0 AND id_menu = 5901 AND seleccion <> '' ORDER BY componente", Comanda).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & "=" & r(1))).ToArray
        Assert.Equal({"0P059 Salsa=Roja", "0P059 Tortilla=Harina"}, elegidas)
        ' Saving sets actualizado on the order line from 1 to 0.
        Assert.Equal(0, CInt(Db("SELECT actualizado FROM r_comandas WHERE id = @p0", Comanda).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Load_shows_the_components_real_options_from_the_left_and_the_saved_choices()
        ' A saved choice and note for the first component, which Load has to show.
        Db("INSERT INTO r_seleccioncomensal (id_comanda, id_menu, componente, seleccion, notas) VALUES (@p0, 5901, '0P059 Salsa', 'Verde', 'Sin sal')", Comanda)
        Dim visto As String = ""
        Run(Sub(w)
                ' Returns the text of a visible control, or - when it is hidden.
                Dim v = Function(n As String) If(w.Controls(n).Visible, w.Controls(n).Text, "-")
                visto = String.Join("|", {"btnComponente1", "btnOpcion11", "btnOpcion12", "btnOpcion13", "btnComponente2", "btnOpcion21", "btnOpcion22", "btnOpcion23", "btnComponente3", "txtOpcion1", "btnNotas1"}.Select(v))
            End Sub)
        ' Options shift left past the placeholders, the hidden X component leaves the third row
        ' empty, and the saved choice and note come back.
        Assert.Equal("0P059 Salsa|Verde|Roja|-|0P059 Tortilla|Maiz|Harina|-|-|Verde|Sin sal", visto)
    End Sub

    <Fact>
    Public Sub Cancelling_the_notes_box_keeps_the_saved_note()
        Db("INSERT INTO r_seleccioncomensal (id_comanda, id_menu, componente, seleccion, notas) VALUES (@p0, 5901, '0P059 Salsa', 'Verde', 'Sin sal')", Comanda)
        Dim nota As String = ""
        Run(Sub(w)
                ' Opens the notes box, which Run's timer closes like a cancel, so the note shown
                ' on the button stays the same.
                Clic(w, "btnNotas1")
                nota = w.Controls("btnNotas1").Text
            End Sub)
        Assert.Equal("Sin sal", nota)
    End Sub
End Class
