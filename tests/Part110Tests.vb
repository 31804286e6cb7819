Imports System.Drawing
Imports System.Windows.Forms

''' <summary>110_part: the floor plan of the restaurant's tables, 35 a page; each table's picture tells its state
''' (reserved around the time shown, in use, dirty, ready); sections (RES_SECCIONES) and another date
''' (RES_RESERVAMESA) filter it. The pictures are told apart by their colour.</summary>
Public Class Part110Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        Dim ahora = Now
        ' Table 74 is booked at the current hour today: at 14:37 the value is "yyyyMMdd 14:00" for
        ' today's date. Table 75 is booked tomorrow at 20:00. Section P110 covers tables 76 to 80
        ' with fumar 0.
        Db("INSERT INTO r_mesas (mesa, estado) VALUES ('72', 'EN USO'); INSERT INTO r_mesas (mesa, estado) VALUES ('73', 'SUCIA');
            INSERT INTO reservaciones (mesa, fecha) VALUES ('74', @p0); INSERT INTO reservaciones (mesa, fecha) VALUES ('75', @p1);
            INSERT INTO secciones (seccion, fumar, mesainicial, mesafinal) VALUES ('P110', 0, 76, 80)",
           ahora.ToString("yyyyMMdd HH:00"), ahora.AddDays(1).ToString("yyyyMMdd") & " 20:00")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The section and the booked and stated tables are removed by name, so a run can start
        ' again from the same rows.
        Db("DELETE FROM r_mesas WHERE mesa IN ('72', '73'); DELETE FROM reservaciones WHERE mesa IN ('74', '75'); DELETE FROM secciones WHERE seccion = 'P110'")
    End Sub

    ' Runs the script as the host does; once its form is up alone, drive works it (outside the timer) and then
    ' closes it. The timer answers the scripts it runs: SECCIONES picks section P110, RESERVAMESA tomorrow at 20:00,
    ' RESERVAR is closed and its title kept.
    Private Shared Reservar As String
    Private Shared Sub Run(drive As Action(Of Form))
        ' hecho keeps drive to one start. fallo carries drive's exception out past RunScript.
        Dim hecho As Boolean, fallo As Exception = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim abiertas = FormasAbiertas().ToList
                                   ' SECCIONES gets a click on its P110 button if it has one.
                                   ' RESERVAR has its title kept in Reservar and is closed.
                                   ' RESERVAMESA gets the hour 20:00 and then a click on the day
                                   ' button whose Tag is tomorrow's Date. Any other form is
                                   ' closed.
                                   For Each w In abiertas.Where(Function(f) f.Name <> "Form10" AndAlso f.Visible)
                                       If w.Name = "SECCIONES" Then
                                           w.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "P110")?.PerformClick()
                                       ElseIf w.Name = "RESERVAR" Then
                                           Reservar = w.Text
                                           w.Close()
                                       ElseIf w.Name = "RESERVAMESA" Then
                                           w.Controls("txtHora").Text = "20:00"
                                           w.Controls.OfType(Of Button).First(Function(b) TypeOf b.Tag Is Date AndAlso CDate(b.Tag) = Today.AddDays(1)).PerformClick()
                                       Else
                                           w.Close()
                                       End If
                                   Next
                                   ' Unlike the other helpers, Form10 is closed after drive
                                   ' whether or not drive failed, which lets RunScript return.
                                   If abiertas.Count = 1 AndAlso abiertas(0).Name = "Form10" AndAlso abiertas(0).Visible AndAlso Not hecho Then
                                       hecho = True
                                       abiertas(0).BeginInvoke(Sub()
                                                                   Try
                                                                       drive(abiertas(0))
                                                                   Catch ex As Exception
                                                                       fallo = ex
                                                                   End Try
                                                                   abiertas(0).Close()
                                                               End Sub)
                                   End If
                               End Sub
            t.Start()
            RunScript("110_part")
            If fallo IsNot Nothing Then Throw fallo
        End Using
    End Sub

    Private Shared Function Mesa(w As Form, n As Integer) As Button
        ' Finds a table by its caption "Mesa: n"; gives Nothing when that table is not on the page
        ' shown.
        Return w.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Mesa: " & n)
    End Function

    ' The state a table shows: the colour of its picture.
    Private Shared Function Estado(w As Form, n As Integer) As String
        ' Samples pixel (8, 8) of the table's picture. A blue channel above 150 means reserved,
        ' green below 60 means in use, red exactly 130 means dirty, and anything else means ready.
        ' The table must be on the current page.
        Dim c = CType(Mesa(w, n).Image, Bitmap).GetPixel(8, 8)
        Return If(c.B > 150, "RESERVADA", If(c.G < 60, "EN USO", If(c.R = 130, "SUCIA", "LISTA")))
    End Function

    Private Shared Sub Pulsa(w As Form, nombre As String)
        CType(w.Controls(nombre), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub Each_table_shows_its_state_and_the_arrows_page_by_35()
        Dim estados As String() = Nothing, primera As String = Nothing
        Run(Sub(w)
                ' With pages of 35 (1 to 35, 36 to 70, 71 to 105), two presses of btn2 reach the
                ' page that holds tables 72 to 75.
                Pulsa(w, "btn2")
                Pulsa(w, "btn2")
                estados = {Estado(w, 72), Estado(w, 73), Estado(w, 74), Estado(w, 75)}
                Pulsa(w, "btn1")
                ' The Tag holds the table number, so the smallest Tag is the first table of the
                ' page. One btn1 from the third page should give 36.
                primera = CType(w.Controls.OfType(Of Button).Where(Function(b) b.Text.StartsWith("Mesa: ")).Min(Function(b) CInt(b.Tag)), Integer).ToString
            End Sub)
        Assert.Equal({"EN USO", "SUCIA", "RESERVADA", "LISTA"}, estados)
        Assert.Equal("36", primera)
    End Sub

    <Fact>
    Public Sub A_section_shows_its_tables_only_and_another_date_shows_its_reservations()
        Dim visibles As Integer() = Nothing, texto As String = Nothing, estados As String() = Nothing
        Run(Sub(w)
                ' btn3 opens SECCIONES, which the timer answers with P110. Then only tables 76 to
                ' 80 remain visible, and txtBox names the section and its no-smoking rule.
                Pulsa(w, "btn3")
                visibles = w.Controls.OfType(Of Button).Where(Function(b) b.Text.StartsWith("Mesa: ") AndAlso b.Visible).Select(Function(b) CInt(b.Tag)).OrderBy(Function(n) n).ToArray
                texto = w.Controls("txtBox").Text
                Pulsa(w, "btn1")
                ' btn4 opens RESERVAMESA, which the timer answers with tomorrow at 20:00. At that
                ' time table 74's booking (today) no longer shows, and table 75's does.
                Pulsa(w, "btn4")
                estados = {Estado(w, 74), Estado(w, 75)}
            End Sub)
        Assert.Equal({76, 77, 78, 79, 80}, visibles)
        Assert.Equal("SECCION: P110 - NO SE PUEDE FUMAR", texto)
        Assert.Equal({"LISTA", "RESERVADA"}, estados)
    End Sub

    <Fact>
    Public Sub A_click_on_a_table_opens_its_booking()
        Reservar = Nothing
        Run(Sub(w)
                ' Table 40 falls on the second page (36 to 70), which one press of btn2 brings up.
                Pulsa(w, "btn2")
                Mesa(w, 40).PerformClick()
            End Sub)
        Assert.Equal("Reservar mesa: 40", Reservar)
    End Sub
End Class
