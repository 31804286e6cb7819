Imports System.Windows.Forms

''' <summary>120_part (RES_RESERVAR): books a restaurant table (the caller's ?Mesa=n) at a date and time picked in
''' RES_RESERVAMESA, replacing a booking around that time, and lists or deletes its bookings.</summary>
Public Class Part120Tests
    Implements IDisposable

    ''' <summary>
    ''' Tomorrow's date as yyyyMMdd, computed once when the class is first used, to match a
    ''' booking's fecha formatted the same way in Reservas.
    ''' </summary>
    Private Shared ReadOnly Manana As String = Today.AddDays(1).ToString("yyyyMMdd")

    Public Sub New()
        ' xUnit builds a new instance for each test, so clearing here as well as in Dispose also
        ' removes bookings left by an earlier run that stopped midway.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only bookings of table 9120 are removed; every test passes that table as ?Mesa.
        Db("DELETE FROM reservaciones WHERE mesa = '9120'")
    End Sub

    ' Runs the script as the host does; once its form is up alone, drive works it (outside the timer, which must go
    ' on answering the other forms: RESERVAMESA picks tomorrow at 20:00, a question is answered Yes, MENSAJE is
    ' closed and its text kept, and so is a question's).
    Private Shared Sub Run(drive As Action(Of Form), Optional mensajes As List(Of String) = Nothing, Optional preguntas As List(Of String) = Nothing)
        ' hecho and fallo are shared by the tick handler and the queued drive call, which both run
        ' on the UI thread; fallo carries drive's exception out to the test thread after RunScript
        ' returns.
        Dim hecho As Boolean, fallo As Exception = Nothing
        ' A Windows Forms timer ticks from the message loop, so it keeps firing while the script
        ' shows its forms modally.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim abiertas = FormasAbiertas().ToList
                                   ' Each tick answers every visible form except RESERVAR, so a
                                   ' dialog opened by one of drive's clicks is handled on a later
                                   ' tick while that click waits.
                                   For Each w In abiertas.Where(Function(f) f.Name <> "RESERVAR" AndAlso f.Visible)
                                       If w.Name = "RESERVAMESA" Then
                                           w.Controls("txtHora").Text = "20:00"
                                           ' The calendar button is found by its Date Tag equal to
                                           ' tomorrow, not by its name.
                                           w.Controls.OfType(Of Button).First(Function(b) TypeOf b.Tag Is Date AndAlso CDate(b.Tag) = Today.AddDays(1)).PerformClick()
                                       ElseIf w.Name = "MENSAJE" Then
                                           mensajes?.Add(w.Controls("lblMensaje").Text)
                                           w.Close()
                                       Else
                                           ' The question's text is read by reflection from its
                                           ' private msgbox_text field; if the field is absent, ?.
                                           ' yields Nothing and Nothing is recorded.
                                           preguntas?.Add(CStr(w.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(w)))
                                           ' Setting DialogResult on a modal form closes it and
                                           ' hands Yes back to the code that showed it.
                                           w.DialogResult = DialogResult.Yes
                                       End If
                                   Next
                                   ' drive starts only once, and only when RESERVAR is the single
                                   ' open form and is visible, that is, after the script has
                                   ' finished loading it.
                                   If abiertas.Count = 1 AndAlso abiertas(0).Name = "RESERVAR" AndAlso abiertas(0).Visible AndAlso Not hecho Then
                                       hecho = True
                                       ' BeginInvoke queues drive on the form's message loop, so
                                       ' this tick returns before drive's clicks block inside
                                       ' modal dialogs.
                                       abiertas(0).BeginInvoke(Sub()
                                                                   Try
                                                                       drive(abiertas(0))
                                                                   Catch ex As Exception
                                                                       fallo = ex
                                                                       ' Closing RESERVAR lets RunScript return, so a
                                                                       ' failure inside drive surfaces as a rethrown
                                                                       ' exception instead of a hung test.
                                                                       abiertas(0).Close()
                                                                   End Try
                                                               End Sub)
                                   End If
                               End Sub
            t.Start()
            RunScript("RES_RESERVAR", "?Mesa=9120")
            If fallo IsNot Nothing Then Throw fallo
        End Using
    End Sub

    ''' <summary>
    ''' A control of that name that is not a Button makes CType throw, and a missing name throws on
    ''' PerformClick; either failure reaches fallo through Run.
    ''' </summary>
    Private Shared Sub Pulsa(w As Form, nombre As String)
        CType(w.Controls(nombre), Button).PerformClick()
    End Sub

    Private Shared Function Reservas() As String()
        ' Each booking becomes one "mesa|fecha|hora|tolerancia|reservado" string, ordered by name,
        ' so one Assert.Equal checks every row, e.g. "9120|<tomorrow> 20:00|20:00|30|Ana P120".
        Return Db("SELECT mesa, fecha, hora, tolerancia, reservado FROM reservaciones WHERE mesa = '9120' ORDER BY reservado").Rows.Cast(Of DataRow).Select(
            Function(r) String.Join("|", {r("mesa"), CDate(r("fecha")).ToString("yyyyMMdd HH:mm"), r("hora"), r("tolerancia"), r("reservado")})).ToArray
    End Function

    <Fact>
    Public Sub Aceptar_books_the_table_at_the_date_and_time_picked_in_the_calendar()
        Dim titulo As String = Nothing
        ' The calendar click is answered by the timer with tomorrow at 20:00, so Aceptar books
        ' that slot under the typed name.
        Run(Sub(w)
                titulo = w.Text
                w.Controls("txtReservado").Text = "Ana P120"
                Pulsa(w, "btnCalendario")
                Pulsa(w, "btnAceptar")
            End Sub)
        Assert.Equal("Reservar mesa: 9120", titulo)
        ' tolerancia 30 is never entered by the test, yet it appears in the expected row.
        Assert.Equal({"9120|" & Manana & " 20:00|20:00|30|Ana P120"}, Reservas())
    End Sub

    <Fact>
    Public Sub A_booking_needs_a_name_and_a_time_not_past_and_replaces_one_within_half_an_hour()
        ' A booking at 20:15 tomorrow lies 15 minutes from the 20:00 picked later, so the final
        ' Aceptar must replace it rather than add a second row.
        Db("INSERT INTO reservaciones (mesa, fecha, hora, tolerancia, reservado) VALUES ('9120', @p0, '20:15', 30, 'Beto P120')", Manana & " 20:15")
        Dim mensajes As New List(Of String), filas As Integer
        Run(Sub(w)
                ' Counted before any click, so it holds only the seeded booking.
                filas = CType(w.Controls("DataGrid"), DataGridView).Rows.Count
                ' Four Aceptar clicks give three refusals in order (no name, no time, yesterday's
                ' date), then the calendar sets tomorrow 20:00 and the last click books.
                Pulsa(w, "btnAceptar")
                w.Controls("txtReservado").Text = "Beto P120"
                Pulsa(w, "btnAceptar")
                CType(w.Controls("dtpFecha"), DateTimePicker).Value = Today.AddDays(-1)
                w.Controls("txtHora").Text = "20:00"
                Pulsa(w, "btnAceptar")
                Pulsa(w, "btnCalendario")
                Pulsa(w, "btnAceptar")
            End Sub, mensajes)
        Assert.Equal(1, filas)
        Assert.Equal({"Es necesario que indique el nombre de la persona que desea reservar", "Es necesario que ingrese una para reservar", "La fecha de la reservación es inferior a la fecha de hoy"}, mensajes)
        Assert.Equal({"9120|" & Manana & " 20:00|20:00|30|Beto P120"}, Reservas())
    End Sub

    <Fact>
    Public Sub Eliminar_asks_and_deletes_the_selected_booking()
        Dim preguntas As New List(Of String)
        Db("INSERT INTO reservaciones (mesa, fecha, hora, tolerancia, reservado) VALUES ('9120', @p0, '20:00', 30, 'Ana P120'); INSERT INTO reservaciones (mesa, fecha, hora, tolerancia, reservado) VALUES ('9120', @p1, '14:00', 30, 'Beto P120')",
           Manana & " 20:00", Today.AddDays(2).ToString("yyyyMMdd") & " 14:00")
        ' The id is part of the expected question text.
        Dim id = Db("SELECT id FROM reservaciones WHERE reservado = 'Beto P120'").Rows(0)(0)
        Run(Sub(w)
                Dim g = CType(w.Controls("DataGrid"), DataGridView)
                ' Clearing the selection first leaves only Beto's cell selected, so btnEliminar
                ' acts on that booking and not on a default first row.
                g.ClearSelection()
                g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Reservado").Value) = "Beto P120").Cells(0).Selected = True
                Pulsa(w, "btnEliminar")
                Pulsa(w, "btnCancelar")
            End Sub, Nothing, preguntas)
        ' Exactly one question is shown, and it names the booking by its id.
        Assert.Equal({"Desea eliminar la reservación " & id & " de la mesa 9120?"}, preguntas)
        Assert.Equal({"9120|" & Manana & " 20:00|20:00|30|Ana P120"}, Reservas())
    End Sub
End Class
