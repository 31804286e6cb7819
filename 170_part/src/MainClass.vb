' Copies user accounts and their related settings from the central database to the database of
' each registered terminal, driven by pending 'usuarios' rows in terminaltareas. Main opens the
' central connection and calls RecuperaUsuarios. RecuperaUsuarios draws a new version number
' through TraeSiguiente, stamps the pending task rows with it, then calls EnviaUsuarios once per
' row of terminales and records each result in that row's status. EnviaUsuarios checks that the
' terminal has tasks, tests its connection and makes sure a linked server exists for it, then
' hands a four-part name prefix to EnviaUsuariosTerminal, which rewrites the terminal's tables.
' All of this runs through the one sql field on the central connection, so ConnectionString and
' AppPath must be set before Main.
Imports System.Data.SqlClient
Imports System.IO

Imports SQLCloudV24
Public Class MainClass
    ''' <summary>
    ''' Connection string for the central database; Main passes it to sql.SetConnection, so it must
    ''' be assigned before Main runs.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Shared query helper on the central database, used by every method here except actualizadb.
    ''' Terminal tables are reached through linked-server names written into the SQL text, not
    ''' through a second connection.
    ''' </summary>
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Base folder for the log; logFile writes into its Temp subfolder, which must already exist
    ''' because File.AppendAllText does not create folders and its failures are ignored.
    ''' </summary>
    Public AppPath As String = ""
    Dim sql_terminal As New SQLServerTools
    Dim gf As New GlobalFunctions

    ''' <summary>
    ''' RecuperaUsuarios catches its own exceptions, so this handler mainly covers SetConnection and
    ''' the first log write.
    ''' </summary>
    Public Sub Main()
        Try
            sql.SetConnection(ConnectionString)

            logFile("Inicia SERVICIODESCUENTOS")
            RecuperaUsuarios()

        Catch ex As Exception
            logFile("Error: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Runs one distribution pass. Every terminales row is processed even when earlier ones fail,
    ''' because each iteration has its own Try and writes either Ok. or the error text into that
    ''' terminal's status column.
    ''' </summary>
    Public Sub RecuperaUsuarios()
        Try
            Dim ret As String = ""
            ' Each terminal row also carries data_source, initial_catalog, user_id and password,
            ' which EnviaUsuarios uses to build the connection and the linked server.
            Dim dt As DataTable = sql.SQLTable("SELECT * FROM terminales")

            ' tipo is an nvarchar column, so the version is written and matched as a quoted
            ' literal. For example, if consec holds 41 for vUsuarios, nVersion is 42 and every
            ' 'usuarios' task, old or new, gets tipo '42'. Tasks left over from a failed earlier
            ' pass are therefore retried under the new number.
            Dim nVersion As Integer = TraeSiguiente("vUsuarios")
            logFile("Creando version: " & sql.SQLExec("UPDATE terminaltareas SET tipo = '" & nVersion & "' WHERE mensaje = 'usuarios'"))

            ' Tasks whose guid no longer matches a user in Usuarios drop to tipo '0'. Whenever
            ' nVersion is not 0, these rows fall outside the version filter, so no terminal
            ' receives them in this pass.
            Dim sSQL As String = "UPDATE terminaltareas SET "
            sSQL += "tipo = '0' "
            sSQL += " WHERE mensaje = 'usuarios' AND guid NOT IN (SELECT Usuario FROM Usuarios )"

            Console.WriteLine(sSQL)
            logFile("Creando version a cero: " & sql.SQLExec(sSQL))

            For Each rows As DataRow In dt.Rows
                Try
                    logFile("Terminal: " & rows("terminal"))
                    ' EnviaUsuarios reports only through its return text: a value starting with
                    ' Error: becomes the status, and anything else counts as success.
                    ret = EnviaUsuarios(rows, nVersion)
                    logFile(ret)
                    ' The same sql object also serves the queries inside EnviaUsuarios, so the
                    ' status update is built only after that call returns, beginning with Reset.
                    sql.Reset()
                    ' Quotes in the terminal name are doubled so the name can sit inside the WHERE
                    ' literal.
                    sql.CreateUpdate("terminales", "terminal = '" & Replace(rows("terminal") & "", "'", "''") & "'")
                    If ret.StartsWith("Error:") Then
                        logFile(ret)
                        sql.AddField("status", ret)
                    Else
                        sql.AddField("status", "Ok.")
                        ' ultimocontacto is set only on success, so it keeps the last time this
                        ' terminal was processed without error.
                        sql.AddField("ultimocontacto", Now.ToString("yyy-MM-dd HH:mm:ss"))
                    End If
                    sql.Exec()
                Catch ex As Exception
                    sql.Reset()
                    sql.CreateUpdate("terminales", "terminal = '" & Replace(rows("terminal") & "", "'", "''") & "'")
                    sql.AddField("status", "Error: " & ex.ToString)
                    sql.Exec()
                    logFile("Error: " & ex.ToString)
                End Try
            Next
            dt.Dispose()

        Catch ex As Exception
            logFile("Error al enviar los usuarios: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns Ok. or text starting with Error:. The task rows for this terminal and version are
    ''' deleted only after EnviaUsuariosTerminal reports success, so any failure leaves them in
    ''' place for the next pass.
    ''' </summary>
    Public Function EnviaUsuarios(terminal As DataRow, nVersion As Integer) As String
        Try
            Dim sSQL As String = ""

            ' Only existence matters here, hence TOP 1 with the terminal name in emisor. With no
            ' pending row, Ok. is returned at once, and the caller still records the terminal as
            ' contacted even though no connection was tried.
            Dim dtu As DataTable = sql.SQLTable("SELECT TOP 1 * FROM terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'usuarios' AND emisor = '" & cNull(terminal("terminal")).Replace("'", "''") & "' ")
            If dtu.Rows.Count = 0 Then
                Return "Ok."
            End If
            dtu.Dispose()
            ' The connection is built from the terminal row's own fields. The copy logged below
            ' leaves out the password.
            Dim sConn As String = "Data Source = " & terminal("data_source") & ";Initial Catalog=" & terminal("initial_catalog") & ";User ID=" & terminal("user_id") & ";Password=" & terminal("password") & ";Persist Security Info=True"
            logFile("Data Source = " & terminal("data_source") & ";Initial Catalog=" & terminal("initial_catalog") & ";User ID=" & terminal("user_id"))

            ' Opening and closing at once serves as a reachability and login check. If Open
            ' throws, the catch below returns Error: text, and no linked server or remote table is
            ' touched.
            Using conx As New SqlConnection(sConn)
                conx.Open()
                conx.Close()
                conx.Dispose()
            End Using

            Dim sBase As String
            ' The linked server is named after the terminal and is registered only when
            ' sys.servers has no entry with that name. An existing entry is reused as it stands.
            Dim dtx As DataTable = sql.SQLTable("SELECT 1 FROM sys.servers WHERE name = '" & cNull(terminal("terminal")).Replace("'", "''") & "'")
            If dtx.Rows.Count = 0 Then
                ' sp_addlinkedserver creates the entry with the SQLNCLI provider and data_source
                ' as its target. sp_addlinkedsrvlogin, with @useself false and no local login
                ' given, maps every local login to the terminal's user_id and password.
                logFile(sql.SQLExec("EXEC sp_addlinkedserver @server='" & cNull(terminal("terminal")).Replace("'", "''") & "', @srvproduct='', @provider='SQLNCLI', @datasrc='" & cNull(terminal("data_source")).Replace("'", "''") & "';"))
                logFile(sql.SQLExec("EXEC sp_addlinkedsrvlogin @rmtsrvname='" & cNull(terminal("terminal")).Replace("'", "''") & "', @useself='false',@rmtuser='" & cNull(terminal("user_id")).Replace("'", "''") & "',@rmtpassword='" & cNull(terminal("password")).Replace("'", "''") & "';"))
            End If
            dtx.Dispose()
            ' Brackets quote each part, and any ] inside a name is doubled. For example, terminal
            ' T1 with catalog Pos gives [T1].[Pos].dbo., so appending usuarios yields
            ' [T1].[Pos].dbo.usuarios on the linked server.
            sBase = "[" & cNull(terminal("terminal")).Replace("]", "]]") & "].[" & cNull(terminal("initial_catalog")).Replace("]", "]]") & "].dbo."
            ' The raw terminal value is passed on and is used inside EnviaUsuariosTerminal only to
            ' filter task rows by emisor.
            sSQL = EnviaUsuariosTerminal(sBase, terminal("terminal"), nVersion)
            If sSQL.StartsWith("Error:") Then
                Return sSQL
            Else
                ' Removes exactly the task rows this pass handled, matched by version, message and
                ' emisor.
                Call sql.SQLExec("DELETE FROM terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'usuarios' AND emisor = '" & cNull(terminal("terminal")).Replace("'", "''") & "' ")
                Return "Ok."
            End If
        Catch ex As Exception
            logFile("Error: Enviar los usuarios:" & ex.ToString)
            Return "Error: Enviar los usuarios:" & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Rewrites one terminal's user data through the linked-server prefix sBase, for the users
    ''' named in this terminal's task rows at version nVersion. Each statement runs on its own, and
    ''' the method returns at the first failed step. Tables handled earlier therefore stay changed
    ''' on the terminal, while the task rows are kept for another pass.
    ''' </summary>
    Public Function EnviaUsuariosTerminal(sBase As String, terminal As String, nVersion As String) As String
        Try
            ' Doubling quotes once here covers every literal below that embeds the terminal name.
            terminal = Replace(terminal, "'", "''")

            ' Subquery listing each distinct user guid to send. It is spliced into every DELETE
            ' and INSERT for the dependent tables, so all of them act on the same set of users.
            Dim usuariosdt As String = "(SELECT guid FROM terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'usuarios' AND emisor = '" & terminal & "' GROUP BY guid)"
            Dim sSQL As String = ""
            Dim ret As String = ""


            ' Users that already exist on the terminal are overwritten column by column from the
            ' central usuarios row. The inner join on p2 limits the update to usuario values
            ' present on both sides.
            sSQL = "UPDATE " & sBase & "usuarios SET "
            sSQL += "clave = p.clave, "
            sSQL += "nombre = p.nombre, "
            sSQL += "area = p.area, "
            sSQL += "Foto = p.Foto, "
            sSQL += "supervisor = p.supervisor, "
            sSQL += "activos = p.activos, "
            sSQL += "sacar = p.sacar, "
            sSQL += "opera = p.opera, "
            sSQL += "facturar = p.facturar, "
            sSQL += "cobrar = p.cobrar, "
            sSQL += "facturas = p.facturas, "
            sSQL += "devoluc = p.devoluc, "
            sSQL += "pagos = p.pagos, "
            sSQL += "cotiza = p.cotiza, "
            sSQL += "cobranza = p.cobranza, "
            sSQL += "camfecha = p.camfecha, "
            sSQL += "numpoliza = p.numpoliza, "
            sSQL += "periodos = p.periodos, "
            sSQL += "modificaprecio = p.modificaprecio, "
            sSQL += "existencia = p.existencia, "
            sSQL += "existsalidas = p.existsalidas, "
            sSQL += "gerenciales = p.gerenciales, "
            sSQL += "vendedor = p.vendedor, "
            sSQL += "surtirpedidos = p.surtirpedidos, "
            sSQL += "cobrador = p.cobrador, "
            sSQL += "idTeller = p.idTeller, "
            sSQL += "azureaccount = p.azureaccount, "
            sSQL += "cydaro = p.cydaro "
            sSQL += "FROM usuarios p INNER JOIN( SELECT distinct t.guid FROM terminaltareas t "
            sSQL += "WHERE tipo = '" & nVersion & "' AND mensaje = 'usuarios' AND emisor = '" & terminal & "') As t2 "
            sSQL += "ON p.usuario = t2.guid  "
            sSQL += "INNER JOIN " & sBase & "usuarios AS p2 ON p.usuario = p2.usuario  "
            Console.WriteLine(sSQL)

            ret = sql.SQLExec(sSQL)
            ' SQLExec's return text counts as success only when it equals Ok. exactly. Anything
            ' else is passed up with a label naming the step.
            If ret <> "Ok." Then
                Return "Error: usuario Update " & ret
            End If

            ' New users are the central rows in the task set with no matching usuario on the
            ' terminal. The GROUP BY over every selected column collapses the identical rows
            ' produced when one guid has several task rows, so each user is inserted once.
            sSQL = "INSERT INTO " & sBase & "usuarios( "
            sSQL += "usuario, "
            sSQL += "clave, "
            sSQL += "nombre, "
            sSQL += "area, "
            sSQL += "Foto, "
            sSQL += "supervisor, "
            sSQL += "activos, "
            sSQL += "sacar, "
            sSQL += "opera, "
            sSQL += "facturar, "
            sSQL += "cobrar, "
            sSQL += "facturas, "
            sSQL += "devoluc, "
            sSQL += "pagos, "
            sSQL += "cotiza, "
            sSQL += "cobranza, "
            sSQL += "camfecha, "
            sSQL += "numpoliza, "
            sSQL += "periodos, "
            sSQL += "modificaprecio, "
            sSQL += "existencia, "
            sSQL += "existsalidas, "
            sSQL += "gerenciales, "
            sSQL += "vendedor, "
            sSQL += "surtirpedidos, "
            sSQL += "cobrador, "
            sSQL += "idTeller, "
            sSQL += "azureaccount, "
            sSQL += "cydaro) "
            sSQL += "SELECT "
            sSQL += "p.usuario, "
            sSQL += "p.clave, "
            sSQL += "p.nombre, "
            sSQL += "p.area, "
            sSQL += "p.Foto, "
            sSQL += "p.supervisor, "
            sSQL += "p.activos, "
            sSQL += "p.sacar, "
            sSQL += "p.opera, "
            sSQL += "p.facturar, "
            sSQL += "p.cobrar, "
            sSQL += "p.facturas, "
            sSQL += "p.devoluc, "
            sSQL += "p.pagos, "
            sSQL += "p.cotiza, "
            sSQL += "p.cobranza, "
            sSQL += "p.camfecha, "
            sSQL += "p.numpoliza, "
            sSQL += "p.periodos, "
            sSQL += "p.modificaprecio, "
            sSQL += "p.existencia, "
            sSQL += "p.existsalidas, "
            sSQL += "p.gerenciales, "
            sSQL += "p.vendedor, "
            sSQL += "p.surtirpedidos, "
            sSQL += "p.cobrador, "
            sSQL += "p.idTeller, "
            sSQL += "p.azureaccount, "
            sSQL += "p.cydaro "
            sSQL += "FROM usuarios p INNER JOIN terminaltareas t ON p.usuario = t.guid  "
            sSQL += "WHERE t.tipo = '" & nVersion & "' AND t.mensaje = 'usuarios' AND t.emisor = '" & terminal & "' "
            sSQL += "AND NOT EXISTS (SELECT 1 FROM " & sBase & "usuarios p1 WHERE  p1.usuario = p.usuario ) "
            sSQL += "GROUP BY "
            sSQL += "p.usuario, "
            sSQL += "p.clave, "
            sSQL += "p.nombre, "
            sSQL += "p.area, "
            sSQL += "p.Foto, "
            sSQL += "p.supervisor, "
            sSQL += "p.activos, "
            sSQL += "p.sacar, "
            sSQL += "p.opera, "
            sSQL += "p.facturar, "
            sSQL += "p.cobrar, "
            sSQL += "p.facturas, "
            sSQL += "p.devoluc, "
            sSQL += "p.pagos, "
            sSQL += "p.cotiza, "
            sSQL += "p.cobranza, "
            sSQL += "p.camfecha, "
            sSQL += "p.numpoliza, "
            sSQL += "p.periodos, "
            sSQL += "p.modificaprecio, "
            sSQL += "p.existencia, "
            sSQL += "p.existsalidas, "
            sSQL += "p.gerenciales, "
            sSQL += "p.vendedor, "
            sSQL += "p.surtirpedidos, "
            sSQL += "p.cobrador, "
            sSQL += "p.idTeller, "
            sSQL += "p.azureaccount, "
            sSQL += "p.cydaro "
            Console.WriteLine(sSQL)
            ret = sql.SQLExec(sSQL)
            If ret = "Ok." Then
            Else
                Return "Error: usuarios Insert " & ret
            End If

            ' Dependent tables follow a delete-then-copy pattern: the terminal's rows for the
            ' users in the set are removed and the central rows are inserted again, so rows
            ' removed centrally also disappear remotely. Only the INSERT result is checked.
            sql.SQLExec("DELETE FROM " & sBase & "barras WHERE usuario IN " & usuariosdt)
            sSQL = "INSERT INTO " & sBase & "barras( "
            sSQL += "barra, "
            sSQL += "descripcion, "
            sSQL += "usuario, "
            sSQL += "activa, "
            sSQL += "orden, "
            sSQL += "ordenTemporal, "
            sSQL += "expand, "
            sSQL += "abierta, "
            sSQL += "usuUsuario, "
            sSQL += "usufecha, "
            sSQL += "usuhora) "
            sSQL += "SELECT "
            sSQL += "l.barra, "
            sSQL += "l.descripcion, "
            sSQL += "l.usuario, "
            sSQL += "l.activa, "
            sSQL += "l.orden, "
            sSQL += "l.ordenTemporal, "
            sSQL += "l.expand, "
            sSQL += "l.abierta, "
            sSQL += "l.usuUsuario, "
            sSQL += "l.usufecha, "
            sSQL += "l.usuhora "
            sSQL += "FROM barras l "
            sSQL += "WHERE l.usuario IN  " & usuariosdt
            Console.WriteLine(sSQL)
            ret = sql.SQLExec(sSQL)
            If ret = "Ok." Then
            Else
                Return "Error: barras Insert " & ret
            End If

            ' opcionesbarra follows the same pattern, as do usurep, usuventas, derechos,
            ' usuariosfoto and usuarioshuella below. Each table is finished before the next
            ' begins, in this fixed order.
            sql.SQLExec("DELETE FROM " & sBase & "opcionesbarra WHERE usuario IN " & usuariosdt)
            sSQL = "INSERT INTO " & sBase & "opcionesbarra( "
            sSQL += "opcion, "
            sSQL += "usuario, "
            sSQL += "descripcion, "
            sSQL += "barra, "
            sSQL += "barraTemporal, "
            sSQL += "activa, "
            sSQL += "imagen, "
            sSQL += "orden, "
            sSQL += "ordenTemporal, "
            sSQL += "tipoDeObjeto, "
            sSQL += "objetoAEjecutar, "
            sSQL += "modal, "
            sSQL += "usuUsuario, "
            sSQL += "usufecha, "
            sSQL += "usuhora) "
            sSQL += "SELECT "
            sSQL += "l.opcion, "
            sSQL += "l.usuario, "
            sSQL += "l.descripcion, "
            sSQL += "l.barra, "
            sSQL += "l.barraTemporal, "
            sSQL += "l.activa, "
            sSQL += "l.imagen, "
            sSQL += "l.orden, "
            sSQL += "l.ordenTemporal, "
            sSQL += "l.tipoDeObjeto, "
            sSQL += "l.objetoAEjecutar, "
            sSQL += "l.modal, "
            sSQL += "l.usuUsuario, "
            sSQL += "l.usufecha, "
            sSQL += "l.usuhora "
            sSQL += "FROM opcionesbarra l "
            sSQL += "WHERE l.usuario IN  " & usuariosdt
            Console.WriteLine(sSQL)
            ret = sql.SQLExec(sSQL)
            If ret = "Ok." Then
            Else
                Return "Error: opcionesbarras Insert " & ret
            End If

            sql.SQLExec("DELETE FROM " & sBase & "usurep WHERE usuario IN " & usuariosdt)
            sSQL = "INSERT INTO " & sBase & "usurep( "
            sSQL += "formato, "
            sSQL += "usuario, "
            sSQL += "descrip, "
            sSQL += "grupo) "
            sSQL += "SELECT "
            sSQL += "l.formato, "
            sSQL += "l.usuario, "
            sSQL += "l.descrip, "
            sSQL += "l.grupo "
            sSQL += "FROM usurep l "
            sSQL += "WHERE l.usuario IN  " & usuariosdt
            Console.WriteLine(sSQL)
            ret = sql.SQLExec(sSQL)
            If ret = "Ok." Then
            Else
                Return "Error: usurep Insert " & ret
            End If

            sql.SQLExec("DELETE FROM " & sBase & "usuventas WHERE usuario IN " & usuariosdt)
            sSQL = "INSERT INTO " & sBase & "usuventas( "
            sSQL += "usuario, "
            sSQL += "precio, "
            sSQL += "almacen, "
            sSQL += "vendedor, "
            sSQL += "descuento, "
            sSQL += "existencia, "
            sSQL += "altaclientes, "
            sSQL += "altavendedor, "
            sSQL += "altaAlmacen, "
            sSQL += "AltaMoneda, "
            sSQL += "AltaArticulo, "
            sSQL += "CancelarVenta, "
            sSQL += "CorteX, "
            sSQL += "CorteZ, "
            sSQL += "Devolucion, "
            sSQL += "DevPunto, "
            sSQL += "CambioPrecios) "
            sSQL += "SELECT "
            sSQL += "l.usuario, "
            sSQL += "l.precio, "
            sSQL += "l.almacen, "
            sSQL += "l.vendedor, "
            sSQL += "l.descuento, "
            sSQL += "l.existencia, "
            sSQL += "l.altaclientes, "
            sSQL += "l.altavendedor, "
            sSQL += "l.altaAlmacen, "
            sSQL += "l.AltaMoneda, "
            sSQL += "l.AltaArticulo, "
            sSQL += "l.CancelarVenta, "
            sSQL += "l.CorteX, "
            sSQL += "l.CorteZ, "
            sSQL += "l.Devolucion, "
            sSQL += "l.DevPunto, "
            sSQL += "l.CambioPrecios "
            sSQL += "FROM usuventas l "
            sSQL += "WHERE l.usuario IN  " & usuariosdt
            Console.WriteLine(sSQL)
            ret = sql.SQLExec(sSQL)
            If ret = "Ok." Then
            Else
                Return "Error: usuventas Insert " & ret
            End If

            sql.SQLExec("DELETE FROM " & sBase & "derechos WHERE usuario IN " & usuariosdt)
            sSQL = "INSERT INTO " & sBase & "derechos( "
            sSQL += "USUARIO, "
            sSQL += "ID, "
            sSQL += "LLAVE, "
            sSQL += "TEXTO, "
            sSQL += "PARENT, "
            sSQL += "PERMISO, "
            sSQL += "TIPO, "
            sSQL += "PADRE ) "
            sSQL += "SELECT "
            sSQL += "l.USUARIO, "
            sSQL += "l.ID, "
            sSQL += "l.LLAVE, "
            sSQL += "l.TEXTO, "
            sSQL += "l.PARENT, "
            sSQL += "l.PERMISO, "
            sSQL += "l.TIPO, "
            sSQL += "l.PADRE "
            sSQL += "FROM derechos l "
            sSQL += "WHERE l.usuario IN  " & usuariosdt
            Console.WriteLine(sSQL)
            ret = sql.SQLExec(sSQL)
            If ret = "Ok." Then
            Else
                Return "Error: derechos Insert " & ret
            End If

            sql.SQLExec("DELETE FROM " & sBase & "usuariosfoto WHERE usuario IN " & usuariosdt)
            sSQL = "INSERT INTO " & sBase & "usuariosfoto( "
            sSQL += "USUARIO, "
            sSQL += "foto ) "
            sSQL += "SELECT "
            sSQL += "l.USUARIO, "
            sSQL += "l.foto "
            sSQL += "FROM usuariosfoto l "
            sSQL += "WHERE l.usuario IN  " & usuariosdt
            Console.WriteLine(sSQL)
            ret = sql.SQLExec(sSQL)
            If ret = "Ok." Then
            Else
                Return "Error: usuariosfoto Insert " & ret
            End If

            sql.SQLExec("DELETE FROM " & sBase & "usuarioshuella WHERE usuario IN " & usuariosdt)
            sSQL = "INSERT INTO " & sBase & "usuarioshuella( "
            sSQL += "usuario, "
            sSQL += "huella, "
            sSQL += "dedo) "
            sSQL += "SELECT "
            sSQL += "l.usuario, "
            sSQL += "l.huella, "
            sSQL += "l.dedo "
            sSQL += "FROM usuarioshuella l "
            sSQL += "WHERE l.usuario IN  " & usuariosdt
            Console.WriteLine(sSQL)
            ret = sql.SQLExec(sSQL)
            If ret = "Ok." Then
            Else
                Return "Error: usuarioshuella Insert " & ret
            End If

            ' This point is reached only when every step above returned Ok., which tells
            ' EnviaUsuarios to delete the task rows.
            Return "Ok."
        Catch ex As Exception
            logFile("Error: " & ex.ToString)
            Return "Error: " & ex.ToString
        End Try
    End Function


    ''' <summary>
    ''' Returns the next number for sDato from table consec, or 1 when sDato has no row yet. The new
    ''' value is written back to consec where it was read.
    ''' </summary>
    Public Function TraeSiguiente(sDato As String) As Integer
        Dim nConsec As Integer = 0


        Try
            sDato = Replace(sDato, "'", "''")
            Dim dt As DataTable = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" & sDato & "'")
            If dt.Rows.Count > 0 Then

                nConsec = dt.Rows(0)("consec") + 1
                sql.SQLExec("UPDATE consec SET consec = " & nConsec & " WHERE dato = '" & sDato & "'")
                Return nConsec

            Else
                sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & sDato & "')")
                Return 1
            End If
        Catch ex As Exception
            ' Any exception, including a failed read of consec, is raised to the caller, so no
            ' version is returned.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Converts a field value to trimmed text for SQL literals and names. A Nothing argument makes
    ''' ToString throw, which is caught and yields an empty string.
    ''' </summary>
    Public Function cNull(dato As Object) As String

        Try
            Return dato.ToString.Trim
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Appends one timestamped line to the day's log file under AppPath\Temp and echoes the same
    ''' line to the console.
    ''' </summary>
    Public Sub logFile(sData As String)
        sData = sData & vbCrLf

        ' The file name carries its date as yyyyMMdd, so each day gets its own file. Each call
        ' deletes only the file dated exactly ten days earlier, if that file is present.
        Dim fileold As Object = String.Format("{0}\Temp\Concentrador_Cuentas{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10))
        If File.Exists(fileold) Then
            File.Delete(fileold)
        End If

        Dim fileName As Object = String.Format("{0}\Temp\Concentrador_Cuentas{1:yyyyMMdd}.txt", AppPath, Now)

        ' Write failures, such as a missing Temp folder or a locked file, are swallowed so that
        ' logging never stops processing. The console line below is written in every case.
        Try
            File.AppendAllText(fileName, Now.ToString & " --- " & sData)
        Catch ex As Exception

        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub

    ''' <summary>
    ''' Brings a database up to the schema this class expects, using a local SQLServerTools on conn
    ''' rather than the shared sql field. Each guarded statement is skipped where its column, table
    ''' or index already exists, and each result text is printed to the console.
    ''' </summary>
    Private Sub actualizadb(conn As String)
        Dim sSQL As String
        Dim sql As SQLServerTools
        Try
            sql = New SQLServerTools
            sql.SetConnection(conn)

            sSQL = "IF NOT EXISTS("
            sSQL += "SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'usuarios' AND COLUMN_NAME = 'bloqueado')"
            ' Adding a NOT NULL column to a table that already has rows is accepted here because
            ' DEFAULT(0) fills the existing rows.
            sSQL += "ALTER TABLE usuarios ADD bloqueado INT NOT NULL DEFAULT(0)"
            Console.WriteLine(sql.SQLExec(sSQL))

            sSQL = "IF NOT EXISTS("
            sSQL += "SELECT * FROM sys.Tables WHERE NAME = N'usuariosHistClave' AND Type = 'U')"
            sSQL += "CREATE TABLE usuariosHistClave("
            sSQL += vbTab & "consec int identity(1,1),"
            sSQL += vbTab & "usuario nvarchar(50),"
            sSQL += vbTab & "clave nvarchar(50),"
            sSQL += vbTab & "fechaInicio date,"
            sSQL += vbTab & "fechaFin date,"
            sSQL += vbTab & "usuUsuario nvarchar(50),"
            sSQL += vbTab & "usufecha date,"
            sSQL += vbTab & "usuhora nvarchar(10),"
            sSQL += vbTab & "uidd nvarchar(36) not null default(newid())"
            sSQL += ")"
            Console.WriteLine(sql.SQLExec(sSQL))

            sSQL = "IF NOT EXISTS("
            sSQL += "SELECT * FROM sys.Tables WHERE NAME = N'usuariosIntentos' AND Type = 'U')"
            sSQL += "CREATE TABLE usuariosIntentos("
            sSQL += vbTab & "usuario nvarchar(50),"
            sSQL += vbTab & "estacion nvarchar(50),"
            sSQL += vbTab & "intento int"
            sSQL += ")"
            Console.WriteLine(sql.SQLExec(sSQL))

            ' The index named idx_usuario_intento is placed on usuariosHistClave(usuario), and its
            ' existence check looks at that same table.
            sSQL = "IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'idx_usuario_intento' AND object_id = OBJECT_ID('usuariosHistClave'))"
            sSQL += "CREATE NONCLUSTERED INDEX [idx_usuario_intento] ON [dbo].[usuariosHistClave] (usuario)"
            Console.WriteLine(sql.SQLExec(sSQL))

            sSQL = "IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'idx_usuariosIntentos_Estacion' AND object_id = OBJECT_ID('usuariosIntentos'))"
            sSQL += "CREATE NONCLUSTERED INDEX [idx_usuariosIntentos_Estacion] ON [dbo].[usuariosIntentos] (estacion)"
            Console.WriteLine(sql.SQLExec(sSQL))

            sSQL = "IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'idx_usuariosIntentos_usuario' AND object_id = OBJECT_ID('usuariosIntentos'))"
            sSQL += "CREATE NONCLUSTERED INDEX [idx_usuariosIntentos_usuario] ON [dbo].[usuariosIntentos] (usuario)"
            Console.WriteLine(sql.SQLExec(sSQL))

            sSQL = "IF NOT EXISTS("
            sSQL += "SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'usuarios' AND COLUMN_NAME = 'Usufecha')"
            sSQL += "ALTER TABLE usuarios ADD Usufecha date"
            Console.WriteLine(sql.SQLExec(sSQL))

            sSQL = "IF NOT EXISTS("
            sSQL += "SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'usuarios' AND COLUMN_NAME = 'usuhora')"
            sSQL += "ALTER TABLE usuarios ADD usuhora nvarchar(10)"
            Console.WriteLine(sql.SQLExec(sSQL))

            sSQL = "IF NOT EXISTS("
            sSQL += "SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'usuarios' AND COLUMN_NAME = 'usuUsuario')"
            sSQL += "ALTER TABLE usuarios ADD usuUsuario nvarchar(50)"
            Console.WriteLine(sql.SQLExec(sSQL))
            ' Backfills usufecha after the column is certain to exist. It uses today's date as
            ' yyyyMMdd text, which SQL Server reads as a date regardless of language settings.
            sql.SQLExec("UPDATE usuarios SET usufecha = '" & Now.ToString("yyyyMMdd") & "' WHERE usufecha IS NULL")


            sSQL = "IF NOT EXISTS("
            sSQL += "SELECT * FROM sys.Tables WHERE NAME = N'terminaltareas' AND Type = 'U')"
            ' terminaltareas stores tipo as nvarchar(20), which is why the version number is
            ' compared as a quoted string elsewhere. emisor and guid each hold up to 38
            ' characters.
            sSQL += "CREATE TABLE [dbo].[terminaltareas]("
            sSQL += "[ID] [int] IDENTITY(1,1) NOT NULL,"
            sSQL += "[mensaje] [nvarchar](max) NULL,"
            sSQL += "[tipo] [nvarchar](20) NULL,"
            sSQL += "[emisor] [nvarchar](38) NULL,"
            sSQL += "[guid] [nvarchar](38) NULL,"
            sSQL += "[status] [nvarchar](MAX) NULL,"
            sSQL += "[ultimocontacto] [nvarchar](50) NULL,"
            sSQL += "CONSTRAINT [PK_terminaltareas] PRIMARY KEY CLUSTERED"
            sSQL += "("
            sSQL += "[ID] ASC"
            sSQL += ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]"
            sSQL += ") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            Console.WriteLine(sql.SQLExec(sSQL))

            'FIN DE RUTINA
        Catch ex As Exception
            Console.WriteLine("Error al actualizar la base de datos: " & ex.ToString)
        End Try

    End Sub

End Class
