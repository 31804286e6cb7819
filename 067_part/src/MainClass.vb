' Copies the local estaciones table into each remote terminal database listed in terminales,
' reaching each one through a linked server. Main points the shared sql helper at ConnectionString
' and runs EnviaEstacion. EnviaEstacion takes a new version number from the consec counter, stamps
' the pending 'estaciones' rows of terminaltareas with it, and resets to '0' the rows whose guid
' has no station. It then calls EnviaEstaciones once per terminal. EnviaEstaciones probes the
' terminal, adds a linked server when none exists, updates the remote rows that already exist,
' inserts the ones that are missing, and deletes the task rows it handled. Each outcome goes to
' terminales.status and, through logFile, to a dated text file and the console.
Imports SQLCloudV24

Public Class MainClass

    ''' <summary>
    ''' Main passes this to sql.SetConnection, so the caller assigns it before calling Main.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Every query in the class runs through this one helper. It also holds the statement that
    ''' CreateUpdate, AddField and Exec build, which is why EnviaEstacion calls Reset before each
    ''' status update.
    ''' </summary>
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Root folder under which logFile writes and deletes the Temp\Concentrador_estaciones files,
    ''' so the caller sets it before the first log line.
    ''' </summary>
    Public AppPath As String = ""
    Dim sql_terminal As New SQLServerTools
    Public uid As String = ""

    Public gf As New GlobalFunctions


    ''' <summary>
    ''' Entry point for one pass. Any exception here is only logged, and Main returns normally, so
    ''' its caller never sees a failure.
    ''' </summary>
    Public Sub Main() 


        Try
            ' This must run before anything else, because TraeSiguiente, EnviaEstacion and
            ' EnviaEstaciones all query through this connection.
            sql.SetConnection(ConnectionString)

            logFile("Inicia SERVICIO Estacion")
            EnviaEstacion()
            logFile("Fin del SERVICIO Estacion")
        Catch ex As Exception
            logFile("Error: " & ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Returns the next value of the named counter in table consec and stores it. The first call
    ''' for a name inserts 1 and returns 1. Any exception returns 0, the value the zeroing step in
    ''' EnviaEstacion writes to tipo, so EnviaEstacion stops on it.
    ''' </summary>
    Public Function TraeSiguiente(sDato As String) As Integer

        Dim nConsec As Integer = 0
        Try
            ' The counter name is wrapped in quotes with its apostrophes doubled by cSql. The row
            ' is then read and written back in two separate statements.
            Dim dt_consec As DataTable = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" & cSql(sDato) & "'")

            If dt_consec.Rows.Count > 0 Then
                ' Worked example: a stored consec of 41 gives nConsec 42, which is written back
                ' and returned, so the next call returns 43.
                nConsec = dt_consec.Rows(0)("consec") + 1
                sql.SQLExec("UPDATE consec SET consec = " & nConsec & " WHERE dato = '" & cSql(sDato) & "'")
                Return nConsec
            Else
                ' A name with no row yet starts its counter here, so the first version ever handed
                ' out is 1.
                sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & cSql(sDato) & "')")
                Return 1
            End If
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Runs the whole send for one version. Any failure before the loop ends the pass after
    ''' logging. Failures inside the loop are recorded per terminal, and the loop moves on to the
    ''' next one.
    ''' </summary>
    Public Sub EnviaEstacion()

        Try
            Dim sSQL As String = ""
            ' The terminal list is read once, before the version is stamped, and the loop below
            ' walks this snapshot.
            Dim dt_terminales = sql.SQLTable("SELECT * FROM terminales")

            ' Each pass takes a fresh version. For example, with the counter at 41, this pass
            ' works only on task rows whose tipo becomes '42'.
            Dim nVersion As Integer = TraeSiguiente("VEstacion")
            ' Returning here skips the stamping and zeroing, so the task rows keep their old tipo
            ' until a later pass gets a version.
            If nVersion = 0 Then
                logFile("Error: no se pudo obtener la version de estaciones")
                Return
            End If
            ' Every 'estaciones' task row gets the new version as text, whatever its previous
            ' tipo. Rows left behind by a failed earlier pass are therefore retried under this
            ' version. The text SQLExec returns is logged, not checked.
            logFile("Creando version: " & sql.SQLExec("UPDATE terminaltareas SET tipo = '" & nVersion & "' WHERE mensaje = 'estaciones'"))

            ' Task rows whose guid matches no Estacion in Estaciones get tipo '0'. EnviaEstaciones
            ' selects and deletes only by the current version, so these rows are neither sent nor
            ' removed.
            Dim sSql_cero As String
            sSql_cero = "UPDATE terminaltareas SET "
            sSql_cero += "tipo = '0' "

            sSql_cero += " WHERE mensaje = 'estaciones' AND guid NOT IN (SELECT Estacion FROM Estaciones )"

            ' The zeroing statement is echoed to the console before it runs; its result text goes
            ' to the log on the next line.
            Console.WriteLine(sSql_cero)
            logFile("Creando version a cero: " & sql.SQLExec(sSql_cero))


            ' The inner Try keeps one terminal's failure from ending the loop, so each terminal
            ' gets its own status row.
            For Each terminal As DataRow In dt_terminales.Rows
                Try
                    ' The returned text is either "Ok." or a message starting with "Error", and it
                    ' is logged as it is.
                    sSQL = EnviaEstaciones(nVersion, terminal)
                    logFile(sSQL)

                    ' Reset clears the statement built on the previous pass of the loop before a
                    ' new UPDATE on terminales is built.
                    sql.Reset()
                    ' The terminales row is matched by its terminal value, with apostrophes
                    ' doubled.
                    sql.CreateUpdate("terminales", "terminal = '" & cSql(terminal("terminal")) & "'")
                    ' A status text starting with "Error" (EnviaEstaciones' own failures and its
                    ' "Error al enviar la estacion") is stored as an error. Any other text is
                    ' recorded as Ok. and also updates ultimocontacto.
                    If sSQL.StartsWith("Error") Then
                        sql.AddField("status", sSQL)
                    Else
                        sql.AddField("status", "Ok.")
                        sql.AddField("ultimocontacto", Now.ToString("yyy-MM-dd HH:mm:ss"))
                    End If
                    ' Exec runs the UPDATE built from the CreateUpdate and AddField calls above.
                    sql.Exec()
                Catch ex As Exception

                    ' This path covers exceptions raised outside EnviaEstaciones, such as from
                    ' logFile or the status update. The full exception text is stored in status.
                    ' If this Exec also throws, the exception leaves the loop and reaches the
                    ' outer Catch, and the remaining terminals are not processed.
                    sql.Reset()
                    sql.CreateUpdate("terminales", "terminal = '" & cSql(terminal("terminal")) & "'")
                    sql.AddField("status", "Error: " & ex.ToString)
                    sql.Exec()


                    logFile("Error: " & ex.ToString())
                End Try


            Next
            ' Releases the terminal snapshot once every row has been visited.
            dt_terminales.Dispose()

        Catch ex As Exception
            ' Reached when loading terminals, stamping or zeroing fails, or when the status write
            ' in the inner Catch throws. In each case the pass ends after logging.
            logFile("Error al subir la estacion: " & ex.ToString())
        End Try


    End Sub

    ''' <summary>
    ''' Sends the pending stations of one version to one terminal. It returns "Ok." when nothing is
    ''' pending or the copy succeeded, "Error: ..." when the update or insert does not return "Ok.",
    ''' and "Error al enviar la estacion: ..." on any exception. The terminal row must carry the
    ''' terminal, data_source, initial_catalog, user_id and password columns.
    ''' </summary>
    Public Function EnviaEstaciones(nVersion As Integer, terminal As DataRow) As String

        Try
            Dim sStatus As String = ""

            ' TOP 1 only tests whether at least one task of this version exists for this terminal.
            ' emisor is compared with the terminal value after cNull trims it.
            Dim dt_tareas As DataTable = sql.SQLTable("SELECT TOP 1 * FROM terminaltareas WHERE  tipo = '" & nVersion & "' AND mensaje = 'estaciones' AND emisor = '" & cNull(terminal("terminal")).Replace("'", "''") & "'")
            ' With no pending task, the method returns without contacting the terminal, so
            ' EnviaEstacion still records Ok. and a new ultimocontacto.
            If dt_tareas.Rows.Count = 0 Then
                dt_tareas.Dispose()
                Return "Ok."
            End If

            ' This connection string is built straight from the terminal's columns and is used
            ' only for the probe below.
            Dim sConn As String
            sConn = "Data Source=" & terminal("data_source") _
            & ";Initial Catalog=" & terminal("initial_catalog") _
            & ";User ID=" & terminal("user_id") _
            & ";Password=" & terminal("password") _
            & ";Persist Security Info=True"

            logFile(terminal("terminal"))
            Console.WriteLine("Data Source=" & terminal("data_source") & ";Initial Catalog=" & terminal("initial_catalog"))

            ' Opening and closing right away makes an unreachable server or rejected login throw
            ' here. That happens before any linked server is added or any remote row is touched,
            ' and the Catch turns it into the error text.
            Using SqlConn As New SqlClient.SqlConnection(sConn)
                SqlConn.Open()
                SqlConn.Close()
                SqlConn.Dispose()
            End Using

            ' The linked server is named after the terminal value, so sys.servers is checked by
            ' that name to avoid adding it twice.
            Dim dt_servers As DataTable = sql.SQLTable("SELECT 1 FROM sys.servers WHERE name = '" & cNull(terminal("terminal")).Replace("'", "''") & "'")
            If dt_servers.Rows.Count = 0 Then

                ' The linked server points at the terminal's data_source through the SQLNCLI
                ' provider. The text SQLExec returns is only logged, so a failure here shows up
                ' later, when the four-part names are used.
                logFile(sql.SQLExec("EXEC sp_addlinkedserver @server='" & cNull(terminal("terminal")).Replace("'", "''") _
                    & "', @srvproduct='', @provider='SQLNCLI', @datasrc='" & cNull(terminal("data_source")).Replace("'", "''") & "';"))

                ' Maps the local login to the terminal's user_id and password. This pair runs only
                ' when the server name is missing, so later edits to those columns in terminales
                ' do not reach an existing linked server.
                logFile(sql.SQLExec("EXEC sp_addlinkedsrvlogin @rmtsrvname='" & cNull(terminal("terminal")).Replace("'", "''") _
                    & "', @useself='false',@rmtuser='" & cNull(terminal("user_id")).Replace("'", "''") _
                    & "',@rmtpassword='" & cNull(terminal("password")).Replace("'", "''") & "';"))

            End If
            dt_servers.Dispose()

            ' Builds the four-part prefix, doubling closing brackets inside each name. For
            ' example, terminal CAJA1 with catalog Tienda gives [CAJA1].[Tienda].dbo., and
            ' "estaciones" is then appended.
            Dim table_name As String = "[" & cNull(terminal("terminal")).Replace("]", "]]") & "].[" & cNull(terminal("initial_catalog")).Replace("]", "]]") & "].dbo."


            Dim sSQL As String
            ' UPDATE ... FROM copies each listed column from local row p onto the remote row p2
            ' with the same estacion. Only stations named by a pending task of this version and
            ' terminal are touched. Estacion itself is the join key and is not set.
            sSQL = "UPDATE " & table_name & "estaciones SET "
            sSQL += "Moneda = p.Moneda, "
            sSQL += "Almacen = p.Almacen, "
            sSQL += "Venta = p.Venta, "
            sSQL += "Lector = p.Lector, "
            sSQL += "ImpFact = p.ImpFact, "
            sSQL += "TantosFac = p.TantosFac, "
            sSQL += "ImpRem = p.ImpRem, "
            sSQL += "TantosRem = p.TantosRem, "
            sSQL += "TantosDev = p.TantosDev, "
            sSQL += "ImpDev = p.ImpDev, "
            sSQL += "CobroFac = p.CobroFac, "
            sSQL += "CobroRem = p.CobroRem, "
            sSQL += "CommPort = p.CommPort, "
            sSQL += "DigitoComm = p.DigitoComm, "
            sSQL += "VentaRapida = p.VentaRapida, "
            sSQL += "Velocidad = p.Velocidad, "
            sSQL += "AGENTE = p.AGENTE, "
            sSQL += "RPRODS = p.RPRODS, "
            sSQL += "RCLIENTES = p.RCLIENTES, "
            sSQL += "MUSICA = p.MUSICA, "
            sSQL += "Cajon = p.Cajon, "
            sSQL += "CambiarDoc = p.CambiarDoc, "
            sSQL += "COMPRARAPIDA = p.COMPRARAPIDA, "
            sSQL += "PAGACOMPRA = p.PAGACOMPRA, "
            sSQL += "PartFac = p.PartFac, "
            sSQL += "MONITOR = p.MONITOR, "
            sSQL += "SerieLote = p.SerieLote, "
            sSQL += "Pagos = p.Pagos, "
            sSQL += "Precant = p.Precant, "
            sSQL += "ConcentraVentas = p.ConcentraVentas, "
            sSQL += "servidor = p.servidor, "
            sSQL += "Bitacora = p.Bitacora, "
            sSQL += "Gastos = p.Gastos, "
            sSQL += "Viaje = p.Viaje, "
            sSQL += "cobroencaja = p.cobroencaja, "
            sSQL += "vencomp = p.vencomp, "
            sSQL += "Incrementos = p.Incrementos, "
            sSQL += "CallerId = p.CallerId, "
            sSQL += "unidadespunto = p.unidadespunto, "
            sSQL += "recestaciones = p.recestaciones, "
            sSQL += "existenciapunto = p.existenciapunto, "
            sSQL += "enventa = p.enventa, "
            sSQL += "porsurt = p.porsurt, "
            sSQL += "autorizapedido = p.autorizapedido, "
            sSQL += "intereses = p.intereses, "
            sSQL += "decimales = p.decimales, "
            sSQL += "ndecimales = p.ndecimales, "
            sSQL += "scajon = p.scajon, "
            sSQL += "pcajon = p.pcajon, "
            sSQL += "bascula = p.bascula, "
            sSQL += "procbascula = p.procbascula, "
            sSQL += "pbascula = p.pbascula, "
            sSQL += "torreta = p.torreta, "
            sSQL += "proctorreta = p.proctorreta, "
            sSQL += "ptorreta = p.ptorreta, "
            sSQL += "inventario = p.inventario, "
            sSQL += "precios = p.precios, "
            sSQL += "lectorserial = p.lectorserial, "
            sSQL += "proclector = p.proclector, "
            sSQL += "plector = p.plector, "
            sSQL += "Desconectado = p.Desconectado, "
            sSQL += "Imagen = p.Imagen, "
            sSQL += "informacion = p.informacion, "
            sSQL += "ProcDesc = p.ProcDesc, "
            sSQL += "PuntoDeVenta = p.PuntoDeVenta, "
            sSQL += "cliente = p.cliente, "
            sSQL += "PorUsuario = p.PorUsuario, "
            sSQL += "sucursales = p.sucursales, "
            sSQL += "pticket = p.pticket, "
            sSQL += "ticket = p.ticket, "
            sSQL += "ticketcorte = p.ticketcorte, "
            sSQL += "configticket = p.configticket, "
            sSQL += "ietiquetas = p.ietiquetas, "
            sSQL += "ietiquetasmarca = p.ietiquetasmarca, "
            sSQL += "ietiquetaspuerto = p.ietiquetaspuerto, "
            sSQL += "basculalector = p.basculalector, "
            sSQL += "vbascula = p.vbascula, "
            sSQL += "bitbascula = p.bitbascula, "
            sSQL += "paridadbascula = p.paridadbascula, "
            sSQL += "vtorreta = p.vtorreta, "
            sSQL += "bittorreta = p.bittorreta, "
            sSQL += "paridadtorreta = p.paridadtorreta, "
            sSQL += "agregaprod = p.agregaprod, "
            sSQL += "vendedor = p.vendedor, "
            sSQL += "busquedagrafica = p.busquedagrafica, "
            sSQL += "impsalidas = p.impsalidas, "
            sSQL += "tantossalidas = p.tantossalidas, "
            sSQL += "PrecioDeCliente = p.PrecioDeCliente, "
            sSQL += "presentacion = p.presentacion, "
            sSQL += "cobranza = p.cobranza, "
            sSQL += "Duplicado = p.Duplicado, "
            sSQL += "unaventapendiente = p.unaventapendiente, "
            sSQL += "comodin = p.comodin, "
            sSQL += "pagosparciales = p.pagosparciales, "
            sSQL += "cobrohora = p.cobrohora, "
            sSQL += "horas = p.horas, "
            sSQL += "comodinobligatorio = p.comodinobligatorio, "
            sSQL += "columnadescuento = p.columnadescuento, "
            sSQL += "columnapresentacion = p.columnapresentacion, "
            sSQL += "leyendacomodin = p.leyendacomodin, "
            sSQL += "basculaestabilizacion = p.basculaestabilizacion, "
            sSQL += "Trazar = p.Trazar, "
            sSQL += "verificador = p.verificador, "
            sSQL += "solicitarseries = p.solicitarseries, "
            sSQL += "solicitarlotes = p.solicitarlotes, "
            sSQL += "touchscreen = p.touchscreen, "
            sSQL += "conimpuesto = p.conimpuesto, "
            sSQL += "ventasportelefono = p.ventasportelefono, "
            sSQL += "bloquear = p.bloquear, "
            sSQL += "miservidor = p.miservidor, "
            sSQL += "scriptinicio = p.scriptinicio, "
            sSQL += "preferentementeefectivo = p.preferentementeefectivo, "
            sSQL += "serieFactura = p.serieFactura, "
            sSQL += "serieNC = p.serieNC, "
            sSQL += "serieTicketFactura = p.serieTicketFactura, "
            sSQL += "serieRemision = p.serieRemision, "
            sSQL += "serieTicket = p.serieTicket, "
            sSQL += "terminalCobro = p.terminalCobro, "
            sSQL += "idStoreTerminal = p.idStoreTerminal, "
            sSQL += "numeroTerminal = p.numeroTerminal, "
            sSQL += "tipoTerminal = p.tipoTerminal, "
            sSQL += "tiempoAire = p.tiempoAire, "
            sSQL += "serieTiempoAire = p.serieTiempoAire, "
            sSQL += "usuarioTiempoAire = p.usuarioTiempoAire, "
            sSQL += "passwordTiempoAire = p.passwordTiempoAire, "
            sSQL += "cajeroTiempoAire = p.cajeroTiempoAire, "
            sSQL += "mensajeTerminal = p.mensajeTerminal, "
            sSQL += "mensajeTiempoAire = p.mensajeTiempoAire, "
            sSQL += "lectorHuella = p.lectorHuella, "
            sSQL += "modeloLectorHuella = p.modeloLectorHuella, "
            sSQL += "FactEInPOS = p.FactEInPOS, "
            sSQL += "tockens = p.tockens, "
            sSQL += "sincronizado1 = p.sincronizado1, "
            sSQL += "pines = p.pines, "
            sSQL += "cajadecobro = p.cajadecobro, "
            sSQL += "TecladoCobro = p.TecladoCobro, "
            sSQL += "FreeCommerce = p.FreeCommerce "
            ' DISTINCT on guid means several task rows for one station still join that station
            ' only once.
            sSQL += "FROM estaciones p INNER JOIN( SELECT distinct t.guid FROM terminaltareas t "
            sSQL += "WHERE tipo = '" & nVersion & "' AND mensaje = 'estaciones' AND emisor = '" & cSql(terminal("terminal")) & "') As t2 "
            sSQL += "ON p.estacion = t2.guid  "
            sSQL += "INNER JOIN " & table_name & "estaciones AS p2 ON p.estacion = p2.estacion  "

            Console.WriteLine(sSQL)

            ' SQLExec reports success as the exact text "Ok."; any other text is treated as a
            ' failure.
            sStatus = sql.SQLExec(sSQL)
            If sStatus <> "Ok." Then
                ' Returning here skips the insert and the delete, so the task rows stay and the
                ' next pass stamps them with its new version and tries again.
                Return "Error: " & "estaciones Update " & sStatus
            End If

            ' Inserts the pending stations the remote table lacks. Columns are matched by
            ' position, so the column list, the SELECT list and the GROUP BY list below must keep
            ' the same order. Here TecladoCobro comes before cajadecobro, unlike the UPDATE.
            sSQL = "INSERT INTO " & table_name & "estaciones( "
            sSQL += "Estacion, "
            sSQL += "Moneda, "
            sSQL += "Almacen, "
            sSQL += "Venta, "
            sSQL += "Lector, "
            sSQL += "ImpFact, "
            sSQL += "TantosFac, "
            sSQL += "ImpRem, "
            sSQL += "TantosRem, "
            sSQL += "TantosDev, "
            sSQL += "ImpDev, "
            sSQL += "CobroFac, "
            sSQL += "CobroRem, "
            sSQL += "CommPort, "
            sSQL += "DigitoComm, "
            sSQL += "VentaRapida, "
            sSQL += "Velocidad, "
            sSQL += "AGENTE, "
            sSQL += "RPRODS, "
            sSQL += "RCLIENTES, "
            sSQL += "MUSICA, "
            sSQL += "Cajon, "
            sSQL += "CambiarDoc, "
            sSQL += "COMPRARAPIDA, "
            sSQL += "PAGACOMPRA, "
            sSQL += "PartFac, "
            sSQL += "MONITOR, "
            sSQL += "SerieLote, "
            sSQL += "Pagos, "
            sSQL += "Precant, "
            sSQL += "ConcentraVentas, "
            sSQL += "servidor, "
            sSQL += "Bitacora, "
            sSQL += "Gastos, "
            sSQL += "Viaje, "
            sSQL += "cobroencaja, "
            sSQL += "vencomp, "
            sSQL += "Incrementos, "
            sSQL += "CallerId, "
            sSQL += "unidadespunto, "
            sSQL += "recestaciones, "
            sSQL += "existenciapunto, "
            sSQL += "enventa, "
            sSQL += "porsurt, "
            sSQL += "autorizapedido, "
            sSQL += "intereses, "
            sSQL += "decimales, "
            sSQL += "ndecimales, "
            sSQL += "scajon, "
            sSQL += "pcajon, "
            sSQL += "bascula, "
            sSQL += "procbascula, "
            sSQL += "pbascula, "
            sSQL += "torreta, "
            sSQL += "proctorreta, "
            sSQL += "ptorreta, "
            sSQL += "inventario, "
            sSQL += "precios, "
            sSQL += "lectorserial, "
            sSQL += "proclector, "
            sSQL += "plector, "
            sSQL += "Desconectado, "
            sSQL += "Imagen, "
            sSQL += "informacion, "
            sSQL += "ProcDesc, "
            sSQL += "PuntoDeVenta, "
            sSQL += "cliente, "
            sSQL += "PorUsuario, "
            sSQL += "sucursales, "
            sSQL += "pticket, "
            sSQL += "ticket, "
            sSQL += "ticketcorte, "
            sSQL += "configticket, "
            sSQL += "ietiquetas, "
            sSQL += "ietiquetasmarca, "
            sSQL += "ietiquetaspuerto, "
            sSQL += "basculalector, "
            sSQL += "vbascula, "
            sSQL += "bitbascula, "
            sSQL += "paridadbascula, "
            sSQL += "vtorreta, "
            sSQL += "bittorreta, "
            sSQL += "paridadtorreta, "
            sSQL += "agregaprod, "
            sSQL += "vendedor, "
            sSQL += "busquedagrafica, "
            sSQL += "impsalidas, "
            sSQL += "tantossalidas, "
            sSQL += "PrecioDeCliente, "
            sSQL += "presentacion, "
            sSQL += "cobranza, "
            sSQL += "Duplicado, "
            sSQL += "unaventapendiente, "
            sSQL += "comodin, "
            sSQL += "pagosparciales, "
            sSQL += "cobrohora, "
            sSQL += "horas, "
            sSQL += "comodinobligatorio, "
            sSQL += "columnadescuento, "
            sSQL += "columnapresentacion, "
            sSQL += "leyendacomodin, "
            sSQL += "basculaestabilizacion, "
            sSQL += "Trazar, "
            sSQL += "verificador, "
            sSQL += "solicitarseries, "
            sSQL += "solicitarlotes, "
            sSQL += "touchscreen, "
            sSQL += "conimpuesto, "
            sSQL += "ventasportelefono, "
            sSQL += "bloquear, "
            sSQL += "miservidor, "
            sSQL += "scriptinicio, "
            sSQL += "preferentementeefectivo, "
            sSQL += "serieFactura, "
            sSQL += "serieNC, "
            sSQL += "serieTicketFactura, "
            sSQL += "serieRemision, "
            sSQL += "serieTicket, "
            sSQL += "terminalCobro, "
            sSQL += "idStoreTerminal, "
            sSQL += "numeroTerminal, "
            sSQL += "tipoTerminal, "
            sSQL += "tiempoAire, "
            sSQL += "serieTiempoAire, "
            sSQL += "usuarioTiempoAire, "
            sSQL += "passwordTiempoAire, "
            sSQL += "cajeroTiempoAire, "
            sSQL += "mensajeTerminal, "
            sSQL += "mensajeTiempoAire, "
            sSQL += "lectorHuella, "
            sSQL += "modeloLectorHuella, "
            sSQL += "FactEInPOS, "
            sSQL += "tockens, "
            sSQL += "sincronizado1, "
            sSQL += "pines, "
            sSQL += "TecladoCobro, "
            sSQL += "cajadecobro, "
            sSQL += "FreeCommerce )"

            sSQL += "SELECT "
            sSQL += "p.Estacion, "
            sSQL += "p.Moneda, "
            sSQL += "p.Almacen, "
            sSQL += "p.Venta, "
            sSQL += "p.Lector, "
            sSQL += "p.ImpFact, "
            sSQL += "p.TantosFac, "
            sSQL += "p.ImpRem, "
            sSQL += "p.TantosRem, "
            sSQL += "p.TantosDev, "
            sSQL += "p.ImpDev, "
            sSQL += "p.CobroFac, "
            sSQL += "p.CobroRem, "
            sSQL += "p.CommPort, "
            sSQL += "p.DigitoComm, "
            sSQL += "p.VentaRapida, "
            sSQL += "p.Velocidad, "
            sSQL += "p.AGENTE, "
            sSQL += "p.RPRODS, "
            sSQL += "p.RCLIENTES, "
            sSQL += "p.MUSICA, "
            sSQL += "p.Cajon, "
            sSQL += "p.CambiarDoc, "
            sSQL += "p.COMPRARAPIDA, "
            sSQL += "p.PAGACOMPRA, "
            sSQL += "p.PartFac, "
            sSQL += "p.MONITOR, "
            sSQL += "p.SerieLote, "
            sSQL += "p.Pagos, "
            sSQL += "p.Precant, "
            sSQL += "p.ConcentraVentas, "
            sSQL += "p.servidor, "
            sSQL += "p.Bitacora, "
            sSQL += "p.Gastos, "
            sSQL += "p.Viaje, "
            sSQL += "p.cobroencaja, "
            sSQL += "p.vencomp, "
            sSQL += "p.Incrementos, "
            sSQL += "p.CallerId, "
            sSQL += "p.unidadespunto, "
            sSQL += "p.recestaciones, "
            sSQL += "p.existenciapunto, "
            sSQL += "p.enventa, "
            sSQL += "p.porsurt, "
            sSQL += "p.autorizapedido, "
            sSQL += "p.intereses, "
            sSQL += "p.decimales, "
            sSQL += "p.ndecimales, "
            sSQL += "p.scajon, "
            sSQL += "p.pcajon, "
            sSQL += "p.bascula, "
            sSQL += "p.procbascula, "
            sSQL += "p.pbascula, "
            sSQL += "p.torreta, "
            sSQL += "p.proctorreta, "
            sSQL += "p.ptorreta, "
            sSQL += "p.inventario, "
            sSQL += "p.precios, "
            sSQL += "p.lectorserial, "
            sSQL += "p.proclector, "
            sSQL += "p.plector, "
            sSQL += "p.Desconectado, "
            sSQL += "p.Imagen, "
            sSQL += "p.informacion, "
            sSQL += "p.ProcDesc, "
            sSQL += "p.PuntoDeVenta, "
            sSQL += "p.cliente, "
            sSQL += "p.PorUsuario, "
            sSQL += "p.sucursales, "
            sSQL += "p.pticket, "
            sSQL += "p.ticket, "
            sSQL += "p.ticketcorte, "
            sSQL += "p.configticket, "
            sSQL += "p.ietiquetas, "
            sSQL += "p.ietiquetasmarca, "
            sSQL += "p.ietiquetaspuerto, "
            sSQL += "p.basculalector, "
            sSQL += "p.vbascula, "
            sSQL += "p.bitbascula, "
            sSQL += "p.paridadbascula, "
            sSQL += "p.vtorreta, "
            sSQL += "p.bittorreta, "
            sSQL += "p.paridadtorreta, "
            sSQL += "p.agregaprod, "
            sSQL += "p.vendedor, "
            sSQL += "p.busquedagrafica, "
            sSQL += "p.impsalidas, "
            sSQL += "p.tantossalidas, "
            sSQL += "p.PrecioDeCliente, "
            sSQL += "p.presentacion, "
            sSQL += "p.cobranza, "
            sSQL += "p.Duplicado, "
            sSQL += "p.unaventapendiente, "
            sSQL += "p.comodin, "
            sSQL += "p.pagosparciales, "
            sSQL += "p.cobrohora, "
            sSQL += "p.horas, "
            sSQL += "p.comodinobligatorio, "
            sSQL += "p.columnadescuento, "
            sSQL += "p.columnapresentacion, "
            sSQL += "p.leyendacomodin, "
            sSQL += "p.basculaestabilizacion, "
            sSQL += "p.Trazar, "
            sSQL += "p.verificador, "
            sSQL += "p.solicitarseries, "
            sSQL += "p.solicitarlotes, "
            sSQL += "p.touchscreen, "
            sSQL += "p.conimpuesto, "
            sSQL += "p.ventasportelefono, "
            sSQL += "p.bloquear, "
            sSQL += "p.miservidor, "
            sSQL += "p.scriptinicio, "
            sSQL += "p.preferentementeefectivo, "
            sSQL += "p.serieFactura, "
            sSQL += "p.serieNC, "
            sSQL += "p.serieTicketFactura, "
            sSQL += "p.serieRemision, "
            sSQL += "p.serieTicket, "
            sSQL += "p.terminalCobro, "
            sSQL += "p.idStoreTerminal, "
            sSQL += "p.numeroTerminal, "
            sSQL += "p.tipoTerminal, "
            sSQL += "p.tiempoAire, "
            sSQL += "p.serieTiempoAire, "
            sSQL += "p.usuarioTiempoAire, "
            sSQL += "p.passwordTiempoAire, "
            sSQL += "p.cajeroTiempoAire, "
            sSQL += "p.mensajeTerminal, "
            sSQL += "p.mensajeTiempoAire, "
            sSQL += "p.lectorHuella, "
            sSQL += "p.modeloLectorHuella, "
            sSQL += "p.FactEInPOS, "
            sSQL += "p.tockens, "
            sSQL += "p.sincronizado1, "
            sSQL += "p.pines, "
            sSQL += "p.TecladoCobro, "
            sSQL += "p.cajadecobro, "
            sSQL += "p.FreeCommerce "

            ' This join has no DISTINCT, so a station with several task rows of this version
            ' appears several times before grouping.
            sSQL += "FROM estaciones p INNER JOIN terminaltareas t ON p.estacion = t.guid  "
            sSQL += "WHERE t.tipo = '" & nVersion & "' AND t.mensaje = 'estaciones' AND t.emisor = '" & cSql(terminal("terminal")) & "' "
            ' NOT EXISTS skips stations already present remotely, which the UPDATE above has just
            ' refreshed, so no station is inserted twice.
            sSQL += "AND NOT EXISTS (SELECT 1 FROM " & table_name & "estaciones p1 WHERE  p1.estacion = p.estacion ) "
            ' Grouping on every selected column collapses duplicate join rows. For example, two
            ' task rows for guid G yield one inserted row for G. A new column has to be added here
            ' too.
            sSQL += "GROUP BY "
            sSQL += "p.Estacion, "
            sSQL += "p.Moneda, "
            sSQL += "p.Almacen, "
            sSQL += "p.Venta, "
            sSQL += "p.Lector, "
            sSQL += "p.ImpFact, "
            sSQL += "p.TantosFac, "
            sSQL += "p.ImpRem, "
            sSQL += "p.TantosRem, "
            sSQL += "p.TantosDev, "
            sSQL += "p.ImpDev, "
            sSQL += "p.CobroFac, "
            sSQL += "p.CobroRem, "
            sSQL += "p.CommPort, "
            sSQL += "p.DigitoComm, "
            sSQL += "p.VentaRapida, "
            sSQL += "p.Velocidad, "
            sSQL += "p.AGENTE, "
            sSQL += "p.RPRODS, "
            sSQL += "p.RCLIENTES, "
            sSQL += "p.MUSICA, "
            sSQL += "p.Cajon, "
            sSQL += "p.CambiarDoc, "
            sSQL += "p.COMPRARAPIDA, "
            sSQL += "p.PAGACOMPRA, "
            sSQL += "p.PartFac, "
            sSQL += "p.MONITOR, "
            sSQL += "p.SerieLote, "
            sSQL += "p.Pagos, "
            sSQL += "p.Precant, "
            sSQL += "p.ConcentraVentas, "
            sSQL += "p.servidor, "
            sSQL += "p.Bitacora, "
            sSQL += "p.Gastos, "
            sSQL += "p.Viaje, "
            sSQL += "p.cobroencaja, "
            sSQL += "p.vencomp, "
            sSQL += "p.Incrementos, "
            sSQL += "p.CallerId, "
            sSQL += "p.unidadespunto, "
            sSQL += "p.recestaciones, "
            sSQL += "p.existenciapunto, "
            sSQL += "p.enventa, "
            sSQL += "p.porsurt, "
            sSQL += "p.autorizapedido, "
            sSQL += "p.intereses, "
            sSQL += "p.decimales, "
            sSQL += "p.ndecimales, "
            sSQL += "p.scajon, "
            sSQL += "p.pcajon, "
            sSQL += "p.bascula, "
            sSQL += "p.procbascula, "
            sSQL += "p.pbascula, "
            sSQL += "p.torreta, "
            sSQL += "p.proctorreta, "
            sSQL += "p.ptorreta, "
            sSQL += "p.inventario, "
            sSQL += "p.precios, "
            sSQL += "p.lectorserial, "
            sSQL += "p.proclector, "
            sSQL += "p.plector, "
            sSQL += "p.Desconectado, "
            sSQL += "p.Imagen, "
            sSQL += "p.informacion, "
            sSQL += "p.ProcDesc, "
            sSQL += "p.PuntoDeVenta, "
            sSQL += "p.cliente, "
            sSQL += "p.PorUsuario, "
            sSQL += "p.sucursales, "
            sSQL += "p.pticket, "
            sSQL += "p.ticket, "
            sSQL += "p.ticketcorte, "
            sSQL += "p.configticket, "
            sSQL += "p.ietiquetas, "
            sSQL += "p.ietiquetasmarca, "
            sSQL += "p.ietiquetaspuerto, "
            sSQL += "p.basculalector, "
            sSQL += "p.vbascula, "
            sSQL += "p.bitbascula, "
            sSQL += "p.paridadbascula, "
            sSQL += "p.vtorreta, "
            sSQL += "p.bittorreta, "
            sSQL += "p.paridadtorreta, "
            sSQL += "p.agregaprod, "
            sSQL += "p.vendedor, "
            sSQL += "p.busquedagrafica, "
            sSQL += "p.impsalidas, "
            sSQL += "p.tantossalidas, "
            sSQL += "p.PrecioDeCliente, "
            sSQL += "p.presentacion, "
            sSQL += "p.cobranza, "
            sSQL += "p.Duplicado, "
            sSQL += "p.unaventapendiente, "
            sSQL += "p.comodin, "
            sSQL += "p.pagosparciales, "
            sSQL += "p.cobrohora, "
            sSQL += "p.horas, "
            sSQL += "p.comodinobligatorio, "
            sSQL += "p.columnadescuento, "
            sSQL += "p.columnapresentacion, "
            sSQL += "p.leyendacomodin, "
            sSQL += "p.basculaestabilizacion, "
            sSQL += "p.Trazar, "
            sSQL += "p.verificador, "
            sSQL += "p.solicitarseries, "
            sSQL += "p.solicitarlotes, "
            sSQL += "p.touchscreen, "
            sSQL += "p.conimpuesto, "
            sSQL += "p.ventasportelefono, "
            sSQL += "p.bloquear, "
            sSQL += "p.miservidor, "
            sSQL += "p.scriptinicio, "
            sSQL += "p.preferentementeefectivo, "
            sSQL += "p.serieFactura, "
            sSQL += "p.serieNC, "
            sSQL += "p.serieTicketFactura, "
            sSQL += "p.serieRemision, "
            sSQL += "p.serieTicket, "
            sSQL += "p.terminalCobro, "
            sSQL += "p.idStoreTerminal, "
            sSQL += "p.numeroTerminal, "
            sSQL += "p.tipoTerminal, "
            sSQL += "p.tiempoAire, "
            sSQL += "p.serieTiempoAire, "
            sSQL += "p.usuarioTiempoAire, "
            sSQL += "p.passwordTiempoAire, "
            sSQL += "p.cajeroTiempoAire, "
            sSQL += "p.mensajeTerminal, "
            sSQL += "p.mensajeTiempoAire, "
            sSQL += "p.lectorHuella, "
            sSQL += "p.modeloLectorHuella, "
            sSQL += "p.FactEInPOS, "
            sSQL += "p.tockens, "
            sSQL += "p.sincronizado1, "
            sSQL += "p.pines, "
            sSQL += "p.TecladoCobro, "
            sSQL += "p.cajadecobro, "
            sSQL += "p.FreeCommerce "

            Console.WriteLine(sSQL)


            ' A failed insert returns before the delete, leaving the task rows for the next pass,
            ' while the UPDATE already applied stays in place.
            sStatus = sql.SQLExec(sSQL)
            If sStatus <> "Ok." Then
                Return "Error: estaciones Insert " & sStatus
            End If
            ' Task rows are removed only after both statements return "Ok.", and only those of
            ' this version and terminal. Rows reset to '0' remain. This result is not checked.
            sql.SQLExec("DELETE FROM terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'estaciones' AND emisor = '" & cNull(terminal("terminal")).Replace("'", "''") & "' ")


            Return "Ok."
        Catch ex As Exception
            ' The full exception text is returned, and EnviaEstacion stores it in status because
            ' it starts with "Error".
            Return "Error al enviar la estacion: " & ex.ToString()
        End Try

    End Function

    ''' <summary>
    ''' Returns the value's text with surrounding spaces trimmed. A Nothing argument throws inside
    ''' ToString and is turned into "" by the Catch.
    ''' </summary>
    Private Function cNull(dato As Object) As String

        Try
            ' The trim matters for matching: the emisor filters and the linked-server name use
            ' this trimmed text, while cSql keeps surrounding spaces.
            Return dato.ToString.Trim()
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Doubles each apostrophe so the text can sit inside a quoted SQL literal, and returns "" for
    ''' Nothing. For example, a'b becomes a''b.
    ''' </summary>
    Private Function cSql(dato As Object) As String

        Try
            Return dato.ToString.Replace("'", "''")
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Appends one timestamped line to today's log file and echoes it to the console.
    ''' </summary>
    Public Sub logFile(sData As String)

        sData = sData & vbCrLf

        Dim cArchivoOld As Object
        ' Only the file stamped exactly ten days before today is removed, so a file whose tenth
        ' day passes without a run stays on disk. The delete sits outside the Try, so an exception
        ' from it reaches the caller.
        cArchivoOld = String.Format("{0}\Temp\Concentrador_estaciones{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10))

        If System.IO.File.Exists(cArchivoOld) Then
            System.IO.File.Delete(cArchivoOld)
        End If


        Dim cArchivo As Object
        cArchivo = String.Format("{0}\Temp\Concentrador_estaciones{1:yyyyMMdd}.txt", AppPath, Now)
        ' Failures writing the file are swallowed, so logging never stops a pass, and the console
        ' line below is still written.
        Try
            System.IO.File.AppendAllText(cArchivo, Now.ToString() & " --- " & sData)
        Catch
        End Try

        System.Console.Write(Now.ToString() & " --- " & sData)

    End Sub

End Class
