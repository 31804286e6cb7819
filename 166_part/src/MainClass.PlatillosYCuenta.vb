' Manages a restaurant table's orders and bill from the main form. It adds a dish as a row in
' r_comandas, opens the dish's options script, totals per diner, prints the bill and saves the
' table's r_mesas row. The queries and writes share state from the form: the Mesa value and the
' text boxes for diner count, waiter, tip percent and amount, printer and joined table. Adding a
' dish first marks the table EN USO through cambiaEstado, which also pushes the same state onto a
' joined table via cambiaEstadoMesasUnidas. Every write uses one sequence on the sql object:
' Reset, then CreateInsert or CreateUpdate, then AddField calls, then Exec.
Partial Public Class MainClass
    Inherits System.Windows.Forms.Form



    Public Sub nuevoPlatillo(ByVal cPlatillo As String, ByVal cComensal As String)
        Dim dtData As DataTable
        Dim dtPlatillo As Object
        Dim nPos As Integer = 0
        Dim nId As Integer = 0

        ' An empty selection does nothing, so no state change or comanda row is made.
        If cPlatillo = "" Then Exit Sub

        ' The selection text carries the menu id before its first colon, so only the characters
        ' ahead of that colon are kept for the lookup. For example, "12:Tacos" gives nPos 2 and
        ' keeps "12".
        nPos = cPlatillo.IndexOf(":")

        cPlatillo = Mid(cPlatillo, 1, Val3(nPos))


        dtPlatillo = sql.SQLTable("SELECT * FROM r_menu WHERE id = " & Val3(cPlatillo))
        If dtPlatillo.Rows.Count = 0 Then
            MyMessage("No existe el platillo indicado")
            Exit Sub
        End If

        ' The table is marked in use before the line is written. cambiaEstado can return early on
        ' its own joined-table checks, and the insert below still runs in that case.
        cambiaEstado("EN USO")


        sql.Reset()
        sql.CreateInsert("r_comandas")
        sql.AddField("articulo", dtPlatillo.Rows(0)("articulo"))
        sql.AddField("comensal", gf.Val2(cComensal))
        sql.AddField("precio", dtPlatillo.Rows(0)("precio"))
        sql.AddField("mesa", Mesa)
        ' A new line starts unconfirmed and not yet charged (confirmado and encaja both 0).
        sql.AddField("confirmado", 0)
        sql.AddField("encaja", 0)


        sql.Exec()

        ' The highest id among this table's rows is taken as the row just inserted, and is passed
        ' on as the comanda line the options belong to.
        dtData = sql.SQLTable("SELECT MAX(id) As ID FROM r_comandas WHERE mesa = '" & Replace(Mesa, "'", "''") & "'")
        nId = dtData.Rows(0)("ID")

        idPlatilloEnComandaSend = nId

        ' llenaCuenta runs after the insert and before the options script, so it sees the new row.
        llenaCuenta()

        ' The menu row's own id is passed, not the parsed text, together with the comanda id found
        ' above.
        preparaFormaDeOpciones(Val3(dtPlatillo.Rows(0)("id")), idPlatilloEnComandaSend)


    End Sub

    ''' <summary>
    ''' Opens the preferences script for one comanda line, but only when the dish has component rows
    ''' whose articulo starts with "0" and at least one of their fields differs from its placeholder
    ''' text.
    ''' </summary>
    Public Sub preparaFormaDeOpciones(ByVal nPlatillo As Integer, ByVal idPlatilloEnComandaSend2 As Integer)

        Dim dtComponentes As DataTable
        Dim nIndice As Integer, nCuantos As Integer

        dtComponentes = sql.SQLTable("SELECT * FROM r_componentes WHERE id_menu = " & nPlatillo & " AND articulo LIKE '0%'")

        If dtComponentes.Rows.Count = 0 Then Exit Sub


        ' The loop compares the first six characters of articulo and opcion1 to opcion3 with a
        ' placeholder word. Each field that differs adds one to nCuantos.
        nCuantos = 0
        For nIndice = 0 To dtComponentes.Rows.Count - 1
            If Mid(dtComponentes.Rows(nIndice)("articulo"), 1, 6) <> "Componente" Then
                nCuantos = nCuantos + 1
            End If
            If Mid(dtComponentes.Rows(nIndice)("opcion1"), 1, 6) <> "Opción" Then
                nCuantos = nCuantos + 1
            End If
            If Mid(dtComponentes.Rows(nIndice)("opcion2"), 1, 6) <> "Opción" Then
                nCuantos = nCuantos + 1
            End If
            If Mid(dtComponentes.Rows(nIndice)("opcion3"), 1, 6) <> "Opción" Then
                nCuantos = nCuantos + 1
            End If

        Next
        If nCuantos = 0 Then Exit Sub


        EjecutaNetScript("RES_RPREFERENCIAS", "", Uid, Estacion, True, "?R_PREFERENCIAS=" & nPlatillo & "?R_IDPLATILLOCOMANDA=" & idPlatilloEnComandaSend2, Nothing)

    End Sub





    ''' <summary>
    ''' Writes one r_cuentasporcomensal row per distinct diner number, with that diner's total, no
    ''' discount and impresa 0.
    ''' </summary>
    Public Sub imprimePorComensal()
        Dim dtData As DataTable, dtCuentas As DataTable
        Dim nIndice As Integer

        ' Rows(0) is read below, so the table must already have an r_mesas row.
        dtData = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Mesa & "'")

        dtCuentas = sql.SQLTable("SELECT comensal FROM r_comandas WHERE mesa = '" & Mesa & "' GROUP BY comensal ORDER BY comensal")

        ' When the table is joined to another, the diner list is rebuilt from both tables'
        ' comandas. GROUP BY keeps each diner number once even if it appears at both.
        If cNull(dtData.Rows(0)("unionmesa")) <> "" Then
            dtCuentas = sql.SQLTable("SELECT comensal FROM r_comandas WHERE mesa = '" & Mesa & "' OR mesa = '" & Replace(dtData.Rows(0)("unionmesa").ToString, "'", "''") & "' GROUP BY comensal ORDER BY comensal")

        End If
        For nIndice = 0 To dtCuentas.Rows.Count - 1
            sql.Reset()
            sql.CreateInsert("r_cuentasporcomensal")
            sql.AddField("mesa", Mesa)
            sql.AddField("comensal", dtCuentas.Rows(nIndice)("comensal"))

            ' CalculaTotal filters on Mesa only, so a joined table's lines do not add to this
            ' importe.
            sql.AddField("importe", CalculaTotal(Convert.ToInt32(gf.Val2(dtCuentas.Rows(nIndice)("comensal")))))

            sql.AddField("descuento", 0)
            sql.AddField("impresa", 0)
            sql.Exec()

        Next
    End Sub

    ''' <summary>
    ''' Sums precio over this table's comanda rows for one diner. For prices 50 and 35.5 it returns
    ''' 85.5, and with no rows it returns 0. With no declared return type, the Decimal comes back as
    ''' Object.
    ''' </summary>
    Public Function CalculaTotal(ByVal nComensal As Integer)
        Dim dtTicket As DataTable, nIndice As Integer, nTotal As Decimal

        dtTicket = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "' AND comensal = " & nComensal)

        nTotal = 0

        For nIndice = 0 To dtTicket.Rows.Count - 1

            nTotal = nTotal + dtTicket.Rows(nIndice)("precio")
        Next
        Return nTotal
    End Function

    ''' <summary>
    ''' Prints the bill for the whole table when nComensal is 0, or for one diner otherwise. The
    ''' same filter feeds both the text built here and the report's "Comandas" data source.
    ''' </summary>
    Public Sub imprimeCuenta(ByVal nComensal As Integer)
        Dim dtComandas As DataTable, dtArticulos As DataTable, dtDatosCFD As DataTable, dtData As DataTable
        Dim reporte As Object
        Dim nTotal As Decimal, nPropina As Double, cTicket As String, resulta As Object
        Try


            reporte = New SQLCloudV24.ReportesCLOUD

            nTotal = 0
            nPropina = 0
            cTicket = ""

            dtDatosCFD = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
            dtData = sql.SQLTable("SELECT * FROM econfig ", ConnectionString)
            reporte.LoadReport(AppPath & "\mrt\Cuenta.mrt")
            reporte.limpiaDatos()
            reporte.AddVariable("Empresa", dtData.Rows(0)("Empresa"))
            reporte.AddVariable("Mesa", Mesa)
            reporte.AddVariable("Fecha", Now.ToString("dd/MM/yyyy"))
            reporte.AddVariable("Mesero", txtMesero.Text)

            If nComensal = 0 Then
                dtComandas = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'")

                resulta = reporte.ReportQuery("Comandas", "SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'", ConnectionString)
            Else
                dtComandas = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "' AND comensal = " & nComensal)

                resulta = reporte.ReportQuery("Comandas", "SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "' AND comensal = " & nComensal, ConnectionString)
            End If


            nTotal = 0

            For Each dr As DataRow In dtComandas.Rows
                ' Each line's description comes from the first r_menu row with the same articulo.
                ' That row must exist, or Rows(0) throws, the catch logs it and nothing is
                ' printed.
                dtArticulos = sql.SQLTable("SELECT * FROM r_menu WHERE articulo = '" & Replace(dr("articulo").ToString, "'", "''") & "'")
                cTicket = cTicket & dtArticulos.Rows(0)("descripcion1") & " :  $" & Format(dr("precio"), "##,##0.00") & vbNewLine
                nTotal = nTotal + gf.Val2(dr("precio"))

            Next
            reporte.AddVariable("s", cTicket)
            reporte.AddVariable("Importe", Format(nTotal, "$##,##0.00"))
            ' selected is a discount percent applied to the subtotal. For a subtotal of 200 at 10,
            ' Descuento shows $20.00 and nTotal becomes 180.
            If gf.Val2(selected) > 0 Then
                reporte.AddVariable("Descuento", Format(nTotal * (gf.Val2(selected) / 100), "$##,##0.00"))

                nTotal = nTotal - (nTotal * (gf.Val2(selected) / 100))
            Else
                reporte.AddVariable("Descuento", Format(0, "$##,##0.00"))
            End If

            nPropina = 0
            ' A tip is added only to the whole-table bill. The percent box wins over the fixed
            ' amount when non-zero. For example, 180 at 15% gives a tip of 27 and a Total of
            ' $207.00. For one diner, nPropina stays 0 and no Propina variable is set.
            If nComensal = 0 Then
                If gf.Val2(txtPropina1.Text) <> 0 Then
                    nPropina = (nTotal * (gf.Val2(txtPropina1.Text) / 100))
                Else
                    nPropina = gf.Val2(txtPropina2.Text)
                End If

                reporte.AddVariable("Propina", Format(nPropina, "$##,##0.00"))
            End If
            Console.WriteLine("Propina " & nPropina)
            reporte.AddVariable("Total", Format(Convert.ToDouble(nTotal) + nPropina, "$##,##0.00"))
            reporte.SincronizaDatos()
            ' Printing happens only when the report query answered "Ok.". The printer name is the
            ' station's pticket column.
            If resulta = "Ok." Then
                Dim dtEstacion As DataTable
                dtEstacion = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & Replace(Estacion, "'", "''") & "'")
                Console.WriteLine("Imprimiendo...")
                reporte.PrintReport(dtEstacion.Rows(0)("pticket").ToString.Trim, False)
            End If

        Catch ex As Exception
            ' Errors are logged and not rethrown, so the caller gets no sign that printing failed.
            logErrorFile("Error imprimercuenta(Parametros): " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Upserts the r_mesas row keyed on lblMesa.Text, then closes the form. A new row starts as
    ''' LISTA with an empty join and printer, and an existing row keeps its estado.
    ''' </summary>
    Public Sub salvaCambios()

        Dim dtData As DataTable

        dtData = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & Replace(lblMesa.Text, "'", "''") & "'")

        sql.Reset()
        If dtData.Rows.Count = 0 Then
            sql.CreateInsert("r_mesas")
            sql.AddField("estado", "LISTA")
            sql.AddField("unionmesa", "")
            sql.AddField("impresora", "")
        Else
            sql.CreateUpdate("r_mesas", "mesa ='" & Replace(lblMesa.Text, "'", "''") & "'")
        End If
        sql.AddField("mesa", Mesa)
        sql.AddField("comensales", gf.Val2(txtComensales.Text))
        sql.AddField("mesero", txtMesero.Text)
        sql.AddField("propina_porcentaje", gf.Val2(txtPropina1.Text))
        sql.AddField("propina_importe", gf.Val2(txtPropina2.Text))

        sql.Exec()

        Me.Close()

    End Sub

    Public Sub cambiaEstado(ByVal strEstado As String)
        Dim dtData As DataTable
        ' Two checks can reject a join: the table cannot join itself, and it cannot join a table
        ' that another table already names as its unionmesa. In either case nothing is written.
        If txtUnido.Text.Trim = lblMesa.Text Then
            MyMessage("La mesa con la que se quiere unir la actual no puede ser la misma")
            Exit Sub
        End If
        If txtUnido.Text.Trim <> "" Then
            Dim dtUnido As DataTable = sql.SQLTable("SELECT * FROM r_mesas WHERE unionmesa = '" & Replace(txtUnido.Text, "'", "''") & "' AND mesa <> '" & Mesa & "'")
            If dtUnido.Rows.Count <> 0 Then
                MyMessage("No es posible unir la mesa indicada porque ya esta unida a otra mesa")
                Exit Sub
            End If
        End If
        dtData = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & Replace(lblMesa.Text, "'", "''") & "'")

        sql.Reset()
        If dtData.Rows.Count = 0 Then
            sql.CreateInsert("r_mesas")
        Else
            sql.CreateUpdate("r_mesas", "mesa ='" & Replace(lblMesa.Text, "'", "''") & "'")
        End If
        sql.AddField("mesa", Mesa)
        sql.AddField("estado", strEstado)

        sql.AddField("comensales", gf.Val2(txtComensales.Text.Trim))
        ' Free states (LISTA and LIMPIA) clear the waiter, and any other state keeps the typed
        ' name.
        If strEstado = "LISTA" Or strEstado = "LIMPIA" Then
            sql.AddField("mesero", "")
        Else
            sql.AddField("mesero", txtMesero.Text.Trim)
        End If
        sql.AddField("propina_porcentaje", gf.Val2(txtPropina1.Text.Trim))
        sql.AddField("propina_importe", gf.Val2(txtPropina2.Text.Trim))
        sql.AddField("impresora", txtImpresora.Text.Trim)
        sql.AddField("unionmesa", txtUnido.Text.Trim)

        sql.Exec()
        llenaCuenta()
        ' The state is mirrored onto the joined table. An empty txtUnido ends there.
        cambiaEstadoMesasUnidas(strEstado, cNull(txtUnido.Text.Trim))

    End Sub
    ''' <summary>
    ''' Gives the joined table the same state, counts, tip and printer, and sets its unionmesa back
    ''' to Mesa, so the link is stored on both rows. An empty cMesa writes nothing.
    ''' </summary>
    Public Sub cambiaEstadoMesasUnidas(ByVal strEstado As String, ByVal cMesa As String)
        Dim dtData As DataTable
        If cMesa = "" Then Exit Sub


        dtData = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & Replace(cMesa, "'", "''") & "'")

        sql.Reset()
        If dtData.Rows.Count = 0 Then
            sql.CreateInsert("r_mesas")
        Else
            sql.CreateUpdate("r_mesas", "mesa ='" & Replace(cMesa, "'", "''") & "'")
        End If
        sql.AddField("mesa", cMesa)
        sql.AddField("estado", cNull(strEstado))

        sql.AddField("comensales", gf.Val2(txtComensales.Text.Trim))
        If strEstado = "LISTA" Or strEstado = "LIMPIA" Then
            sql.AddField("mesero", "")
        Else
            sql.AddField("mesero", txtMesero.Text.Trim)
        End If
        sql.AddField("propina_porcentaje", gf.Val2(txtPropina1.Text.Trim))
        sql.AddField("propina_importe", gf.Val2(txtPropina2.Text.Trim))
        sql.AddField("impresora", cNull(txtImpresora.Text.Trim))
        sql.AddField("unionmesa", cNull(Trim(Mesa)))

        sql.Exec()

        ' The partner row is read again after the write, and its unionmesa decides the recursive
        ' call.
        dtData = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & Replace(cMesa, "'", "''") & "'")

        llenaCuenta()

        If cNull(dtData.Rows(0)("unionmesa")) = "" Then
            cambiaEstadoMesasUnidas(strEstado, dtData.Rows(0)("unionmesa"))
        End If

    End Sub

End Class
