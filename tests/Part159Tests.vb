Imports System.Windows.Forms

''' <summary>159_part (RES_MENUCOMPONEN): the menu picker goes classification → subclassification → dish and answers the dish.</summary>
Public Class Part159Tests
    Implements IDisposable

    ''' <summary>
    ''' The id of the dish inserted for this test.
    ''' </summary>
    Private ReadOnly Id As Integer

    Public Sub New()
        Dispose()
        ' Two classifications: COMIDA is shown on the menu (incluirencarta 1), and OCULTA is not
        ' (incluirencarta 0).
        Db("INSERT INTO r_clasificacion (clasificacion, descripcion, incluirencarta) VALUES ('0P159 COMIDA', '', 1), ('0P159 OCULTA', '', 0)")
        Db("INSERT INTO r_subclasificacion (subclasificacion, clasificacion, descripcion) VALUES ('P159 SOPAS', '0P159 COMIDA', '')")
        Db("INSERT INTO r_menu (clasificacion, subclasificacion, descripcion1) VALUES ('0P159 COMIDA', 'P159 SOPAS', 'P159 Sopa')")
        ' The new dish's id, from which the expected answer is built.
        Id = CInt(Db("SELECT id FROM r_menu WHERE clasificacion = '0P159 COMIDA'").Rows(0)(0))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Rows are deleted from child to parent: dishes, then subclassifications, then
        ' classifications.
        Db("DELETE FROM r_menu WHERE clasificacion LIKE '0P159%'")
        Db("DELETE FROM r_subclasificacion WHERE clasificacion LIKE '0P159%'")
        Db("DELETE FROM r_clasificacion WHERE clasificacion LIKE '0P159%'")
    End Sub

    ' Runs the script as the host does; once its form is up, act drives it (outside the timer, which closes
    ' any other form, a message through MENSAJE, as a user would); a form left open is cancelled.
    Private Shared Function Run(parametros As String, act As Action(Of Form)) As String
        ' The timer keeps ticking while the picker is open; hecho makes act run only once.
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       If w.Name <> "Form8" Then
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           w.BeginInvoke(Sub()
                                                             act(w)
                                                             ' If act leaves the picker open, Cancelar is pressed
                                                             ' so the script returns; the second test shows this
                                                             ' answers "".
                                                             If w.Visible Then CType(w.Controls("btnCancelar"), Button).PerformClick()
                                                         End Sub)
                                       End If
                                   Next
                               End Sub
            t.Start()
            Return RunScript("RES_MENUCOMPONEN", parametros)
        End Using
    End Function

    ''' <summary>
    ''' Looks among the form's own controls for a visible button whose name starts with the prefix
    ''' and whose text matches, and returns Nothing when there is none, so a hidden button counts as
    ''' absent.
    ''' </summary>
    Private Shared Function Boton(w As Form, prefijo As String, texto As String) As Button
        Return w.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Name.StartsWith(prefijo) AndAlso b.Visible AndAlso b.Text = texto)
    End Function

    <Fact>
    Public Sub Picking_classification_subclassification_and_dish_answers_the_dish()
        Dim oculta As Button = Nothing
        ' The answer is the id padded to six digits, then " : " and the description, e.g. id 42
        ' gives "000042 : P159 Sopa".
        Assert.Equal(Id.ToString("000000") & " : P159 Sopa", Run("", Sub(w)
                                                                        ' This is checked before any click: the
                                                                        ' classification left off the menu has no visible
                                                                        ' button.
                                                                        oculta = Boton(w, "btnClasificacion", "0P159 OCULTA")
                                                                        ' The clicks follow the picker's order:
                                                                        ' classification, then subclassification, then dish,
                                                                        ' then Aceptar.
                                                                        Boton(w, "btnClasificacion", "0P159 COMIDA").PerformClick()
                                                                        Boton(w, "btnSubClasif", "P159 SOPAS").PerformClick()
                                                                        Boton(w, "btnPlatillo", Id.ToString("000000") & " : P159 Sopa").PerformClick()
                                                                        CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                                    End Sub))
        Assert.Null(oculta)
    End Sub

    <Fact>
    Public Sub Aceptar_without_a_dish_keeps_the_form_open_and_MOSTRARTODO_shows_every_classification()
        Dim abierta As Boolean, oculta As Button = Nothing
        ' R_MOSTRARTODO=SI must show the classification that is left off the menu as well.
        Assert.Equal("", Run("?R_MOSTRARTODO=SI", Sub(w)
                                                       oculta = Boton(w, "btnClasificacion", "0P159 OCULTA")
                                                       ' Aceptar is pressed without a dish chosen.
                                                       CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                       ' The form is still visible, so it stayed open;
                                                       ' Run's Cancelar then closes it and the answer is
                                                       ' "".
                                                       abierta = w.Visible
                                                   End Sub))
        Assert.True(abierta)
        Assert.NotNull(oculta)
    End Sub
End Class
