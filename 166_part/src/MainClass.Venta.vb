Imports SQLCloudV24

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns the comanda lines of Mesa into one pending sale. It adds a ventas header, then a
    ''' partvta line for each dish and for each chosen option, deletes the comandas and selections
    ''' it used, and then has the database recompute the header totals. Condicion is appended as raw
    ''' SQL after the table filter, so it must be empty or begin with " AND ..." to stay valid.
    ''' </summary>
    Public Sub CreaVenta(ByVal Condicion As String, ByVal cuantosComensales As Integer, ByVal Comensal As String)

        ' DYCancela stays 0 throughout this method, so every dish line takes its discount from
        ' PRCancela.
        Dim DYCancela As Double
        Dim PRCancela As Decimal
        Dim TotPro As Decimal
        Dim cmd As System.Data.DataTable
        Dim dC, tQ, UNIDOS As System.Data.DataTable
        Dim nProp As Double
        Dim noReferen As Object

        Dim Varia As String = ""


        TotPro = 0
        ' Rows(0) is read without a count check in several places below, so Mesa must already have
        ' an r_mesas row.
        UNIDOS = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Mesa & "'")


        DYCancela = 0

        cmd = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'" & Condicion)

        ' With a joined table, lines of both tables go into the same sale. Condicion follows the
        ' parenthesised OR, so it filters both tables alike.
        If Not cNull(UNIDOS.Rows(0)("unionmesa")) = "" Then
            cmd = sql.SQLTable("SELECT * FROM r_comandas WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace(("" & UNIDOS.Rows(0)("unionmesa")).Trim, "'", "''") & "') " & Condicion)
        End If

        ' When no line matches, nothing is written: no header, no lines and no deletion.
        If cmd.Rows.Count = 0 Then
            MyMessage("No existen partidas que afectar")
            Exit Sub
        End If

        ' TotPro is the plain sum of the precio column, tax included. It becomes the header
        ' IMPORTE and the base for a percentage tip. Every article must still exist in r_menu, or
        ' the Rows(0) lookup throws.
        For Each row As DataRow In cmd.Rows
            Dim dMenu As System.Data.DataTable
            dMenu = sql.SQLTable("SELECT * FROM r_menu WHERE articulo = '" & Replace("" & row("articulo"), "'", "''") & "'")
            Varia = Varia & dMenu.Rows(0)("descripcion1") & " : $" & Format(row("precio"), "##,##0.00") & vbNewLine
            TotPro = TotPro + row("precio")
        Next
        cmd = Nothing

        nProp = 0
        ' Unlike imprimeCuenta, which tests whether the value is nonzero, this tests the text of
        ' txtPropina1 with clEmpty. For example, TotPro 300 with txtPropina1 = 10 gives a tip of
        ' 30. With txtPropina1 empty and txtPropina2 = 90 for 3 diners, each sale gets 30.
        If Not clEmpty(txtPropina1.Text) Then
            nProp = TotPro * (Val2(txtPropina1.Text) / 100)
        Else
            nProp = Val2(txtPropina2.Text) / cuantosComensales
        End If

        ''Crea la nueva venta pendiente 

        sql.Reset()
        sql.CreateInsert("ventas")
        sql.AddField("OCUPADO", 0)
        sql.AddField("TIPO_DOC", "PE")
        sql.AddField("serieDocumento", 0)
        ' The reference from TraeSiguiente is kept because it is used again below to find the
        ' header row just inserted.
        noReferen = TraeSiguiente("ventapendiente")
        sql.AddField("NO_REFEREN", noReferen)
        sql.AddField("F_EMISION", Now)
        sql.AddField("F_VENC", Now)
        sql.AddField("CLIENTE", "SYS")

        If Not Trim(txtMesero.Text) = "" Then
            sql.AddField("VEND", Trim(txtMesero.Text))
        Else
            sql.AddField("VEND", "SYS")
        End If

        sql.AddField("IMPORTE", TotPro)
        sql.AddField("DESCUENTO", 0)
        sql.AddField("IMPUESTO", 0)
        sql.AddField("PRECIO", 1)
        sql.AddField("COSTO", 0)
        sql.AddField("ALMACEN", 1)
        sql.AddField("ESTADO", "PE")
        sql.AddField("OBSERV", "Mesa: " & Mesa & " y Comensal: " & Comensal)
        sql.AddField("TIPO_CAM", 1)
        sql.AddField("MONEDA", "MXN")
        sql.AddField("DESC1", 0)
        sql.AddField("DESC2", 0)
        sql.AddField("DESC3", 0)
        sql.AddField("DESC4", 0)
        sql.AddField("DESC5", 0)
        sql.AddField("DATOS", "")
        sql.AddField("ENFAC", 0)
        sql.AddField("VENTAREF", 0)
        sql.AddField("CIERRE", 0)
        sql.AddField("cierretienda", 0)
        sql.AddField("DESGLOSE", 0)
        sql.AddField("COBRANZA", 0)
        sql.AddField("USUARIO", Uid)
        sql.AddField("USUFECHA", Now)
        sql.AddField("USUHORA", Format(Now, "HH:mm:ss"))
        sql.AddField("AUTO", 1)
        sql.AddField("Relacion", 0)
        sql.AddField("PEDCLI", "")
        sql.AddField("PEMB", "")
        sql.AddField("DATEMB", "")
        sql.AddField("AplicarDes", 1)
        sql.AddField("TipoVenta", 0)
        sql.AddField("Exportado", 0)
        sql.AddField("SUCURSAL", "")
        sql.AddField("VentaSuc", 0)
        sql.AddField("Pago1", 0)
        sql.AddField("Pago2", 0)
        sql.AddField("Concepto1", "")
        sql.AddField("Concepto2", "")
        sql.AddField("Pago3", 0)
        sql.AddField("Concepto3", "")
        sql.AddField("Comision", 0)
        sql.AddField("VentaOrigen", 0)
        sql.AddField("Diario", 0)
        sql.AddField("Caja", Estacion)
        sql.AddField("OrigenDev", 0)
        sql.AddField("Corte", "")
        sql.AddField("Impreso", 0)
        sql.AddField("BANCO", "")
        sql.AddField("NumeroCheque", "")
        sql.AddField("estacion", Estacion)
        sql.AddField("interes", 0)
        sql.AddField("redondeo", 0)
        sql.AddField("Ticket", 1)
        sql.AddField("importar", 0)
        sql.AddField("ventaremota", 0)
        sql.AddField("comodin", "")
        sql.AddField("iespecial", 0)
        sql.AddField("nodesglosedetalle", 0)
        sql.AddField("Transporte", "")
        sql.AddField("Repartidor", "")
        sql.AddField("horasalida", "")
        sql.AddField("horaregreso", "")
        sql.AddField("comisiontel", 0)
        sql.AddField("verificado", 1)
        sql.AddField("donativo", 0)
        sql.AddField("pagado", 0)
        sql.AddField("comisionvendedor", 0)
        sql.AddField("comodin1", "")
        sql.AddField("comodin2", "")
        sql.AddField("comodin3", "")
        sql.AddField("comodin4", "")
        sql.AddField("pago4", 0)
        sql.AddField("fechacierre", Now)
        sql.AddField("businessintelligence", 0)
        sql.AddField("pedido", 0)
        sql.AddField("cambioDeEstado", "")
        sql.AddField("propina", nProp)
        sql.Exec()
        ' The header's VENTA number is found again by taking the highest VENTA among PE rows with
        ' this NO_REFEREN and station. nVenta then keys every partvta line and the final totals
        ' update.
        nVenta = 0
        tQ = sql.SQLTable("SELECT MAX(VENTA) As ID FROM ventas WHERE TIPO_DOC = 'PE' AND NO_REFEREN = '" & Replace("" & noReferen, "'", "''") & "' AND estacion = '" & Replace("" & Estacion, "'", "''") & "'")
        nVenta = tQ.Rows(0)("ID")

        '' Carga la venta pendiente con la cuenta del comensal

        If cuantosComensales > 1 Then
            sql.Reset()
            sql.CreateInsert("r_ventasporcobrar")
            sql.AddField("mesa", Mesa)
            sql.AddField("venta", nVenta)
            sql.AddField("comensal", Comensal)
            sql.AddField("importe", TotPro + nProp)
            sql.Exec()
        End If


        ' The discount comes from the first r_cuentasPorComensal row for this diner, found with
        ' Val2(Comensal). When the table is joined, the joined table's rows are searched as well.
        ' With no row, the discount is 0.
        dC = sql.SQLTable("SELECT descuento FROM r_cuentasPorComensal WHERE mesa = '" & Mesa & "' AND comensal = " & Val2(Comensal))
        If Not cNull(UNIDOS.Rows(0)("unionmesa")) = "" Then
            dC = sql.SQLTable("SELECT descuento FROM r_cuentasPorComensal WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace("" & UNIDOS.Rows(0)("unionmesa"), "'", "''") & "') AND comensal = " & Val2(Comensal))
        End If


        PRCancela = 0
        If Not dC.Rows.Count = 0 Then
            PRCancela = Val2(dC.Rows(0)("descuento"))
        End If

        ''Obtiene los productos y los carga a la venta

        cmd = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'" & Condicion)

        ' The lines are read again with the same filter as at the start, so the sale lines match
        ' the rows that were summed into TotPro.
        If Not cNull(UNIDOS.Rows(0)("unionmesa")) = "" Then
            cmd = sql.SQLTable("SELECT * FROM r_comandas WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace("" & UNIDOS.Rows(0)("unionmesa"), "'", "''") & "') " & Condicion)
        End If

        For Each row As DataRow In cmd.Rows
            Dim sP As System.Data.DataTable
            ' Each article must exist in prods, and its impuesto code must exist in impuestos.
            ' Otherwise Rows(0) throws partway through the loop, after the header and some lines
            ' have already been inserted.
            sP = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & Replace("" & row("Articulo"), "'", "''") & "'")
            Dim sI As System.Data.DataTable
            sI = sql.SQLTable("SELECT * FROM impuestos WHERE impuesto = '" & Replace("" & sP.Rows(0)("impuesto"), "'", "''") & "'")


            sql.Reset()
            sql.CreateInsert("partvta")
            sql.AddField("VENTA", nVenta)
            sql.AddField("TIPO_DOC", "REM")
            sql.AddField("serieDocumento", 0)
            sql.AddField("NO_REFEREN", nVenta)
            sql.AddField("ARTICULO", row("Articulo"))
            sql.AddField("CANTIDAD", 1)
            ' The stored price has tax removed, because the comanda price includes it. For
            ' example, precio 116 with a tax valor of 16 stores 116 / 1.16 = 100.
            sql.AddField("PRECIO", row("precio") / (1 + (sI.Rows(0)("valor") / 100)))
            sql.AddField("COSTO", 0)

            ' Because DYCancela is 0, this branch always stores PRCancela, so every dish line of
            ' the sale gets the same discount.
            If Val2(DYCancela) > 0 Then
                sql.AddField("DESCUENTO", Val2(DYCancela))
            Else
                sql.AddField("DESCUENTO", PRCancela)
            End If

            sql.AddField("IMPUESTO", sI.Rows(0)("valor"))
            sql.AddField("OBSERV", sP.Rows(0)("descrip"))
            sql.AddField("PARTIDA", 0)
            sql.AddField("Usuario", Uid)
            sql.AddField("UsuFecha", Now)
            sql.AddField("UsuHora", Format(Now, "HH:mm:ss"))
            sql.AddField("ALMACEN", 1)
            sql.AddField("LISTA", 1)
            sql.AddField("Clave", "")
            sql.AddField("PRCANTIDAD", 1)
            sql.AddField("PRDESCRIP", "")
            sql.AddField("estado", "PE")
            sql.AddField("PrecioBase", sP.Rows(0)("precio1"))
            sql.AddField("Autorizado", 1)
            sql.AddField("Caja", Estacion)
            sql.AddField("Devolucion", 0)
            sql.AddField("DevConf", 0)
            sql.AddField("ID_entrada", 0)
            sql.AddField("Invent", 1)
            sql.AddField("importe", 0)
            sql.AddField("kit", 0)
            sql.AddField("costo_u", sP.Rows(0)("costo_u"))
            sql.AddField("iespecial", 0)
            sql.AddField("verificado", 0)
            sql.AddField("donativo", 0)
            sql.AddField("A01", 0)
            sql.AddField("peso", 0)
            sql.AddField("lote", 0)
            sql.Exec()

            ''Incrustar si se seleccionaron modificadores

            Dim cM As System.Data.DataTable
            ' The options chosen for this comanda line are linked by the comanda row id.
            ' nuevoPlatillo passes that same id to the options form.
            cM = sql.SQLTable("SELECT * FROM r_seleccioncomensal WHERE id_comanda = " & row("id"))

            ' Each non-empty selection becomes a zero-price, zero-tax line. Its article is "P"
            ' followed by the first six characters of the selection, so a selection of "123456
            ' extra" becomes P123456. The line reuses the dish's costo_u.
            For Each rowMod As DataRow In cM.Rows
                If clEmpty("" & rowMod("seleccion")) Then Continue For

                sql.Reset()
                sql.CreateInsert("partvta")
                sql.AddField("VENTA", nVenta)
                sql.AddField("TIPO_DOC", "REM")
                sql.AddField("serieDocumento", 0)
                sql.AddField("NO_REFEREN", 0)
                sql.AddField("ARTICULO", "P" & Mid(rowMod("seleccion"), 1, 6))
                sql.AddField("CANTIDAD", 1)
                sql.AddField("PRECIO", 0)
                sql.AddField("COSTO", 0)
                sql.AddField("DESCUENTO", 0)
                sql.AddField("IMPUESTO", 0)
                sql.AddField("OBSERV", rowMod("seleccion"))
                sql.AddField("PARTIDA", 0)
                sql.AddField("Usuario", Uid)
                sql.AddField("UsuFecha", Now)
                sql.AddField("UsuHora", Format(Now, "HH:mm:ss"))
                sql.AddField("ALMACEN", 1)
                sql.AddField("LISTA", 1)
                sql.AddField("Clave", "")
                sql.AddField("PRCANTIDAD", 1)
                sql.AddField("PRDESCRIP", "")
                sql.AddField("estado", "PE")
                sql.AddField("PrecioBase", 0)
                sql.AddField("Autorizado", 1)
                sql.AddField("Devolucion", 0)
                sql.AddField("DevConf", 0)
                sql.AddField("ID_entrada", 0)
                sql.AddField("Invent", 1)
                sql.AddField("importe", 0)
                sql.AddField("kit", 0)
                sql.AddField("costo_u", sP.Rows(0)("costo_u"))
                sql.AddField("iespecial", 0)
                sql.AddField("verificado", 0)
                sql.AddField("donativo", 0)
                sql.AddField("A01", 0)
                sql.AddField("peso", 0)
                sql.AddField("lote", 0)
                sql.Exec()
            Next

            ' The selections are deleted once they are copied, so they are never added to a later
            ' sale.
            sql.SQLExec("DELETE FROM r_seleccioncomensal WHERE id_comanda = " & row("id"))

        Next

        ' The comandas are deleted with the same filter they were read with. The lines are
        ' therefore removed from the table's bill once they have moved into the sale.
        If Not cNull(UNIDOS.Rows(0)("unionmesa")) = "" Then
            sql.SQLExec("DELETE FROM r_comandas WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace("" & UNIDOS.Rows(0)("unionmesa"), "'", "''") & "') " & Condicion)
        Else
            sql.SQLExec("DELETE FROM r_comandas WHERE mesa = '" & Mesa & "'" & Condicion)
        End If


        ' The header's impuestos and importe are recomputed by the database functions. This
        ' replaces the IMPORTE of TotPro that was written when the header was created.
        sql.SQLExec("UPDATE ventas SET impuestos = totalImpuestos(), importe = totalImporte() WHERE venta = " & nVenta)


    End Sub

    ''' <summary>
    ''' Drives the menu browser in three levels. "Clasi" stores the classification, hides every sub
    ''' and product button, and loads that classification's subclassifications. "Sub" stores the
    ''' subclassification and loads the matching products. "Prod" only records the chosen dish. Any
    ''' other Type changes nothing.
    ''' </summary>
    Public Sub lenarDatos(ByVal controlCaption As String, ByVal Type As String, ByVal Color As Integer)

        If Type = "Clasi" Then
            Dim consulta As System.Data.DataTable
            consulta = sql.SQLTable("SELECT * FROM r_clasificacion WHERE clasificacion = '" & Replace(controlCaption, "'", "''") & "' AND incluirencarta = 1")
            txtClasificacion.Text = controlCaption.Trim

            txtSubClasificacion.Text = ""

            ' The buttons are found by name through Me.Controls, so btnSub1–4 and btnProducto1–12
            ' must sit directly on the form. If one is missing, the indexer returns Nothing and
            ' setting Visible throws.
            For i = 1 To 4 Step 1
                Controls("btnSub" & i).Visible = False
            Next

            For i = 1 To 12 Step 1
                Controls("btnProducto" & i).Visible = False
            Next

            txtPlatilloSeleccionado.Text = ""

            dtSubClasificacion = sql.SQLTable("SELECT * FROM r_subclasificacion WHERE clasificacion = '" & Replace(controlCaption, "'", "''") & "' ORDER BY clasificacion", ConnectionString)

            varSub = 1
            llenaSubClasificacion(Color)

        End If

        ' This branch filters products by txtClasificacion.Text, so it depends on an earlier
        ' "Clasi" call having set that text.
        If Type = "Sub" Then
            txtSubClasificacion.Text = controlCaption
            For i = 1 To 12 Step 1
                Controls("btnProducto" & i).Visible = False
            Next

            txtPlatilloSeleccionado.Text = ""

            varProd = 1
            dtProductos = sql.SQLTable("SELECT * FROM r_menu WHERE clasificacion = '" & Replace(txtClasificacion.Text, "'", "''") & "' AND subclasificacion = '" & Replace(txtSubClasificacion.Text, "'", "''") & "' AND incluirencarta = 1 ORDER BY clasificacion")
            llenaProductos(Color)
        End If

        If Type = "Prod" Then
            txtPlatilloSeleccionado.Text = controlCaption
        End If

    End Sub

    ''' <summary>
    ''' Sets up the table screen. The connection is set before the Try because every later step
    ''' queries the database.
    ''' </summary>
    Private Sub MESAS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        sql.SetConnection(ConnectionString)

        Try
            Desing()

            ' Mesa and lblMesa both come from the same parameter. This matters because
            ' salvaCambios and cambiaEstado look up the row by lblMesa.Text but write it with
            ' Mesa.
            Mesa = Val2(ObtieneParametro("Mesa"))

            lblMesa.Text = Val2(ObtieneParametro("Mesa"))
            ObtieneMesero()

            Me.Text = "Operacion de mesa: " & lblMesa.Text

            dtMesas = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & lblMesa.Text & "'")

            ' Only an existing r_mesas row fills the diners, tip, printer and join fields; a new
            ' table keeps the form defaults. The waiter text is built from Uid, not from the
            ' stored mesero, and is set only in this branch.
            If Not dtMesas.Rows.Count = 0 Then

                txtComensales.Text = Val2(dtMesas.Rows(0)("comensales"))
                txtPropina1.Text = dtMesas.Rows(0)("propina_porcentaje")
                txtPropina2.Text = dtMesas.Rows(0)("propina_importe")
                txtImpresora.Text = dtMesas.Rows(0)("impresora")
                txtUnido.Text = ("" & dtMesas.Rows(0)("unionmesa")).Trim
                txtMesero.Text = Uid & " M."

            End If

            nColor1 = Color.FromArgb(242, 92, 0)
            nColor2 = Color.FromArgb(249, 166, 3)

            btnConfirmar.BackColor = Color.FromArgb(0, 184, 148)

            ' Only buttons held directly in Me.Controls get Boton_Click here. Buttons inside other
            ' containers are not reached by this loop.
            For Each btn In Controls
                If TypeOf btn Is Button Then
                    Dim boton = DirectCast(btn, Button)

                    AddHandler boton.Click, AddressOf Boton_Click

                End If
            Next

            ' The bill is filled before the navigation images and the classification bar are
            ' prepared. A failure in llenaCuenta therefore skips the rest of the setup.
            llenaCuenta()

            'Botones de la mesa

            btnArriba.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnup2.png")
            btnArriba.Text = ""
            btnAbajo.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btndown2.png")
            btnAbajo.Text = ""

            btnClasificacionUp.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnup2.png")
            btnClasificacionUp.Text = ""
            btnClasificacionDown.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btndown2.png")
            btnClasificacionDown.Text = ""

            btnSubIzquierda.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnleft.png")
            btnSubIzquierda.Text = ""
            btnSubDerecha.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnright.png")
            btnSubDerecha.Text = ""

            btnGridUp.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnleft.png")
            btnGridUp.Text = ""
            btnGridDown.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnright.png")
            btnGridDown.Text = ""

            ' The cached menu tables are cleared so that barraClasificacion starts from the first
            ' classification.
            dtClasificacion = Nothing
            dtSubClasificacion = Nothing
            dtProductos = Nothing

            barraClasificacion("btnClasificacionStart")

            btnSub1.Visible = False
            btnSub2.Visible = False
            btnSub3.Visible = False
            btnSub4.Visible = False

            ' Subclassification and product buttons start hidden and appear only after a
            ' classification is chosen through lenarDatos.
            For i = 1 To 12 Step 1
                Controls("btnProducto" & i).Visible = False
            Next

            ttxComensal.TextAlign = HorizontalAlignment.Center
            ttxComensal.Enabled = False

            ' The user check runs last, after all controls exist and the bill is loaded.
            VerificaUsuario()


        Catch ex As Exception
            ' Any failure during load is logged with its full details and shown to the user. The
            ' remaining setup steps after the failing one do not run.
            logErrorFile("Error Load: " & ex.ToString)
            MyMessage("Error Load: " & ex.Message)
        End Try

    End Sub

End Class
