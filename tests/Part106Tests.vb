Imports System.Windows.Forms

''' <summary>106_part: assigns a customer, found or added by e-mail, to the sale whose number is the parameter.</summary>
Public Class Part106Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        Db("INSERT INTO ventas (venta, cliente) VALUES (90106, 'MOSTR'); INSERT INTO clients (cliente, nombre, correo) VALUES ('P106A', 'Ana', 'ana@p106.example')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM ventas WHERE venta = 90106; DELETE FROM clients WHERE correo LIKE '%@p106.example'")
    End Sub

    ' Runs the script as the host does; once its form is up alone, drive works it (outside the timer, which
    ' must go on closing message boxes, whose text is kept).
    Private Shared Sub Run(drive As Action(Of Form), Optional mensajes As List(Of String) = Nothing)
        ' The tick keeps firing, so hecho makes drive start only once. fallo carries an exception
        ' out of drive so that it is rethrown after RunScript returns.
        Dim hecho As Boolean, fallo As Exception = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim abiertas = FormasAbiertas().ToList
                                   ' Every form other than Form1 is treated as a message box. Its
                                   ' private msgbox_text field is read through reflection, which
                                   ' gives Nothing when the type has no such field, and then the
                                   ' form is closed.
                                   For Each w In abiertas.Where(Function(f) f.Name <> "Form1")
                                       mensajes?.Add(CStr(w.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(w)))
                                       w.Close()
                                   Next
                                   If abiertas.Count = 1 AndAlso abiertas(0).Name = "Form1" AndAlso abiertas(0).Visible AndAlso Not hecho Then
                                       hecho = True
                                       ' BeginInvoke queues drive to run after this tick returns,
                                       ' so the timer can go on closing the boxes that drive's
                                       ' clicks open.
                                       abiertas(0).BeginInvoke(Sub()
                                                                   Try
                                                                       drive(abiertas(0))
                                                                   Catch ex As Exception
                                                                       fallo = ex
                                                                       ' Closing Form1 on failure lets RunScript return, so
                                                                       ' that fallo can be rethrown.
                                                                       abiertas(0).Close()
                                                                   End Try
                                                               End Sub)
                                   End If
                               End Sub
            t.Start()
            ' The parameter "90106" is the sale number the customer is assigned to.
            RunScript("106_part", "90106")
            If fallo IsNot Nothing Then Throw fallo
        End Using
    End Sub

    Private Shared Sub Aceptar(w As Form, correo As String)
        w.Controls("txtCorreo").Text = correo
        CType(w.Controls("btnAceptar"), Button).PerformClick()
    End Sub

    Private Shared Function ClienteDeLaVenta() As String
        Return CStr(Db("SELECT cliente FROM ventas WHERE venta = 90106").Rows(0)(0))
    End Function

    <Fact>
    Public Sub A_new_email_becomes_a_customer_keyed_by_it_and_is_assigned_to_the_sale()
        Run(Sub(w) Aceptar(w, " Nuevo@P106.example "))
        Assert.Equal("nuevo@p106.example", ClienteDeLaVenta())
        Dim c = Db("SELECT nombre, correo, tipo, vend, usuario, nuevo FROM clients WHERE cliente = 'nuevo@p106.example'").Rows.Cast(Of DataRow).Single
        Assert.Equal({"nuevo@p106.example", "nuevo@p106.example", "SYS", "SYS", "FenriBex", "1"}, c.ItemArray.Select(Function(v) v.ToString))
        Dim u = Db("SELECT usufecha, usuhora FROM clients WHERE cliente = 'nuevo@p106.example'").Rows(0)
        Assert.Equal(Today, CDate(u("usufecha")).Date)
        Assert.Matches("^\d\d:\d\d:\d\d$", CStr(u("usuhora")))
    End Sub

    <Fact>
    Public Sub A_known_email_assigns_its_customer_and_an_empty_one_is_refused_with_a_message()
        Dim mensajes As New List(Of String), abierta As Boolean
        Run(Sub(w)
                Aceptar(w, "")
                abierta = w.Visible
                Aceptar(w, "ANA@p106.example")
            End Sub, mensajes)
        Assert.True(abierta)
        Assert.Equal({"Es necesario capturar el correo"}, mensajes)
        Assert.Equal("P106A", ClienteDeLaVenta())
        Assert.Equal(1, Db("SELECT * FROM clients WHERE correo LIKE '%@p106.example'").Rows.Count)
    End Sub
End Class
