Imports System.Windows.Forms

''' <summary>162_part (PREGUNTA): the Yes/No dialog that other scripts run by name; it answers "Si" or "No".</summary>
Public Class Part162Tests

    ' Runs PREGUNTA as a calling script does; once the dialog is up, answer reads it and picks a button.
    Private Shared Function Pregunta(parametros As String, answer As Func(Of Form, String)) As String
        ' Guards the answer, so the dialog is answered once even if it is still open on a later
        ' tick.
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' ToList takes a snapshot first, because clicking a button
                                   ' closes the form and changes the open forms.
                                   For Each w In FormasAbiertas().Where(Function(f) f.Name = "frmPregunta" AndAlso Not hecho).ToList
                                       hecho = True
                                       CType(w.Controls(answer(w)), Button).PerformClick()
                                   Next
                               End Sub
            t.Start()
            ' RunScript returns the dialog's answer, "Si" or "No", which the tests compare.
            Return RunScript("PREGUNTA", parametros)
        End Using
    End Function

    <Fact>
    Public Sub Si_answers_Si_under_the_callers_message_and_title()
        Dim visto As String = Nothing
        ' "?" separates the parameters, so the "?" that ends the question is read as the start of
        ' "?Titulo". The label shows the text without it.
        Assert.Equal("Si", Pregunta("?Mensaje=¿Dejar la salida pendiente?Titulo=Traspasos", Function(w)
                                                                                              visto = w.Controls("lblMensaje").Text & "|" & w.Text
                                                                                              Return "btnSi"
                                                                                          End Function))
        Assert.Equal("¿Dejar la salida pendiente|Traspasos", visto)
    End Sub

    <Fact>
    Public Sub No_answers_No_Boton_2_puts_the_focus_on_it_and_the_title_defaults_to_Pregunta()
        Dim visto As String = Nothing
        ' No Titulo is given, so the caption falls back to Pregunta. Boton=2 puts the focus on
        ' btnNo, which is read as ActiveControl before the click.
        Assert.Equal("No", Pregunta("?Mensaje=Borrar la partida.?Boton=2", Function(w)
                                                                               visto = w.ActiveControl.Name & "|" & w.Text
                                                                               Return "btnNo"
                                                                           End Function))
        Assert.Equal("btnNo|Pregunta", visto)
    End Sub
End Class
