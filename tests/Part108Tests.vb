Imports System.Windows.Forms

''' <summary>108_part: the dish picker of a component (classification, subclassification, dish) that answers
''' the dish's caption, "" on cancel or "DEL" to drop the previous choice.</summary>
Public Class Part108Tests
    Implements IDisposable

    ''' <summary>
    ''' The caption of a dish button: the r_menu id padded to six digits, " : ", then the
    ''' description. For example, id 42 gives "000042 : Cola P108".
    ''' </summary>
    Private ReadOnly Platillo As String

    Public Sub New()
        Dispose()
        ' P108 BEBIDAS is seeded with incluirencarta 0 and P108 OCULTA with 1. The first test
        ' expects a visible button for BEBIDAS and none for OCULTA.
        Db("INSERT INTO r_clasificacion (clasificacion, incluirencarta) VALUES ('P108 BEBIDAS', 0); INSERT INTO r_clasificacion (clasificacion, incluirencarta) VALUES ('P108 OCULTA', 1);
            INSERT INTO r_subclasificacion (subclasificacion, clasificacion) VALUES ('P108 Refrescos', 'P108 BEBIDAS');
            INSERT INTO r_menu (descripcion1, clasificacion, subclasificacion) VALUES ('Cola P108', 'P108 BEBIDAS', 'P108 Refrescos')")
        ' The id is only known after the insert, so it is read back to build both the caption and
        ' the article code.
        Dim id = CInt(Db("SELECT id FROM r_menu WHERE descripcion1 = 'Cola P108'").Rows(0)(0))
        Platillo = id.ToString("000000") & " : Cola P108"
        ' The article code is "P" plus the same six digits, for example "P000042".
        Db("UPDATE r_menu SET articulo = @p0 WHERE id = @p1", "P" & id.ToString("000000"), id)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM r_clasificacion WHERE clasificacion LIKE 'P108%'; DELETE FROM r_subclasificacion WHERE subclasificacion LIKE 'P108%'; DELETE FROM r_menu WHERE descripcion1 = 'Cola P108'")
    End Sub

    ' Runs the script as the host does; once its form is up alone, drive works it (outside the timer, which must
    ' go on answering the other forms: MENSAJE is closed and its text kept, a question box is answered Yes).
    Private Shared Function Run(parametros As String, drive As Action(Of Form), Optional mensajes As List(Of String) = Nothing) As String
        ' hecho keeps drive to a single start across ticks. fallo carries drive's exception out
        ' past RunScript.
        Dim hecho As Boolean, fallo As Exception = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim abiertas = FormasAbiertas().ToList
                                   ' Any other form has its lblMensaje text recorded, or "?" when
                                   ' it has no such label. MENSAJE is closed; any other form gets
                                   ' DialogResult Yes, which ends a modally shown dialog.
                                   For Each w In abiertas.Where(Function(f) f.Name <> "MENUCOMPONEN")
                                       mensajes?.Add(If(w.Controls("lblMensaje")?.Text, "?"))
                                       If w.Name = "MENSAJE" Then w.Close() Else w.DialogResult = DialogResult.Yes
                                   Next
                                   If abiertas.Count = 1 AndAlso abiertas(0).Name = "MENUCOMPONEN" AndAlso abiertas(0).Visible AndAlso Not hecho Then
                                       hecho = True
                                       ' BeginInvoke runs drive after the tick returns, so the
                                       ' timer can still answer the forms that drive opens.
                                       abiertas(0).BeginInvoke(Sub()
                                                                   Try
                                                                       drive(abiertas(0))
                                                                   Catch ex As Exception
                                                                       fallo = ex
                                                                       ' Closing the picker on failure lets RunScript
                                                                       ' return, so that the exception can be rethrown.
                                                                       abiertas(0).Close()
                                                                   End Try
                                                               End Sub)
                                   End If
                               End Sub
            t.Start()
            ' The script's return value, which is the caption, "" or "DEL", is passed back for the
            ' tests to assert.
            Dim r = RunScript("108_part", parametros)
            If fallo IsNot Nothing Then Throw fallo
            Return r
        End Using
    End Function

    ' Clicks the visible button that shows this caption, as a user picks it.
    Private Shared Function Pulsa(w As Form, caption As String) As Boolean
        ' Only visible buttons count. Returning False when none matches lets a test record which
        ' choices were offered.
        Dim b = w.Controls.OfType(Of Button).FirstOrDefault(Function(c) c.Visible AndAlso c.Text = caption)
        b?.PerformClick()
        Return b IsNot Nothing
    End Function

    <Fact>
    Public Sub Picking_classification_subclassification_and_dish_answers_the_dishs_caption()
        Dim vistos As New List(Of Boolean)
        ' Parameters are written as "?NAME=VALUE" and chained, as the third test does with
        ' R_COMPONENT.
        Assert.Equal(Platillo, Run("?R_MOSTRARTODO=SI", Sub(w)
                                                            vistos.Add(Pulsa(w, "P108 OCULTA"))
                                                            vistos.AddRange({Pulsa(w, "P108 BEBIDAS"), Pulsa(w, "P108 Refrescos"), Pulsa(w, Platillo)})
                                                            Pulsa(w, "Aceptar")
                                                        End Sub))
        ' OCULTA is not offered; BEBIDAS, then Refrescos, then the dish each are.
        Assert.Equal({False, True, True, True}, vistos)
    End Sub

    <Fact>
    Public Sub Aceptar_without_a_dish_asks_for_one_and_Cancelar_answers_nothing()
        Dim mensajes As New List(Of String), abierta As Boolean
        Assert.Equal("", Run("?R_MOSTRARTODO=SI", Sub(w)
                                                      ' Aceptar with no dish gives one message and leaves
                                                      ' the picker open; Cancelar then answers "".
                                                      Pulsa(w, "Aceptar")
                                                      abierta = w.Visible
                                                      Pulsa(w, "Cancelar")
                                                  End Sub, mensajes))
        Assert.True(abierta)
        Assert.Equal({"Es necesario que indique el platillo"}, mensajes)
    End Sub

    <Fact>
    Public Sub The_callers_component_comes_chosen_and_Eliminar_answers_DEL()
        Dim elegido As String = Nothing
        ' The dish comes chosen by its description alone, which Aceptar answers as it stands.
        Assert.Equal("Cola P108", Run("?R_MOSTRARTODO=SI?R_COMPONENT=" & Platillo, Sub(w)
                                                                                    ' With R_COMPONENT the picker opens with both levels
                                                                                    ' filled in and the dish's description as the form's
                                                                                    ' title.
                                                                                    elegido = w.Controls("txtClasificacion").Text & "|" & w.Controls("txtSubClasificacion").Text & "|" & w.Text
                                                                                    Pulsa(w, "Aceptar")
                                                                                End Sub))
        Assert.Equal("P108 BEBIDAS|P108 Refrescos|Cola P108", elegido)
        ' Without R_MOSTRARTODO, Eliminar is still offered and answers "DEL".
        Assert.Equal("DEL", Run("?R_COMPONENT=" & Platillo, Sub(w) Pulsa(w, "Eliminar")))
    End Sub
End Class
