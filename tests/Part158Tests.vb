Imports System.Windows.Forms

''' <summary>158_part (RES_MANTSECCIONES): adds or edits a restaurant section (its range of tables).</summary>
Public Class Part158Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM secciones WHERE seccion LIKE 'P158%'")
    End Sub

    ' Runs the script as the host does; once its form is up, act drives it (outside the timer, which closes
    ' any other form, a message through MENSAJE, as a user would); a form left open is closed.
    Private Shared Function Run(parametros As String, act As Action(Of Form)) As Boolean
        ' abierta tells whether the form was still visible after act: a refused save leaves it
        ' open, and an accepted one closes it.
        Dim hecho As Boolean, abierta As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       If w.Name <> "Form2" Then
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           w.BeginInvoke(Sub()
                                                             act(w)
                                                             ' A form still open after Aceptar is closed here, so
                                                             ' RunScript can return.
                                                             abierta = w.Visible
                                                             If abierta Then w.Close()
                                                         End Sub)
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' The script's answer is not used; only abierta is reported.
            RunScript("RES_MANTSECCIONES", parametros)
        End Using
        Return abierta
    End Function

    Private Shared Sub Captura(w As Form, seccion As String, inicial As String, final As String)
        ' Nothing leaves txtSeccion as it is, which is what an edit needs, since the field is
        ' disabled when editing.
        If seccion IsNot Nothing Then w.Controls("txtSeccion").Text = seccion
        w.Controls("txtMesaInicial").Text = inicial
        w.Controls("txtMesaFinal").Text = final
        CType(w.Controls("btnAceptar"), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub A_section_is_added_then_edited_under_its_code()
        ' An empty SECCION adds a section: smoking, tables 901 to 910.
        Assert.False(Run("?SECCION=", Sub(w)
                                           CType(w.Controls("chxFumar"), CheckBox).Checked = True
                                           Captura(w, "P158A", "901", "910")
                                       End Sub))
        Dim leido As String = ""
        ' Reopens P158A for editing; the title, the stored final table and whether the code field
        ' is enabled are read before the final table is changed to 915.
        Assert.False(Run("?SECCION=P158A", Sub(w)
                                                leido = w.Text & "|" & w.Controls("txtMesaFinal").Text & "|" & w.Controls("txtSeccion").Enabled
                                                Captura(w, Nothing, "901", "915")
                                            End Sub))
        ' The code field is disabled and the final table still shows 910, read from the stored
        ' row.
        Assert.Equal("Editando sección: P158A|910|False", leido)
        Dim t = Db("SELECT mesainicial, mesafinal, fumar FROM secciones WHERE seccion = 'P158A'")
        Assert.Equal(1, t.Rows.Count)
        ' The final table is 915 after the edit, and fumar keeps the True saved when the section
        ' was added.
        Assert.Equal({901, 915}, {CInt(t.Rows(0)(0)), CInt(t.Rows(0)(1))})
        Assert.True(CBool(t.Rows(0)(2)))
    End Sub

    <Fact>
    Public Sub A_range_that_overlaps_another_section_or_spans_over_35_tables_is_refused()
        ' Stored section P158A covers tables 901 to 910.
        Db("INSERT INTO secciones (seccion, mesainicial, mesafinal, fumar) VALUES ('P158A', 901, 910, 0)")
        ' The range 905 to 920 overlaps P158A's 901 to 910.
        Assert.True(Run("?SECCION=", Sub(w) Captura(w, "P158B", "905", "920")))
        ' The range 940 to 980 spans 41 tables, more than 35.
        Assert.True(Run("?SECCION=", Sub(w) Captura(w, "P158C", "940", "980")))
        ' A refused edit leaves the stored section as it was.
        Assert.True(Run("?SECCION=P158A", Sub(w) Captura(w, Nothing, "905", "905")))
        ' Only P158A is left: neither refused section was saved.
        Assert.Equal({"P158A"}, Db("SELECT seccion FROM secciones WHERE seccion LIKE 'P158%'").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray)
    End Sub
End Class
