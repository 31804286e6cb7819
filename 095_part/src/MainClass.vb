' Schedules and runs a full SQL Server database backup. Main reads the respaldos configuration row
' and picks the target folder and a timestamped .bak name. It then either runs a manual backup
' when the respaldoManual parameter is present, or checks the configured weekday and time.
' VerificaRespaldo makes sure the folder exists, skips an automatic backup if fechasDeRespaldo
' already has a non-manual row for today, and calls CrearRespaldo to issue BACKUP DATABASE. On
' success it inserts the fechasDeRespaldo row that stops a second automatic run the same day.
' ConnectionString, MyParameters and AppPath are read by these methods and must be set before Main
' is called.
Imports SQLCloudV24
Imports System.IO
Imports System.Data.SqlClient


Public Class MainClass
    Public gf As New GlobalFunctions()
    Public sql As New SQLServerTools
    Public tools As New SQLCloudTools
    Public ConnectionString As String
    ''' <summary>
    ''' Query-string style text such as "?a=1?respaldoManual=x", read by ObtieneParametro.
    ''' </summary>
    Public MyParameters As String = ""
    ''' <summary>
    ''' Base folder for the daily log; logErrorFile writes under its temp subfolder.
    ''' </summary>
    Public AppPath As String = ""
    Public Usuario As String = ""
    Public cEstacion As String = ""
    Public SQLBuilder
    Public Operacion As String = "ALTA"
    ''' <summary>
    ''' Reused by CrearRespaldo for each backup command and cleared before every build.
    ''' </summary>
    Private strSBSQL As New System.Text.StringBuilder
    Public cNombre As String = ""
    Public cRuta As String = ""
    Public Estacion As String
    Public RespaldoManual As String = ""


    Sub Main()
        sql.SetConnection(ConnectionString)
        Try

            Dim dtParametros = sql.SQLTable("SELECT * FROM respaldos")
            sql.SetConnection(ConnectionString)
            ' Only the first row of respaldos is used; an empty ubicacionLocal1 falls back to the
            ' fixed folder.
            If dtParametros.Rows(0)("ubicacionLocal1") <> "" Then
                cRuta = dtParametros.Rows(0)("ubicacionLocal1")
            Else
                cRuta = "c:\respaldos"
            End If

            ' The name carries the start time as "Resp_" followed by 14 digits of date and time,
            ' so each run normally targets a new file.
            cNombre = "Resp_" + Now.ToString("yyyyMMddhhmmss") + ".bak"

            logErrorFile("Inicia proceso")
            logErrorFile(Now.ToString("dddd"))
            logErrorFile(Now.ToString("hh:mm:ss"))
            logErrorFile("Cadena de conexión: " & CadenaSinClave(ConnectionString))
            ' Any non-empty value, such as "1" from "?respaldoManual=1", forces an immediate
            ' backup that ignores the schedule and is recorded with manual=1.
            RespaldoManual = ObtieneParametro("respaldoManual")
            If RespaldoManual <> "" Then
                Console.WriteLine("Ejecucion manual")
                cNombre = "Resp_Manual_" + Now.ToString("yyyyMMddhhmmss") + ".bak"
                VerificaRespaldo(False, cRuta, cNombre)
                Exit Sub
            End If
            Dim dtConfiguracion = gf.SQLTable("SELECT * FROM respaldos ", ConnectionString)
            ' With no configuration row nothing is scheduled, and the method returns without
            ' logging the end of the process.
            If dtConfiguracion.Rows.Count = 0 Then
                Exit Sub
            End If

            ' Val2 turns null, blank or non-numeric flags into 0, so only a stored 1 enables a
            ' branch. unavez=1 runs on every day, and the fechasDeRespaldo check limits it to one
            ' automatic backup per day.
            If Val2(dtConfiguracion.Rows(0)("unavez")) = 1 Then
                logErrorFile("Una vez al día")
                VerificaRespaldo(True, cRuta, cNombre)
            Else
                ' Day names come from the current culture, so the Spanish labels match only when
                ' the process runs under a Spanish culture; otherwise no case fires and no
                ' scheduled backup happens.
                Select Case Now.ToString("dddd").ToLower()

                    Case "lunes"
                        If Val2(dtConfiguracion.Rows(0)("lunes")) = 1 Then
                            ' This is a string comparison, so HoradelRespaldo must be stored as
                            ' zero-padded HH:mm:ss. At "08:15:00" against "09:30:00" the test
                            ' fails, while any run that day from "09:30:00" on passes.
                            If Now.ToString("HH:mm:ss") >= dtConfiguracion.Rows(0)("HoradelRespaldo").ToString.Trim Then
                                VerificaRespaldo(True, cRuta, cNombre)
                            End If
                        End If
                    Case "martes"
                        If Val2(dtConfiguracion.Rows(0)("Martes")) = 1 Then
                            If Now.ToString("HH:mm:ss") >= dtConfiguracion.Rows(0)("HoradelRespaldo").ToString.Trim Then
                                VerificaRespaldo(True, cRuta, cNombre)
                            End If
                        End If
                    Case "miércoles"
                        If Val2(dtConfiguracion.Rows(0)("miercoles")) = 1 Then
                            If Now.ToString("HH:mm:ss") >= dtConfiguracion.Rows(0)("HoradelRespaldo").ToString.Trim Then
                                VerificaRespaldo(True, cRuta, cNombre)
                            End If
                        End If
                    Case "jueves"
                        If Val2(dtConfiguracion.Rows(0)("jueves")) = 1 Then
                            If Now.ToString("HH:mm:ss") >= dtConfiguracion.Rows(0)("HoradelRespaldo").ToString.Trim Then
                                VerificaRespaldo(True, cRuta, cNombre)
                            End If
                        End If

                    Case "viernes"
                        If Val2(dtConfiguracion.Rows(0)("viernes")) = 1 Then
                            If Now.ToString("HH:mm:ss") >= dtConfiguracion.Rows(0)("HoradelRespaldo").ToString.Trim Then
                                VerificaRespaldo(True, cRuta, cNombre)
                            End If
                        End If
                    Case "sábado"
                        If Val2(dtConfiguracion.Rows(0)("sabado")) = 1 Then
                            If Now.ToString("HH:mm:ss") >= dtConfiguracion.Rows(0)("HoradelRespaldo").ToString.Trim Then
                                VerificaRespaldo(True, cRuta, cNombre)
                            End If
                        End If
                    Case "domingo"
                        If Val2(dtConfiguracion.Rows(0)("domingo")) = 1 Then
                            If Now.ToString("HH:mm:ss") >= dtConfiguracion.Rows(0)("HoradelRespaldo").ToString.Trim Then
                                VerificaRespaldo(True, cRuta, cNombre)
                            End If
                        End If
                End Select

            End If
            Console.WriteLine(Now.ToString("dddd"))
            logErrorFile("Fin de proceso")
        Catch ex As Exception
            logErrorFile("Error:" & ex.ToString())
        End Try




    End Sub

    ''' <summary>
    ''' Returns the value of the named parameter, matched case-insensitively, or "" when
    ''' MyParameters is empty or the name is absent. The loop keeps the remaining text starting at a
    ''' "?" and reads the name between it and the first "=". On a mismatch it drops everything up to
    ''' the next "?".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim strMyParametros As String = MyParameters
        Dim Inicio, Fin As Integer
        Dim Repite As Boolean = True
        Dim strPar As String
        If MyParameters = "" Then Return ""
        While Repite
            Inicio = strMyParametros.IndexOf("?")
            Fin = strMyParametros.IndexOf("=")
            If Inicio >= 0 And Fin >= 0 Then
                ' With "?" at index 0, Mid from position 2 for Fin-1 characters is exactly the
                ' name; for "?a=1" Fin is 2 and the name is "a".
                strPar = Mid(strMyParametros, Inicio + 2, Fin - 1)
                If UCase(strPar) = UCase(strParametro) Then
                    Repite = False
                    ' The value runs from just after "=" to the next "?" or the end, so
                    ' "?respaldoManual=1?x=2" yields "1".
                    Inicio = Fin + 2
                    strMyParametros = Mid(strMyParametros, Inicio)
                    Fin = strMyParametros.IndexOf("?")
                    If Fin >= 0 Then
                        strMyParametros = Mid(strMyParametros, 1, Fin)
                    End If
                Else
                    ' On a mismatch, "?a=1?b=2" becomes "1?b=2" here, and the following Mid
                    ' restarts the text at "?b=2".
                    strMyParametros = Mid(strMyParametros, Fin + 2)
                    Inicio = strMyParametros.IndexOf("?")
                    Fin = strMyParametros.IndexOf("=")
                    If Inicio >= 0 And Fin >= 0 Then
                        strMyParametros = Mid(strMyParametros, Inicio + 1)
                    Else
                        Repite = False
                        strMyParametros = ""
                    End If
                End If
            Else
                Repite = False
                strMyParametros = ""
            End If
        End While
        Return strMyParametros
    End Function

    ''' <summary>
    ''' Parses with the current culture; any exception, including one from a null value, gives 0
    ''' instead of propagating.
    ''' </summary>
    Public Function Val2(dato) As Double
        Try
            Val2 = Double.Parse(dato.ToString.Trim)
        Catch ex As Exception
            Val2 = 0
        End Try

    End Function

    ''' <summary>
    ''' verificar True is the scheduled path and consults fechasDeRespaldo; False always backs up
    ''' and flags the record as manual. Errors here go only to the console, not the log file.
    ''' </summary>
    Public Sub VerificaRespaldo(ByVal verificar As Boolean, ByVal ubicacion As String, ByVal nombre As String)
        Try
            Dim OK As Boolean = False
            Dim manual As Integer = 0

            CreaCarpetas(ubicacion)
            If verificar Then
                ' Today's date is compared as yyyyMMdd text and manual rows are excluded, so a
                ' manual backup earlier in the day does not block the automatic one.
                Dim dtFechasRespaldo = gf.SQLTable("select * from fechasDeRespaldo where fecha ='" & Now.ToString("yyyyMMdd") & "' and manual=0", ConnectionString)
                If dtFechasRespaldo.Rows.Count = 0 Then
                    logErrorFile("El respaldo no existe del día de hoy")
                    OK = CrearRespaldo(ubicacion, nombre, ConnectionString)
                End If
            Else
                logErrorFile("El respaldo es manual")
                OK = CrearRespaldo(ubicacion, nombre, ConnectionString)
                manual = 1
            End If
            logErrorFile(OK.ToString)
            ' The fechasDeRespaldo row is written only after a successful backup, so a failed
            ' attempt is retried on the next scheduled run.
            If OK Then
                sql.Reset()
                sql.CreateInsert("fechasDeRespaldo")

                sql.AddField("nombre", nombre)
                sql.AddField("estacion", "")
                sql.AddField("fecha", Now.Date)
                sql.AddField("manual", manual)
                Dim result As String
                result = sql.Exec()
                Console.WriteLine(result)

            End If
        Catch ex As Exception
            Console.WriteLine("Error en verificar Respaldo:" & ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Lets the connection string be logged without its Password keyword; text the builder cannot
    ''' parse is logged as an empty string.
    ''' </summary>
    Private Function CadenaSinClave(ByVal cadena As String) As String
        Try
            Dim csb As New SqlConnectionStringBuilder(cadena)
            csb.Remove("Password")
            Return csb.ConnectionString
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Failures are logged and swallowed, so CrearRespaldo still runs and reports its own error if
    ''' the folder is unusable.
    ''' </summary>
    Public Sub CreaCarpetas(ByVal Carpeta As String)

        Dim pathString As String

        Try

            pathString = Carpeta

            If Not System.IO.Directory.Exists(pathString) Then

                System.IO.Directory.CreateDirectory(pathString)

                Console.WriteLine("Carpeta creada: " & pathString)
            End If

        Catch ex As Exception

            logErrorFile("Error en crear carpetas: " + ex.ToString)

        End Try

    End Sub


    Public Sub logErrorFile(ByVal sData As String)


        sData &= ControlChars.CrLf

        ' One log file per day, named LogRespAuto plus yyyyMMdd. If the temp folder does not exist
        ' the append fails silently, but the console echo still happens.
        Dim fileName As String = String.Format("{0}\temp\LogRespAuto{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            System.IO.File.AppendAllText(fileName, DateTime.Now.ToString & " --- " & sData)
        Catch
        End Try

        Console.Write(sData)

    End Sub


    ''' <summary>
    ''' Returns True only when the BACKUP command completes. Any failure, including an empty
    ''' Ubicacion whose Substring(-1) throws, is logged and gives False.
    ''' </summary>
    Public Function CrearRespaldo(ByVal Ubicacion As String, ByVal Nombre As String, ByVal sCadConexion As String) As Boolean
        'Realiza el respaldo de la base de datos
        Dim sqlConn As System.Data.SqlClient.SqlConnection = Nothing
        Try
            logErrorFile("Creando Respaldo")

            Dim sqlCmd As System.Data.SqlClient.SqlCommand
            sqlConn = New System.Data.SqlClient.SqlConnection(sCadConexion)
            Dim sRuta As String = ""

            ' Adds a separator so "c:\respaldos" plus the name becomes a path inside that folder.
            If Ubicacion.Substring(Len(Ubicacion) - 1) <> "\" Then
                Ubicacion = Ubicacion & "\"
            End If

            sqlConn.Open()

            If Len(strSBSQL.ToString) > 0 Then
                strSBSQL.Remove(0, Len(strSBSQL.ToString))
            End If

            strSBSQL.Append("BACKUP DATABASE [")
            ' Brackets in the database name and quotes in the path and backup name are doubled so
            ' they stay inside the T-SQL identifier and literals. BACKUP TO DISK resolves the path
            ' on the SQL Server machine.
            strSBSQL.Append(sqlConn.Database.Replace("]", "]]"))
            strSBSQL.Append("] TO  DISK = N'")
            strSBSQL.Append((Ubicacion & Nombre).Replace("'", "''"))
            strSBSQL.Append("' WITH NOFORMAT, ")
            strSBSQL.Append("NOINIT,  NAME = N'")
            strSBSQL.Append(sqlConn.Database.Replace("'", "''"))
            strSBSQL.Append("-Full Database Backup', ")
            strSBSQL.Append("SKIP, NOREWIND, ")
            strSBSQL.Append("NOUNLOAD,  STATS = 10")

            sqlCmd = New System.Data.SqlClient.SqlCommand
            sqlCmd = sqlConn.CreateCommand
            sqlCmd.CommandText = strSBSQL.ToString
            ' Timeout in seconds; a backup taking longer than five minutes raises an exception and
            ' a False result.
            sqlCmd.CommandTimeout = 300
            sqlCmd.ExecuteNonQuery()
            logErrorFile("Respaldo creado " & Ubicacion & Nombre)

            sqlConn.Close()

            CrearRespaldo = True

        Catch ex As Exception
            logErrorFile(" Error en la función CreaRespaldo: " & ex.ToString & vbCrLf)
            CrearRespaldo = False
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Dispose()
        End Try

    End Function
End Class
