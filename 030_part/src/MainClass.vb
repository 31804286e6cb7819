' Uploads a batch of inventory movements from the local SQL Server database to a cloud service.
' Main calls enviaKardexTabla, which reads the settings rows in cfd_datos and econfig, adds a
' statusazure2 marker column and index to movsinv, picks up to 200 unsent movements, signs in
' through SQLCloud and loads the device record. It then builds and sends a cloud movement for each
' row, plus a stock record when the product exists, and marks the row as sent. logFile records
' progress and errors in a daily file and on the console. ConnectionString and AppPath are read by
' every query and by the log path, so they need their values before Main is called.
Imports System.IO
Imports System.Data
Imports System.Windows.Forms
Imports SQLCloudV24

Public Class MainClass

    Public sq As New SQLCloud
    Public sql As New SQLServerTools
    Public ConnectionString As String = ""
    Public AppPath As String = ""

    ''' <summary>
    ''' Any exception raised during the upload is caught here and written to the log rather than
    ''' passed on to the caller.
    ''' </summary>
    Sub Main()
        Try

            enviaKardexTabla()
        Catch ex As Exception
            logFile("Error: " & ex.ToString())
        End Try
    End Sub


    Sub enviaKardexTabla()

        Dim ctokardex As Object
        Dim dispositivoCloud As dispositivo
        Dim g As New GlobalFunctions

        sql.SetConnection(ConnectionString)

        ' The first row of cfd_datos supplies the cloud user, password, RFC and device id used
        ' below; with no row there is nothing to send.
        Dim dt As DataTable = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If dt.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim dtconf As Object = sql.SQLTable("SELECT * FROM econfig", ConnectionString)

        'verificamos si existe el campo statusazure2
        sql.SQLExec("ALTER TABLE movsinv ADD statusazure2 nvarchar(3) NULL")
        ' Both statements run on every call, whether or not the column and index already exist;
        ' the index serves the statusazure2 IS NULL filter below.
        sql.SQLExec("CREATE NONCLUSTERED INDEX movisnv_statusazure2 ON movsinv (statusazure2)")

        ' A NULL statusazure2 means the row has not been sent yet. Ordering by consec sends older
        ' rows first, and TOP 200 caps each run; rows left over are picked up on later runs once
        ' these are marked.
        Dim dtmov As DataTable = sql.SQLTable("SELECT TOP 200 * FROM movsinv WHERE statusazure2 IS NULL AND GUID IS NOT NULL ORDER BY consec",
                                              ConnectionString)
        If dtmov.Rows.Count = 0 Then
            Exit Sub
        End If

        ' The cloud session is opened only when rows are waiting; an error message or a refused
        ' login ends the run with a log entry.
        sq.StartSQLCloud(dt.Rows(0).Item("usuarioAzure"), dt.Rows(0).Item("passwordazure"))
        If Not String.IsNullOrEmpty(sq.errorMensaje()) Then
            logFile("Error en servicio: " & sq.errorMensaje())
            Exit Sub
        End If

        If Not sq.authorizedAccess Then
            logFile("Error no se autorizo el acceso a la cuenta")
            Exit Sub
        End If

        dispositivoCloud = New dispositivo(sq, dt.Rows(0).Item("iddispositivo").ToString().Trim())
        dispositivoCloud.obtenerdispositivo()
        ' Any message other than "Ok." stops the run, and it goes to the console only, not to the
        ' log file.
        If dispositivoCloud.mensaje <> "Ok." Then
            Console.WriteLine(dispositivoCloud.mensaje)
            Exit Sub
        End If

        logFile("Registros a procesar: " & dtmov.Rows.Count)

        Dim dtcatalogo As Object

        For Each row As DataRow In dtmov.Rows

            ' Lets the Windows message loop run between rows during a long batch.
            Application.DoEvents()
            ' Looks up the user's display name for usuarionombre; single quotes are doubled so the
            ' value stays inside the SQL literal.
            ctokardex = sql.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & row("usuario").ToString().Replace("'", "''") & "'", ConnectionString)

            'Actualizamos las existencias antes de mandar el movimiento para que asi pueda asignar el
            'precio correcto
            Dim dtprods As DataTable = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & row("articulo").ToString().Replace("'", "''") & "'", ConnectionString)

            Dim fecha As Date = row("f_movim")


            Dim mov As New movsinv(sq, row("guid").ToString())
            mov.rfc = dt.Rows(0).Item("rfcAzure").ToString.Trim.ToUpper
            mov.guid = row("guid")
            mov.sucursal = dtconf.Rows(0)("sucursal").ToString.Trim().ToUpper()
            mov.consec = row("consec")
            mov.operacion = row("operacion")
            mov.movimiento = row("movimiento")
            mov.ent_sal = row("ent_sal")
            mov.tipo_movim = row("tipo_movim")
            mov.no_referen = row("no_referen")
            mov.articulo = row("articulo").ToString().Trim().ToUpper()

            If (dtprods.Rows.Count > 0) Then
                mov.descripcion = dtprods.Rows(0)("descrip")

                'Calculamos los precios con impuestos
                Dim dtimp As DataTable = sql.SQLTable("SELECT * FROM impuestos WHERE impuesto = '" & dtprods.Rows(0)("impuesto").ToString().Replace("'", "''") & "'",
                                                      ConnectionString)
                If dtimp.Rows.Count > 0 Then
                    ' The tax value is a percentage: with valor 16 and precio1 100, impuestoPorc
                    ' is 0.16 and priceTotalImp is 116. If precio1 is 0 and costo_u is 50, the
                    ' price falls back to 58.
                    Dim impuestoPorc As Double = dtimp.Rows(0).Item("valor") / 100
                    Dim priceTotalImp As Double = (dtprods.Rows(0)("precio1") * (1 + impuestoPorc))
                    Dim costoUnitarioTotal As Double = (dtprods.Rows(0)("costo_u") * (1 + impuestoPorc))
                    If dtprods.Rows(0)("precio1") = 0 Then
                        priceTotalImp = costoUnitarioTotal
                    End If
                    mov.impuestoEnPorcentaje = g.FormatoDecimal(CDec(Math.Round(impuestoPorc * 100, 2)))
                    mov.precioConImpuesto = g.FormatoDecimal(CDec(Math.Round(priceTotalImp, 2)))
                End If

                ' The stock key is the trimmed, lowercased zone, the device id and the article,
                ' joined by hyphens.
                Dim prod As New existencia(sq, dispositivoCloud.zona.Trim().ToLower() & "-" & dt.Rows(0).Item("iddispositivo") & "-" & mov.articulo)
                prod.descripcion = mov.descripcion
                prod.existencia = g.FormatoDecimal(g.Val2(dtprods.Rows(0)("existencia")))
                prod.guidDispositivo = dt.Rows(0).Item("iddispositivo")
                prod.sku = mov.articulo.Trim.ToUpper
                prod.unidadDeNegocios = dtconf.Rows(0)("sucursal").ToString.Trim().ToUpper()
                prod.zona = dispositivoCloud.zona.Trim().ToLower()
                ' The stock record is sent before the movement itself.
                prod.insertOrUpdate()
            Else
                mov.descripcion = ""
            End If

            mov.f_movim = fecha.ToString("yyyy-MM-dd")
            mov.hora = row("usuhora")
            mov.cantidad = row("cantidad")
            mov.costo = g.FormatoDecimal(g.Val2(row("costo")))
            mov.costoPromedio = g.FormatoDecimal(g.Val2(row("costoPromedio")))
            mov.existencia = g.FormatoDecimal(g.Val2(row("existencia")))
            mov.valor = g.FormatoDecimal(g.Val2(row("valor")))
            mov.almacen = row("almacen")
            mov.exist_alm = row("exist_alm")
            mov.precio_vta = g.FormatoDecimal(g.Val2(row("precio_vta")))
            mov.por_costea = row("por_costea")
            ' A null partida is sent as "0".
            If IsDBNull(row("partida")) Then
                mov.partida = CStr(0)
            Else
                mov.partida = row("partida")
            End If
            mov.cerrado = row("cerrado")
            mov.usuario = row("usuario")
            mov.usufecha = row("usufecha")
            ' Concatenating with "" turns a DBNull value into an empty string.
            mov.usuHora = "" & row("usuHora")
            mov.claveadd = "" & row("claveadd")
            mov.prcantidad = "" & g.FormatoDecimal(g.Val2(row("prcantidad")))
            mov.id_salida = row("id_salida")
            mov.id_entrada = row("id_entrada")
            mov.reordena = "" & row("reordena")
            mov.inicial = "" & row("inicial")

            mov.areadenegocio = "" & dtconf.Rows(0)("sucursal").ToString.Trim().ToUpper()
            If (ctokardex.Rows.Count = 0) Then
                mov.usuarionombre = ""
            Else
                mov.usuarionombre = "" & ctokardex.Rows(0)("nombre")
            End If

            dtcatalogo = sql.SQLTable("SELECT * FROM tipominv WHERE TIPO_MOVIM = '" & row("tipo_movim").ToString().Replace("'", "''") & "'", ConnectionString)
            If (dtcatalogo.Rows.Count > 0) Then
                mov.tipodescripcion = "" & dtcatalogo.Rows(0)("descrip")
            Else
                ' When tipominv has no entry, a TK movement is labelled VENTA.
                If (row("tipo_movim") = "TK") Then
                    mov.tipodescripcion = "VENTA"
                Else
                    mov.tipodescripcion = ""
                End If
            End If

            mov.dispositivo = "" & dt.Rows(0).Item("iddispositivo")
            mov.insertOrUpdate()

            ' The row is marked only after insertOrUpdate returns, so an exception part-way leaves
            ' it NULL and it is sent again on a later run.
            sql.SQLExec("UPDATE movsinv SET statusazure2 = 'Ok.' WHERE consec = " & row("consec"))


        Next

    End Sub

    Sub logFile(sData As String)
        sData = sData & vbCrLf
        ' One log file per day under AppPath\Temp, the folder the other logs use.
        Dim logpath As String = String.Format("{0}\LogMovsinv{1:yyyyMMdd}.txt", AppPath + "\Temp\", Now)

        Try
            ' A failed write is ignored so logging never stops the upload; the console still
            ' receives the line below.
            File.AppendAllText(logpath, Now.ToString & " --- " & sData)
        Catch e As Exception

        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub

End Class
