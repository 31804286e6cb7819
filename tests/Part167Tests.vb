Imports System.Windows.Forms

''' <summary>167_part (RES_RESERVAMESA): the calendar a table's booking picks its day and half hour from;
''' it answers "HH:MM-" and the day.</summary>
Public Class Part167Tests

    ' Runs the script as the table screens do; once its form is up, pick works it and closes it.
    Private Shared Function Run(pick As Action(Of Form)) As String
        ' hecho makes pick run once. The timer keeps ticking every 100 ms while the form is open,
        ' and without the flag each tick would queue another pick on the same form.
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().Where(Function(f) f.Name = "RESERVAMESA" AndAlso Not hecho).ToList
                                       hecho = True
                                       ' BeginInvoke queues pick on the form's own message loop.
                                       ' It then runs after the tick handler returns, while
                                       ' RunScript is still waiting on the open form.
                                       w.BeginInvoke(New MethodInvoker(Sub() pick(w)))
                                   Next
                               End Sub
            t.Start()
            ' RunScript returns only when the script is done, so the timer has to be started
            ' before the call. The Using then disposes the timer once the answer is back.
            Return RunScript("RES_RESERVAMESA")
        End Using
    End Function

    Private Shared Sub Clic(w As Form, boton As String)
        ' The Controls(key) indexer searches only the form's direct children, so every button
        ' named here has to sit directly on the form.
        CType(w.Controls(boton), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub A_day_answers_the_chosen_half_hour_and_that_day()
        Dim hora As String = Nothing, dia As Date
        Dim r = Run(Sub(w)
                        ' The assertion below expects one step down to land on the half hour of
                        ' the current hour. For example, a run at 14:05 expects "14:30".
                        Clic(w, "btnHoraMenos")
                        hora = w.Controls("txtHora").Text
                        ' The day is read from the button's Tag before the click, because the
                        ' click answers and closes the form.
                        dia = w.Controls("btnFecha10").Tag
                        Clic(w, "btnFecha10")
                    End Sub)
        Assert.Equal(Now.ToString("HH") & ":30", hora)
        ' The answer is the hour, a dash and the Date joined by string concatenation, so its day
        ' part follows the current culture's date format.
        Assert.Equal(hora & "-" & dia, r)
    End Sub

    <Fact>
    Public Sub The_month_and_year_buttons_lay_out_that_month_and_Cancelar_answers_nothing()
        Dim vistos As New List(Of String)
        Dim r = Run(Sub(w)
                        ' One month forward, then one year forward. Run in March 2025, the form
                        ' should show April 2026, which the expected date below rebuilds from the
                        ' first of this month.
                        Clic(w, "btnMesMas")
                        Clic(w, "btnYearMas")
                        vistos.Add(w.Controls("lblMonth").Text & " " & w.Controls("lblYear").Text)
                        vistos.Add(CDate(w.Controls("btnFecha1").Tag).ToString("yyyy-MM-dd"))
                        Clic(w, "btnCancelar")
                    End Sub)
        Dim mes As Date = New Date(Now.Year, Now.Month, 1).AddMonths(1).AddYears(1)
        Assert.Equal("", r)
        ' The month name is compared as es-MX Spanish and upper-cased on both sides, so
        ' capitalisation does not matter.
        Assert.Equal(mes.ToString("MMMM", Globalization.CultureInfo.GetCultureInfo("es-MX")).ToUpper, vistos(0).Split(" "c)(0).ToUpper)
        Assert.Equal(mes.Year.ToString, vistos(0).Split(" "c)(1))
        ' The first cell is the Sunday on or before the 1st. DayOfWeek counts Sunday as 0, so if
        ' the 1st is a Wednesday (3), the grid starts three days earlier.
        Assert.Equal(mes.AddDays(-CInt(mes.DayOfWeek)).ToString("yyyy-MM-dd"), vistos(1))
    End Sub

    <Fact>
    Public Sub The_month_buttons_change_the_year_between_December_and_January()
        Dim vistos As New List(Of String)
        Run(Sub(w)
                ' The test sets the label texts and lblMonth's Tag directly, so it relies on the
                ' month buttons working from those values.
                w.Controls("lblYear").Text = "2026"
                w.Controls("lblMonth").Text = "Diciembre"
                w.Controls("lblMonth").Tag = 12
                Clic(w, "btnMesMas")
                ' Stepping past December should give January 2027 and roll the year. Since
                ' 2027-01-01 is a Friday and cell 1 is a Sunday, it lands in btnFecha6.
                vistos.Add(w.Controls("lblMonth").Text & " " & w.Controls("lblYear").Text & " " & CDate(w.Controls("btnFecha6").Tag).ToString("yyyy-MM-dd"))
                Clic(w, "btnMesMenos")
                vistos.Add(w.Controls("lblMonth").Text & " " & w.Controls("lblYear").Text)
                Clic(w, "btnCancelar")
            End Sub)
        Assert.Equal({"Enero 2027 2027-01-01", "Diciembre 2026"}, vistos)
    End Sub
End Class
