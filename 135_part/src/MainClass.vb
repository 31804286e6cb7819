' Runs a scheduled full SQL Server backup of the connected database for one station, then copies
' the resulting .bak file to up to two local folders. Main hands ConnectionString to a
' SQLServerTools instance and starts Respaldo on a new thread, which does a single check rather
' than a loop. Respaldo reads the station's row from respaldos, picks one of three schedule modes,
' and calls CrearRespaldo only when the current minute matches the stored time. CrearRespaldo
' either copies an existing file with today's name or runs BACKUP DATABASE and then copies it, and
' every failure goes to logErrorFile. ConnectionString, Estacion and AppPath must be set before
' Main is called.
Imports SQLCloudV24
Imports SQLCloudV24.SQLServerTools
Imports System.Data.SqlClient
Imports System.IO

Public Class MainClass
    Public ConnectionString As String
    Public SQLCloudNew As Object = New SQLCloudV24.SQLCloud
    Public MyParameters As String = ""
    Public SQLBuilder As Object
    Public Uid As String = "SYS"
    ''' <summary>
    ''' Selects which row of respaldos drives the schedule; it is trimmed and its single quotes are
    ''' doubled before it goes into the query.
    ''' </summary>
    Public Estacion As String = "SYS"
    ''' <summary>
    ''' Folder that receives the daily log files written by logErrorFile.
    ''' </summary>
    Public AppPath As String = ""
    Public tr As System.Threading.Thread
    Public gf As New GlobalFunctions
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Because Respaldo checks only once, a backup happens only if Main is called during the
    ''' scheduled minute.
    ''' </summary>
    Sub Main()
        sql.SetConnection(ConnectionString)
        tr = New System.Threading.Thread(AddressOf Respaldo)
        tr.Start()
    End Sub

    Public Sub Respaldo()
        Dim dtP As DataTable
        dtP = gf.SQLTable("SELECT * FROM respaldos WHERE estacion = '" & Replace(Microsoft.VisualBasic.Trim(Estacion), "'", "''") & "'", ConnectionString)
        If dtP IsNot Nothing Then
            If dtP.Rows.Count > 0 Then
                ' Only the first row is used. The modes are tried in order unaVez, losDias,
                ' enFechas, and the first flag equal to 1 wins. Val turns blank or non-numeric
                ' text into 0.
                If Val(dtP.Rows(0).Item("unaVez").ToString) = 1 Then
                    ' Both sides parse as time-only values with zero seconds, so a stored "14:30"
                    ' matches any call from 14:30:00 to 14:30:59.
                    If CDate(dtP.Rows(0).Item("horaDelRespaldo").ToString) = CDate(Now.ToString("HH:mm:00")) Then
                        ' The file name is nombre, a space, today's ddMMyyyy digits and ".bak".
                        ' That gives one name per day, so a second run on the same day takes
                        ' CrearRespaldo's existing-file branch.
                        CrearRespaldo(Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("ubicacionEnElServidor").ToString), Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("nombre").ToString) & " " & Now.ToString("ddMMyyyy") & ".bak", Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("ubicacionLocal1").ToString), Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("ubicacionLocal2").ToString))
                    End If
                Else
                    If Val(dtP.Rows(0).Item("losDias").ToString) = 1 Then
                        If HoyEsElDiayLaHora(dtP) Then
                            CrearRespaldo(Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("ubicacionEnElServidor").ToString), Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("nombre").ToString) & " " & Now.ToString("ddMMyyyy") & ".bak", Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("ubicacionLocal1").ToString), Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("ubicacionLocal2").ToString))
                        End If
                    Else
                        If Val(dtP.Rows(0).Item("enFechas").ToString) = 1 Then
                            ' Passing the time string rather than the DataTable picks the overload
                            ' that looks up today's date in fechasDeRespaldo.
                            If HoyEsElDiayLaHora(dtP.Rows(0).Item("horaDelRespaldo").ToString) Then
                                CrearRespaldo(Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("ubicacionEnElServidor").ToString), Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("nombre").ToString) & " " & Now.ToString("ddMMyyyy") & ".bak", Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("ubicacionLocal1").ToString), Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("ubicacionLocal2").ToString))
                            End If
                        End If
                    End If
                End If
            End If
        End If
        dtP = Nothing
    End Sub

    ''' <summary>
    ''' Weekday names follow the current culture and are lowercased, so both Spanish and English
    ''' names are listed. Any other culture matches no case and returns False. The column names are
    ''' written without accents.
    ''' </summary>
    Public Function HoyEsElDiayLaHora(ByVal dtDatos As DataTable) As Boolean
        Dim bRegresa As Boolean = False
        Dim mFecha As DateTime

        mFecha = Now

        Select Case LCase(mFecha.ToString("dddd"))
            Case "lunes", "monday"
                ' And evaluates both operands, so horaDelRespaldo is parsed even when the day flag
                ' is 0. Unparseable text throws to the caller.
                If (Val(dtDatos.Rows(0).Item("lunes").ToString) = 1 And CDate(dtDatos.Rows(0).Item("horaDelRespaldo").ToString) = CDate(Now.ToString("HH:mm:00"))) Then
                    bRegresa = True
                End If
            Case "martes", "tuesday"
                If (Val(dtDatos.Rows(0).Item("martes").ToString) = 1 And CDate(dtDatos.Rows(0).Item("horaDelRespaldo").ToString) = CDate(Now.ToString("HH:mm:00"))) Then
                    bRegresa = True
                End If
            Case "miércoles", "wednesday"
                If (Val(dtDatos.Rows(0).Item("miercoles").ToString) = 1 And CDate(dtDatos.Rows(0).Item("horaDelRespaldo").ToString) = CDate(Now.ToString("HH:mm:00"))) Then
                    bRegresa = True
                End If
            Case "jueves", "thursday"
                If (Val(dtDatos.Rows(0).Item("jueves").ToString) = 1 And CDate(dtDatos.Rows(0).Item("horaDelRespaldo").ToString) = CDate(Now.ToString("HH:mm:00"))) Then
                    bRegresa = True
                End If
            Case "viernes", "friday"
                If (Val(dtDatos.Rows(0).Item("viernes").ToString) = 1 And CDate(dtDatos.Rows(0).Item("horaDelRespaldo").ToString) = CDate(Now.ToString("HH:mm:00"))) Then
                    bRegresa = True
                End If
            Case "sábado", "saturday"
                If (Val(dtDatos.Rows(0).Item("sabado").ToString) = 1 And CDate(dtDatos.Rows(0).Item("horaDelRespaldo").ToString) = CDate(Now.ToString("HH:mm:00"))) Then
                    bRegresa = True
                End If
            Case "domingo", "sunday"
                If (Val(dtDatos.Rows(0).Item("domingo").ToString) = 1 And CDate(dtDatos.Rows(0).Item("horaDelRespaldo").ToString) = CDate(Now.ToString("HH:mm:00"))) Then
                    bRegresa = True
                End If
        End Select

        Return bRegresa
    End Function

    ''' <summary>
    ''' The untyped parameter is Object. The result is True only when fechasDeRespaldo has a row for
    ''' today with a non-blank id and the given time matches the current minute.
    ''' </summary>
    Public Function HoyEsElDiayLaHora(ByVal sHoraDelRespaldo) As Boolean
        Dim dtP As DataTable
        Dim bRegresa As Boolean = False
        ' fecha is compared as yyyyMMdd text, so the column must hold dates in that exact form.
        dtP = gf.SQLTable("SELECT id FROM fechasDeRespaldo WHERE fecha = '" & Now.ToString("yyyyMMdd") & "'", ConnectionString)
        If dtP IsNot Nothing Then
            If dtP.Rows.Count > 0 Then
                If Microsoft.VisualBasic.Trim(dtP.Rows(0).Item("id").ToString) <> "" And CDate(sHoraDelRespaldo) = CDate(Now.ToString("HH:mm:00")) Then
                    bRegresa = True
                End If
            End If
        End If
        dtP = Nothing
        Return bRegresa
    End Function

    ''' <summary>
    ''' Ubicacion is used both in the BACKUP statement run by SQL Server and in File.Exists from
    ''' this process. The copies therefore work only if both sides see the path the same way.
    ''' </summary>
    Public Sub CrearRespaldo(ByVal Ubicacion As String, ByVal Nombre As String, ByVal sUbicacionLocal1 As String, ByVal sUbicacionLocal2 As String)
        Dim conn As New SqlConnection(ConnectionString)
        Dim DestinoDelBackup As String = ""
        Dim sentencia As New System.Text.StringBuilder()
        ' Every failure, from the backup, a copy or a bad path, is caught and written to the
        ' log.
        Try
            ' Adds a trailing backslash so Ubicacion & Nombre forms a full path. An empty
            ' Ubicacion makes Substring throw, which the Catch logs.
            If Ubicacion.Substring(Len(Ubicacion) - 1) <> "\" Then Ubicacion += "\"

            ' If today's file already exists, no new backup is taken and only the copies are
            ' attempted, so repeated runs on the same day do not add backup sets.
            If File.Exists(Ubicacion & Nombre) Then
                If Microsoft.VisualBasic.Trim(sUbicacionLocal1) <> "" Then
                    DestinoDelBackup = ""
                    If sUbicacionLocal1.Substring(Len(Microsoft.VisualBasic.Trim(sUbicacionLocal1)) - 1) <> "\" Then
                        DestinoDelBackup = Microsoft.VisualBasic.Trim(sUbicacionLocal1) & "\" & Nombre
                    Else
                        DestinoDelBackup = Microsoft.VisualBasic.Trim(sUbicacionLocal1) & Nombre
                    End If

                    ' The target folder is found by stripping "\" & Nombre from the destination. A
                    ' copy is made only if that folder exists, differs from the source and has no
                    ' file of that name, so existing copies are never overwritten.
                    If Directory.Exists(Replace(DestinoDelBackup, "\" & Nombre, "")) Then
                        If Ubicacion & Nombre <> DestinoDelBackup Then
                            If File.Exists(DestinoDelBackup) = False Then
                                IO.File.Copy(Ubicacion & Nombre, DestinoDelBackup)
                            End If
                        End If
                    End If
                End If

                If Microsoft.VisualBasic.Trim(sUbicacionLocal2) <> "" Then
                    DestinoDelBackup = ""
                    If sUbicacionLocal2.Substring(Len(Microsoft.VisualBasic.Trim(sUbicacionLocal2)) - 1) <> "\" Then
                        DestinoDelBackup = Microsoft.VisualBasic.Trim(sUbicacionLocal2) & "\" & Nombre
                    Else
                        DestinoDelBackup = Microsoft.VisualBasic.Trim(sUbicacionLocal2) & Nombre
                    End If

                    If Directory.Exists(Replace(DestinoDelBackup, "\" & Nombre, "")) Then
                        If Ubicacion & Nombre <> DestinoDelBackup Then
                            If File.Exists(DestinoDelBackup) = False Then
                                IO.File.Copy(Ubicacion & Nombre, DestinoDelBackup)
                            End If
                        End If
                    End If
                End If

                ' Leaving here still runs Finally, which closes a connection that was never
                ' opened.
                Exit Sub
            End If

            conn.Open()
            If Len(sentencia.ToString) > 0 Then sentencia.Remove(0, Len(sentencia.ToString) - 1)
            sentencia.Append("BACKUP DATABASE [")
            ' The database name comes from the connection's current database, with ] doubled to
            ' keep the bracketed identifier valid.
            sentencia.Append(Replace(conn.Database, "]", "]]"))

            'Indicar el destino del backup, nombre y ruta del archivo
            sentencia.Append("] TO  DISK = N'")
            ' Single quotes in the path are doubled to fit inside the N'...' literal.
            sentencia.Append(Replace(Ubicacion & Nombre, "'", "''"))
            sentencia.Append("' WITH NOFORMAT, ")

            '**Opciones**
            sentencia.Append("NOINIT,  NAME = N'")

            sentencia.Append(Replace(conn.Database, "'", "''"))
            sentencia.Append("-Full Database Backup', ")

            sentencia.Append("SKIP, NOREWIND, ")

            sentencia.Append("NOUNLOAD,  STATS = 10")

            Dim comm = New SqlCommand
            comm = conn.CreateCommand
            comm.CommandText = sentencia.ToString
            ' This blocks until the backup ends, subject to SqlCommand's default 30-second
            ' timeout. A longer backup throws into the Catch.
            comm.ExecuteNonQuery()
            conn.Close()

            ' The same copy rules run again once the server has written the file, but only if this
            ' process can see it at Ubicacion.
            If File.Exists(Ubicacion & Nombre) Then
                If Microsoft.VisualBasic.Trim(sUbicacionLocal1) <> "" Then
                    DestinoDelBackup = ""
                    If sUbicacionLocal1.Substring(Len(Microsoft.VisualBasic.Trim(sUbicacionLocal1)) - 1) <> "\" Then
                        DestinoDelBackup = Microsoft.VisualBasic.Trim(sUbicacionLocal1) & "\" & Nombre
                    Else
                        DestinoDelBackup = Microsoft.VisualBasic.Trim(sUbicacionLocal1) & Nombre
                    End If

                    If Directory.Exists(Replace(DestinoDelBackup, "\" & Nombre, "")) Then
                        If Ubicacion & Nombre <> DestinoDelBackup Then
                            If File.Exists(DestinoDelBackup) = False Then
                                IO.File.Copy(Ubicacion & Nombre, DestinoDelBackup)
                            End If
                        End If
                    End If
                End If

                If Microsoft.VisualBasic.Trim(sUbicacionLocal2) <> "" Then
                    DestinoDelBackup = ""
                    If sUbicacionLocal2.Substring(Len(Microsoft.VisualBasic.Trim(sUbicacionLocal2)) - 1) <> "\" Then
                        DestinoDelBackup = Microsoft.VisualBasic.Trim(sUbicacionLocal2) & "\" & Nombre
                    Else
                        DestinoDelBackup = Microsoft.VisualBasic.Trim(sUbicacionLocal2) & Nombre
                    End If

                    If Directory.Exists(Replace(DestinoDelBackup, "\" & Nombre, "")) Then
                        If Ubicacion & Nombre <> DestinoDelBackup Then
                            If File.Exists(DestinoDelBackup) = False Then
                                IO.File.Copy(Ubicacion & Nombre, DestinoDelBackup)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The file name is included so the log shows which day's backup failed.
            logErrorFile("Respaldo " & Nombre & ": " & ex.Message)
        Finally
            ' Closing here covers the success, early-exit and error paths alike.
            conn.Close()
        End Try
    End Sub

    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbNewLine
        ' Creates one log file per day in AppPath, named "Log" followed by the yyyyMMdd date and
        ' ".txt".
        Dim logFilePath As String = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' A failed write is ignored so that logging never raises an error of its own. The
            ' console output below still happens.
            IO.File.AppendAllText(logFilePath, Now.ToString & " --- " & sData)
        Catch
        End Try
        ' The console receives the message without the timestamp that the file gets.
        Console.Write(sData)
    End Sub

End Class
