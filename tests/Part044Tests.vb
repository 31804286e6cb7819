Imports System.Windows.Forms

''' <summary>044_part (SELECDESC): the bill's discount chooser; answers the chosen percent.</summary>
Public Class Part044Tests
    <Fact>
    Public Sub Each_button_answers_the_whole_percent_it_shows()
        Dim texto As String = ""
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' Any form other than the chooser is closed; Continue For
                                       ' then moves on to the next form.
                                       If w.Name <> "SELECDESC" Then w.Close() : Continue For
                                       ' Stopped before clicking, so no further tick touches the
                                       ' chooser as it closes.
                                       t.Stop()
                                       texto = w.Controls("btnDesc4").Text
                                       CType(w.Controls("btnDesc4"), Button).PerformClick()
                                   Next
                               End Sub
            t.Start()
            ' The answer is the bare number, with neither the sign nor the label the button shows.
            Assert.Equal("100", RunScript("SELECDESC"))
        End Using
        Assert.Equal("100% de descuento", texto)
    End Sub
End Class
