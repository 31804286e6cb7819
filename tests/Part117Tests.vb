Imports System.Windows.Forms

''' <summary>117_part (ROLVISITAPROVEEDORES): the suppliers' visits by date and supplier range; Aceptar saves the
''' time, amounts and whether the visit took place.</summary>
Public Class Part117Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        Db("INSERT INTO proveed (proveedor, nombre) VALUES ('P117A', 'Abarrotes P117'); INSERT INTO proveed (proveedor, nombre) VALUES ('P117B', 'Bebidas P117');
            INSERT INTO visitaDeProveedores (proveedor, fecha, horaVisita, realizoLaVisita, montoEstimado, montoCompra) VALUES ('P117A', @p0, '10:00:00', 0, 250, 0);
            INSERT INTO visitaDeProveedores (proveedor, fecha, horaVisita, realizoLaVisita, montoEstimado, montoCompra) VALUES ('P117B', @p1, '11:00:00', 1, 100, 90)", Today, Today.AddDays(-3))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' LIKE also removes P117C, which one test adds.
        Db("DELETE FROM visitaDeProveedores WHERE proveedor LIKE 'P117%'; DELETE FROM proveed WHERE proveedor LIKE 'P117%'")
    End Sub

    ' Runs the script as the host does; once its form is up alone, drive works it (outside the timer, which closes
    ' the messages and keeps their text).
    Private Shared Sub Run(parametros As String, drive As Action(Of Form, DataGridView), Optional mensajes As List(Of String) = Nothing)
        ' hecho makes drive start only once, and fallo carries an exception from drive back to the
        ' caller, where it is rethrown after RunScript returns.
        Dim hecho As Boolean, fallo As Exception = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim abiertas = FormasAbiertas().ToList
                                   ' There is no login branch here. Every other visible form is
                                   ' handled as a message: its text is recorded and it is closed.
                                   For Each w In abiertas.Where(Function(f) f.Name <> "frmVisitaDeProveedores" AndAlso f.Visible)
                                       mensajes?.Add(w.Controls("lblMensaje")?.Text)
                                       w.Close()
                                   Next
                                   ' drive waits until frmVisitaDeProveedores is alone, so it
                                   ' never starts while a message is still up.
                                   If abiertas.Count = 1 AndAlso abiertas(0).Name = "frmVisitaDeProveedores" AndAlso abiertas(0).Visible AndAlso Not hecho Then
                                       hecho = True
                                       ' Queuing drive on the form's loop keeps the Tick handler
                                       ' free, so the timer can still close messages raised by
                                       ' drive's clicks.
                                       abiertas(0).BeginInvoke(Sub()
                                                                   Try
                                                                       ' drive is handed the grid dgvDatos along with the
                                                                       ' form.
                                                                       drive(abiertas(0), CType(abiertas(0).Controls("dgvDatos"), DataGridView))
                                                                   Catch ex As Exception
                                                                       fallo = ex
                                                                       ' Closing the form lets RunScript return so the
                                                                       ' exception can be rethrown.
                                                                       abiertas(0).Close()
                                                                   End Try
                                                               End Sub)
                                   End If
                               End Sub
            t.Start()
            ' Blocks until the form closes. Usuario SUP is the user expected later in the saved
            ' row.
            RunScript("ROLVISITAPROVEEDORES", "?Usuario=SUP?Estacion=CAJA1" & parametros)
            If fallo IsNot Nothing Then Throw fallo
        End Using
    End Sub

    Private Shared Function Filas(g As DataGridView) As String()
        ' Keeps only this test's suppliers and joins columns 2 through 7 (Range(2, 6)): supplier,
        ' name, time, estimated amount, purchase amount and whether the visit was made.
        Return g.Rows.Cast(Of DataGridViewRow).Where(Function(r) CStr(r.Cells(2).Value).StartsWith("P117")).Select(Function(r) String.Join("|", Enumerable.Range(2, 6).Select(Function(c) r.Cells(c).Value))).ToArray
    End Function

    <Fact>
    Public Sub Todos_lists_the_visits_and_Aceptar_saves_what_was_changed()
        Dim vistas As String() = Nothing, dibujado As Boolean
        ' Both flags lift the date and supplier limits, so both seeded visits are listed. The
        ' expected order puts the older P117B visit first.
        Run("?TodasFechas=Si?TodosProveedores=Si", Sub(w, g)
                                                       vistas = Filas(g)
                                                       dibujado = Muestra(g, 0, 5)
                                                       Dim fila = g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(2).Value) = "P117A")
                                                       ' Column 6 takes the purchase amount as text and
                                                       ' column 7 the visit-made flag. Aceptar then saves
                                                       ' them together with the user.
                                                       fila.Cells(6).Value = "240.50"
                                                       fila.Cells(7).Value = True
                                                       CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                   End Sub)
        Assert.Equal({"P117B|Bebidas P117|11:00:00|100.00|90.00|True", "P117A|Abarrotes P117|10:00:00|250.00|0.00|False"}, vistas)
        Assert.True(dibujado)
        Dim v = Db("SELECT montoCompra, realizoLaVisita, usuario FROM visitaDeProveedores WHERE proveedor = 'P117A'").Rows(0)
        ' InvariantCulture makes the stored amount read "240.5" whatever the thread culture is.
        Assert.Equal({"240.5", "1", "SUP"}, {CDbl(v(0)).ToString(Globalization.CultureInfo.InvariantCulture), v(1).ToString, v(2).ToString})
    End Sub

    <Fact>
    Public Sub A_visit_written_without_amounts_as_013_does_lists_as_zero_and_a_formatted_amount_is_saved()
        ' The row leaves out the amounts and the flag. P117C has no proveed row, so its listing
        ' shows an empty name, 0.00 for both amounts, and False.
        Db("INSERT INTO visitaDeProveedores (proveedor, fecha, horaVisita, usuario) VALUES ('P117C', @p0, '09:00:00', 'SUP')", Today)
        Dim vistas As String() = Nothing
        Run("?TodasFechas=Si?ProveedorInicial=P117C?ProveedorFinal=P117C", Sub(w, g)
                                                                               vistas = Filas(g)
                                                                               ' Column 5 is the estimated amount; row 0 is the
                                                                               ' only visit in this range.
                                                                               g.CurrentCell = g(5, 0)
                                                                               g.CurrentCell.Value = "1500"
                                                                               CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                                           End Sub)
        Assert.Equal({"P117C||09:00:00|0.00|0.00|False"}, vistas)
        Assert.Equal(1500, CDbl(Db("SELECT montoEstimado FROM visitaDeProveedores WHERE proveedor = 'P117C'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub An_amount_the_server_rejects_is_shown_and_the_form_stays_open()
        ' The culture is captured here so that Finally can restore it after drive changes it.
        Dim mensajes As New List(Of String), abierta As Boolean, cultura = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Run("?TodasFechas=Si?ProveedorInicial=P117A?ProveedorFinal=P117A", Sub(w, g)
                                                                                   ' A comma-decimal culture formats 1500 as "1.500,00", which money rejects.
                                                                                   Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
                                                                                   g.CurrentCell = g(5, 0)
                                                                                   g.CurrentCell.Value = "1500"
                                                                                   CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                                                   ' A form that is still visible after Aceptar shows
                                                                                   ' the save was refused. drive then closes it so
                                                                                   ' RunScript can return.
                                                                                   abierta = w.Visible
                                                                                   w.Close()
                                                                               End Sub, mensajes)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.True(abierta)
        ' Exactly one message is shown, and the stored estimate stays at its seeded 250.
        Assert.Equal(1, mensajes.Count)
        Assert.Equal(250, CDbl(Db("SELECT montoEstimado FROM visitaDeProveedores WHERE proveedor = 'P117A'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub The_suppliers_range_filters_and_an_empty_list_is_not_saved()
        Dim vistas As String() = Nothing, mensajes As New List(Of String), abierta As Boolean
        Run("?TodasFechas=Si?ProveedorInicial=P117A?ProveedorFinal=P117A", Sub(w, g)
                                                                               ' The starting range shows only P117A, which proves
                                                                               ' the supplier filter.
                                                                               vistas = Filas(g)
                                                                               ' P117C has no visit in this test, so Aceptar meets
                                                                               ' an empty list. It answers the no-data message and
                                                                               ' leaves the form open.
                                                                               w.Controls("txtProveedorInicial").Text = "P117C"
                                                                               w.Controls("txtProveedorFinal").Text = "P117C"
                                                                               CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                                               abierta = w.Visible
                                                                               w.Close()
                                                                           End Sub, mensajes)
        Assert.Equal({"P117A|Abarrotes P117|10:00:00|250.00|0.00|False"}, vistas)
        Assert.True(abierta)
        Assert.Equal({"No existen datos que cumplan las condiciones, vuelva a inténtarlo"}, mensajes)
    End Sub
End Class
