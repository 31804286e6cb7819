Imports System.Windows.Forms

''' <summary>109_part: a station's extra flags (FreeCommerce, keypad in quick payment), the station picked by
''' name or through the BUSQUEDA lookup.</summary>
Public Class Part109Tests
    Implements IDisposable

    Public Sub New()
        ' The flags are seeded as FreeCommerce 0, TecladoCobro 1 and Pines 1, so the first test
        ' can see that both the shown and the saved values changed.
        Dispose()
        Db("INSERT INTO estaciones (estacion, FreeCommerce, TecladoCobro, Pines) VALUES ('P109CAJA', 0, 1, 1)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The LIKE also removes P109CAJA2, which one test inserts.
        Db("DELETE FROM estaciones WHERE estacion LIKE 'P109%'")
    End Sub

    ' Runs the script as the host does; once its form is up alone, drive works it (outside the timer, which must
    ' go on answering the other forms: BUSQUEDA is accepted on its first row, MENSAJE closed and its text kept).
    Private Shared Sub Run(parametros As String, drive As Action(Of Form), Optional mensajes As List(Of String) = Nothing)
        ' hecho keeps drive to one start. fallo carries drive's exception out past RunScript.
        Dim hecho As Boolean, fallo As Exception = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim abiertas = FormasAbiertas().ToList
                                   ' Only visible forms are answered. frmLogin gets a click on the
                                   ' first button in its Controls order; any other form has its
                                   ' lblMensaje text kept and is closed.
                                   For Each w In abiertas.Where(Function(f) f.Name <> "frmEstaciones" AndAlso f.Visible)
                                       If w.Name = "frmLogin" Then
                                           w.Controls.OfType(Of Button).First.PerformClick()
                                       Else
                                           mensajes?.Add(w.Controls("lblMensaje")?.Text)
                                           w.Close()
                                       End If
                                   Next
                                   If abiertas.Count = 1 AndAlso abiertas(0).Name = "frmEstaciones" AndAlso abiertas(0).Visible AndAlso Not hecho Then
                                       hecho = True
                                       ' BeginInvoke lets drive run after this tick returns, so
                                       ' the timer can still answer BUSQUEDA or MENSAJE while
                                       ' drive waits on them.
                                       abiertas(0).BeginInvoke(Sub()
                                                                   Try
                                                                       drive(abiertas(0))
                                                                   Catch ex As Exception
                                                                       fallo = ex
                                                                       ' Closing frmEstaciones on failure lets RunScript
                                                                       ' return, so that the exception can be rethrown.
                                                                       abiertas(0).Close()
                                                                   End Try
                                                               End Sub)
                                   End If
                               End Sub
            t.Start()
            ' parametros is either "?Estacion=NAME" or "", which starts the form with no station.
            RunScript("109_part", parametros)
            If fallo IsNot Nothing Then Throw fallo
        End Using
    End Sub

    Private Shared Function Marcas() As String
        Dim r = Db("SELECT FreeCommerce, TecladoCobro, Pines FROM estaciones WHERE estacion = 'P109CAJA'").Rows(0)
        ' Gives the flags as "FreeCommerce|TecladoCobro|Pines"; after the first test saves, it is
        ' expected to read "1|0|0".
        Return String.Join("|", r.ItemArray)
    End Function

    <Fact>
    Public Sub The_callers_station_shows_its_flags_and_Aceptar_saves_them()
        Dim vistos As String = Nothing
        Run("?Estacion=P109CAJA", Sub(w)
                                      Dim fc = CType(w.Controls("chkFreeCommerce"), CheckBox), tc = CType(w.Controls("chkTeclado"), CheckBox)
                                      ' Records both checkboxes and whether txtEstacion is
                                      ' read-only. "False|True|True" means the seeded flags are
                                      ' shown and the caller's station can't be retyped.
                                      vistos = fc.Checked & "|" & tc.Checked & "|" & CType(w.Controls("txtEstacion"), TextBox).ReadOnly
                                      ' Both flags are flipped (FreeCommerce 0→1, TecladoCobro
                                      ' 1→0), so that a save shows up in Marcas.
                                      fc.Checked = True
                                      tc.Checked = False
                                      CType(w.Controls("btnAceptar"), Button).PerformClick()
                                  End Sub)
        Assert.Equal("False|True|True", vistos)
        ' Pines is always written as 0.
        Assert.Equal("1|0|0", Marcas())
    End Sub

    <Fact>
    Public Sub The_callers_station_stays_locked_against_the_search()
        ' The search would give P109CAJA2, the first station it finds.
        Db("DELETE FROM estaciones WHERE estacion = 'P109CAJA'; INSERT INTO estaciones (estacion, FreeCommerce, TecladoCobro, Pines) VALUES ('P109CAJA2', 0, 0, 0), ('P109CAJA', 0, 1, 1)")
        Dim estacion As String = Nothing
        Run("?Estacion=P109CAJA", Sub(w)
                                      Dim txt = CType(w.Controls("txtEstacion"), TextBox)
                                      ' txtEstacion_KeyDown is private, so it is invoked through
                                      ' reflection with a Down key, as a key press would reach it.
                                      w.GetType.GetMethod("txtEstacion_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(w, {txt, New KeyEventArgs(Keys.Down)})
                                      estacion = txt.Text
                                      w.Close()
                                  End Sub)
        ' The text is unchanged, so the locked box ignored the lookup.
        Assert.Equal("P109CAJA", estacion)
    End Sub

    <Fact>
    Public Sub Down_looks_the_station_up_through_BUSQUEDA_and_an_unknown_one_is_not_saved()
        Dim hallada As String = Nothing, mensajes As New List(Of String), abierta As Boolean
        Run("", Sub(w)
                    Dim txt = CType(w.Controls("txtEstacion"), TextBox)
                    Dim tecla = Sub(k As Keys) w.GetType.GetMethod("txtEstacion_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(w, {txt, New KeyEventArgs(k)})
                    ' Down on the prefix "P109C" goes through BUSQUEDA. The expected result is
                    ' P109CAJA with its TecladoCobro flag checked.
                    txt.Text = "P109C"
                    tecla(Keys.Down)
                    hallada = txt.Text & "|" & CType(w.Controls("chkTeclado"), CheckBox).Checked
                    ' A station name with no row: Aceptar must refuse it with one message, keep
                    ' the form open and insert nothing.
                    txt.Text = "P109NADA"
                    CType(w.Controls("btnAceptar"), Button).PerformClick()
                    abierta = w.Visible
                    ' Run does not close frmEstaciones after drive, so drive closes it itself.
                    w.Close()
                End Sub, mensajes)
        Assert.Equal("P109CAJA|True", hallada)
        Assert.True(abierta)
        Assert.Equal({"La estación no existe"}, mensajes)
        Assert.Equal(0, Db("SELECT * FROM estaciones WHERE estacion = 'P109NADA'").Rows.Count)
    End Sub
End Class
