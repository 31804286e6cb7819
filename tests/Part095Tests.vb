''' <summary>095_part (respaldoaut): backs up the database (BACKUP DATABASE, a file on the server, this machine) by hand or on its
''' schedule, and records each backup in fechasDeRespaldo.</summary>
Public Class Part095Tests
    Implements IDisposable

    ''' <summary>
    ''' Per-class folder saved as ubicacionLocal1, so backup files land where the assertions and
    ''' Dispose can find them.
    ''' </summary>
    Private ReadOnly carpeta As String = Path.Combine(AppPath, "Temp", "P095respaldos")

    Public Sub New()
        Dispose()
        Db("INSERT INTO respaldos (ubicacionLocal1, unaVez) VALUES (@p0, 1)", carpeta)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Records are removed by the Resp_ name pattern, which covers both manual and automatic
        ' names.
        Db("DELETE FROM respaldos WHERE ubicacionLocal1 = @p0; DELETE FROM fechasDeRespaldo WHERE nombre LIKE 'Resp_%'", carpeta)
        If Directory.Exists(carpeta) Then Directory.Delete(carpeta, True)
    End Sub

    Private Shared Function Respaldos() As String()
        ' Each record comes back as "nombre|manual", ordered by the manual flag.
        Return Db("SELECT nombre, manual FROM fechasDeRespaldo WHERE nombre LIKE 'Resp_%' ORDER BY manual").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r(0), r(1))).ToArray
    End Function

    <Fact>
    Public Sub A_manual_backup_writes_the_database_file_and_records_it()
        RunScript("respaldoaut", "?respaldoManual=Si")
        Dim r = Respaldos()
        Assert.Single(r)
        ' A manual backup is named Resp_Manual_ plus 14 digits and flagged 1; its file must exist
        ' in the folder and be non-empty.
        Assert.Matches("^Resp_Manual_\d{14}\.bak\|1$", r(0))
        Assert.True(New FileInfo(Path.Combine(carpeta, r(0).Split("|"c)(0))).Length > 0)
    End Sub

    <Fact>
    Public Sub On_the_once_a_day_schedule_a_run_makes_an_automatic_backup()
        RunScript("respaldoaut")
        Dim r = Respaldos()
        Assert.Single(r)
        Assert.Matches("^Resp_\d{14}\.bak\|0$", r(0))
        Assert.Single(Directory.GetFiles(carpeta))
    End Sub
End Class
