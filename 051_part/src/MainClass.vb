' Copies local rows not yet marked as synced (nube = 0) from RV_Usuarios, RV_reportes and RV_image
' into matching tables reached through sq, then sets nube = 1 on each copied local row.
' ConnectionString and AppPAth must be set before Main runs. Main reads the credentials and the
' business area from the first cfd_datos row, calls sq.StartSQLCloud, runs ValidaTabla so the
' target tables exist, and only then runs enviaUsuario. Every step reports through logErrorFile. A
' failed write ends the run, and the rows it did not reach keep nube = 0.
Imports System
Imports System.IO
Imports SQLCloudV24

Public Class MainClass

    ''' <summary>
    ''' Passed straight to sql.SetConnection in Main, so it must be filled first.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Folder for the daily log file; logErrorFile joins it with a backslash.
    ''' </summary>
    Public AppPAth As String = ""
    Public ReturnValue As String = ""
    Public sq As New SQLCloud
    Public sql As New SQLServerTools
    Public gf As New GlobalFunctions
    Public AppPathTemp As String = ""
    Private count As Integer = 0
    Public MyParameters As String = ""
    Public Estacion As String
    Public uid As String = ""


    Sub Main()
        sql.SetConnection(ConnectionString)
        ' Only row 0 of cfd_datos is read; any further rows are ignored.
        Dim dt As DataTable = sql.SQLTable("SELECT * FROM cfd_datos")
        If dt.Rows.Count = 0 Then
            logErrorFile("Sin cuenta de la nube")
            Exit Sub
        End If
        sq.StartSQLCloud(cNull(dt.Rows(0)("usuarioazure")), cNull(dt.Rows(0)("passwordazure")))
        ' Stops before any table is created or row is sent when access is not authorized.
        If Not sq.authorizedAccess Then
            logErrorFile("Acceso no autorizado")
            Exit Sub
        End If
        ' Required because enviaUsuario writes this value into every adn column.
        If cNull(dt.Rows(0)("areadenegocio")) = "" Then
            logErrorFile("Area de negocio requerida")
            Exit Sub
        End If

        ' Must precede enviaUsuario so the target tables and their indexes exist before rows are
        ' written.
        ValidaTabla()
        enviaUsuario(cNull(dt.Rows(0)("areadenegocio")))
        ' Logged even when enviaUsuario stopped early, because that method logs its own error and
        ' returns normally.
        logErrorFile("Envio Completado")
    End Sub

    ''' <summary>
    ''' Returns trimmed text. DBNull gives an empty string through ToString, and the exception
    ''' raised for Nothing is caught and also gives "".
    ''' </summary>
    Public Function cNull(dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Runs three passes in order: users, then reports, then images. A local row gets nube = 1 only
    ''' when Exec returns exactly "Ok."; any other result logs it and leaves the whole method, so no
    ''' later row or table is processed.
    ''' </summary>
    Private Sub enviaUsuario(adn As String)
        Try
            ' Revisamos lo de los usuarios

            Dim dt As DataTable
            Dim dt1 As DataTable

            Dim i As Integer
            Dim sFail As String
            Dim j As Integer

            Dim sFail1 As String
            Dim k As Integer

            Dim sFail2 As String


            dt = sql.SQLTable("SELECT * FROM RV_Usuarios  WHERE nube = 0 ")
            For i = 0 To dt.Rows.Count - 1
                ' Removes the user's remote reports before the user is written; the reports pass
                ' below inserts only the local reports still pending.
                sq.SQLExec("DELETE FROM RV_reportes WHERE usuario = '" & Replace(cNull(dt.Rows(i)("usuario")), "'", "''") & "'")
                Console.WriteLine(cNull(dt.Rows(i)("usuario")))
                ' This lookup picks the statement: with no remote match it inserts and sets
                ' usuario, otherwise it updates the row matching usuario.
                dt1 = sq.SQLSelectAsDataTable("SELECT * FROM RV_Usuarios WHERE usuario = '" & Replace(cNull(dt.Rows(i)("usuario")), "'", "''") & "'")
                Console.WriteLine(cNull(dt.Rows(i)("usuario")))
                sq.Reset()
                If dt1.Rows.Count = 0 Then
                    sq.CreateInsert("RV_Usuarios")
                    sq.AddField("usuario", cNull(dt.Rows(i)("usuario")))
                Else
                    sq.CreateUpdate("RV_Usuarios", "usuario = '" & Replace(cNull(dt.Rows(i)("usuario")), "'", "''") & "'")
                End If
                sq.AddField("nombre", cNull(dt.Rows(i)("nombre")))
                sq.AddField("password", cNull(dt.Rows(i)("password")))
                ' activa, usufecha and version are passed as raw objects rather than cNull text.
                sq.AddField("activa", dt.Rows(i)("activa"))
                sq.AddField("usuario1", cNull(dt.Rows(i)("usuario1")))
                sq.AddField("usufecha", dt.Rows(i)("usufecha"))
                sq.AddField("usuhora", cNull(dt.Rows(i)("usuhora")))
                sq.AddField("adn", adn)
                sq.AddField("UIDD", cNull(dt.Rows(i)("UIDD")))
                sq.AddField("version", dt.Rows(i)("version"))
                sFail = sq.Exec

                If sFail <> "Ok." Then
                    logErrorFile("Error al guardar: " & sFail)
                    Exit Sub
                End If

                ' The local flag is keyed by UIDD, with single quotes doubled, not by usuario.
                sql.SQLExec("UPDATE RV_Usuarios SET nube = 1 WHERE  UIDD = '" & Replace(cNull(dt.Rows(i)("UIDD")), "'", "''") & "'")
            Next

            ' Reports are only ever inserted; the only remote delete of reports is the one in the
            ' user pass.
            dt = sql.SQLTable("SELECT * FROM RV_reportes  WHERE nube = 0")
            For j = 0 To dt.Rows.Count - 1
                sq.Reset()
                sq.CreateInsert("RV_reportes")
                sq.AddField("usuario", cNull(dt.Rows(j)("usuario")))
                sq.AddField("reporte", cNull(dt.Rows(j)("reporte")))
                sq.AddField("activareporte", dt.Rows(j)("activareporte"))
                sq.AddField("usuario1", cNull(dt.Rows(j)("usuario1")))
                sq.AddField("usufecha", dt.Rows(j)("usufecha"))
                sq.AddField("usuhora", cNull(dt.Rows(j)("usuhora")))
                sq.AddField("adn", adn)
                sq.AddField("UIDD", cNull(dt.Rows(j)("UIDD")))
                sFail1 = sq.Exec

                If sFail1 <> "Ok." Then
                    logErrorFile("Error al guardar: " & sFail1)
                    Exit Sub
                End If

                sql.SQLExec("UPDATE RV_reportes SET nube = 1 WHERE  UIDD = '" & Replace(cNull(dt.Rows(j)("UIDD")), "'", "''") & "'")
            Next

            dt = sql.SQLTable("SELECT * FROM RV_image WHERE nube = 0")
            For k = 0 To dt.Rows.Count - 1
                sq.Reset()
                ' Delete-then-insert by usuario keeps one remote image per user. If two pending
                ' local rows share a usuario, the second replaces the first.
                sq.SQLExec("DELETE FROM RV_image WHERE usuario = '" & Replace(cNull(dt.Rows(k)("usuario")), "'", "''") & "'")
                sq.Reset()
                sq.CreateInsert("RV_image")
                sq.AddField("usuario", cNull(dt.Rows(k)("usuario")))
                ' The local column imagen is written to the remote column image; version is not
                ' sent.
                sq.AddField("image", cNull(dt.Rows(k)("imagen")))
                sq.AddField("usufecha", dt.Rows(k)("usufecha"))
                sq.AddField("usuhora", cNull(dt.Rows(k)("usuhora")))
                sq.AddField("UIDD", cNull(dt.Rows(k)("UIDD")))
                Console.WriteLine(sq.CreateQuery)
                sFail2 = sq.Exec

                If sFail2 <> "Ok." Then
                    logErrorFile("Error al guardar: " & sFail2)
                    Exit Sub
                End If

                sql.SQLExec("UPDATE RV_image SET nube = 1 WHERE  UIDD = '" & Replace(cNull(dt.Rows(k)("UIDD")), "'", "''") & "'")
            Next

        Catch ex As Exception
            ' Rows already flagged before the exception stay flagged; the remaining rows wait for
            ' the next run.
            logErrorFile("Error al enviar el usuario: " & ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Reads remote RV_reportes ordered by reporte and prints usuario, reporte and UIDD for each
    ''' row, writing nothing.
    ''' </summary>
    Private Sub enviaUsuario1()
        Try
            ' Revisamos lo de los usuarios
            Dim dt As DataTable
            Dim i As Integer

            dt = sq.SQLSelectAsDataTable("SELECT * FROM RV_reportes ordeR BY reporte")
            For i = 0 To dt.Rows.Count - 1
                Console.WriteLine(cNull(dt.Rows(i)("usuario")))

                Console.WriteLine(cNull(dt.Rows(i)("reporte")))
                Console.WriteLine(cNull(dt.Rows(i)("UIDD")))
            Next
        Catch ex As Exception
            logErrorFile("Error al enviar el usuario1: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Looks each table up in sqlite_master and creates it, with an index on usuario, only when the
    ''' lookup returns no row. The text returned by each SQLExec is logged. The column names match
    ''' the AddField names used in enviaUsuario.
    ''' </summary>
    Private Sub ValidaTabla()
        Dim sSql As String = ""
        Dim dt As DataTable
        dt = sq.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='RV_reportes'")
        If dt.Rows.Count = 0 Then
            sSql += "CREATE TABLE IF NOT EXISTS RV_reportes("
            sSql += "usuario TEXT,"
            sSql += "reporte TEXT, "
            sSql += "activareporte INTEGER, "
            sSql += "usuario1 TEXT, "
            sSql += "usufecha DATE, "
            sSql += "usuhora TEXT, "
            sSql += "adn TEXT, "
            sSql += "UIDD TEXT ) "

            logErrorFile(sq.SQLExec(sSql))
            logErrorFile(sq.SQLExec("CREATE INDEX IF NOT EXISTS idx_RVReportesU ON RV_reportes(usuario)"))
        End If
        dt = sq.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='RV_Usuarios'")
        If dt.Rows.Count = 0 Then
            sSql = ""
            sSql += "CREATE TABLE IF NOT EXISTS RV_Usuarios("
            sSql += "usuario TEXT,"
            sSql += "nombre TEXT,"
            sSql += "password TEXT,"
            sSql += "activa INTEGER,"
            sSql += "usuario1 TEXT, "
            sSql += "usufecha DATE, "
            sSql += "usuhora TEXT, "
            sSql += "version INTEGER, "
            sSql += "adn TEXT, "
            sSql += "UIDD TEXT ) "
            logErrorFile(sq.SQLExec(sSql))
            logErrorFile(sq.SQLExec("CREATE INDEX IF NOT EXISTS idx_RV_UsuariosU ON RV_Usuarios(usuario)"))

        End If
        dt = sq.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='RV_image'")
        If dt.Rows.Count = 0 Then
            sSql = ""
            sSql += "CREATE TABLE IF NOT EXISTS RV_image("
            sSql += "usuario TEXT,"
            sSql += "image TEXT,"
            sSql += "usufecha DATE, "
            sSql += "usuhora TEXT, "
            sSql += "version INTEGER, "
            sSql += "UIDD TEXT ) "
            logErrorFile(sq.SQLExec(sSql))
            logErrorFile(sq.SQLExec("CREATE INDEX IF NOT EXISTS idx_RV_Image ON RV_image(usuario)"))
        End If
    End Sub

    ''' <summary>
    ''' Appends a timestamped line to Log_RVSincronizacion plus the current date as yyyyMMdd, so
    ''' each day gets its own file. A failed file write is ignored, and the message still goes to
    ''' the console.
    ''' </summary>
    Public Sub logErrorFile(sData As String)
        ' Revizamos el registro de log del dia
        sData += vbCrLf
        Dim log As Object = String.Format("{0}\Log_RVSincronizacion{1:yyyyMMdd}.txt", AppPAth, Now)
        Try
            File.AppendAllText(log, Now.ToString + " --- " + sData)
        Catch
        End Try
        Console.WriteLine(sData)
    End Sub

End Class
