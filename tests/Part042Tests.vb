Imports System.Windows.Forms

''' <summary>042_part: the restaurant's table map: each table's state, paging, and a section's tables.</summary>
Public Class Part042Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' Table 36 is in use, 37 dirty, and 38 joined to 39, whose comanda is unconfirmed. The
        ' section's range is stored backwards, first 45 and last 41.
        Db("INSERT INTO r_mesas (mesa, unionmesa, estado) VALUES ('36', '', 'EN USO'); INSERT INTO r_mesas (mesa, unionmesa, estado) VALUES ('37', '', 'SUCIA');
            INSERT INTO r_mesas (mesa, unionmesa, estado) VALUES ('38', '39', 'EN USO'); INSERT INTO r_comandas (mesa, confirmado) VALUES ('39', 0);
            INSERT INTO secciones (seccion, fumar, mesainicial, mesafinal) VALUES ('P042 Terraza', 1, 45, 41)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Also removes table '1', which only the never-joined test inserts.
        Db("DELETE FROM r_mesas WHERE mesa IN ('1', '36', '37', '38'); DELETE FROM r_comandas WHERE mesa = '39'; DELETE FROM secciones WHERE seccion LIKE 'P042%'")
    End Sub

    ' Shows the map as Main does; drive works it once it is on screen, then it is closed. A form
    ' another script shows is handed to other, or closed.
    Private Shared Sub Run(drive As Action(Of Form), Optional other As Action(Of Form) = Nothing)
        ' Late-bound like the other scripts, so its connection strings and AppPath are set before
        ' Main.
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "042_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        ' The timer ticks on the UI thread while Main shows the map, every 200 ms, and deals with
        ' each form other than the map.
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   ' The map itself is excluded so the timer never closes it under
                                   ' drive. ToList takes a copy before closing, since closing
                                   ' inside the loop could alter the sequence being walked.
                                   For Each w In FormasAbiertas().Where(Function(x) x IsNot f).ToList
                                       ' other is called on every tick for each other open form.
                                       ' It must tolerate being called again until that form goes
                                       ' away.
                                       If other Is Nothing Then w.Close() Else other(w)
                                   Next
                               End Sub
            t.Start()
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(CType(s, Form))
                                                 CType(s, Form).Close()
                                             End Sub
            f.Main()
        End Using
        ' Releases the map's controls before the next test loads the script and builds a new form.
        CType(f, Form).Dispose()
    End Sub

    Private Shared Function Mesa(w As Form, n As Integer) As Button
        ' Table buttons are told apart by a Tag holding their number. Single throws if a number is
        ' missing or repeated, and buttons without a Tag are skipped.
        Return w.Controls.OfType(Of Button).Single(Function(b) b.Tag IsNot Nothing AndAlso CInt(b.Tag) = n)
    End Function

    <Fact>
    Public Sub Paging_shows_each_tables_state_and_never_goes_below_table_1()
        Dim vistos As New List(Of Object)
        Run(Sub(w)
                ' One click of btn2 brings 36 to 39 onto the form before their colours are read.
                CType(w.Controls("btn2"), Button).PerformClick()
                For n = 36 To 39
                    vistos.Add(Mesa(w, n).BackColor.ToArgb)
                Next
                vistos.Add(Mesa(w, 38).Text)
                CType(w.Controls("btn1"), Button).PerformClick()
                ' Two clicks of btn1 from that page must still leave table 1 on the form, which is
                ' what "never goes below table 1" checks.
                CType(w.Controls("btn1"), Button).PerformClick()
                vistos.Add(Mesa(w, 1).Text)
            End Sub)
        ' Colours are compared as ARGB integers because Color equality also compares names, and a
        ' named colour never equals one built from RGB.
        Dim c = Function(r As Integer, g As Integer, b As Integer) Drawing.Color.FromArgb(r, g, b).ToArgb
        ' In use and confirmed grey, dirty red, joined to a table with an unconfirmed order yellow, free.
        Assert.Equal(New Object() {c(116, 125, 140), c(205, 97, 85), c(243, 156, 18), c(178, 190, 195), "Mesas unidas: 38 - 39", "Mesa: 1"}, vistos.ToArray)
    End Sub

    <Fact>
    Public Sub A_section_shows_only_its_tables_even_with_its_range_written_backwards()
        Dim visibles As Integer() = Nothing, texto As String = ""
        Run(Sub(w)
                ' btn3 opens a section chooser in another form. The other callback clicks the P042
                ' Terraza button there.
                CType(w.Controls("btn3"), Button).PerformClick()
                visibles = w.Controls.OfType(Of Button).Where(Function(b) b.Tag IsNot Nothing AndAlso b.Visible).Select(Function(b) CInt(b.Tag)).OrderBy(Function(n) n).ToArray
                texto = w.Controls("txtBox").Text
            End Sub,
            Sub(s) s.Controls.OfType(Of Button).First(Function(b) b.Text = "P042 Terraza").PerformClick())
        ' Although the section was stored as 45 to 41, exactly 41 through 45 stay visible, in
        ' ascending order.
        Assert.Equal({41, 42, 43, 44, 45}, visibles)
        Assert.Equal("SECCION: P042 Terraza - SE PUEDE FUMAR", texto)
    End Sub

    <Fact>
    Public Sub A_table_never_joined_shows_and_the_reservation_window_ends_after_the_time_shown()
        ' unionmesa is NULL here, unlike the empty string used elsewhere, and the label must still
        ' read plainly "Mesa: 1".
        Db("INSERT INTO r_mesas (mesa, unionmesa, estado) VALUES ('1', NULL, 'SUCIA')")
        Dim texto As String = ""
        Run(Sub(w) texto = Mesa(w, 1).Text)
        Assert.Equal("Mesa: 1", texto)
        ' Created without calling Main, so only horasMas runs. Using disposes the form, which is
        ' never shown.
        Using f As Form = CType(Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "042_part.dll")).GetType("MainClass")), Form)
            ' Worked values: 14:45 gives 15:00, 14:10 gives 14:30, and 23:45 stops at 23:59
            ' instead of passing midnight.
            Assert.Equal({"15:00", "23:59", "14:30"}, {CObj(f).horasMas("14:45"), CObj(f).horasMas("23:45"), CObj(f).horasMas("14:10")})
        End Using
    End Sub
End Class
