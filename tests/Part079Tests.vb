Imports System.Windows.Forms

''' <summary>079_part (AYUDAPUNTODEVENTA): the point-of-sale help palette; a click answers the command code,
''' and the window's size is kept per station and user in AppPath\apv&lt;Estacion&gt;&lt;Usuario&gt;.txt.</summary>
Public Class Part079Tests
    Implements IDisposable

    ''' <summary>
    ''' The record file for station P079 and user T, following the
    ''' apv&lt;Estacion&gt;&lt;Usuario&gt;.txt pattern with the parameters Run passes; it is deleted
    ''' before and after each test, so a saved size never carries from one test to another.
    ''' </summary>
    Private ReadOnly Registro As String = Path.Combine(AppPath, "apvP079T.txt")

    Public Sub New()
        ' Clearing here removes any record left by an earlier run, so a test starts without a
        ' saved size unless it writes one itself.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(Registro)
    End Sub

    Private Shared Function Run(fill As Action(Of Form)) As String
        ' Usuario=T and Estacion=P079 in the parameters are what make the form read and write the
        ' Registro file above.
        Return RunDriving("AYUDAPUNTODEVENTA", "?Usuario=T?Estacion=P079", "frmAyudaPuntoDeVenta", fill)
    End Function

    <Fact>
    Public Sub A_button_answers_its_command_code()
        Assert.Equal("Z030", Run(Sub(w) CType(w.Controls("Z030"), Button).PerformClick()))
    End Sub

    <Fact>
    Public Sub Salir_and_Esc_answer_empty_and_closing_the_window_answers_Cerrar()
        Dim esc As Boolean
        Assert.Equal("", Run(Sub(w)
                                 esc = w.CancelButton Is w.Controls("SALIR")
                                 CType(w.Controls("SALIR"), Button).PerformClick()
                             End Sub))
        Assert.True(esc)
        Assert.Equal("Cerrar", Run(Sub(w) w.Close()))
    End Sub

    <Fact>
    Public Sub The_saved_record_sets_the_columns_and_a_resize_rewrites_it()
        ' A saved width of 600 px must give the 4-column layout the first reading of Z005 checks.
        File.WriteAllText(Registro, "?Ancho=600?Alto=500?X=10?Y=20")
        Dim filas As New List(Of Integer)
        Run(Sub(w)
                filas.Add(w.Controls("Z005").Top)
                w.Size = New Drawing.Size(900, 500)
                ' Setting Size does not raise ResizeEnd, so OnResizeEnd is called through
                ' reflection; that call makes the form relayout its buttons and rewrite the
                ' record.
                GetType(Form).GetMethod("OnResizeEnd", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {EventArgs.Empty})
                filas.Add(w.Controls("Z005").Top)
                filas.Add(w.Controls("Z007").Top)
                w.Close()
            End Sub)
        ' 600 px hold 4 columns (Z005 opens the second row); 900 px hold 6 (Z007 does).
        Assert.Equal({122, 0, 122}, filas)
        ' Only width and height are checked; X and the rest depend on where the window ended up.
        Assert.StartsWith("?Ancho=879?Alto=534?X=", File.ReadAllText(Registro))
    End Sub
End Class
