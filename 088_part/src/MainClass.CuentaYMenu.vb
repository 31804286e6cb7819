Imports System
Imports System.Data
Imports SQLCloudV24
Imports System.Windows.Forms

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    Sub preparaFormaDeOpciones(ByVal nPlatillo As Integer)
        Dim dt As DataTable
        Dim x As Integer
        Dim Contador As Integer
        ' Only components whose articulo starts with '0' are checked; with no such rows, or no
        ' customised option, the preferences script is never launched.
        dt = sql.SQLTable("SELECT * FROM r_componentes WHERE id_menu = " & nPlatillo & " AND articulo LIKE '0%'")
        If dt.Rows.Count = 0 Then
        Else
            Contador = 0
            For x = 0 To dt.Rows.Count - 1
                ' Mid takes the first six characters, so an option still holding its "Opción…"
                ' text counts as unset. For example, opcion1 "Opción 1", opcion2 "Sin sal" and
                ' opcion3 "Opción 3" add 1 to Contador.
                If Mid(dt.Rows(x).Item("opcion1"), 1, 6) <> "Opción" Then Contador = Contador + 1
                If Mid(dt.Rows(x).Item("opcion2"), 1, 6) <> "Opción" Then Contador = Contador + 1
                If Mid(dt.Rows(x).Item("opcion3"), 1, 6) <> "Opción" Then Contador = Contador + 1
            Next
            If Contador = 0 Then
            Else
                ' The dish id and idPlatilloEnComandaSend go to the R_PREFERENCIAS script in the
                ' "?Name=value" form that ObtieneParametro reads.
                EjecutaNetScript("R_PREFERENCIAS", "", Uid, Estacion, True, "?R_PREFERENCIAS=" & nPlatillo & "?R_IDPLATILLOCOMANDA=" & idPlatilloEnComandaSend, Nothing)
            End If
        End If
    End Sub

    Sub imprimePorComensal()
        Dim dt As DataTable
        Dim i As Integer
        ' GROUP BY gives one row per distinct diner at the table, so each diner gets exactly one
        ' inserted bill row per call.
        dt = sql.SQLTable("SELECT comensal FROM r_comandas WHERE mesa = '" & Mesa & "' GROUP BY comensal ORDER BY comensal")

        For i = 0 To dt.Rows.Count - 1
            sql.Reset()
            sql.CreateInsert("r_cuentasporcomensal")
            sql.AddField("mesa", Mesa)
            sql.AddField("comensal", dt.Rows(i).Item("comensal"))
            ' The amount is the sum of that diner's order prices from CalculaTotal. The discount
            ' and printed flag always start at 0.
            sql.AddField("importe", CalculaTotal(Val2(dt.Rows(i).Item("comensal"))))
            sql.AddField("descuento", 0)
            sql.AddField("impresa", 0)
            sql.Exec()
        Next
    End Sub

    ''' <summary>
    ''' The result is the plain sum of precio for the diner at the current Mesa. It is 0 when there
    ''' are no rows, and it is returned boxed as Object holding a Decimal.
    ''' </summary>
    Function CalculaTotal(ByVal nComensal As Integer) As Object
        Dim dt As DataTable
        Dim Importe As Decimal
        Dim i As Integer
        dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "' AND comensal = " & nComensal)
        Importe = 0
        For i = 0 To dt.Rows.Count - 1
            Importe = Importe + dt.Rows(i).Item("precio")
        Next
        Return Importe
    End Function

    Sub imprimeCuenta(ByVal nComensal As Integer)
        Dim dt As DataTable
        Dim dt2 As DataTable
        Dim report As Object = New ReportesCLOUD
        Dim Total As Decimal
        Dim Imprimir As Object
        Dim monto As Decimal = 0
        Dim PTexto As String = ""

        'Verifica si hay datos de facturación
        dt2 = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' The Cuenta.mrt layout is loaded only when cfd_datos has at least one row; otherwise the
        ' report object is used without loading it here.
        If dt2.Rows.Count <> 0 Then
            'Si hay registro de facturación se toma la cuenta general
            report.LoadReport(AppPath & "\mrt\Cuenta.mrt")
        End If
        report.limpiaDatos()
        report.AddVariable("Empresa", "EMPRESA")
        report.AddVariable("Mesa", Mesa)
        report.AddVariable("Fecha", Now.ToString("dd/MM/yyyy"))
        report.AddVariable("Mesero", txtMesero.Text)
        ' A comensal of 0 means the whole table. Any other value limits both the text lines and
        ' the report query to that diner.
        If nComensal = 0 Then
            dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'")
            Imprimir = report.ReportQuery("Comandas", "SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'", ConnectionString)
        Else
            dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "' AND comensal = " & nComensal)
            Imprimir = report.ReportQuery("Comandas", "SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "' AND comensal = " & nComensal, ConnectionString)
        End If

        Total = 0

        For Each dr As DataRow In dt.Rows
            dt2 = sql.SQLTable("SELECT * FROM r_menu WHERE articulo = '" & dr.Item("articulo") & "'")
            ' Each line shows the r_menu description when the article exists there, else the raw
            ' article code, followed by the price. For example, "Sopa :  $85.00".
            PTexto = PTexto & If(dt2.Rows.Count <> 0, dt2.Rows(0).Item("descripcion1"), dr.Item("articulo")) & " :  $" & Format(dr.Item("precio"), "##,##0.00") & vbCrLf
            Total += dr.Item("precio")
        Next
        report.AddVariable("s", PTexto)
        report.AddVariable("Importe", Format(Total, "$##,##0.00"))
        ' selected is a percentage. With Total 250 and selected 10, Descuento shows $25.00 and
        ' Total drops to 225.
        If selected > 0 Then
            report.AddVariable("Descuento", Format((Total * (selected / 100)), "$##,##0.00"))
            Total = Total - (Total * (Val2(selected) / 100))
        Else
            report.AddVariable("Descuento", Format(0, "$##,##0.00"))
        End If

        monto = 0
        ' A tip is added only for the whole-table bill. A percentage in txtPropina1 wins over the
        ' fixed amount in txtPropina2. With Total 225 and "15", monto is 33.75 and Total prints as
        ' $258.75. Single-diner bills get no Propina variable and no tip in Total.
        If nComensal = 0 Then
            If txtPropina1.Text <> "" Then
                monto = Total * (Val2(txtPropina1.Text) / 100)
            Else
                monto = Val2(txtPropina2.Text)
            End If
            report.AddVariable("Propina", Format(monto, "$##,##0.00"))
        End If
        report.AddVariable("Total", Format(Total + monto, "$##,##0.00"))

        report.SincronizaDatos()

        ' Printing happens only when ReportQuery returned "Ok.". The printer name comes from the
        ' ImpFact column of this station's row in estaciones, so that row must exist or Rows(0)
        ' throws.
        If Imprimir = "Ok." Then
            dt2 = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & Estacion & "'")
            With report
                Console.WriteLine("Imprimiendo...")
                .PrintReport(dt2.Rows(0).Item("ImpFact").ToString.Trim, False)
            End With
        End If
    End Sub

    Sub salvaCambios()
        Dim dt As DataTable
        ' The row is found by the label's text, but the mesa field written is Mesa. Both must name
        ' the same table for the update to hit the right row.
        dt = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & lblMesa.Text.Replace("'", "''") & "'")
        sql.Reset()
        If dt.Rows.Count = 0 Then
            sql.CreateInsert("r_mesas")
        Else
            sql.CreateUpdate("r_mesas", "mesa ='" & lblMesa.Text.Replace("'", "''") & "'")
        End If
        sql.AddField("mesa", Mesa)
        sql.AddField("comensales", Val2(txtComensales.Text))
        sql.AddField("mesero", txtMesero.Text)
        sql.AddField("propina_porcentaje", Val2(txtPropina1.Text))
        sql.AddField("propina_importe", Val2(txtPropina2.Text))
        sql.Exec()
        ' The form closes right after saving, so callers should not touch it afterwards.
        Me.Close()
    End Sub

    Sub cambiaEstado(ByVal strEstado As String)
        Dim dt As DataTable

        ' Joining a table to itself is refused before anything is written.
        If txtUnido.Text.Trim = lblMesa.Text Then
            MyMessage("La mesa con la que se quiere unir la actual no puede ser la misma")
        Else
            If txtUnido.Text.Trim <> "" Then
                ' A target already listed as unionmesa by a different table is rejected, so one
                ' table is joined to at most one other.
                dt = sql.SQLTable("SELECT * FROM r_mesas WHERE unionmesa = '" & txtUnido.Text.Replace("'", "''") & "' AND mesa <> '" & Mesa & "'")
                If dt.Rows.Count <> 0 Then
                    MyMessage("No es posible unir la mesa indicada porque ya esta unida a otra mesa")
                    Exit Sub
                End If
            End If

            dt = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & lblMesa.Text.Replace("'", "''") & "'")
            sql.Reset()
            If dt.Rows.Count = 0 Then
                sql.CreateInsert("r_mesas")
            Else
                sql.CreateUpdate("r_mesas", "mesa ='" & lblMesa.Text.Replace("'", "''") & "'")
            End If
            sql.AddField("mesa", Mesa)
            sql.AddField("estado", strEstado)
            sql.AddField("comensales", Val2(txtComensales.Text.Trim))
            ' LISTA and LIMPIA clear the waiter. Every other state keeps the waiter typed in
            ' txtMesero.
            If strEstado = "LISTA" Or strEstado = "LIMPIA" Then
                sql.AddField("mesero", "")
            Else
                sql.AddField("mesero", txtMesero.Text.Trim)
            End If
            sql.AddField("propina_porcentaje", Val2(txtPropina1.Text.Trim))
            sql.AddField("propina_importe", Val2(txtPropina2.Text.Trim))
            sql.AddField("impresora", txtImpresora.Text.Trim)
            sql.AddField("unionmesa", txtUnido.Text.Trim)
            sql.Exec()
            ' The same state, diners, tips and printer are copied to the joined table, if any.
            cambiaEstadoMesasUnidas(strEstado, cNull(txtUnido.Text.Trim))
        End If
    End Sub

    Sub cambiaEstadoMesasUnidas(ByVal strEstado As String, ByVal cMesa As String)
        Dim dt As DataTable

        ' An empty table name ends the chain of joined tables.
        If cMesa = "" Then Exit Sub

        dt = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & cMesa.Replace("'", "''") & "'")
        sql.Reset()
        If dt.Rows.Count = 0 Then
            sql.CreateInsert("r_mesas")
        Else
            sql.CreateUpdate("r_mesas", "mesa ='" & cMesa.Replace("'", "''") & "'")
        End If
        sql.AddField("mesa", cMesa)
        sql.AddField("estado", strEstado)
        sql.AddField("comensales", Val2(txtComensales.Text.Trim))
        If strEstado = "LISTA" Or strEstado = "LIMPIA" Then
            sql.AddField("mesero", "")
        Else
            sql.AddField("mesero", txtMesero.Text.Trim)
        End If
        sql.AddField("propina_porcentaje", Val2(txtPropina1.Text.Trim))
        sql.AddField("propina_importe", Val2(txtPropina2.Text.Trim))
        sql.AddField("impresora", txtImpresora.Text.Trim)
        ' The partner's unionmesa is set to the current Mesa, so the link is stored on both
        ' tables.
        sql.AddField("unionmesa", Mesa)
        sql.Exec()

        dt = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & cMesa.Replace("'", "''") & "'")
        If cNull(CStr(dt.Rows(0).Item("unionmesa"))) = "" Then
            cambiaEstadoMesasUnidas(strEstado, dt.Rows(0).Item("unionmesa"))
        End If
    End Sub

    Sub llenaCuenta()
        Dim dt As Data.DataTable
        Try
            ' SUM returns one row even with no orders, with DBNull in Precio. In that case the sub
            ' exits and leaves the amount and buttons as they were.
            dt = sql.SQLTable("SELECT SUM(precio) As Precio FROM r_comandas WHERE mesa = '" & Mesa & "'")

            If IsDBNull(dt.Rows(0).Item("Precio")) Then
                Exit Sub
            End If

            ' Resetting the offset to 1 puts the first order on btnPlatillo1.
            varPlati = 1
            txtImporte.Text = Format(dt.Rows(0).Item("Precio"), "$ ##,##0.00")
            ' The inner join leaves out orders whose article is missing from r_menu. Those still
            ' count in the SUM shown in txtImporte.
            dtPlatillos = sql.SQLTable("SELECT r_comandas.*, r_menu.descripcion1 FROM r_comandas INNER JOIN r_menu ON r_comandas.articulo = r_menu.articulo WHERE mesa = '" & Mesa & "'")
            llenaBotones()

        Catch ex As Exception
            logErrorFile("Error: " & ex.ToString)
        End Try
    End Sub

    Sub barraClasificacion(ByVal strBoton As String)
        ' The classification table is read once and then reused on later clicks.
        If dtClasificacion Is Nothing Then
            dtClasificacion = sql.SQLTable("SELECT * FROM r_clasificacion ORDER BY clasificacion")
        End If

        ' Each pair of buttons moves a one-based offset and redraws. Passing 0 as the colour keeps
        ' the existing button colours. Unknown button names do nothing.
        If strBoton = "btnClasificacionStart" Then
            var = 1
            llenaClasificacion()
        ElseIf strBoton = "btnClasificacionUp" Then
            var = var + 1
            llenaClasificacion()
        ElseIf strBoton = "btnClasificacionDown" Then
            var = var - 1
            llenaClasificacion()
            '*******************
        ElseIf strBoton = "btnSubStart" Then
            varSub = 1
            llenaSubClasificacion(0)
        ElseIf strBoton = "btnSubIzquierda" Then
            varSub = varSub + 1
            llenaSubClasificacion(0)
        ElseIf strBoton = "btnSubDerecha" Then
            varSub = varSub - 1
            llenaSubClasificacion(0)
            '*******************
        ElseIf strBoton = "btnGridUp" Then
            ' The product grid pages by 12, one full screen of btnProducto buttons.
            varProd = varProd + 12
            llenaProductos(0)
        ElseIf strBoton = "btnGridDown" Then
            varProd = varProd - 12
            llenaProductos(0)
            '*******************
        ElseIf strBoton = "btnArriba" Then
            varPlati = varPlati + 1
            llenaBotones()
        ElseIf strBoton = "btnAbajo" Then
            varPlati = varPlati - 1
            llenaBotones()
        Else

        End If

    End Sub

    Sub llenaBotones()
        Dim i As Integer = 0
        Dim x As Integer
        Dim ua As Drawing.Color
        Try
            If dtPlatillos Is Nothing Then
                Exit Sub
            End If
            '*** coloca color a boton
            i = 0
            ' Button x shows row x - varPlati. With varPlati 1, buttons 1 to 7 show rows 0 to 6.
            ' Raising varPlati to 2 hides button 1 and moves row 0 to button 2. Rows outside the
            ' table hide their button.
            For x = 1 To 7
                Controls("btnPlatillo" & x).ForeColor = Color.FromArgb(0, 0, 0)
                i = x - varPlati
                If i < dtPlatillos.Rows.Count And i >= 0 Then
                    ' nCambio is kept between calls, so the colours alternate per visible button
                    ' and the starting colour depends on the previous fill.
                    If nCambio = 0 Then
                        Controls("btnPlatillo" & x).BackColor = nColor1
                        nCambio = 1
                    Else
                        Controls("btnPlatillo" & x).BackColor = nColor2
                        nCambio = 0
                    End If
                    ' The caption is id, article, diner, description and price, separated by
                    ' commas.
                    Controls("btnPlatillo" & x).Text = dtPlatillos.Rows(x - varPlati).Item("id") & ", " & dtPlatillos.Rows(x - varPlati).Item("articulo").Trim & ", " & dtPlatillos.Rows(x - varPlati).Item("comensal") & ", " & dtPlatillos.Rows(x - varPlati).Item("descripcion1").Trim & ", " & Format(dtPlatillos.Rows(x - varPlati).Item("precio"), "$##,##0.00")
                    Controls("btnPlatillo" & x).Visible = True
                Else
                    Controls("btnPlatillo" & x).Visible = False
                End If
            Next

        Catch ex As Exception
            logErrorFile("Error en llenaBotones: " & ex.ToString)
        End Try
    End Sub

    Sub llenaProductos(ByVal intColor)
        Dim i As Integer = 0
        Dim nThis As Integer
        Dim x As Integer
        Dim ua As Drawing.Color

        Try
            If dtProductos Is Nothing Then
                Exit Sub
            End If
            '*** Borra botones
            For x = 1 To 12
                Controls("btnProducto" & x).Visible = False
            Next
            '*** coloca color a boton
            ua = Color.FromArgb(intColor)
            i = 0
            nThis = 0
            For x = 1 To 12
                ' Same offset scheme as the dish list. With varProd 1, buttons show rows 0 to 11;
                ' after one btnGridDown (varProd -11), button 1 shows row 12.
                i = x - varProd
                If i < dtProductos.Rows.Count And i >= 0 Then
                    ' An intColor of 0 leaves the back colour unchanged. Any other value is read
                    ' as an ARGB integer.
                    If intColor <> 0 Then Controls("btnProducto" & x).BackColor = ua
                    nThis = dtProductos.Rows(x - varProd).Item("id")
                    Controls("btnProducto" & x).Visible = True
                    ' The caption is the id formatted with fmt, then a colon and the description.
                    Controls("btnProducto" & x).Text = nThis.ToString(fmt) & ":" & dtProductos.Rows(x - varProd).Item("descripcion1")
                Else
                    Controls("btnProducto" & x).Visible = False
                End If
            Next


        Catch ex As Exception
            logErrorFile("Error en llenaProductos: " & ex.ToString)
        End Try
    End Sub

    Sub llenaSubClasificacion(ByVal intColor)
        Dim i As Integer = 0
        Dim x As Integer
        Dim ua As Drawing.Color

        Try
            If dtSubClasificacion Is Nothing Then
                Exit Sub
            End If
            '*** coloca color a boton
            ua = Color.FromArgb(intColor)
            i = 0
            ' Four sub-classification buttons use the same offset rule as the dish and product
            ' lists, with varSub as the offset.
            For x = 1 To 4
                i = x - varSub
                If i < dtSubClasificacion.Rows.Count And i >= 0 Then
                    If intColor <> 0 Then Controls("btnSub" & x).BackColor = ua
                    If dtSubClasificacion.Rows.Count <> 0 Then
                        Controls("btnSub" & x).Visible = True
                        Controls("btnSub" & x).Text = dtSubClasificacion.Rows(x - varSub).Item("subclasificacion")
                    End If
                Else
                    Controls("btnSub" & x).Visible = False
                End If
            Next

        Catch ex As Exception
            logErrorFile("Error en llenaProductos: " & ex.ToString)
        End Try
    End Sub
End Class
