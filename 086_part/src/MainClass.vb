' Copies customer data from each terminal database listed in the local terminales table into the
' local database, and records each terminal's result back in that table. Main sets the connection
' and calls EnviaClientes. EnviaClientes takes one new version number per run and calls
' EnviaCliente for each terminal. EnviaCliente reaches the terminal's tables through a linked
' server, stamps its pending 'clientes' tasks with the version, and then runs salvaTipo,
' SalvaVendedor, SalvaCobrador, SalvaZona and SalvaCliente in that order, stopping at the first
' "Error:" result. Steps report "Ok." or an "Error:" text, and every query runs through the one
' shared sql object.
Imports SQLCloudV24
Imports System.Data.SqlClient

Public Class MainClass
    ''' <summary>
    ''' The caller must set this before calling Main, which passes it once to the shared helper.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Every query in the class goes through this one instance, including the
    ''' Reset/CreateUpdate/AddField/Exec sequence in EnviaClientes. Methods of a single MainClass
    ''' object therefore have to run one at a time.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' Root folder for the daily log files, which logFile writes under AppPath\Temp. Nothing here
    ''' creates that folder.
    ''' </summary>
    Public AppPath As String = ""

    ''' <summary>
    ''' Entry point. Exceptions raised outside EnviaClientes's own handlers, such as one from
    ''' SetConnection, are caught here and logged.
    ''' </summary>
    Public Sub Main()
        Try
            ' Must run before any other call, because every query in the class uses the shared
            ' helper.
            sql.SetConnection(ConnectionString)
            logFile("Inicia SERVICIOCLIENTES")
            EnviaClientes()
            logFile("Fin SERVICIOCLIENTES")
        Catch ex As Exception
            logFile("Error: " & ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Reads the counter stored for sDato in table consec, adds one, writes it back and returns it.
    ''' If no row exists yet, it inserts 1 and returns 1. Example: a stored value of 41 becomes 42,
    ''' and the method returns 42. Any exception returns 0, and callers treat 0 as failure because
    ''' successful results start at 1.
    ''' </summary>
    Public Function TraeSiguiente(ByVal sDato As String) As Integer
        Dim nConsec As Integer = 0
        Try
            Dim dt As DataTable = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" & sDato & "'")
            If dt.Rows.Count > 0 Then
                ' The stored value is late-bound from the row and has 1 added before it is written
                ' back.
                nConsec = dt.Rows(0)("consec") + 1
                sql.SQLExec("UPDATE consec SET consec = " & nConsec & " WHERE dato = '" & sDato & "'")
                Return nConsec
            Else
                sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & sDato & "')")
                Return 1
            End If
        Catch ex As Exception
            ' 0 can't be a real counter value here, so it serves as the failure signal for
            ' EnviaClientes.
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' One version number is drawn per run and shared by every terminal. Each terminal has its own
    ''' Try block, so an exception for one terminal is written to its status row and the loop
    ''' continues. The terminal's status is set to the error text, or to "Ok." plus a contact time.
    ''' </summary>
    Public Sub EnviaClientes()
        Try
            Dim sResult As String = ""
            logFile("Buscando clientes a enviar")
            ' Every terminal in this run stamps its tasks with this same number, which is how
            ' EnviaCliente later selects, copies and deletes exactly the tasks it claimed.
            Dim nVersion As Integer = TraeSiguiente("vClientes2")
            If nVersion = 0 Then
                logFile("Error: no se pudo obtener la version de clientes")
                Return
            End If
            ' Each row supplies the terminal, data_source, initial_catalog, user_id and password
            ' columns that EnviaCliente reads.
            Dim terminales = sql.SQLTable("SELECT * FROM terminales")
            Dim row As DataRow
            For Each row In terminales.Rows
                Try
                    logFile("Terminal: " & row("terminal"))
                    sResult = EnviaCliente(row, nVersion)
                    logFile(sResult)
                    ' Clears the helper's pending update before a new one is built for this
                    ' terminal. The sequence is CreateUpdate with a table and condition, AddField
                    ' per column, then Exec.
                    sql.Reset()
                    ' The terminal key is quoted with SqlTexto, so a name such as a'b is written
                    ' as a''b inside the literal.
                    sql.CreateUpdate("terminales", "terminal = '" & SqlTexto(Convert.ToString(row("terminal"))) & "'")
                    ' Step results use the "Error:" prefix as their failure marker, so the full
                    ' error text is stored as the status.
                    If sResult.StartsWith("Error:") Then
                        sql.AddField("status", sResult)
                    Else
                        sql.AddField("status", "Ok.")
                        ' This is set only on success, so the column keeps the time of the last
                        ' successful sync even after later failures.
                        sql.AddField("ultimocontacto", Now.ToString("yyy-MM-dd HH:mm:ss"))
                    End If
                    sql.Exec()
                Catch ex As Exception
                    ' Records the exception on the terminal's status row. If this second update
                    ' throws as well, the exception leaves the loop and reaches the outer handler,
                    ' and the terminals after this one are not processed in this run.
                    sql.Reset()
                    sql.CreateUpdate("terminales", "terminal = '" & SqlTexto(Convert.ToString(row("terminal"))) & "'")
                    sql.AddField("status", "Error: " & ex.ToString())
                    sql.Exec()
                    logFile("Error: " & ex.ToString())
                End Try
            Next
            ' Disposed only when the loop finishes. If an exception reaches the outer handler,
            ' this line is skipped.
            terminales.Dispose()
        Catch ex As Exception
            logFile("Error al enviar clientes: " & ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Returns "Ok." or a string starting with "Error:". It checks the terminal is reachable,
    ''' ensures a linked server named after the terminal, stamps the terminal's 'clientes' tasks
    ''' with nVersion, copies lookup tables and then the clients, and deletes the stamped tasks only
    ''' when every step succeeds.
    ''' </summary>
    Public Function EnviaCliente(ByVal terminal As DataRow, ByVal nVersion As Integer) As String
        Try
            Dim sResult As String = ""
            ' Values are passed through cNull, so they are trimmed, and a null or DBNull field
            ' becomes an empty string.
            Dim constr As String = "Data Source = " & cNull(terminal("data_source")) & ";Initial Catalog=" & cNull(terminal("initial_catalog")) & ";User ID=" & cNull(terminal("user_id")) & ";Password=" & cNull(terminal("password")) & ";Persist Security Info=True"
            Using testConnection As New System.Data.SqlClient.SqlConnection(constr)
                ' Opening and closing a direct connection tests the address and credentials. On
                ' failure an exception jumps to the Catch, so no linked-server work is attempted
                ' for an unreachable terminal.
                testConnection.Open()
                testConnection.Close()
                testConnection.Dispose()
            End Using

            ' Si no existe el servidor, hay que crearlo
            Dim dtserver As DataTable = sql.SQLTable("SELECT 1 FROM sys.servers WHERE name = '" & SqlTexto(cNull(terminal("terminal"))) & "'")
            ' The linked server is created only when none with the terminal's name exists. Later
            ' changes to data_source or credentials in terminales don't alter a linked server that
            ' is already there.
            If dtserver.Rows.Count = 0 Then
                ' sp_addlinkedserver and sp_addlinkedsrvlogin are SQL Server system procedures.
                ' Their SQLExec results are only logged and are not checked.
                Me.logFile(sql.SQLExec("EXEC sp_addlinkedserver @server='" & SqlTexto(cNull(terminal("terminal"))) & "', @srvproduct='', @provider='SQLNCLI', @datasrc='" & SqlTexto(cNull(terminal("data_source"))) & "';"))
                Me.logFile(sql.SQLExec("EXEC sp_addlinkedsrvlogin @rmtsrvname='" & SqlTexto(cNull(terminal("terminal"))) & "', @useself='false',@rmtuser='" & SqlTexto(cNull(terminal("user_id"))) & "',@rmtpassword='" & SqlTexto(cNull(terminal("password"))) & "';"))
            End If
            dtserver.Dispose()

            ' Four-part name prefix for the terminal's tables. For example, terminal T1 and
            ' catalog Ventas give [T1].[Ventas].dbo. SqlNombre doubles any ] so a name containing
            ' it stays inside its brackets.
            Dim sBase As String = "[" & SqlNombre(cNull(terminal("terminal"))) & "].[" & SqlNombre(cNull(terminal("initial_catalog"))) & "].dbo."
            ' Stamps every 'clientes' task on the terminal, including those left by earlier failed
            ' runs, so unfinished work is picked up again under the new number.
            Me.logFile("Creando version: " & sql.SQLExec("UPDATE " & sBase & "terminaltareas SET tipo = '" & nVersion & "' WHERE mensaje = 'clientes'"))
            ' Tasks whose guid has no row in the terminal's clients table are set back to '0'.
            ' This keeps them out of the copy and out of the final delete, and the next run stamps
            ' them again.
            Dim sTxt As String = "UPDATE " & sBase & "terminaltareas SET "
            sTxt &= "tipo = '0' "
            sTxt &= " WHERE mensaje = 'clientes' AND guid NOT IN (SELECT cliente FROM " & sBase & "clients )"
            Console.WriteLine(sTxt)
            logFile("Creando version a cero: " & sql.SQLExec(sTxt))

            ' If no stamped task remains, nothing is copied and the terminal is reported as "Ok.".
            Dim temp = sql.SQLTable("SELECT TOP 1 * FROM " & sBase & "terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'clientes' ")
            ' Si no habia datos que no haga estas tareas
            If temp.Rows.Count = 0 Then
                Return "Ok."
            End If
            temp.Dispose()

            ' Lookup tables are copied before clients, whose rows carry tipo, vend, cobrador and
            ' zona values. Each step's error text is returned unchanged, and the steps after it
            ' are skipped.
            sResult = salvaTipo(sBase)
            If sResult.StartsWith("Error:") Then
                Return sResult
            End If

            sResult = SalvaVendedor(sBase)
            If sResult.StartsWith("Error:") Then
                Return sResult
            End If

            sResult = SalvaCobrador(sBase)
            If sResult.StartsWith("Error:") Then
                Return sResult
            End If

            sResult = SalvaZona(sBase)
            If sResult.StartsWith("Error:") Then
                Return sResult
            End If

            ' The terminal name is passed through but is not used by SalvaCliente's queries.
            sResult = SalvaCliente(sBase, nVersion, cNull(terminal("terminal")))
            If sResult.StartsWith("Error:") Then
                Return sResult
            End If

            ' Stamped tasks are removed only after every copy step has returned without an
            ' "Error:" result. Any earlier return leaves them in place for the next run. The
            ' result of this delete is written to the console and a failure is returned as an error.
            sResult = sql.SQLExec("DELETE FROM " & sBase & "terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'clientes' ")
            ' The result is written only to the console. A failure is also returned as an "Error:"
            ' string, which EnviaClientes stores as the terminal status.
            Console.WriteLine(sResult)
            If (sResult <> "Ok.") Then
                Return "Error: terminaltareas Delete " & sResult
            End If

            ' Reached only when every copy step and the task delete returned "Ok.".
            Return "Ok."

        Catch ex As Exception
            ' Also catches a failure of the direct connection test, so an unreachable terminal
            ' shows this message in its status.
            logFile("Error al enviar por los métodos clientes: " & ex.ToString())
            Return "Error: al enviar por los métodos clientes: " & ex.ToString()
        End Try

    End Function
    ''' <summary>
    ''' Brings the local tipos table in line with the terminal's copy in two statements. The first
    ''' overwrites local rows whose tipo also exists remotely, and the second inserts remote rows
    ''' missing locally. Local-only rows are left alone, and the whole table is copied whatever the
    ''' tasks say.
    ''' </summary>
    Public Function salvaTipo(ByVal sBase As String) As String
        Try
            Dim sResult As String = ""
            Dim sSql As String

            sSql = "UPDATE tipos SET "
            sSql &= "descrip = l2.descrip, "
            sSql &= "usuario = l2.usuario, "
            sSql &= "usufecha = l2.usufecha, "
            sSql &= "usuhora = l2.usuhora "
            ' The remote table is aliased l2, and the local tipos joined as l is the table being
            ' updated.
            sSql &= "FROM " & sBase & "tipos l2 INNER JOIN tipos l "
            sSql &= "ON l2.tipo = l.tipo "
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: Tipo Update " & sResult
            End If
            ' No column list is given, so this relies on the local tipos having exactly these five
            ' columns in this order.
            sSql = "INSERT INTO tipos "
            sSql &= "SELECT "
            sSql &= "l.tipo, "
            sSql &= "l.descrip, "
            sSql &= "l.usuario, "
            sSql &= "l.usufecha, "
            sSql &= "l.usuhora "
            sSql &= "FROM " & sBase & "tipos l "
            ' The unqualified tipo outside the subquery is the remote l.tipo, and the one inside
            ' it is the local column.
            sSql &= "WHERE tipo NOT IN (SELECT tipo FROM tipos) "
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: Tipo Insert " & sResult
            End If
            Return "Ok."
        Catch ex As Exception
            logFile("Error: en tipo " & ex.ToString())
            Return "Error: en tipo " & ex.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Same update-then-insert pattern as salvaTipo, for the vends table. Both statements name
    ''' their columns, so column order in the tables does not matter.
    ''' </summary>
    Public Function SalvaVendedor(ByVal sBase As String) As String
        Try
            Dim sResult As String = ""
            Dim sSql As String

            sSql = "UPDATE vends SET "
            sSql &= "nombre = v.nombre, "
            sSql &= "comision = v.comision, "
            sSql &= "usuario = v.usuario, "
            sSql &= "usufecha = v.usufecha, "
            sSql &= "usuhora = v.usuhora, "
            sSql &= "Activo = v.Activo, "
            sSql &= "foraneo = v.foraneo "
            sSql &= "FROM " & sBase & "vends v INNER JOIN vends l "
            sSql &= "ON v.vend = l.vend "
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: Tipo Update " & sResult
            End If
            sSql = "INSERT INTO vends ("
            sSql &= "vend, "
            sSql &= "nombre, "
            sSql &= "comision, "
            sSql &= "usuario, "
            sSql &= "usufecha, "
            sSql &= "usuhora, "
            sSql &= "Activo, "
            sSql &= "foraneo "
            sSql &= ")"
            sSql &= "SELECT "
            sSql &= "l.vend, "
            sSql &= "l.nombre, "
            sSql &= "l.comision, "
            sSql &= "l.usuario, "
            sSql &= "l.usufecha, "
            sSql &= "l.usuhora, "
            sSql &= "l.Activo, "
            sSql &= "l.foraneo "
            sSql &= "FROM " & sBase & "vends l "
            ' Inserts only vend keys that are still absent locally after the update, so running
            ' the step twice adds nothing new.
            sSql &= "WHERE l.vend NOT IN (SELECT vend FROM vends) "
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: Tipo Insert " & sResult
            End If
            Return "Ok."
        Catch ex As Exception
            logFile("Error: en vends " & ex.ToString())
            Return "Error: en vends " & ex.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Same update-then-insert pattern for the cobrad table, keyed on cobrador, with explicit
    ''' column lists.
    ''' </summary>
    Public Function SalvaCobrador(ByVal sBase As String) As String
        Try
            Dim sResult As String = ""
            Dim sSql As String

            sSql = "UPDATE cobrad SET "
            sSql &= "nombre = c.nombre, "
            sSql &= "comision = c.comision, "
            sSql &= "usuario = c.usuario, "
            sSql &= "usufecha = c.usufecha, "
            sSql &= "usuhora = c.usuhora "
            sSql &= "FROM " & sBase & "cobrad c INNER JOIN cobrad l "
            sSql &= "ON c.cobrador = l.cobrador "
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: cobrad Update " & sResult
            End If
            sSql = "INSERT INTO cobrad ("
            sSql &= "cobrador, "
            sSql &= "nombre, "
            sSql &= "comision, "
            sSql &= "usuario, "
            sSql &= "usufecha, "
            sSql &= "usuhora "
            sSql &= ")"
            sSql &= "SELECT "
            sSql &= "l.cobrador, "
            sSql &= "l.nombre, "
            sSql &= "l.comision, "
            sSql &= "l.usuario, "
            sSql &= "l.usufecha, "
            sSql &= "l.usuhora "
            sSql &= "FROM " & sBase & "cobrad l "
            sSql &= "WHERE l.cobrador NOT IN (SELECT cobrador FROM cobrad) "
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: cobrad Insert " & sResult
            End If
            Return "Ok."
        Catch ex As Exception
            logFile("Error: en cobrad " & ex.ToString())
            Return "Error: en cobrad " & ex.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Same update-then-insert pattern for the zonas table, keyed on zona.
    ''' </summary>
    Public Function SalvaZona(ByVal sBase As String) As String
        Try
            Dim sResult As String = ""
            Dim sSql As String

            sSql = "UPDATE zonas SET "
            sSql &= "descrip = z.descrip, "
            sSql &= "usuario = z.usuario, "
            sSql &= "usufecha = z.usufecha, "
            sSql &= "usuhora = z.usuhora "
            sSql &= "FROM " & sBase & "zonas z INNER JOIN zonas l "
            sSql &= "ON z.zona = l.zona "
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: zonas Update " & sResult
            End If
            ' Like the tipos insert, this has no column list and depends on local zonas matching
            ' the five selected columns in order.
            sSql = "INSERT INTO zonas "
            sSql &= "SELECT "
            sSql &= "l.zona, "
            sSql &= "l.descrip, "
            sSql &= "l.usuario, "
            sSql &= "l.usufecha, "
            sSql &= "l.usuhora "
            sSql &= "FROM " & sBase & "zonas l "
            sSql &= "WHERE l.zona NOT IN (SELECT zona FROM zonas) "
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: zonas Insert " & sResult
            End If
            Return "Ok."
        Catch ex As Exception
            logFile("Error: en zonas " & ex.ToString())
            Return "Error: en zonas " & ex.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Unlike the lookup steps, this copies only clients named by tasks stamped with nVersion. It
    ''' updates existing local clients, inserts new ones, and replaces their contactos and diremb
    ''' rows. It then queues a 'clientes' task per client for every terminal listed on the remote
    ''' side.
    ''' </summary>
    Public Function SalvaCliente(ByVal sBase As String, ByVal nVersion As Integer, ByVal terminal As String) As String
        Try
            Dim sResult As String = ""
            Dim sSql As String
            Dim dt As DataTable
            ' Subquery text reused in the IN clauses below. It lists each stamped guid once.
            Dim sCliente As String = "(SELECT guid FROM " & sBase & "terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'clientes' GROUP BY guid)"

            ' Overwrites every listed column of a local client with the remote values, including
            ' guid. The key column cliente is the one thing not assigned.
            sSql = "UPDATE clients SET "
            sSql &= "nombre = c.nombre, "
            sSql &= "calle = c.calle, "
            sSql &= "numero = c.numero, "
            sSql &= "colonia = c.colonia, "
            sSql &= "pobla = c.pobla, "
            sSql &= "ciudad = c.ciudad, "
            sSql &= "estado = c.estado, "
            sSql &= "pais = c.pais, "
            sSql &= "telefono = c.telefono, "
            sSql &= "dias = c.dias, "
            sSql &= "credito = c.credito, "
            sSql &= "desc1 = c.desc1, "
            sSql &= "desc2 = c.desc2, "
            sSql &= "desc3 = c.desc3, "
            sSql &= "desc4 = c.desc4, "
            sSql &= "desc5 = c.desc5, "
            sSql &= "rfc = c.rfc, "
            sSql &= "tipo = c.tipo, "
            sSql &= "contacto = c.contacto, "
            sSql &= "cobrador = c.cobrador, "
            sSql &= "vend = c.vend, "
            sSql &= "precio = c.precio, "
            sSql &= "cp = c.cp, "
            sSql &= "prospect = c.prospect, "
            sSql &= "revision = c.revision, "
            sSql &= "observ = c.observ, "
            sSql &= "zona = c.zona, "
            sSql &= "correo = c.correo, "
            sSql &= "url = c.url, "
            sSql &= "saldo = c.saldo, "
            sSql &= "usuario = c.usuario, "
            sSql &= "usufecha = c.usufecha, "
            sSql &= "usuhora = c.usuhora, "
            sSql &= "proveedor = c.proveedor, "
            sSql &= "curb = c.curb, "
            sSql &= "corte = c.corte, "
            sSql &= "cobro = c.cobro, "
            sSql &= "concepto = c.concepto, "
            sSql &= "ingreso = c.ingreso, "
            sSql &= "bloqueado = c.bloqueado, "
            sSql &= "claveweb = c.claveweb, "
            sSql &= "emailcobranza = c.emailcobranza, "
            sSql &= "embarcar = c.embarcar, "
            sSql &= "foto = c.foto, "
            sSql &= "puntos = c.puntos, "
            sSql &= "recomendado = c.recomendado, "
            sSql &= "comision = c.comision, "
            sSql &= "nuevo = c.nuevo, "
            sSql &= "localidad = c.localidad, "
            sSql &= "numerointerior = c.numerointerior, "
            sSql &= "numeroexterior = c.numeroexterior, "
            sSql &= "uso = c.uso, "
            sSql &= "guid = c.guid, "
            sSql &= "tiendaAsignada = c.tiendaAsignada, "
            sSql &= "genero = c.genero, "
            sSql &= "vigenciaInicial = c.vigenciaInicial, "
            sSql &= "fechaVencimiento = c.fechaVencimiento, "
            sSql &= "limitedia = c.limitedia, "
            sSql &= "limitemensual = c.limitemensual, "
            sSql &= "horario = c.horario, "
            sSql &= "diasservicio = c.diasservicio, "
            sSql &= "estatus = c.estatus, "
            sSql &= "folio = c.folio, "
            sSql &= "diaenviar = c.diaenviar, "
            sSql &= "Unidaddenegocio = c.Unidaddenegocio "
            ' The distinct guid list keeps a client named by several tasks to one joined row. The
            ' extra join to the local clients, aliased c2, limits the update to clients already
            ' present locally.
            sSql &= "FROM " & sBase & "clients c INNER JOIN ( SELECT distinct t.guid FROM " & sBase & "terminaltareas t "
            sSql &= "WHERE tipo = '" & nVersion & "' AND mensaje = 'clientes' ) As t2 "
            sSql &= "ON c.cliente = t2.guid  "
            sSql &= "INNER JOIN clients AS c2 ON c.cliente = c2.cliente  "
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: clients Update " & sResult
            End If
            ' Inserts clients named by stamped tasks that are not yet local. Clients handled by
            ' the update above are excluded by the NOT EXISTS.
            sSql = "INSERT INTO clients ("
            sSql &= "cliente, "
            sSql &= "nombre, "
            sSql &= "calle, "
            sSql &= "numero, "
            sSql &= "colonia, "
            sSql &= "pobla, "
            sSql &= "ciudad, "
            sSql &= "estado, "
            sSql &= "pais, "
            sSql &= "telefono, "
            sSql &= "dias, "
            sSql &= "credito, "
            sSql &= "desc1, "
            sSql &= "desc2, "
            sSql &= "desc3, "
            sSql &= "desc4, "
            sSql &= "desc5, "
            sSql &= "rfc, "
            sSql &= "tipo, "
            sSql &= "contacto, "
            sSql &= "cobrador, "
            sSql &= "vend, "
            sSql &= "precio, "
            sSql &= "cp, "
            sSql &= "prospect, "
            sSql &= "revision, "
            sSql &= "observ, "
            sSql &= "zona, "
            sSql &= "correo, "
            sSql &= "url, "
            sSql &= "saldo, "
            sSql &= "usuario, "
            sSql &= "usufecha, "
            sSql &= "usuhora, "
            sSql &= "proveedor, "
            sSql &= "curb, "
            sSql &= "corte, "
            sSql &= "cobro, "
            sSql &= "concepto, "
            sSql &= "ingreso, "
            sSql &= "bloqueado, "
            sSql &= "claveweb, "
            sSql &= "emailcobranza, "
            sSql &= "embarcar, "
            sSql &= "foto, "
            sSql &= "puntos, "
            sSql &= "recomendado, "
            sSql &= "comision, "
            sSql &= "nuevo, "
            sSql &= "localidad, "
            sSql &= "numerointerior, "
            sSql &= "numeroexterior, "
            sSql &= "uso, "
            sSql &= "guid, "
            sSql &= "tiendaAsignada, "
            sSql &= "genero, "
            sSql &= "vigenciaInicial, "
            sSql &= "fechaVencimiento, "
            sSql &= "limitedia, "
            sSql &= "limitemensual, "
            sSql &= "horario, "
            sSql &= "diasservicio, "
            sSql &= "estatus, "
            sSql &= "folio, "
            sSql &= "diaenviar, "
            sSql &= "Unidaddenegocio "
            sSql &= ") "
            sSql &= "SELECT "
            sSql &= "l.cliente, "
            sSql &= "l.nombre, "
            sSql &= "l.calle, "
            sSql &= "l.numero, "
            sSql &= "l.colonia, "
            sSql &= "l.pobla, "
            sSql &= "l.ciudad, "
            sSql &= "l.estado, "
            sSql &= "l.pais, "
            sSql &= "l.telefono, "
            sSql &= "l.dias, "
            sSql &= "l.credito, "
            sSql &= "l.desc1, "
            sSql &= "l.desc2, "
            sSql &= "l.desc3, "
            sSql &= "l.desc4, "
            sSql &= "l.desc5, "
            sSql &= "l.rfc, "
            sSql &= "l.tipo, "
            sSql &= "l.contacto, "
            sSql &= "l.cobrador, "
            sSql &= "l.vend, "
            sSql &= "l.precio, "
            sSql &= "l.cp, "
            sSql &= "l.prospect, "
            sSql &= "l.revision, "
            sSql &= "l.observ, "
            sSql &= "l.zona, "
            sSql &= "l.correo, "
            sSql &= "l.url, "
            sSql &= "l.saldo, "
            sSql &= "l.usuario, "
            sSql &= "l.usufecha, "
            sSql &= "l.usuhora, "
            sSql &= "l.proveedor, "
            sSql &= "l.curb, "
            sSql &= "l.corte, "
            sSql &= "l.cobro, "
            sSql &= "l.concepto, "
            sSql &= "l.ingreso, "
            sSql &= "l.bloqueado, "
            sSql &= "l.claveweb, "
            sSql &= "l.emailcobranza, "
            sSql &= "l.embarcar, "
            sSql &= "l.foto, "
            sSql &= "l.puntos, "
            sSql &= "l.recomendado, "
            sSql &= "l.comision, "
            sSql &= "l.nuevo, "
            sSql &= "l.localidad, "
            sSql &= "l.numerointerior, "
            sSql &= "l.numeroexterior, "
            sSql &= "l.uso, "
            sSql &= "l.guid, "
            sSql &= "l.tiendaAsignada, "
            sSql &= "l.genero, "
            sSql &= "l.vigenciaInicial, "
            sSql &= "l.fechaVencimiento, "
            sSql &= "l.limitedia, "
            sSql &= "l.limitemensual, "
            sSql &= "l.horario, "
            sSql &= "l.diasservicio, "
            sSql &= "l.estatus, "
            sSql &= "l.folio, "
            sSql &= "l.diaenviar, "
            sSql &= "l.Unidaddenegocio "
            ' Joining straight to terminaltareas yields one row per matching task. The GROUP BY
            ' over every selected column folds those copies back into one. For example, a client
            ' named by three tasks gives three joined rows and one inserted row.
            sSql &= "FROM " & sBase & "clients l INNER JOIN " & sBase & "terminaltareas t ON l.cliente = t.guid  "
            sSql &= "WHERE t.tipo = '" & nVersion & "' AND mensaje = 'clientes'  "
            sSql &= "AND NOT EXISTS (SELECT 1 FROM clients c1 WHERE  c1.cliente = l.cliente ) "
            sSql &= "GROUP BY "
            sSql &= "l.cliente, "
            sSql &= "l.nombre, "
            sSql &= "l.calle, "
            sSql &= "l.numero, "
            sSql &= "l.colonia, "
            sSql &= "l.pobla, "
            sSql &= "l.ciudad, "
            sSql &= "l.estado, "
            sSql &= "l.pais, "
            sSql &= "l.telefono, "
            sSql &= "l.dias, "
            sSql &= "l.credito, "
            sSql &= "l.desc1, "
            sSql &= "l.desc2, "
            sSql &= "l.desc3, "
            sSql &= "l.desc4, "
            sSql &= "l.desc5, "
            sSql &= "l.rfc, "
            sSql &= "l.tipo, "
            sSql &= "l.contacto, "
            sSql &= "l.cobrador, "
            sSql &= "l.vend, "
            sSql &= "l.precio, "
            sSql &= "l.cp, "
            sSql &= "l.prospect, "
            sSql &= "l.revision, "
            sSql &= "l.observ, "
            sSql &= "l.zona, "
            sSql &= "l.correo, "
            sSql &= "l.url, "
            sSql &= "l.saldo, "
            sSql &= "l.usuario, "
            sSql &= "l.usufecha, "
            sSql &= "l.usuhora, "
            sSql &= "l.proveedor, "
            sSql &= "l.curb, "
            sSql &= "l.corte, "
            sSql &= "l.cobro, "
            sSql &= "l.concepto, "
            sSql &= "l.ingreso, "
            sSql &= "l.bloqueado, "
            sSql &= "l.claveweb, "
            sSql &= "l.emailcobranza, "
            sSql &= "l.embarcar, "
            sSql &= "l.foto, "
            sSql &= "l.puntos, "
            sSql &= "l.recomendado, "
            sSql &= "l.comision, "
            sSql &= "l.nuevo, "
            sSql &= "l.localidad, "
            sSql &= "l.numerointerior, "
            sSql &= "l.numeroexterior, "
            sSql &= "l.uso, "
            sSql &= "l.guid, "
            sSql &= "l.tiendaAsignada, "
            sSql &= "l.genero, "
            sSql &= "l.vigenciaInicial, "
            sSql &= "l.fechaVencimiento, "
            sSql &= "l.limitedia, "
            sSql &= "l.limitemensual, "
            sSql &= "l.horario, "
            sSql &= "l.diasservicio, "
            sSql &= "l.estatus, "
            sSql &= "l.folio, "
            sSql &= "l.diaenviar, "
            sSql &= "l.Unidaddenegocio "
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: clients Insert " & sResult
            End If

            ' Borra contactos viejos
            sResult = sql.SQLExec("DELETE FROM contactos WHERE cliente IN " & sCliente)
            If (sResult <> "Ok.") Then
                Return "Error: contactos dl " & sResult
            End If
            ' Together with the delete before it, this replaces each listed client's contacts with
            ' the remote set. A client with no remote contacts ends up with none locally. If this
            ' insert fails, the tasks are kept and the next run repeats both statements.
            sSql = "INSERT INTO contactos ("
            sSql &= "cliente, "
            sSql &= "nombre, "
            sSql &= "puesto, "
            sSql &= "email, "
            sSql &= "telefono, "
            sSql &= "celular) "
            sSql &= "SELECT "
            sSql &= "l.cliente, "
            sSql &= "l.nombre, "
            sSql &= "l.puesto, "
            sSql &= "l.email, "
            sSql &= "l.telefono, "
            sSql &= "l.celular "
            sSql &= "FROM " & sBase & "contactos l "
            sSql &= "WHERE l.cliente IN " & sCliente
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: contactos Insert " & sResult
            End If

            ' Borra direcciones de empaque viejas
            sResult = sql.SQLExec("DELETE FROM diremb WHERE cliente IN " & sCliente)
            If (sResult <> "Ok.") Then
                Return "Error: diremb dl " & sResult
            End If
            ' Same delete-then-insert replacement for diremb rows, again limited to the clients
            ' named by stamped tasks.
            sSql = "INSERT INTO diremb ("
            sSql &= "cliente, "
            sSql &= "Direccion, "
            sSql &= "claveembarque ) "
            sSql &= "SELECT "
            sSql &= "l.cliente, "
            sSql &= "l.Direccion, "
            sSql &= "l.claveembarque "
            sSql &= "FROM " & sBase & "diremb l "
            sSql &= "WHERE l.cliente IN " & sCliente
            Console.WriteLine(sSql)
            sResult = sql.SQLExec(sSql)
            If (sResult <> "Ok.") Then
                Return "Error: diremb Insert " & sResult
            End If

            ' The terminal list comes from the remote database, not the local terminales table.
            ' Each remote terminal gets one new local task per copied client, with that terminal
            ' as emisor. For example, two terminals and three clients give six rows.
            dt = sql.SQLTable("SELECT * FROM " & sBase & "terminales")
            For Each row As DataRow In dt.Rows
                sSql = "INSERT INTO terminaltareas ("
                sSql &= " mensaje,"
                sSql &= " tipo,"
                sSql &= " emisor,"
                sSql &= " guid)"
                sSql &= "SELECT "
                sSql &= "'clientes' As mensaje, "
                ' New tasks get the text 'clientes' in tipo rather than a version number, so they
                ' are not among the rows selected by nVersion in this run.
                sSql &= "'clientes' As tipo, "
                sSql &= "'" & SqlTexto(cNull(row("terminal"))) & "' As emisor, "
                sSql &= "cliente As guid "
                sSql &= "FROM " & sBase & "clients "
                sSql &= "WHERE cliente IN " & sCliente
                Console.WriteLine(sSql)
                sResult = sql.SQLExec(sSql)
                If (sResult <> "Ok.") Then
                    Return "Error: termialtareas Insert " & sResult
                End If
            Next

            ' Any failure inside the loop returns straight away. Tasks already inserted for
            ' earlier terminals stay in place.
            Return "Ok."
        Catch ex As Exception
            logFile("Error: en clients " & ex.ToString())
            Return "Error: en clients " & ex.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Returns the trimmed text form of dato. DBNull gives an empty string, and Nothing raises an
    ''' exception that is caught and also gives an empty string.
    ''' </summary>
    Public Function cNull(ByVal dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Doubles apostrophes so the value can sit inside a single-quoted SQL literal, for example a'b
    ''' becomes a''b. It expects a non-null string.
    ''' </summary>
    Private Function SqlTexto(ByVal dato As String) As String
        Return dato.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Doubles closing brackets so the value can sit inside [ ] as an identifier, for example x]y
    ''' becomes x]]y.
    ''' </summary>
    Private Function SqlNombre(ByVal dato As String) As String
        Return dato.Replace("]", "]]")
    End Function
    ''' <summary>
    ''' Parses dato's text as an Integer and returns 0 on any failure, including Nothing. For
    ''' example "12" gives 12, while "1.5" or "" give 0.
    ''' </summary>
    Public Function val(ByVal dato As Object) As Integer
        Try
            Return Integer.Parse(dato.ToString)
        Catch
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Writes a timestamped line to a daily file and to the console. On each call it also removes
    ''' the file dated exactly ten days back, so files from other older dates are not touched.
    ''' </summary>
    Public Sub logFile(ByVal sData As String)

        sData = sData & vbCrLf
        ' Same name pattern as today's file, with the date ten days earlier. The files are named
        ' Concentrador_clientes followed by yyyyMMdd and .txt.
        Dim logpast = String.Format("{0}\Temp\Concentrador_clientes{1:yyyyMMdd}.txt", AppPath, (Now.AddDays(-10)))
        ' The delete is outside the Try, so an exception here, such as a locked file, passes to
        ' the caller.
        If IO.File.Exists(logpast) Then
            IO.File.Delete(logpast)
        End If
        Dim logfilename = String.Format("{0}\Temp\Concentrador_clientes{1:yyyyMMdd}.txt", AppPath, Now)
        ' Write failures, such as a missing Temp folder, are swallowed so logging never stops a
        ' run. The console line below is still written.
        Try
            IO.File.AppendAllText(logfilename, Now.ToString() & " --- " & sData)
        Catch

        End Try
        Console.Write(Now.ToString() & " --- " & sData)
    End Sub
End Class
