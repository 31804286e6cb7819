''' <summary>017_part: the sync service that reads its intervals from fc_Tiempos and runs the FC_SINC_* scripts on threads.</summary>
Public Class Part017Tests
    ''' <summary>
    ''' Date-stamped, so each day has its own log. Now is read once when the class is first used, so
    ''' the name holds for the whole test run.
    ''' </summary>
    Private Shared ReadOnly Log As String = Path.Combine(AppPath, "Temp", "Log Servicio" & Now.ToString("yyyyMMdd") & ".txt")

    Private Shared Function Servicio() As Object
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "017_part.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.scriptsConnectionString = ConnectionString
        s.AppPath = AppPath
        Return s
    End Function

    <Fact>
    Public Sub Main_marks_the_intervals_read_and_starts_a_worker_for_each_one_set()
        Directory.CreateDirectory(Path.GetDirectoryName(Log))
        ' Length of the log before Main, so only the text this run appends is searched; 0 when the
        ' day's log does not exist yet.
        Dim antes As Integer = If(File.Exists(Log), File.ReadAllText(Log).Length, 0)
        ' One row with Actualizacion 0 and four intervals. notas '1 M' and ventas '2 H' can be
        ' read, prods '' and existencias 'no' cannot, so only the trN and trV workers should
        ' start.
        Db("DELETE FROM fc_Tiempos; INSERT INTO fc_Tiempos (Actualizacion, prods, existencias, notas, ventas) VALUES (0, '', 'no', '1 M', '2 H')")
        Dim s = Servicio()
        s.Main()
        Try
            Dim texto As String = ""
            ' Polls for up to 100 × 200 ms, about 20 seconds, and stops as soon as a worker has
            ' logged.
            For i = 1 To 100
                Threading.Thread.Sleep(200)
                texto = File.ReadAllText(Log).Substring(antes)
                If texto.Contains("Procesando FC_SINC_") Then Exit For
            Next
            ' The workers log to one file at once, so a line may be lost; each one set has its thread.
            Assert.Contains("Iniciando servicio", texto)
            Assert.Contains("Procesando FC_SINC_", texto)
            Assert.NotNull(s.trN)
            Assert.NotNull(s.trV)
            Assert.Equal(1, CInt(Db("SELECT Actualizacion FROM fc_Tiempos").Rows(0)(0)))
            ' The order is nN, nV, nP, nE: 1 minute is 60000 ms, 2 hours is 7200000, and -1 marks
            ' an interval that could not be read.
            Assert.Equal({60000, 7200000, -1, -1}, {CInt(s.nN), CInt(s.nV), CInt(s.nP), CInt(s.nE)})
            Assert.Null(s.trP)
            Assert.Null(s.trE)
        Finally
            ' bN and bV are zeroed and every thread that was started is aborted, so no worker
            ' outlives the test and keeps writing to the log.
            s.bN = 0
            s.bV = 0
            For Each t As Threading.Thread In {s.tr, s.trN, s.trV}
                If t IsNot Nothing Then t.Abort()
            Next
            Db("DELETE FROM fc_Tiempos")
        End Try
    End Sub

    <Fact>
    Public Sub periodo_gives_milliseconds_for_minutes_hours_and_a_day_and_minus_one_for_anything_else()
        Dim s = Servicio()
        Assert.Equal(300000, s.periodo("5 M"))
        Assert.Equal(7200000, s.periodo("2 h"))
        ' The count is not used for D: '3 D' gives one day, 86400000, not three days.
        Assert.Equal(86400000, s.periodo("3 D"))
        Assert.Equal(-1, s.periodo("10"))
        ' A count that is not a number throws instead of giving -1.
        Assert.Throws(Of FormatException)(Sub() s.periodo("cinco M"))
    End Sub

    <Fact>
    Public Sub EjecutaNetScript_gives_nothing_for_a_script_not_stored()
        Assert.Equal("", Servicio().EjecutaNetScript("FC_SINC_PRODS", "", "SUP", "CAJA1", True, ""))
    End Sub
End Class
