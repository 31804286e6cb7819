Imports System.Windows.Forms

''' <summary>101_part (BUSQUEDA): the lookup dialog that other scripts run; it lists what the caller's
''' query gives and returns the chosen row's column.</summary>
Public Class Part101Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        Db("INSERT INTO clients (cliente, nombre) VALUES ('P101A', 'Ana P101'); INSERT INTO clients (cliente, nombre) VALUES ('P101B', 'Beto P101')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Also removes the cfd_datos credentials that the cloud lookup test inserts.
        Db("DELETE FROM clients WHERE cliente LIKE 'P101%'; DELETE FROM cfd_datos WHERE usuarioAzure = 'P101USER'")
    End Sub

    ''' <summary>
    ''' Parameters are chained as ?name=value pairs; this query lists the two P101 clients ordered
    ''' by code.
    ''' </summary>
    Private Const Consulta As String = "?ConsultaSQL=SELECT cliente, nombre FROM clients WHERE cliente LIKE 'P101%' ORDER BY cliente"

    ' Runs the script as the host does; once its form is up alone, drive works its grid. Any other form
    ' (a message box) is closed as a user would, and its text is kept.
    Private Shared Function Run(parameters As String, drive As Action(Of Form, DataGridView), Optional mensajes As List(Of String) = Nothing) As String
        ' hecho makes drive run only once. fallo carries an exception out of the tick handler, so
        ' a failed assertion inside drive is thrown in the test after the script returns.
        Dim hecho As Boolean, fallo As Exception = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim abiertas = FormasAbiertas().ToList
                                   ' Every form except frmLogin, the lookup dialog, is closed. The
                                   ' text of any form with a private msgbox_text field is kept
                                   ' first; the null-conditional call adds Nothing when the field
                                   ' is absent.
                                   For Each w In abiertas.Where(Function(f) f.Name <> "frmLogin")
                                       mensajes?.Add(CStr(w.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(w)))
                                       w.Close()
                                   Next
                                   Dim busqueda = abiertas.FirstOrDefault(Function(f) f.Name = "frmLogin")
                                   ' drive starts only when the lookup form is the only form open
                                   ' and is visible, so no message box is pending over it.
                                   If abiertas.Count = 1 AndAlso busqueda IsNot Nothing AndAlso busqueda.Visible AndAlso Not hecho Then
                                       hecho = True
                                       Try
                                           drive(busqueda, CType(busqueda.Controls("DataGridView1"), DataGridView))
                                       Catch ex As Exception
                                           fallo = ex
                                           ' On failure the lookup form is closed, so RunScript
                                           ' returns and the exception can be thrown.
                                           busqueda.Close()
                                       End Try
                                   End If
                               End Sub
            t.Start()
            Dim r = RunScript("BUSQUEDA", parameters)
            If fallo IsNot Nothing Then Throw fallo
            Return r
        End Using
    End Function

    Private Shared Function Boton(w As Form, n As Integer) As Button
        ' Returns the nth Button among the form's direct controls in collection order; the tests
        ' use 0 as Aceptar and 1 as Cancelar.
        Return w.Controls.OfType(Of Button)()(n)
    End Function

    <Fact>
    Public Sub Aceptar_returns_the_asked_column_of_the_chosen_row()
        Dim titulo As String = Nothing, filas As Integer
        ' ColumnaADevolver=1 picks the nombre column, and row 1 is the second client by code, so
        ' the result is "Beto P101"; Titulo becomes the form's caption.
        Assert.Equal("Beto P101", Run(Consulta & "?ColumnaADevolver=1?Titulo=Clientes", Sub(w, g)
                                                                                           titulo = w.Text
                                                                                           filas = g.Rows.Count
                                                                                           g.Rows(1).Selected = True
                                                                                           Boton(w, 0).PerformClick()
                                                                                       End Sub))
        Assert.Equal({"Clientes", "2"}, {titulo, filas.ToString})
    End Sub

    <Fact>
    Public Sub Cancelar_or_an_empty_result_returns_nothing()
        Assert.Equal("", Run(Consulta, Sub(w, g) Boton(w, 1).PerformClick()))
        ' A query matching no client fills nothing, so even Aceptar returns an empty string.
        Assert.Equal("", Run("?ConsultaSQL=SELECT cliente FROM clients WHERE cliente = 'P101X'", Sub(w, g) Boton(w, 0).PerformClick()))
    End Sub

    <Fact>
    Public Sub The_cloud_lookup_stops_at_the_sign_in_with_its_message_and_lists_nothing()
        ' With these credentials present, ?BusquedaSQLite=Si sends the lookup through the cloud
        ' sign-in. That sign-in fails with one "Error: " message box, and the grid stays empty.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure) VALUES ('P101USER', 'pw101')")
        Dim mensajes As New List(Of String), filas As Integer = -1
        Assert.Equal("", Run(Consulta & "?BusquedaSQLite=Si", Sub(w, g)
                                                                  filas = g.Rows.Count
                                                                  Boton(w, 0).PerformClick()
                                                              End Sub, mensajes))
        Assert.Equal(0, filas)
        Assert.StartsWith("Error: ", Assert.Single(mensajes))
    End Sub
End Class
