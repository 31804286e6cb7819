Imports System.Windows.Forms

''' <summary>140_part: the backup settings of each station (respaldos) and the backup made by hand.</summary>
Public Class Part140Tests
    Implements IDisposable
    ''' <summary>
    ''' Scratch folder under the temp directory; its servidor and local subfolders receive the
    ''' backup and its copy, and Dispose removes the whole tree.
    ''' </summary>
    Private ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), "p140")

    Public Sub New()
        ' Dispose runs first, so rows and files left by an earlier failed run are gone before the
        ' station is inserted.
        Dispose()
        Directory.CreateDirectory(Path.Combine(Carpeta, "servidor"))
        Directory.CreateDirectory(Path.Combine(Carpeta, "local"))
        Db("INSERT INTO estaciones (estacion) VALUES ('P140CAJA')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The dates picked in the calendar are read back under station CAJA1, not P140CAJA, as the
        ' last test shows, so that key is what is cleared here.
        Db("DELETE FROM estaciones WHERE estacion = 'P140CAJA'; DELETE FROM respaldos WHERE estacion = 'P140CAJA'; DELETE FROM fechasDeRespaldo WHERE estacion = 'CAJA1'")
        If Directory.Exists(Carpeta) Then Directory.Delete(Carpeta, True)
    End Sub

    ' Runs the script as the host does; once its window is up, drive works it (outside the timer's tick).
    ' Messages (MsgBox, MessageBox) are closed as a user would and counted; in the calendar of Fechas
    ' (RESPALDOCALENDARIO) the date three days on is added.
    Private Shared Function Run(drive As Action(Of Form)) As List(Of String)
        ' mensajes collects the titles of the other windows that get closed. vistas remembers
        ' calendar windows already handled, since a window that stays open is seen again on every
        ' tick.
        Dim mensajes As New List(Of String), vistas As New HashSet(Of Form)
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       If w.Name = "frmRespaldoCalendario" Then
                                           ' HashSet.Add returns False for a window already seen,
                                           ' so each calendar window gets exactly one date, three
                                           ' days from today, before btnSalir closes it.
                                           If vistas.Add(w) Then
                                               CType(w.Controls("dtpFecha"), DateTimePicker).Value = Today.AddDays(3)
                                               CType(w.Controls("btnAgregar"), Button).PerformClick()
                                               CType(w.Controls("btnSalir"), Button).PerformClick()
                                           End If
                                       ElseIf w.Name <> "frmRespaldo" Then
                                           mensajes.Add(w.Text)
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           w.BeginInvoke(drive, w)
                                       End If
                                   Next
                               End Sub
            t.Start()
            RunScript("140_part")
        End Using
        Return mensajes
    End Function

    Private Shared Sub Llena(w As Form, nombre As String, servidor As String, local As String)
        ' Find with True also searches nested containers; indexing (0) into an empty result throws
        ' when a control name is wrong.
        Dim c = Function(n As String) w.Controls.Find(n, True)(0)
        c("cmbEstacion").Text = "P140CAJA"
        c("txtNombre").Text = nombre
        c("txtUbicacionEnElServidor").Text = servidor
        c("txtUbicacionLocal1").Text = local
    End Sub

    <Fact>
    Public Sub Guardar_stores_the_stations_plan()
        Run(Sub(w)
                Llena(w, "P140 pos", Path.Combine(Carpeta, "servidor"), Path.Combine(Carpeta, "local"))
                ' The weekday plan with only Monday checked is saved first.
                CType(w.Controls.Find("rdbLosDias", True)(0), RadioButton).Checked = True
                CType(w.Controls.Find("chkLunes", True)(0), CheckBox).Checked = True
                CType(w.Controls.Find("btnGuardar", True)(0), Button).PerformClick()
                ' Saved again without choosing the station anew: the row just made is updated.
                CType(w.Controls.Find("chkMartes", True)(0), CheckBox).Checked = True
                CType(w.Controls.Find("btnGuardar", True)(0), Button).PerformClick()
                CType(w.Controls.Find("btnSalir", True)(0), Button).PerformClick()
            End Sub)
        ' One row with both lunes and martes at 1 shows that the second Guardar updated the first
        ' row instead of inserting another; unaVez stays 0 under the weekday option.
        Assert.Equal({"P140 pos|1|1|1|0"}, Db("SELECT nombre, losDias, lunes, martes, unaVez FROM respaldos WHERE estacion = 'P140CAJA'").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray)
    End Sub

    <Fact>
    Public Sub Respaldo_backs_up_the_database_and_copies_it_to_the_local_folder()
        Dim mensajes = Run(Sub(w)
                               Llena(w, "P140 pos", Path.Combine(Carpeta, "servidor"), Path.Combine(Carpeta, "local"))
                               CType(w.Controls.Find("btnCrearRespaldo", True)(0), Button).PerformClick()
                               CType(w.Controls.Find("btnSalir", True)(0), Button).PerformClick()
                           End Sub)
        ' The backup is named from txtNombre, a space, today's date as ddMMyyyy, and .bak; the
        ' same name is expected in both folders.
        Dim nombre = "P140 pos " & Now.ToString("ddMMyyyy") & ".bak"
        Assert.True(File.Exists(Path.Combine(Carpeta, "servidor", nombre)))
        Assert.True(File.Exists(Path.Combine(Carpeta, "local", nombre)))
        ' Exactly one window other than the main form comes up during this run.
        Assert.Single(mensajes)
    End Sub

    <Fact>
    Public Sub Without_a_name_nothing_is_saved_or_backed_up()
        Dim mensajes = Run(Sub(w)
                               Llena(w, "", Path.Combine(Carpeta, "servidor"), Path.Combine(Carpeta, "local"))
                               CType(w.Controls.Find("btnCrearRespaldo", True)(0), Button).PerformClick()
                               CType(w.Controls.Find("btnGuardarYSalir", True)(0), Button).PerformClick()
                               CType(w.Controls.Find("btnSalir", True)(0), Button).PerformClick()
                           End Sub)
        ' One message for each button that checked the data.
        Assert.Equal(2, mensajes.Count)
        ' The subfolders made by the constructor remain, but no file may exist anywhere below
        ' Carpeta.
        Assert.Empty(Directory.GetFiles(Carpeta, "*", SearchOption.AllDirectories))
        Assert.Equal(0, Db("SELECT COUNT(*) FROM respaldos WHERE estacion = 'P140CAJA'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub On_specific_dates_the_backup_takes_a_date_picked_in_Fechas_and_the_plan_is_saved()
        Dim mensajes = Run(Sub(w)
                               Llena(w, "P140 pos", Path.Combine(Carpeta, "servidor"), Path.Combine(Carpeta, "local"))
                               CType(w.Controls.Find("rdbFechas", True)(0), RadioButton).Checked = True
                               ' btnFechas opens the calendar, where Run adds today plus three
                               ' days.
                               CType(w.Controls.Find("btnFechas", True)(0), Button).PerformClick()
                               CType(w.Controls.Find("btnCrearRespaldo", True)(0), Button).PerformClick()
                               CType(w.Controls.Find("btnGuardarYSalir", True)(0), Button).PerformClick()
                           End Sub)
        ' The only other window is one titled Respaldos.
        Assert.Equal({"Respaldos"}, mensajes)
        Assert.True(File.Exists(Path.Combine(Carpeta, "servidor", "P140 pos " & Now.ToString("ddMMyyyy") & ".bak")))
        Assert.Equal(1, CInt(Db("SELECT enFechas FROM respaldos WHERE estacion = 'P140CAJA'").Rows(0)(0)))
        ' Single fails if the calendar stored no date or several dates.
        Assert.Equal(Today.AddDays(3), CDate(Db("SELECT fecha FROM fechasDeRespaldo WHERE estacion = 'CAJA1'").Rows.Cast(Of DataRow).Single()(0)))
    End Sub
End Class
