' Copies completed, not yet exported sales from each remote terminal database listed in the main
' database's terminales table into the main database. importaVentasRemotas points the shared
' sql_terminal helper at one terminal at a time, reads up to 100 pending sales and passes each to
' ImportaVenta. ImportaVenta first makes sure the customer exists through ImportaCliente, then
' upserts the sale, its payments, its line items and their options by guid or puid, posts
' inventory movements and finally flags the remote sale as exported. Both helpers keep state
' between calls: sql holds the main connection plus a statement built by Reset, CreateInsert or
' CreateUpdate and AddField, so every statement starts with Reset. Results travel as strings, with
' a leading "Ok." meaning success.
Imports System.Data.SqlClient

Public Class MainClass

    ''' <summary>
    ''' Main database connection; it must be set before Main runs, and it is also handed to each
    ''' Inventario object created in ImportaVenta.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Helper bound to the main database in Main; every read and write on the central copy goes
    ''' through it.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' Base folder for the daily log files, which logFile writes under its Temp subfolder.
    ''' </summary>
    Public AppPath As String = ""

    ''' <summary>
    ''' Rebound to each terminal in turn by importaVentasRemotas; ImportaVenta and ImportaCliente
    ''' read from whichever terminal it was last pointed at, so they only work correctly when called
    ''' from that loop.
    ''' </summary>
    Private sql_terminal As New SQLCloudV24.SQLServerTools

    ''' <summary>
    ''' Entry point: binds the main helper, then runs one import pass; exceptions here go only to
    ''' the console, not to the log file.
    ''' </summary>
    Sub Main()

        Try
            sql.SetConnection(ConnectionString)

            importaVentasRemotas()

        Catch exc As Exception
            Console.WriteLine("Error: " & exc.ToString())
        End Try

    End Sub

    Public Sub importaVentasRemotas()

        Try

            ' Each terminal row must supply data_source, initial_catalog, user_id, password and
            ' terminal, all of which are used below.
            Dim oTerminales = sql.SQLTable("SELECT * FROM terminales")

            For Each drTerminal As DataRow In oTerminales.Rows

                ' Per-terminal Try, so a terminal that cannot be reached or fails mid-import
                ' records its error in its own status and the loop moves on to the next terminal.
                Try

                    ' Obtengo la conexión a la nube
                    Dim sConn As String = "Data Source = " & drTerminal("data_source") & ";Initial Catalog=" & drTerminal("initial_catalog") & ";User ID=" & drTerminal("user_id") & ";Password=" & drTerminal("password") & ";Persist Security Info=True"
                    ' Rebinding here is what makes the later sql_terminal reads inside
                    ' ImportaVenta and ImportaCliente hit this terminal.
                    sql_terminal.SetConnection(sConn)

                    ' TOP 100 caps each pass; the rest stay at exportado = 0 until ImportaVenta
                    ' flags them, so they are picked up on later runs.
                    Dim oVentas As DataTable = sql_terminal.SQLTable("SELECT TOP 100 * FROM ventas WHERE exportado = 0 AND estado = 'CO'")

                    logFile("***" & drTerminal("data_source") & " - " & oVentas.Rows.Count)

                    For Each drVenta As DataRow In oVentas.Rows

                        ' The terminal code is stored on the imported sale so main rows can be
                        ' traced back to their source.
                        Dim sResultado As String = ImportaVenta(drVenta, drTerminal("terminal"))

                        logFile(sResultado)

                        ' Reset is required because ImportaVenta leaves its last statement in the
                        ' shared builder.
                        sql.Reset()
                        sql.CreateUpdate("terminales", "terminal = '" & SqlTexto(drTerminal("terminal")) & "'")
                        ' Only a result beginning with "Error:" is stored as the status; on the
                        ' other branch the last-contact time is stamped as well.
                        If sResultado.StartsWith("Error:") Then
                            logFile(sResultado)
                            sql.AddField("status", sResultado)
                        Else
                            logFile("Venta importada: " & drVenta("guid"))
                            sql.AddField("status", "Ok.")
                            sql.AddField("ultimocontacto", Now.ToString("yyy-MM-dd HH:mm:ss"))
                        End If

                        sql.Exec()

                    Next

                    oVentas.Dispose()

                Catch ex As Exception

                    ' Writes the full exception text into the terminal's status so the failure can
                    ' be seen from the main database.
                    sql.Reset()
                    sql.CreateUpdate("terminales", "terminal = '" & SqlTexto(drTerminal("terminal")) & "'")
                    sql.AddField("status", "Error: " & ex.ToString())
                    sql.Exec()

                    logFile("Error: " & ex.ToString())

                End Try

            Next

            oTerminales.Dispose()

        Catch exg As Exception

            ' Reached only when the terminal list itself cannot be read, or when an error escapes
            ' the per-terminal handler.
            logFile("Error al inicializar la importacion: " & exg.ToString())

        End Try

    End Sub

    ''' <summary>
    ''' Returns the value's text trimmed, for example "  ABC " gives "ABC"; DBNull gives an empty
    ''' string, and Nothing makes ToString throw, which is caught and also yields "".
    ''' </summary>
    Private Function cNull(dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal, for example O'Brien
    ''' becomes O''Brien; Convert.ToString turns Nothing or DBNull into an empty string.
    ''' </summary>
    Private Function SqlTexto(dato As Object) As String
        Return Convert.ToString(dato).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Parses with the current culture and falls back to 0 for anything that fails, including
    ''' DBNull, Nothing and non-numeric text; for example "abc" gives 0.
    ''' </summary>
    Public Function Val2(dato As Object) As Decimal
        Try
            Return Decimal.Parse(dato.ToString)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Copies one remote sale and everything hanging off it into the main database, returning "Ok."
    ''' text on success or the first failing result, which the caller logs and stores as the
    ''' terminal's status.
    ''' </summary>
    Public Function ImportaVenta(venta As DataRow, terminal As String) As String

        ' El sistema opera de la siguiente manera, Las ventas que se realicen en las sucursales remotas
        ' y que posteriormente se concentran el programa oficina, primeramente el terminal debe crear
        ' el cliente, si no existe en el programa principal, el cliente debe enviarse hacia el propio 
        ' terminal, hay que preveer que sea nuevo, y si no lo es, habria que importar losd atos completos
        ' hacia el programa remoto, y por ultimo, asignarle el cliente a la venta.
        ' Este proceso convierte al proceso en pesado, y hay que comprobar con el manual que lo sea posible

        ' Ejecuto una importancion del clienteventa(por si no existe y no enlazar una venta inexistente)
        Dim xresultadoCliente As String = ImportaCliente(venta)
        ' The sale is not written if copying the customer failed; ImportaCliente also returns
        ' "Ok." when the customer exists on neither side, so such sales still import.
        If xresultadoCliente.StartsWith("Error:") Then
            Return xresultadoCliente
        End If

        Dim vtaRegistrada As Integer

        Dim sResultadoventa As String
        ' Envio la informacion de la venta desde el remoto hacia el main

        ' Obtengo el registro de la venta en el principal
        Dim oVentas As DataTable = sql.SQLTable("SELECT * FROM ventas WHERE guid = '" & SqlTexto(venta("guid").ToString.Trim) & "'")

        ' Agrego la venta principal
        sql.Reset()
        If oVentas.Rows.Count = 0 Then

            sql.CreateInsert("ventas")

        Else

            sql.CreateUpdate("ventas", "guid = '" & SqlTexto(venta("guid").ToString.Trim) & "'")

        End If

        ' Most columns are copied as they come; nullable ones below get explicit defaults so the
        ' statement never carries DBNull for them.
        sql.AddField("guid", venta("guid").ToString.Trim)
        sql.AddField("ocupado", Val2(venta("ocupado")))
        sql.AddField("tipo_doc", venta("tipo_doc"))
        sql.AddField("no_referen", venta("no_referen"))
        sql.AddField("f_emision", venta("f_emision"))
        sql.AddField("f_venc", venta("f_venc"))
        sql.AddField("cliente", venta("cliente"))
        sql.AddField("vend", venta("vend"))
        sql.AddField("importe", venta("importe"))
        sql.AddField("descuento", venta("descuento"))
        sql.AddField("impuesto", venta("impuesto"))
        sql.AddField("precio", venta("precio"))
        sql.AddField("costo", venta("costo"))
        sql.AddField("almacen", venta("almacen"))
        sql.AddField("estado", venta("estado"))
        sql.AddField("observ", venta("observ"))
        sql.AddField("tipo_cam", venta("tipo_cam"))
        sql.AddField("moneda", venta("moneda"))
        sql.AddField("desc1", venta("desc1"))
        sql.AddField("desc2", venta("desc2"))
        sql.AddField("desc3", venta("desc3"))
        sql.AddField("desc4", venta("desc4"))
        sql.AddField("desc5", venta("desc5"))
        sql.AddField("datos", venta("datos"))
        sql.AddField("enfac", venta("enfac"))
        sql.AddField("iespecial", Val2(venta("iespecial")))
        ' Null defaults used in this block and the similar ones below: ventaref, cobranza, auto,
        ' ventaorigen, diario and origendev become 0, while desglose becomes 1.
        If Not DBNull.Value.Equals(venta("ventaref")) Then
            sql.AddField("ventaref", venta("ventaref"))
        Else
            sql.AddField("ventaref", 0)
        End If
        sql.AddField("cierre", venta("cierre"))

        If Not DBNull.Value.Equals(venta("desglose")) Then
            sql.AddField("desglose", venta("desglose"))
        Else
            sql.AddField("desglose", 1)
        End If

        If Not DBNull.Value.Equals(venta("cobranza")) Then
            sql.AddField("cobranza", venta("cobranza"))
        Else
            sql.AddField("cobranza", 0)
        End If

        sql.AddField("usuario", venta("usuario"))
        sql.AddField("usufecha", venta("usufecha"))
        sql.AddField("usuhora", venta("usuhora"))

        If Not DBNull.Value.Equals(venta("auto")) Then
            sql.AddField("auto", venta("auto"))
        Else
            sql.AddField("auto", 0)
        End If

        sql.AddField("relacion", cNull(venta("relacion")))
        ' Concatenating with "" turns DBNull into an empty string.
        sql.AddField("pedcli", "" & venta("pedcli"))
        sql.AddField("pemb", "" & venta("pemb"))
        sql.AddField("datemb", "" & venta("datemb"))
        sql.AddField("AplicarDes", venta("AplicarDes"))
        sql.AddField("TipoVenta", venta("TipoVenta"))
        ' The main copy always starts as not exported, whatever the terminal's flag was.
        sql.AddField("Exportado", 0)
        sql.AddField("sucursal", venta("sucursal"))
        sql.AddField("ventasuc", Val2(venta("ventasuc")))
        sql.AddField("pago1", venta("pago1"))
        sql.AddField("pago2", venta("pago2"))
        sql.AddField("pago3", venta("pago3"))
        sql.AddField("concepto1", venta("concepto1"))
        sql.AddField("concepto2", venta("concepto2"))
        sql.AddField("concepto3", venta("concepto3"))
        sql.AddField("comision", venta("comision"))
        sql.AddField("donativo", venta("donativo"))
        If Not DBNull.Value.Equals(venta("ventaorigen")) Then
            sql.AddField("ventaorigen", venta("ventaorigen"))
        Else
            sql.AddField("ventaorigen", 0)
        End If
        If Not DBNull.Value.Equals(venta("diario")) Then
            sql.AddField("diario", venta("diario"))
        Else
            sql.AddField("diario", 0)
        End If
        sql.AddField("caja", venta("caja"))
        If Not DBNull.Value.Equals(venta("origendev")) Then
            sql.AddField("origendev", venta("origendev"))
        Else
            sql.AddField("origendev", 0)
        End If
        sql.AddField("corte", "" & venta("corte"))
        sql.AddField("impreso", "" & venta("impreso"))
        sql.AddField("banco", "" & venta("banco"))
        sql.AddField("numerocheque", "" & venta("numerocheque"))
        sql.AddField("estacion", venta("estacion"))
        sql.AddField("interes", venta("interes"))
        sql.AddField("redondeo", venta("redondeo"))
        sql.AddField("ticket", venta("ticket"))
        sql.AddField("sucremota", cNull(venta("sucremota")))
        ' The terminal's own sale number is kept here because the main database assigns its own
        ' venta id.
        sql.AddField("venta_terminal", venta("venta"))
        sql.AddField("terminal", terminal)
        sql.AddField("seriedocumento", venta("seriedocumento"))

        ' CreateQuery assembles the statement text that sql.SQL() returns on the next line.
        sql.CreateQuery()
        ' New sales go through SQLExec_id, whose result carries the generated id; updates only
        ' need the plain result.
        sResultadoventa = If(oVentas.Rows.Count = 0, sql.SQLExec_id(sql.SQL()), sql.SQLExec(sql.SQL()))

        vtaRegistrada = 0

        If oVentas.Rows.Count = 0 Then

            If Not sResultadoventa.StartsWith("Ok.") Then
                Return sResultadoventa
            End If
            ' The id follows the three-character "Ok." prefix, so "Ok.1234" gives 1234; any other
            ' trailing text makes Integer.Parse throw, which lands in the caller's per-terminal
            ' handler.
            vtaRegistrada = Integer.Parse(sResultadoventa.Substring(3))

        Else
            If Not sResultadoventa.StartsWith("Ok.") Then
                Return sResultadoventa
            End If
            ' On update the sale keeps the id it already has in the main database.
            vtaRegistrada = oVentas.Rows(0)("venta")

        End If

        ' Ejecuto las importaciones de ventaspago

        Dim oVentasPagos As DataTable

        ' Payments are looked up on the terminal by the remote sale number and re-linked below to
        ' the main id in vtaRegistrada.
        oVentasPagos = sql_terminal.SQLTable("SELECT * FROM ventaspagos WHERE venta = " & venta("venta"))
        For Each drVentaPago As DataRow In oVentasPagos.Rows

            Dim oVentaPagoRegistrada As DataTable

            sql.Reset()
            ' Matching on the payment guid makes a rerun update the existing row instead of adding
            ' a duplicate.
            oVentaPagoRegistrada = sql.SQLTable("SELECT * FROM ventaspagos WHERE guid = '" & SqlTexto(cNull(drVentaPago("guid"))) & "'")
            If oVentaPagoRegistrada.Rows.Count = 0 Then
                sql.CreateInsert("ventaspagos")
            Else
                sql.CreateUpdate("ventaspagos", "guid = '" & SqlTexto(cNull(drVentaPago("guid"))) & "'")
            End If

            sql.AddField("Venta", vtaRegistrada)
            sql.AddField("pago", Val2(drVentaPago("pago")))
            sql.AddField("concepto", cNull(drVentaPago("concepto")))
            sql.AddField("pagomxn", Val2(drVentaPago("pagomxn")))
            sql.AddField("tc", Val2(drVentaPago("tc")))
            sql.AddField("moneda", cNull(drVentaPago("moneda")))
            sql.AddField("banco", cNull(drVentaPago("banco")))
            sql.AddField("referencia", cNull(drVentaPago("referencia")))
            sql.AddField("folio", cNull(drVentaPago("folio")))
            sql.AddField("guid", cNull(drVentaPago("guid")))
            sql.AddField("vale", cNull(drVentaPago("vale")))
            ' Exec runs the statement built since the last Reset and returns the result text
            ' checked below.
            sResultadoventa = sql.Exec()

            If Not sResultadoventa.StartsWith("Ok.") Then
                Console.WriteLine("Error al insertar el pago: " & sResultadoventa)
                Return sResultadoventa
            End If

            oVentaPagoRegistrada.Dispose()

        Next

        oVentasPagos.Dispose()

        ' Al terminar las ventaspagos, hay que entrar con las partidas de la venta

        Dim oPartidas As DataTable
        Dim oPartida As DataTable

        ' Line items are read from the terminal and matched in the main database by puid, for the
        ' same rerun reason as payments.
        oPartidas = sql_terminal.SQLTable("SELECT * FROM partvta WHERE venta = " & venta("venta"))
        For Each drPartida As DataRow In oPartidas.Rows

            Dim oPartidaRegistrada As DataTable

            sql.Reset()
            oPartidaRegistrada = sql.SQLTable("SELECT * FROM partvta WHERE puid = '" & SqlTexto(drPartida("puid").ToString.Trim) & "'")
            If oPartidaRegistrada.Rows.Count = 0 Then
                sql.CreateInsert("partvta")
            Else
                sql.CreateUpdate("partvta", "puid = '" & SqlTexto(drPartida("puid").ToString.Trim) & "'")
            End If

            ' Line items are linked to the main sale id; tipo_doc and serieDocumento come from the
            ' sale header, not the line.
            sql.AddField("venta", vtaRegistrada)
            sql.AddField("tipo_doc", "" & venta("tipo_doc"))
            If Not DBNull.Value.Equals(drPartida("no_referen")) Then
                sql.AddField("no_referen", drPartida("no_referen"))
            Else
                sql.AddField("no_referen", 0)
            End If
            sql.AddField("serieDocumento", venta("serieDocumento"))
            sql.AddField("articulo", drPartida("articulo"))
            sql.AddField("cantidad", drPartida("cantidad"))
            sql.AddField("precio", drPartida("precio"))
            sql.AddField("costo", drPartida("costo"))
            sql.AddField("costo_u", drPartida("costo_u"))
            sql.AddField("descuento", drPartida("descuento"))
            sql.AddField("impuesto", drPartida("impuesto"))
            sql.AddField("observ", drPartida("observ"))
            sql.AddField("partida", drPartida("partida"))
            sql.AddField("usuario", drPartida("usuario"))
            sql.AddField("usufecha", drPartida("usufecha"))
            sql.AddField("usuhora", drPartida("usuhora"))
            sql.AddField("almacen", drPartida("almacen"))
            sql.AddField("lista", drPartida("lista"))
            sql.AddField("clave", drPartida("clave"))
            sql.AddField("prcantidad", drPartida("prcantidad"))
            sql.AddField("prdescrip", cNull(drPartida("prdescrip")))
            sql.AddField("estado", drPartida("estado"))
            sql.AddField("preciobase", drPartida("preciobase"))
            sql.AddField("autorizado", "" & drPartida("autorizado"))
            sql.AddField("caja", drPartida("caja"))
            sql.AddField("devolucion", drPartida("devolucion"))
            sql.AddField("devconf", drPartida("devconf"))
            sql.AddField("id_entrada", drPartida("id_entrada"))
            sql.AddField("invent", drPartida("invent"))
            sql.AddField("idrh", cNull(drPartida("idrh")))
            sql.AddField("nombre", cNull(drPartida("nombre")))
            ' These three promo columns are left out of the statement entirely when null, unlike
            ' the defaulted columns above.
            If Not DBNull.Value.Equals(drPartida("idpromo")) Then
                sql.AddField("idpromo", drPartida("idpromo"))
            End If
            If Not DBNull.Value.Equals(drPartida("relpromo")) Then
                sql.AddField("relpromo", drPartida("relpromo"))
            End If
            If Not DBNull.Value.Equals(drPartida("relpromo2")) Then
                sql.AddField("relpromo2", drPartida("relpromo2"))
            End If
            sql.AddField("tipodescuento", cNull(drPartida("tipodescuento")))
            sql.AddField("clavedescuento", cNull(drPartida("clavedescuento")))
            sql.AddField("tipodesc", cNull(drPartida("tipodesc")))
            sql.AddField("codDesc", cNull(drPartida("codDesc")))
            sql.AddField("importe", drPartida("importe"))
            sql.AddField("puid", drPartida("puid").ToString.Trim)

            sResultadoventa = sql.Exec()

            If Not sResultadoventa.StartsWith("Ok.") Then
                Console.WriteLine(sResultadoventa)
                Return sResultadoventa
            End If

            ' Reread after writing to learn the line's main id_salida, which need not match the
            ' terminal's.
            oPartida = sql.SQLTable("SELECT * FROM partvta WHERE PUID = '" & SqlTexto(drPartida("puid").ToString.Trim) & "'")

            If oPartida.Rows.Count > 0 Then

                ' Options are read on the terminal by the remote id_salida but written under the
                ' main one.
                Dim oPartOpciones As DataTable = sql_terminal.SQLTable("SELECT * FROM partvtaopciones WHERE id_salida = " & drPartida("id_salida"))

                ' Existing options are deleted first, so a rerun replaces the set instead of
                ' piling up duplicates.
                sql.SQLExec("DELETE FROM partvtaopciones WHERE id_salida = " & oPartida.Rows(0)("id_salida"))

                For Each drPartOpciones As DataRow In oPartOpciones.Rows
                    sql.Reset()
                    sql.CreateInsert("partvtaopciones")
                    sql.AddField("id_salida", oPartida.Rows(0)("id_salida"))
                    sql.AddField("articulo", drPartOpciones("articulo"))
                    sql.AddField("idopcion", drPartOpciones("idopcion"))
                    sql.AddField("original", drPartOpciones("original"))

                    sResultadoventa = sql.Exec()

                    If Not sResultadoventa.StartsWith("Ok.") Then
                        Return sResultadoventa
                    End If


                Next

                oPartOpciones.Dispose()

            End If

            oPartidaRegistrada.Dispose()
            oPartida.Dispose()

        Next

        oPartidas.Dispose()

        Dim oPartidasOrigen As DataTable
        Dim oMovinv As DataTable

        ' Covers every main line item of this sale, including ones written by earlier runs, so a
        ' missing inventory movement is filled in on retry.
        oPartidasOrigen = sql.SQLTable("SELECT * FROM partvta WHERE venta = " & vtaRegistrada)
        For Each drPartida As DataRow In oPartidasOrigen.Rows

            ' A movement counts as already posted when article, sale id, operation VE, quantity
            ' and id_salida all match; if one is found nothing is posted again.
            oMovinv = sql.SQLTable("SELECT * FROM movsinv WHERE articulo = '" & SqlTexto(drPartida("articulo")) & "' AND " &
                                   "movimiento =  " & vtaRegistrada & " AND OPERACION = 'VE' AND " &
                                   "cantidad = " & drPartida("cantidad") & " AND id_Salida = " & drPartida("id_salida"))

            If oMovinv.Rows.Count = 0 Then

                ' Inventario works on the main database; EntradaSalida "S" together with
                ' TipoOperacion "VE" marks this as a sale movement.
                Dim oMov As New Inventario(ConnectionString)
                oMov.EntradaSalida = "S"

                oMov.nCantidad = Val2(drPartida("cantidad"))
                oMov.nPrecio = Val2(drPartida("precio"))
                ' Integer.Parse throws on a blank or non-numeric almacen, and the exception
                ' reaches the per-terminal handler.
                oMov.nAlmacen = Integer.Parse(drPartida("almacen"))
                oMov.cArticulo = cNull(drPartida("articulo"))
                oMov.nMovimiento = vtaRegistrada
                oMov.TipoMovim = cNull(venta("tipo_doc"))
                oMov.NoMovim = Val2(venta("no_referen"))
                oMov.FechaMov = venta("f_emision")
                oMov.Hora = drPartida("usuhora")
                oMov.TipoOperacion = "VE"
                oMov.id_entrada = 0
                oMov.cClaveAdd = cNull(drPartida("clave"))
                oMov.Donativo = Val2(drPartida("donativo"))
                oMov.PrCantidad = Val2(drPartida("prcantidad"))
                oMov.guid = cNull(drPartida("puid"))
                oMov.id_salida = Val2(drPartida("id_salida"))
                oMov.uid = cNull(drPartida("usuario"))
                oMov.usuhora = cNull(drPartida("usuhora"))
                oMov.usufecha = drPartida("usufecha")

                ' Agrego el inventario
                sResultadoventa = oMov.AfectaInventario()

                Console.WriteLine(sResultadoventa)

                ' Besides an exact "Ok.", a result containing "(guid)" is also let through and the
                ' loop continues; any other result aborts the import.
                If (Not (sResultadoventa = "Ok.")) And (sResultadoventa.IndexOf("(guid)") < 0) Then
                    Return sResultadoventa
                End If

            End If

            oMovinv.Dispose()

        Next

        oPartidasOrigen.Dispose()

        oVentas.Dispose()

        ' Marking the remote sale exported is the last step and is reached only when nothing above
        ' returned early, so a failed sale stays pending and is retried on a later pass, where the
        ' guid and puid upserts keep it from duplicating.
        sResultadoventa = sql_terminal.SQLExec("UPDATE ventas SET exportado = 1 WHERE guid = '" & SqlTexto(venta("guid")) & "'")

        Return sResultadoventa

    End Function

    ''' <summary>
    ''' Returns "Ok." without writing anything when the customer already exists in the main database
    ''' or does not exist on the terminal; otherwise it inserts a copy of the terminal's row and
    ''' returns Exec's result.
    ''' </summary>
    Public Function ImportaCliente(venta As DataRow) As String

        Dim oCliente As DataTable
        oCliente = sql.SQLTable("SELECT * FROM clients WHERE cliente = '" & SqlTexto(venta("cliente")) & "'")
        If (oCliente.Rows.Count > 0) Then

            oCliente.Dispose()
            Return "Ok."

        End If
        oCliente.Dispose()

        Dim oClienteremoto As DataTable = sql_terminal.SQLTable("SELECT * FROM clients WHERE cliente = '" & SqlTexto(venta("cliente")) & "'")
        If (oClienteremoto.Rows.Count = 0) Then
            oClienteremoto.Dispose()
            Return "Ok."
        End If
        Dim drCliente As DataRow = oClienteremoto.Rows(0)

        sql.Reset()

        sql.CreateInsert("clients")
        ' The key is taken from the sale row; numeric columns below go through Val2 and text
        ' columns through cNull, so nulls become 0 or an empty string.
        sql.AddField("cliente", venta("cliente"))
        sql.AddField("nombre", cNull(drCliente("nombre")))
        sql.AddField("calle", cNull(drCliente("calle")))
        sql.AddField("colonia", cNull(drCliente("colonia")))
        sql.AddField("pobla", cNull(drCliente("pobla")))
        sql.AddField("estado", cNull(drCliente("estado")))
        sql.AddField("pais", cNull(drCliente("pais")))
        sql.AddField("telefono", cNull(drCliente("telefono")))
        sql.AddField("dias", Val2(drCliente("dias")))
        sql.AddField("credito", Val2(drCliente("credito")))
        sql.AddField("desc1", Val2(drCliente("desc1")))
        sql.AddField("desc2", Val2(drCliente("desc2")))
        sql.AddField("desc3", Val2(drCliente("desc3")))
        sql.AddField("desc4", Val2(drCliente("desc4")))
        sql.AddField("desc5", Val2(drCliente("desc5")))
        sql.AddField("rfc", cNull(drCliente("rfc")))
        sql.AddField("tipo", cNull(drCliente("tipo")))
        sql.AddField("contacto", cNull(drCliente("contacto")))
        sql.AddField("cobrador", cNull(drCliente("cobrador")))
        sql.AddField("vend", cNull(drCliente("vend")))
        sql.AddField("precio", Val2(drCliente("precio")))
        sql.AddField("cp", cNull(drCliente("cp")))
        sql.AddField("prospect", cNull(drCliente("prospect")))
        sql.AddField("revision", cNull(drCliente("revision")))
        sql.AddField("observ", cNull(drCliente("observ")))
        sql.AddField("zona", cNull(drCliente("zona")))
        sql.AddField("correo", cNull(drCliente("correo")))
        sql.AddField("url", cNull(drCliente("url")))
        sql.AddField("usuario", cNull(drCliente("usuario")))
        sql.AddField("usuhora", cNull(drCliente("usuhora")))
        sql.AddField("usufecha", cNull(drCliente("usufecha")))
        sql.AddField("proveedor", cNull(drCliente("proveedor")))
        sql.AddField("curb", cNull(drCliente("curb")))
        sql.AddField("corte", cNull(drCliente("corte")))
        sql.AddField("cobro", cNull(drCliente("cobro")))
        sql.AddField("concepto", cNull(drCliente("concepto")))
        sql.AddField("ingreso", cNull(drCliente("ingreso")))
        sql.AddField("bloqueado", cNull(drCliente("bloqueado")))
        sql.AddField("claveweb", cNull(drCliente("claveweb")))
        sql.AddField("emailcobranza", cNull(drCliente("emailcobranza")))
        sql.AddField("embarcar", cNull(drCliente("embarcar")))
        sql.AddField("foto", cNull(drCliente("foto")))
        sql.AddField("puntos", cNull(drCliente("puntos")))
        sql.AddField("recomendado", cNull(drCliente("recomendado")))
        oClienteremoto.Dispose()
        Return sql.Exec()

    End Function

    ''' <summary>
    ''' Formats with en-US so the decimal separator is always a dot whatever the machine culture,
    ''' for example 1234.5 gives "1234.5".
    ''' </summary>
    Public Function FormatoDecimal(s As Decimal) As String

        Return String.Format(New System.Globalization.CultureInfo("en-US"), "{0}", s)

    End Function

    ''' <summary>
    ''' Returns the next counter value for sDato: a stored 41 is rewritten as 42 and 42 is returned;
    ''' an unknown key is created at 1 and 1 is returned; any exception yields 0.
    ''' </summary>
    Public Function TraeSiguiente(ByVal sDato As String) As Integer

        Try

            Dim oConsec As DataTable
            Dim nConsec As Integer = 0

            oConsec = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" & SqlTexto(sDato) & "'")

            If oConsec.Rows.Count > 0 Then
                nConsec = CInt(oConsec.Rows(0)("consec") + 1)
                sql.SQLExec("UPDATE consec SET consec = " & nConsec & " WHERE dato = '" & SqlTexto(sDato) & "'")
                Return nConsec
            End If

            sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & SqlTexto(sDato) & "')")

            Return 1

        Catch exc As Exception

            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Appends a timestamped line to the day's log file and always echoes it to the console, even
    ''' when the file write fails.
    ''' </summary>
    Public Sub logFile(sData As String)

        sData = sData & vbNewLine

        ' Each call deletes the file dated exactly ten days back, so a day with no logging leaves
        ' that day's old file in place.
        Dim sFileDelete = $"{AppPath}\Temp\Concentrador_ventas{Now.AddDays(-10):yyyyMMdd}.txt"
        If IO.File.Exists(sFileDelete) Then
            IO.File.Delete(sFileDelete)
        End If
        Dim sFile = $"{AppPath}\Temp\Concentrador_ventas{Now:yyyyMMdd}.txt"

        Try
            ' Write failures are swallowed so logging can never interrupt an import.
            IO.File.AppendAllText(sFile, Now.ToString & " --- " & sData)
        Catch
        End Try

        Console.Write(Now.ToString & " --- " & sData)

    End Sub

End Class
