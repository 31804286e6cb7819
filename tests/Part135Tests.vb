''' <summary>135_part: backs up the database at the station's configured minute and copies the file to its local folders.</summary>
Public Class Part135Tests
    Implements IDisposable
    ''' <summary>
    ''' All folders live under the temp path, and Dispose deletes them recursively.
    ''' </summary>
    Private ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), "p135")

    Public Sub New()
        Dispose()
        Directory.CreateDirectory(Path.Combine(Carpeta, "servidor"))
        Directory.CreateDirectory(Path.Combine(Carpeta, "local1"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM respaldos WHERE estacion = 'P135CAJA'")
        If Directory.Exists(Carpeta) Then Directory.Delete(Carpeta, True)
    End Sub

    ' The station's plan, then Main as the host runs it; its thread is waited for. Answers the files made.
    Private Function Run(hora As String, Optional servidor As String = Nothing) As String()
        ' ubicacionLocal2 names a folder that is never created. A null servidor falls back to the
        ' created servidor folder, while "" is passed as is.
        Db("INSERT INTO respaldos (estacion, nombre, ubicacionEnElServidor, ubicacionLocal1, ubicacionLocal2, unaVez, horaDelRespaldo) VALUES ('P135CAJA', 'P135 pos', @p0, @p1, @p2, 1, @p3)",
           If(servidor, Path.Combine(Carpeta, "servidor")), Path.Combine(Carpeta, "local1"), Path.Combine(Carpeta, "no existe"), hora)
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "135_part.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.Estacion = "P135CAJA"
        ' With AppPath set to Carpeta, the script's log is written there and appears in the file
        ' list.
        s.AppPath = Carpeta
        s.Main()
        ' tr is the script's thread. Joining it waits for the backup to end before the files are
        ' listed.
        s.tr.Join()
        ' Paths are made relative to Carpeta and sorted, so local1 comes before servidor in the
        ' comparison.
        Return Directory.GetFiles(Carpeta, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(Carpeta.Length + 1)).OrderBy(Function(f) f).ToArray
    End Function

    <Fact>
    Public Sub At_its_minute_the_database_is_backed_up_and_copied_to_the_local_folders_that_exist()
        Dim nombre = "P135 pos " & Now.ToString("ddMMyyyy") & ".bak"
        Assert.Equal({Path.Combine("local1", nombre), Path.Combine("servidor", nombre)}, Run(Now.ToString("HH:mm")))
    End Sub

    <Fact>
    Public Sub At_another_minute_nothing_is_made()
        ' Five minutes earlier does not match the station's minute.
        Assert.Empty(Run(Now.AddMinutes(-5).ToString("HH:mm")))
    End Sub

    <Fact>
    Public Sub A_plan_without_the_server_folder_makes_nothing_and_leaves_the_error_in_the_log()
        Dim log = "Log" & Now.ToString("yyyyMMdd") & ".txt"
        ' The only file made is the day's log.
        Assert.Equal({log}, Run(Now.ToString("HH:mm"), ""))
        Assert.Contains("Respaldo P135 pos", File.ReadAllText(Path.Combine(Carpeta, log)))
    End Sub
End Class
