Imports System.Windows.Forms

''' <summary>168_part: the backup schedule (table respaldos, one row): once a day or on the checked weekdays, at
''' an hour, into a folder.</summary>
Public Class Part168Tests
    Implements IDisposable
    ''' <summary>
    ''' The "p168" in the folder name lets the cleanup find this test's rows with LIKE '%p168%' and
    ''' delete the folder.
    ''' </summary>
    Private ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), "p168")

    Public Sub New()
        ' Cleanup also runs before each test, so rows and files left by a run that never reached
        ' Dispose cannot skew the assertions.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Manual backup records are found by their Resp_Manual_ prefix, the same prefix the
        ' Respaldo test looks for in file names.
        Db("DELETE FROM respaldos WHERE ubicacionLocal1 LIKE '%p168%'; DELETE FROM fechasDeRespaldo WHERE nombre LIKE 'Resp_Manual_%'")
        If Directory.Exists(Carpeta) Then Directory.Delete(Carpeta, True)
    End Sub

    ' Runs the script as the host does; once its form is up, drive works it (then Salir, if it is still open).
    Private Shared Sub Run(drive As Action(Of Form))
        ' hecho makes drive run once, even though the timer keeps ticking while the form is open.
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().Where(Function(f) f.Name = "respaldos" AndAlso Not hecho).ToList
                                       hecho = True
                                       w.BeginInvoke(New MethodInvoker(Sub()
                                                                           drive(w)
                                                                           ' Salir closes the form if drive left it open.
                                                                           ' Without it RunScript would never return and the
                                                                           ' test would hang.
                                                                           If w.Visible Then CType(w.Controls("btnSalir"), Button).PerformClick()
                                                                       End Sub))
                                   Next
                               End Sub
            t.Start()
            ' Every run of this script in these tests must answer an empty string.
            Assert.Equal("", RunScript("168_part"))
        End Using
    End Sub

    Private Shared Function Caja(w As Form, nombre As String) As CheckBox
        ' The Control is returned as a CheckBox through an implicit narrowing conversion, which
        ' needs Option Strict Off.
        Return w.Controls(nombre)
    End Function

    <Fact>
    Public Sub Guardar_keeps_the_weekdays_hour_and_folder_and_the_form_shows_them_again()
        Dim visto As String = Nothing
        Run(Sub(w)
                CType(w.Controls("rdbLosDias"), RadioButton).Checked = True
                Caja(w, "chkLunes").Checked = True
                Caja(w, "chkViernes").Checked = True
                ' Today plus 23 h 15 min only sets the picker's time of day; the date part is
                ' never checked.
                CType(w.Controls("dtpHora"), DateTimePicker).Value = Today.AddHours(23).AddMinutes(15)
                w.Controls("txtRutaDestino").Text = "/respaldos/p168"
                CType(w.Controls("btnGuardar"), Button).PerformClick()
            End Sub)
        Dim r = Db("SELECT unaVez, losDias, lunes, martes, viernes, horaDelRespaldo, nombre FROM respaldos WHERE ubicacionLocal1 = '/respaldos/p168'").Rows.Cast(Of DataRow).Single
        ' Expected row: unaVez 0, losDias 1, lunes 1, martes 0, viernes 1, hour 23:15:00. nombre
        ' ends up empty because String.Join writes DBNull or Nothing as "".
        Assert.Equal("0|1|1|0|1|23:15:00|", String.Join("|", r.ItemArray))
        ' A second run reopens the form on the saved row, which checks that the form shows back
        ' what Guardar wrote.
        Run(Sub(w) visto = String.Join("|", CType(w.Controls("rdbLosDias"), RadioButton).Checked, Caja(w, "chkLunes").Checked, Caja(w, "chkMartes").Checked,
                                       Caja(w, "chkViernes").Checked, CType(w.Controls("dtpHora"), DateTimePicker).Value.ToString("HH:mm"), w.Controls("txtRutaDestino").Text))
        Assert.Equal("True|True|False|True|23:15|/respaldos/p168", visto)
    End Sub

    <Fact>
    Public Sub Once_a_day_replaces_the_schedule_there_was()
        ' An older weekday schedule already exists, so the test shows whether saving adds a row or
        ' replaces it.
        Db("INSERT INTO respaldos (ubicacionLocal1, losDias, lunes, nombre, horaDelRespaldo) VALUES ('/old/p168', 1, 1, 'viejo', '08:00:00')")
        Run(Sub(w)
                CType(w.Controls("rdbUnaPorDia"), RadioButton).Checked = True
                w.Controls("txtRutaDestino").Text = "/new/p168"
                CType(w.Controls("btnGuardar"), Button).PerformClick()
            End Sub)
        ' The whole table must hold exactly one row, with the new folder, unaVez 1 and the weekday
        ' flags cleared.
        Assert.Equal({"/new/p168|1|0|0|"}, Db("SELECT ubicacionLocal1, unaVez, losDias, lunes, nombre FROM respaldos").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub

    <Fact>
    Public Sub Respaldo_backs_up_the_database_at_once_into_the_schedules_folder()
        ' Only the folder and unaVez are given, and estacion is an empty string.
        Db("INSERT INTO respaldos (estacion, ubicacionLocal1, unaVez) VALUES ('', @p0, 1)", Carpeta)
        Run(Sub(w) CType(w.Controls("Button1"), Button).PerformClick())
        ' Exactly one Resp_Manual_*.bak file must appear. The cleanup deletes the folder, so files
        ' from earlier runs are not counted.
        Assert.Single(Directory.GetFiles(Carpeta, "Resp_Manual_*.bak"))
    End Sub
End Class
