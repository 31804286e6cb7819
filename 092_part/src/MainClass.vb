' Pushes customer data from a central SQL Server database to the databases of remote terminals,
' driven by pending rows in terminaltareas whose mensaje is 'clientes'. Main sets the connection
' and calls EnviaClientes, which takes a new version number from TraeSiguiente, tags pending tasks
' with it, then calls EnviaCliente for each row of terminales and records the result in that row's
' status. EnviaCliente checks that the terminal can be reached, registers it as a linked server if
' needed, and builds a four-part name prefix that salvaTipo, SalvaVendedor, SalvaCobrador,
' SalvaZona and SalvaCliente use to update and insert remote rows. Every step reports through
' strings, where "Ok." means success and text starting with "Error:" stops the chain. All methods
' share the single sql object, and logFile writes a daily text log under AppPath.
Imports SQLCloudV24.SQLServerTools
Imports System.Data.SqlClient
Imports System.IO
Imports SQLCloudV24

''' <summary>
''' All members are instance members sharing the fields below, so a caller must create an instance,
''' set ConnectionString and AppPath, and then call Main.
''' </summary>
Public Class MainClass
    ''' <summary>
    ''' Used only once, by Main through sql.SetConnection, so it must be set before Main runs.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Every query, command and update builder in the class goes through this one object, so
    ''' builder state from one step stays in it until Reset is called.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' Base folder for the log files. logFile writes to its Temp subfolder.
    ''' </summary>
    Public AppPath As String = ""

    ''' <summary>
    ''' Entry point for one run. Any exception that escapes EnviaClientes is logged here rather than
    ''' rethrown, so a failed run ends quietly with only a log entry.
    ''' </summary>
    Sub Main()
        Try
            sql.SetConnection(ConnectionString)
            logFile("Inicia SERVICIOCLIENTES")

            EnviaClientes()

            logFile("Fin SERVICIOCLIENTES")
        Catch ex As Exception
            logFile("Error: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the next value of the counter row in consec whose dato matches sDato, storing it
    ''' back. For example, a stored consec of 41 yields 42 and the row becomes 42. If there is no
    ''' row, the method inserts 1 and returns 1. Any exception returns 0, which callers must treat
    ''' as failure because 0 is never a valid result.
    ''' </summary>
    Function TraeSiguiente(ByVal sDato As String) As Integer
        Dim Resultado As Integer = 0
        Dim mitabla As DataTable
        Try
            ' Single quotes are doubled so the value can sit inside a SQL string literal. For
            ' example, a'b becomes a''b.
            sDato = Replace(sDato, "'", "''")
            mitabla = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" & sDato & "'")
            If mitabla.Rows.Count > 0 Then
                ' The column value comes back untyped, and the addition converts it to a number
                ' before the + 1.
                Resultado = mitabla.Rows(0).Item("consec") + 1
                sql.SQLExec("UPDATE consec" & _
                                " SET consec = " & Resultado & _
                                " WHERE dato = '" & sDato & "'")
                Return Resultado
            Else
                sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & sDato & "')")
                Return 1
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Runs one distribution pass. It gets a version number, marks the pending client tasks with
    ''' it, and then visits each terminal in turn. A failure on one terminal is caught inside the
    ''' loop and written to that terminal's status, so the remaining terminals are still processed.
    ''' </summary>
    Public Sub EnviaClientes()
        Try
            Dim sCadena As String
            Dim sCadena2 As String = ""

            logFile("Buscando clientes a enviar")

            ' A new version number on each run lets this pass pick out exactly the tasks tagged
            ' below.
            Dim nVersion As Integer = TraeSiguiente("vClientes")
            ' 0 is what TraeSiguiente returns on an exception. Going on with it would tag tasks
            ' with version 0, the same value used just below to park invalid tasks.
            If nVersion = 0 Then
                logFile("Error: no se pudo obtener la version de clientes")
                Return
            End If
            ' Re-tags every client task, including ones left over from earlier runs. Tasks a
            ' terminal failed to apply therefore get the new version and are retried in this pass.
            ' The returned status string is written to the log.
            logFile("Creando version: " & sql.SQLExec("UPDATE terminaltareas SET tipo = '" & nVersion & "' WHERE mensaje = 'clientes'"))

            ' Tasks whose guid matches no cliente in the local clients table are set to version 0,
            ' so EnviaCliente and SalvaCliente, which filter on the current version, leave them
            ' alone.
            sCadena = "UPDATE terminaltareas SET "
            sCadena += "tipo = '0' "
            sCadena += " WHERE mensaje = 'clientes' AND guid NOT IN (SELECT cliente FROM clients )"
            Console.WriteLine(sCadena)
            logFile("Creando version a cero: " & sql.SQLExec(sCadena))

            ' Declared as Object, so Rows and Dispose are resolved by late binding at run time.
            Dim dt As Object = sql.SQLTable("SELECT * FROM terminales")
            For Each rTerminal As DataRow In dt.Rows
                Try
                    logFile("Terminal: " & rTerminal.Item("terminal"))

                    ' Returns "Ok." or a string starting with "Error:". That prefix is what picks
                    ' the status written below.
                    sCadena2 = EnviaCliente(rTerminal, nVersion)
                    logFile(sCadena2)

                    ' Clears any builder state left from the previous terminal before a new UPDATE
                    ' on terminales is built.
                    sql.Reset()
                    ' Builds an update of the terminales row for this terminal, with the key value
                    ' quoted the same way as in TraeSiguiente.
                    sql.CreateUpdate("terminales", "terminal = '" & Replace(rTerminal.Item("terminal").ToString, "'", "''") & "'")

                    ' On failure, the full error text becomes the status. Only a success also
                    ' refreshes ultimocontacto with the current time.
                    If sCadena2.StartsWith("Error:") Then
                        sql.AddField("status", sCadena2)
                    Else
                        sql.AddField("status", "Ok.")
                        sql.AddField("ultimocontacto", Now.ToString("yyy-MM-dd HH:mm:ss"))
                    End If
                    sql.Exec()
                Catch ex As Exception
                    ' Reset is needed again because the failed attempt may have left a partly
                    ' built update in sql.
                    sql.Reset()
                    sql.CreateUpdate("terminales", "terminal = '" & Replace(rTerminal.Item("terminal").ToString, "'", "''") & "'")
                    sql.AddField("status", "Error: " & ex.ToString)
                    sql.Exec()
                    logFile("Error: " & ex.ToString)
                End Try
            Next
            dt.Dispose()
        Catch ex As Exception
            logFile("Error al enviar clientes: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sends pending client changes to one terminal. The terminal row must supply terminal,
    ''' data_source, initial_catalog, user_id and password. If there is no task for the current
    ''' version, it returns "Ok." without contacting the terminal. Otherwise it runs the catalog and
    ''' client steps in a fixed order and stops at the first error. Its tasks are deleted only after
    ''' every step succeeds, so a terminal that fails keeps its tasks for a later run.
    ''' </summary>
    Public Function EnviaCliente(ByVal terminal As DataRow, ByVal nVersion As Integer) As String
        Try
            Dim sResultado As String = ""
            ' TOP 1 is enough here, because the query only checks whether at least one pending
            ' task exists for this terminal and version.
            Dim dt As Object = sql.SQLTable("SELECT TOP 1 * FROM terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'clientes' AND emisor = '" & Replace(cNull(terminal.Item("terminal")), "'", "''") & "' ")

            ' Returning "Ok." here makes EnviaClientes record "Ok." and a fresh ultimocontacto
            ' even though nothing was sent.
            If dt.Rows.Count = 0 Then
                Return "Ok."
            End If

            dt.Dispose()

            'Verificando linkedserver
            Dim sDBServer As String = "Data Source = " & cNull(terminal.Item("data_source")) & ";Initial Catalog=" & cNull(terminal.Item("initial_catalog")) & ";User ID=" & cNull(terminal.Item("user_id")) & ";Password=" & cNull(terminal.Item("password")) & ";Persist Security Info=True"
            ' Opens and closes a direct connection only to prove the terminal's server is
            ' reachable with its credentials. If it is not, the exception goes to the catch block
            ' and comes back as an "Error:" string, so no linked-server work is tried.
            Using con As New SqlConnection(sDBServer)
                con.Open()
                con.Close()
                con.Dispose()
            End Using

            ' The check runs on the central server through sql, because the linked server has to
            ' exist there for the four-part names below to resolve.
            Dim dt2 As DataTable = sql.SQLTable("SELECT 1 FROM sys.servers WHERE name = '" & Replace(cNull(terminal.Item("terminal")), "'", "''") & "'")
            ' The linked server is named after the terminal column and points at data_source. The
            ' login mapping connects with the terminal's own user_id and password. Both are
            ' created only the first time.
            If dt2.Rows.Count = 0 Then
                logFile(sql.SQLExec("EXEC sp_addlinkedserver @server='" & Replace(cNull(terminal.Item("terminal")), "'", "''") & "', @srvproduct='', @provider='SQLNCLI', @datasrc='" & Replace(cNull(terminal.Item("data_source")), "'", "''") & "';"))
                logFile(sql.SQLExec("EXEC sp_addlinkedsrvlogin @rmtsrvname='" & Replace(cNull(terminal.Item("terminal")), "'", "''") & "', @useself='false',@rmtuser='" & Replace(cNull(terminal.Item("user_id")), "'", "''") & "',@rmtpassword='" & Replace(cNull(terminal.Item("password")), "'", "''") & "';"))
            End If
            dt2.Dispose()

            ' Builds the prefix for four-part remote names. Any ] in a name is doubled so it stays
            ' inside its brackets. For example, terminal T1 and catalog Ventas give
            ' [T1].[Ventas].dbo., and a name A]B becomes [A]]B].
            Dim sBase As String = "[" & Replace(cNull(terminal.Item("terminal")), "]", "]]") & "].[" & Replace(cNull(terminal.Item("initial_catalog")), "]", "]]") & "].dbo."

            'TIPOS DE CLIENTES
            sResultado = salvaTipo(sBase)
            ' Catalogs go first (tipos, vendedores, cobradores, zonas), then clients, whose tipo,
            ' vend, cobrador and zona columns point to those catalogs. Each "Error:" result is
            ' returned to EnviaClientes as the terminal's status.
            If sResultado.StartsWith("Error:") Then Return sResultado
            'VENDEDORES
            sResultado = SalvaVendedor(sBase)
            If sResultado.StartsWith("Error:") Then Return sResultado
            'COBRADORES
            sResultado = SalvaCobrador(sBase)
            If sResultado.StartsWith("Error:") Then Return sResultado
            'ZONAS
            sResultado = SalvaZona(sBase)
            If sResultado.StartsWith("Error:") Then Return sResultado
            'CLIENTES
            sResultado = SalvaCliente(sBase, nVersion, cNull(terminal.Item("terminal")))
            If sResultado.StartsWith("Error:") Then Return sResultado

            ' Runs only after every step has succeeded. It removes this terminal's tasks for this
            ' version, so they are not sent again.
            sql.SQLExec("DELETE FROM terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'clientes' AND emisor = '" & Replace(cNull(terminal.Item("terminal")), "'", "''") & "' ")

            Return "Ok."
        Catch ex As Exception
            logFile("Error al enviar por los métodos clientes: " & ex.ToString)
            Return "Error: al enviar por los métodos clientes: " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Synchronizes the tipos table in two statements. The first copies local column values onto
    ''' remote rows that share the same tipo key. The second inserts the local rows whose key is
    ''' missing on the remote side. Both statement results must be "Ok.", and any other result is
    ''' returned with an "Error:" prefix.
    ''' </summary>
    Function salvaTipo(ByVal sBase As String) As String
        Try
            Dim sResultado As String = ""

            ' This builds an UPDATE ... FROM, which joins the local table to the remote one on the
            ' key.
            Dim sCadena As String = "UPDATE " & sBase & "tipos" & _
                " SET "
            sCadena += "descrip = tipos.descrip, "
            sCadena += "usuario = tipos.usuario, "
            sCadena += "usufecha = tipos.usufecha, "
            sCadena += "usuhora = tipos.usuhora "
            sCadena += "FROM tipos INNER JOIN " & sBase & "tipos l "
            sCadena += "ON tipos.tipo = l.tipo "

            ' Each generated statement is also written to the console.
            Console.WriteLine(sCadena)
            sResultado = sql.SQLExec(sCadena)

            If sResultado <> "Ok." Then
                Return "Error: Tipo Update " & sResultado
            End If

            ' The INSERT has no column list, so it depends on the remote tipos table having
            ' exactly these five columns in this order.
            sCadena = "INSERT INTO " & sBase & "tipos" & _
              " SELECT "
            sCadena += "l.tipo, "
            sCadena += "l.descrip, "
            sCadena += "l.usuario, "
            sCadena += "l.usufecha, "
            sCadena += "l.usuhora "
            sCadena += "FROM tipos l "
            ' Keeps existing remote keys from being inserted again. That is why the UPDATE above
            ' has to handle rows that already exist.
            sCadena += "WHERE tipo NOT IN (SELECT tipo FROM " & sBase & "tipos) "
            Console.WriteLine(sCadena)

            sResultado = sql.SQLExec(sCadena)

            If sResultado <> "Ok." Then
                Return "Error: Tipo Insert " & sResultado
            End If

            Return "Ok."
        Catch ex As Exception
            logFile("Error: en tipo " & ex.ToString)
            Return "Error: en tipo " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Same two-step update-then-insert pattern as salvaTipo, for the vends table keyed on vend.
    ''' This INSERT names its columns, so it does not depend on the remote column order.
    ''' </summary>
    Function SalvaVendedor(ByVal sBase As String) As String
        Try
            Dim sResultado As String = ""

            Dim sCadena As String = "UPDATE " & sBase & "vends" & _
                " SET "
            sCadena += "nombre = vends.nombre, "
            sCadena += "comision = vends.comision, "
            sCadena += "usuario = vends.usuario, "
            sCadena += "usufecha = vends.usufecha, "
            sCadena += "usuhora = vends.usuhora, "
            sCadena += "Activo = vends.Activo, "
            sCadena += "foraneo = vends.foraneo "
            sCadena += "FROM vends INNER JOIN " & sBase & "vends l "
            sCadena += "ON vends.vend = l.vend "

            Console.WriteLine(sCadena)
            sResultado = sql.SQLExec(sCadena)

            If sResultado <> "Ok." Then
                Return "Error: Tipo Update " & sResultado
            End If

            ' The column list must match the SELECT list below one for one and in the same order.
            sCadena = "INSERT INTO " & sBase & "vends (" & _
                "vend, " & _
                "nombre, " & _
                "comision, " & _
                "usuario, " & _
                "usufecha, " & _
                "usuhora, " & _
                "Activo, " & _
                "foraneo " & _
              ")" & _
              "SELECT "
            sCadena += "l.vend, "
            sCadena += "l.nombre, "
            sCadena += "l.comision, "
            sCadena += "l.usuario, "
            sCadena += "l.usufecha, "
            sCadena += "l.usuhora, "
            sCadena += "l.Activo, "
            sCadena += "l.foraneo "
            sCadena += "FROM vends l "
            sCadena += "WHERE vend NOT IN (SELECT vend FROM " & sBase & "vends) "
            Console.WriteLine(sCadena)

            sResultado = sql.SQLExec(sCadena)

            If sResultado <> "Ok." Then
                Return "Error: Tipo Insert " & sResultado
            End If

            Return "Ok."
        Catch ex As Exception
            logFile("Error: en vends " & ex.ToString)
            Return "Error: en vends " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Same update-then-insert pattern for the cobrad table keyed on cobrador, with an explicit
    ''' column list on the INSERT.
    ''' </summary>
    Function SalvaCobrador(ByVal sBase As String) As String
        Try
            Dim sResultado As String = ""

            Dim sCadena As String = "UPDATE " & sBase & "cobrad" & _
                " SET "
            sCadena += "nombre = cobrad.nombre, "
            sCadena += "comision = cobrad.comision, "
            sCadena += "usuario = cobrad.usuario, "
            sCadena += "usufecha = cobrad.usufecha, "
            sCadena += "usuhora = cobrad.usuhora "
            sCadena += "FROM cobrad INNER JOIN " & sBase & "cobrad l "
            sCadena += "ON cobrad.cobrador = l.cobrador "

            Console.WriteLine(sCadena)
            sResultado = sql.SQLExec(sCadena)

            If sResultado <> "Ok." Then
                Return "Error: cobrad Update " & sResultado
            End If

            sCadena = "INSERT INTO " & sBase & "cobrad (" & _
              "cobrador, " & _
              "nombre, " & _
              "comision, " & _
              "usuario, " & _
              "usufecha, " & _
              "usuhora " & _
              ")" & _
              "SELECT "
            sCadena += "l.cobrador, "
            sCadena += "l.nombre, "
            sCadena += "l.comision, "
            sCadena += "l.usuario, "
            sCadena += "l.usufecha, "
            sCadena += "l.usuhora "
            sCadena += "FROM cobrad l "
            sCadena += "WHERE cobrador NOT IN (SELECT cobrador FROM " & sBase & "cobrad) "
            Console.WriteLine(sCadena)

            sResultado = sql.SQLExec(sCadena)

            If sResultado <> "Ok." Then
                Return "Error: cobrad Insert " & sResultado
            End If

            Return "Ok."
        Catch ex As Exception
            logFile("Error: en cobrad " & ex.ToString)
            Return "Error: en cobrad " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Same update-then-insert pattern for the zonas table keyed on zona. Like salvaTipo, its
    ''' INSERT has no column list, so the remote table must have these five columns in this order.
    ''' </summary>
    Function SalvaZona(ByVal sBase As String) As String
        Try
            Dim sResultado As String = ""

            Dim sCadena As String = "UPDATE " & sBase & "zonas" & _
                " SET "
            sCadena += "descrip = zonas.descrip, "
            sCadena += "usuario = zonas.usuario, "
            sCadena += "usufecha = zonas.usufecha, "
            sCadena += "usuhora = zonas.usuhora "
            sCadena += "FROM zonas INNER JOIN " & sBase & "zonas l "
            sCadena += "ON zonas.zona = l.zona "

            Console.WriteLine(sCadena)
            sResultado = sql.SQLExec(sCadena)

            If sResultado <> "Ok." Then
                Return "Error: zonas Update " & sResultado
            End If

            sCadena = "INSERT INTO " & sBase & "zonas" & _
                " SELECT "
            sCadena += "l.zona, "
            sCadena += "l.descrip, "
            sCadena += "l.usuario, "
            sCadena += "l.usufecha, "
            sCadena += "l.usuhora "
            sCadena += "FROM zonas l "
            sCadena += "WHERE zona NOT IN (SELECT zona FROM " & sBase & "zonas) "
            Console.WriteLine(sCadena)

            sResultado = sql.SQLExec(sCadena)

            If sResultado <> "Ok." Then
                Return "Error: zonas Insert " & sResultado
            End If

            Return "Ok."
        Catch ex As Exception
            logFile("Error: en zonas " & ex.ToString)
            Return "Error: en zonas " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Sends only the clients named by this terminal's tasks for the current version, not the whole
    ''' clients table. The guid column of terminaltareas is matched against clients.cliente.
    ''' Existing remote clients are updated and missing ones are inserted. Then their contactos and
    ''' diremb rows on the remote side are replaced with the local ones.
    ''' </summary>
    Function SalvaCliente(ByVal sBase As String, ByVal nVersion As Integer, ByVal terminal As String) As String
        Try
            Dim sResultado As String = ""
            Dim sCliente As String

            ' The terminal name is quoted once here and reused in every statement below.
            terminal = Replace(terminal, "'", "''")
            ' A reusable subquery listing this terminal's task guids, used in the IN clauses for
            ' contactos and diremb. GROUP BY makes each guid appear once.
            sCliente = "(SELECT guid FROM terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'clientes' AND emisor = '" & terminal & "' GROUP BY guid)"

            ' Only rows that are in the local clients table, in this terminal's tasks, and already
            ' in the remote clients table are updated. The DISTINCT derived table keeps a client
            ' named by several tasks from joining more than once.
            Dim sCadena As String = "UPDATE " & sBase & "clients" & _
                " SET "
            sCadena += "nombre = c.nombre, "
            sCadena += "calle = c.calle, "
            sCadena += "numero = c.numero, "
            sCadena += "colonia = c.colonia, "
            sCadena += "pobla = c.pobla, "
            sCadena += "ciudad = c.ciudad, "
            sCadena += "estado = c.estado, "
            sCadena += "pais = c.pais, "
            sCadena += "telefono = c.telefono, "
            sCadena += "dias = c.dias, "
            sCadena += "credito = c.credito, "
            sCadena += "desc1 = c.desc1, "
            sCadena += "desc2 = c.desc2, "
            sCadena += "desc3 = c.desc3, "
            sCadena += "desc4 = c.desc4, "
            sCadena += "desc5 = c.desc5, "
            sCadena += "rfc = c.rfc, "
            sCadena += "tipo = c.tipo, "
            sCadena += "contacto = c.contacto, "
            sCadena += "cobrador = c.cobrador, "
            sCadena += "vend = c.vend, "
            sCadena += "precio = c.precio, "
            sCadena += "cp = c.cp, "
            sCadena += "prospect = c.prospect, "
            sCadena += "revision = c.revision, "
            sCadena += "observ = c.observ, "
            sCadena += "zona = c.zona, "
            sCadena += "correo = c.correo, "
            sCadena += "url = c.url, "
            sCadena += "saldo = c.saldo, "
            sCadena += "usuario = c.usuario, "
            sCadena += "usufecha = c.usufecha, "
            sCadena += "usuhora = c.usuhora, "
            sCadena += "proveedor = c.proveedor, "
            sCadena += "curb = c.curb, "
            sCadena += "corte = c.corte, "
            sCadena += "cobro = c.cobro, "
            sCadena += "concepto = c.concepto, "
            sCadena += "ingreso = c.ingreso, "
            sCadena += "bloqueado = c.bloqueado, "
            sCadena += "claveweb = c.claveweb, "
            sCadena += "emailcobranza = c.emailcobranza, "
            sCadena += "embarcar = c.embarcar, "
            sCadena += "foto = c.foto, "
            sCadena += "puntos = c.puntos, "
            sCadena += "recomendado = c.recomendado, "
            sCadena += "comision = c.comision, "
            sCadena += "nuevo = c.nuevo, "
            sCadena += "localidad = c.localidad, "
            sCadena += "numerointerior = c.numerointerior, "
            sCadena += "numeroexterior = c.numeroexterior, "
            sCadena += "uso = c.uso, "
            sCadena += "guid = c.guid, "
            sCadena += "tiendaAsignada = c.tiendaAsignada, "
            sCadena += "genero = c.genero, "
            sCadena += "vigenciaInicial = c.vigenciaInicial, "
            sCadena += "fechaVencimiento = c.fechaVencimiento, "
            sCadena += "limitedia = c.limitedia, "
            sCadena += "limitemensual = c.limitemensual, "
            sCadena += "horario = c.horario, "
            sCadena += "diasservicio = c.diasservicio, "
            sCadena += "estatus = c.estatus, "
            sCadena += "folio = c.folio, "
            sCadena += "diaenviar = c.diaenviar, "
            sCadena += "Unidaddenegocio = c.Unidaddenegocio "
            sCadena += "FROM clients c INNER JOIN ( SELECT distinct t.guid FROM terminaltareas t "
            sCadena += "WHERE tipo = '" & nVersion & "' AND mensaje = 'clientes' AND emisor = '" & terminal & "') As t2 "
            sCadena += "ON c.cliente = t2.guid  "
            sCadena += "INNER JOIN " & sBase & "clients AS c2 ON c.cliente = c2.cliente  "
            Console.WriteLine(sCadena)

            sResultado = sql.SQLExec(sCadena)

            If sResultado <> "Ok." Then
                Return "Error: clients Update " & sResultado
            End If

            ' The column list and the SELECT list below have to stay in the same order, and any
            ' column added to one must be added to the other.
            sCadena = "INSERT INTO " & sBase & "clients (" & _
            "cliente, " & _
            "nombre, " & _
            "calle, " & _
            "numero, " & _
            "colonia, " & _
            "pobla, " & _
            "ciudad, " & _
            "estado, " & _
            "pais, " & _
            "telefono, " & _
            "dias, " & _
            "credito, " & _
            "desc1, " & _
            "desc2, " & _
            "desc3, " & _
            "desc4, " & _
            "desc5, " & _
            "rfc, " & _
            "tipo, " & _
            "contacto, " & _
            "cobrador, " & _
            "vend, " & _
            "precio, " & _
            "cp, " & _
            "prospect, " & _
            "revision, " & _
            "observ, " & _
            "zona, " & _
            "correo, " & _
            "url, " & _
            "saldo, " & _
            "usuario, " & _
            "usufecha, " & _
            "usuhora, " & _
            "proveedor, " & _
            "curb, " & _
            "corte, " & _
            "cobro, " & _
            "concepto, " & _
            "ingreso, " & _
            "bloqueado, " & _
            "claveweb, " & _
            "emailcobranza, " & _
            "embarcar, " & _
            "foto, " & _
            "puntos, " & _
            "recomendado, " & _
            "comision, " & _
            "nuevo, " & _
            "localidad, " & _
            "numerointerior, " & _
            "numeroexterior, " & _
            "uso, " & _
            "guid, " & _
            "tiendaAsignada, " & _
            "genero, " & _
            "vigenciaInicial, " & _
            "fechaVencimiento, " & _
            "limitedia, " & _
            "limitemensual, " & _
            "horario, " & _
            "diasservicio, " & _
            "estatus, " & _
            "folio, " & _
            "diaenviar, " & _
            "Unidaddenegocio " & _
          ") " & _
          "SELECT "
            sCadena += "l.cliente, "
            sCadena += "l.nombre, "
            sCadena += "l.calle, "
            sCadena += "l.numero, "
            sCadena += "l.colonia, "
            sCadena += "l.pobla, "
            sCadena += "l.ciudad, "
            sCadena += "l.estado, "
            sCadena += "l.pais, "
            sCadena += "l.telefono, "
            sCadena += "l.dias, "
            sCadena += "l.credito, "
            sCadena += "l.desc1, "
            sCadena += "l.desc2, "
            sCadena += "l.desc3, "
            sCadena += "l.desc4, "
            sCadena += "l.desc5, "
            sCadena += "l.rfc, "
            sCadena += "l.tipo, "
            sCadena += "l.contacto, "
            sCadena += "l.cobrador, "
            sCadena += "l.vend, "
            sCadena += "l.precio, "
            sCadena += "l.cp, "
            sCadena += "l.prospect, "
            sCadena += "l.revision, "
            sCadena += "l.observ, "
            sCadena += "l.zona, "
            sCadena += "l.correo, "
            sCadena += "l.url, "
            sCadena += "l.saldo, "
            sCadena += "l.usuario, "
            sCadena += "l.usufecha, "
            sCadena += "l.usuhora, "
            sCadena += "l.proveedor, "
            sCadena += "l.curb, "
            sCadena += "l.corte, "
            sCadena += "l.cobro, "
            sCadena += "l.concepto, "
            sCadena += "l.ingreso, "
            sCadena += "l.bloqueado, "
            sCadena += "l.claveweb, "
            sCadena += "l.emailcobranza, "
            sCadena += "l.embarcar, "
            sCadena += "l.foto, "
            sCadena += "l.puntos, "
            sCadena += "l.recomendado, "
            sCadena += "l.comision, "
            sCadena += "l.nuevo, "
            sCadena += "l.localidad, "
            sCadena += "l.numerointerior, "
            sCadena += "l.numeroexterior, "
            sCadena += "l.uso, "
            sCadena += "l.guid, "
            sCadena += "l.tiendaAsignada, "
            sCadena += "l.genero, "
            sCadena += "l.vigenciaInicial, "
            sCadena += "l.fechaVencimiento, "
            sCadena += "l.limitedia, "
            sCadena += "l.limitemensual, "
            sCadena += "l.horario, "
            sCadena += "l.diasservicio, "
            sCadena += "l.estatus, "
            sCadena += "l.folio, "
            sCadena += "l.diaenviar, "
            sCadena += "l.Unidaddenegocio "
            ' Joining straight to terminaltareas gives one row per task, so a client named by two
            ' tasks would come out twice. The GROUP BY over every selected column below collapses
            ' those repeats into one insert per client.
            sCadena += "FROM clients l INNER JOIN terminaltareas t ON l.cliente = t.guid  "
            sCadena += "WHERE t.tipo = '" & nVersion & "' AND mensaje = 'clientes' AND emisor = '" & terminal & "' "
            ' Skips clients already on the remote side, because the UPDATE above has already
            ' handled them.
            sCadena += "AND NOT EXISTS (SELECT 1 FROM " & sBase & "clients c1 WHERE  c1.cliente = l.cliente ) "
            ' This list has to repeat every selected column exactly. Any column missing here would
            ' make the statement fail.
            sCadena += "GROUP BY "
            sCadena += "l.cliente, "
            sCadena += "l.nombre, "
            sCadena += "l.calle, "
            sCadena += "l.numero, "
            sCadena += "l.colonia, "
            sCadena += "l.pobla, "
            sCadena += "l.ciudad, "
            sCadena += "l.estado, "
            sCadena += "l.pais, "
            sCadena += "l.telefono, "
            sCadena += "l.dias, "
            sCadena += "l.credito, "
            sCadena += "l.desc1, "
            sCadena += "l.desc2, "
            sCadena += "l.desc3, "
            sCadena += "l.desc4, "
            sCadena += "l.desc5, "
            sCadena += "l.rfc, "
            sCadena += "l.tipo, "
            sCadena += "l.contacto, "
            sCadena += "l.cobrador, "
            sCadena += "l.vend, "
            sCadena += "l.precio, "
            sCadena += "l.cp, "
            sCadena += "l.prospect, "
            sCadena += "l.revision, "
            sCadena += "l.observ, "
            sCadena += "l.zona, "
            sCadena += "l.correo, "
            sCadena += "l.url, "
            sCadena += "l.saldo, "
            sCadena += "l.usuario, "
            sCadena += "l.usufecha, "
            sCadena += "l.usuhora, "
            sCadena += "l.proveedor, "
            sCadena += "l.curb, "
            sCadena += "l.corte, "
            sCadena += "l.cobro, "
            sCadena += "l.concepto, "
            sCadena += "l.ingreso, "
            sCadena += "l.bloqueado, "
            sCadena += "l.claveweb, "
            sCadena += "l.emailcobranza, "
            sCadena += "l.embarcar, "
            sCadena += "l.foto, "
            sCadena += "l.puntos, "
            sCadena += "l.recomendado, "
            sCadena += "l.comision, "
            sCadena += "l.nuevo, "
            sCadena += "l.localidad, "
            sCadena += "l.numerointerior, "
            sCadena += "l.numeroexterior, "
            sCadena += "l.uso, "
            sCadena += "l.guid, "
            sCadena += "l.tiendaAsignada, "
            sCadena += "l.genero, "
            sCadena += "l.vigenciaInicial, "
            sCadena += "l.fechaVencimiento, "
            sCadena += "l.limitedia, "
            sCadena += "l.limitemensual, "
            sCadena += "l.horario, "
            sCadena += "l.diasservicio, "
            sCadena += "l.estatus, "
            sCadena += "l.folio, "
            sCadena += "l.diaenviar, "
            sCadena += "l.Unidaddenegocio "

            Console.WriteLine(sCadena)

            sResultado = sql.SQLExec(sCadena)

            If sResultado <> "Ok." Then
                Return "Error: clients Insert " & sResultado
            End If

            '****************** CONTACTOS
            sResultado = sql.SQLExec("DELETE FROM " & sBase & "contactos WHERE cliente IN " & sCliente)
            If sResultado <> "Ok." Then
                Return "Error: contactos dl " & sResultado
            End If

            sCadena = "INSERT INTO " & sBase & "contactos (" & _
                "cliente, " & _
                "nombre, " & _
                "puesto, " & _
                "email, " & _
                "telefono, " & _
                "celular) " & _
                "SELECT "
            sCadena += "l.cliente, "
            sCadena += "l.nombre, "
            sCadena += "l.puesto, "
            sCadena += "l.email, "
            sCadena += "l.telefono, "
            sCadena += "l.celular "
            sCadena += "FROM contactos l "
            sCadena += "WHERE l.cliente IN " & sCliente
            Console.WriteLine(sCadena)


            sResultado = sql.SQLExec(sCadena)
            If sResultado <> "Ok." Then
                Return "Error: contactos Insert " & sResultado
            End If

            '****************** DIRECCIONES DE EMBARQUE
            sResultado = sql.SQLExec("DELETE FROM " & sBase & "diremb WHERE cliente IN " & sCliente)
            If sResultado <> "Ok." Then
                Return "Error: diremb dl " & sResultado
            End If

            sCadena = "INSERT INTO " & sBase & "diremb (" & _
                "cliente, " & _
                "Direccion, " & _
                "claveembarque " & _
                ") " & _
                "SELECT "
            sCadena += "l.cliente, "
            sCadena += "l.Direccion, "
            sCadena += "l.claveembarque "
            sCadena += "FROM diremb l "
            sCadena += "WHERE l.cliente IN " & sCliente
            Console.WriteLine(sCadena)

            sResultado = sql.SQLExec(sCadena)

            If sResultado <> "Ok." Then
                Return "Error: diremb Insert " & sResultado
            End If

            Return "Ok."
        Catch ex As Exception
            logFile("Error: en clients " & ex.ToString)
            Return "Error: en clients " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Turns any value into trimmed text. A null reference makes ToString throw, and the catch
    ''' turns that into "". DBNull converts to "" as well, so missing columns never throw out of
    ''' this method.
    ''' </summary>
    Public Function cNull(ByVal dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Parses the value's text as an Integer. Text that is not an integer, an overflowing number or
    ''' a null all give 0.
    ''' </summary>
    Public Function val(ByVal dato As Object) As Integer
        Try
            Return Integer.Parse(dato.ToString)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Adds a timestamped line to today's log file and echoes it to the console. The file name
    ''' carries the date as yyyyMMdd.
    ''' </summary>
    Public Sub logFile(ByVal sData As String)
        sData = sData & vbNewLine

        ' Only the file dated exactly ten days back is deleted, so a file from a day the service
        ' did not run stays on disk.
        Dim path1 = String.Format("{0}\Temp\Concentrador_clientes{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10)) 'El manos 10 no creo que haya restore del Server SQL/HANA, sino para que me sirve mi back.
        If File.Exists(path1) Then
            File.Delete(path1)
        End If

        Dim path = String.Format("{0}\Temp\Concentrador_clientes{1:yyyyMMdd}.txt", AppPath, Now) 'Aqui esta el nombre del archivo plano de Log res guardase en Logs
        ' Write errors, such as a missing Temp folder, are ignored so that logging never
        ' interrupts the sync. The console echo below still runs.
        Try
            File.AppendAllText(path, Now.ToString & " --- " & sData)
        Catch ex As Exception

        End Try

        'Logmessage
        Console.Write(Now.ToString & " --- " & sData)
    End Sub
End Class
