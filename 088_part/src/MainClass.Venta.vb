Imports SQLCloudV24

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prints the account of the sale whose no_referen is nVenta. A report layout is loaded only
    ''' when cfd_datos has at least one row, and with that table empty the steps below still run.
    ''' The header variables and a Ventas query are then bound, and the report goes to this
    ''' station's ticket printer.
    ''' </summary>
    Public Sub imprimeCuenta()
        Dim rep As Object = New ReportesCLOUD
        Dim dtSys As DataTable
        Dim sSuc As String = ""
        dtSys = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If dtSys.Rows.Count <> 0 Then
            rep.LoadReportByString(ventasPendientes())
        End If
        rep.limpiaDatos()
        rep.AddVariable("Empresa", "EMPRESA")
        rep.AddVariable("estacion", Mesa)
        rep.AddVariable("Nombre_Cliente", txtMesero.Text)
        ' FechaVenta is today's date as two-digit day, two-digit month and four-digit year,
        ' separated by slashes.
        rep.AddVariable("FechaVenta", Now.ToString("dd/MM/yyyy"))
        ' Only a pending sale (estado 'PE') matches. Total adds importe and Impuesto, so importe
        ' 100 with Impuesto 16 shows 116.
        Dim val = rep.ReportQuery("Ventas", "SELECT  venta,  f_emision AS 'Fecha' , cliente, usuhora, Usuario, (importe + Impuesto) as 'Total' FROM ventas WHERE estado = 'PE' and no_referen = '" & nVenta & "' ", ConnectionString)
        rep.SincronizaDatos()

        ' Printing runs only when ReportQuery answers exactly "Ok.". Any other answer skips it
        ' without a message.
        If val = "Ok." Then
            Dim dtEstacion As DataTable

            dtEstacion = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & Replace(Estacion, "'", "''") & "'")

            Console.WriteLine("Imprimiendo cuenta...")
            ' The printer is the trimmed pticket of the first estaciones row for Estacion. Row 0
            ' is read without a count check, so the station must have a row.
            rep.PrintReport(dtEstacion.Rows(0).Item("pticket").ToString.Trim, False)
        End If
    End Sub

    ''' <summary>
    ''' Turns the mesa's comandas that match Condicion into a pending sale. It totals their prices,
    ''' works out the tip, inserts the ventas header and keeps its new id in nVenta. When there is
    ''' more than one diner it records this diner's share. It then writes partvta lines and finally
    ''' deletes the selections and comandas it used.
    ''' </summary>
    Public Sub CreaVenta(Condicion As String, cuantosComensales As Integer, Comensal As String)
        Dim dt, dt1, dtAux, dtAux1 As DataTable
        Dim Cuenta As String = ""
        Dim total As Double = 0
        Dim propina As Double = 0.0
        Dim Descuento As Double = 0.0
        Dim descuentoComensal As Decimal
        ' Condicion is appended right after the mesa test, so it must be empty or begin with a
        ' connector such as " AND ...".
        dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'" & Condicion)
        ' With no matching comandas the user is told and nothing is written.
        If dt.Rows.Count = 0 Then
            MyMessage("No existen partidas que afectar")
            Exit Sub
        End If
        For Each rowC As DataRow In dt.Rows
            dt1 = sql.SQLTable("SELECT * FROM r_menu WHERE articulo = '" & rowC.Item("articulo") & "'")
            Cuenta = Cuenta & If(dt1.Rows.Count <> 0, dt1.Rows(0).Item("descripcion1"), rowC.Item("articulo")) & " : $" & Format(rowC.Item("precio"), "##,##0.00") & vbNewLine
            ' total adds each comanda price as stored. These prices include tax, as the PRECIO
            ' written to partvta below removes it.
            total += rowC.Item("precio")
        Next
        dt = Nothing

        propina = 0.0
        ' A percentage in txtPropina1 takes precedence: tip = total × percent / 100, so 400 at 10
        ' gives 40.
        If Not clEmpty(txtPropina1.Text) Then
            propina = total * (gf.Val2(txtPropina1.Text) / 100)
        Else
            ' Otherwise the fixed amount in txtPropina2 is split evenly among the diners, so 90
            ' for 3 gives 30. cuantosComensales must be at least 1 here.
            propina = gf.Val2(txtPropina2.Text) / cuantosComensales
        End If

        sql.Reset()
        ' Each insert below starts with Reset and CreateInsert on the shared sql object, then
        ' queues its fields with AddField.
        sql.CreateInsert("ventas")
        sql.AddField("OCUPADO", 0)
        sql.AddField("TIPO_DOC", "PE") 'CHAR(3)
        sql.AddField("serieDocumento", 0)
        sql.AddField("NO_REFEREN", TraeSiguiente("ventapendiente"))
        sql.AddField("F_EMISION", Now)
        sql.AddField("F_VENC", Now)
        sql.AddField("CLIENTE", "SYS") 'VARCHAR(10)
        If Trim(txtMesero.Text) <> "" Then
            sql.AddField("VEND", Trim(txtMesero.Text)) 'VARCHAR(35)
        Else
            sql.AddField("VEND", "SYS") 'VARCHAR(35)
        End If
        ' The header amounts are written as zero; only propina carries a computed value.
        sql.AddField("IMPORTE", 0) 'DECIMAL(15,2)
        sql.AddField("DESCUENTO", 0) 'DECIMAL(15,2)
        sql.AddField("IMPUESTO", 0) 'DECIMAL(15,2)
        sql.AddField("PRECIO", 1) 'TINYINT
        sql.AddField("COSTO", 0) 'DECIMAL(15,2)
        sql.AddField("ALMACEN", 1) 'TINYINT
        sql.AddField("ESTADO", "PE") 'CHAR(3)
        ' OBSERV keeps the mesa the sale came from.
        sql.AddField("OBSERV", Mesa) 'VARCHAR(50)
        sql.AddField("TIPO_CAM", 1) 'DECIMAL(7,2)
        sql.AddField("MONEDA", "MXN") 'CHAR(3)
        sql.AddField("DESC1", 0) 'DECIMAL(9,2)
        sql.AddField("DESC2", 0) 'DECIMAL(9,2)
        sql.AddField("DESC3", 0) 'DECIMAL(9,2)
        sql.AddField("DESC4", 0) 'DECIMAL(9,2)
        sql.AddField("DESC5", 0) 'DECIMAL(9,2)
        sql.AddField("DATOS", "") 'VARCHAR(255)
        sql.AddField("ENFAC", 0) 'TINYINT
        sql.AddField("VENTAREF", 0) 'INT
        sql.AddField("CIERRE", 0) 'TINYINT
        sql.AddField("cierretienda", 0)
        sql.AddField("DESGLOSE", 0) 'BIT
        sql.AddField("COBRANZA", 0) 'DECIMAL(15,2)
        sql.AddField("USUARIO", Uid) 'VARCHAR(12)
        sql.AddField("USUFECHA", Now) 'DATE
        sql.AddField("USUHORA", Format(Now, "HH:mm:ss")) 'CHAR(8)
        sql.AddField("AUTO", 1) 'BIT
        sql.AddField("Relacion", 0) 'INT
        sql.AddField("PEDCLI", "") 'VARCHAR(30)
        sql.AddField("PEMB", "") 'VARCHAR(300)
        sql.AddField("DATEMB", "") 'INT
        sql.AddField("AplicarDes", 1) 'BIT
        sql.AddField("TipoVenta", 0) 'TINYINT
        sql.AddField("Exportado", 0) 'TINYINT
        sql.AddField("SUCURSAL", "") 'VARCHAR(3)
        sql.AddField("VentaSuc", 0) 'INT
        sql.AddField("Pago1", 0) 'DECIMAL(15,2)
        sql.AddField("Pago2", 0) 'DECIMAL(15,2)
        sql.AddField("Concepto1", "") 'VARCHAR(100)
        sql.AddField("Concepto2", "") 'VARCHAR(100)
        sql.AddField("Pago3", 0) 'DECIMAL(15,2)
        sql.AddField("Concepto3", "") 'VARCHAR(100)
        sql.AddField("Comision", 0) 'DECIMAL(15,2)
        sql.AddField("VentaOrigen", 0) 'INT
        sql.AddField("Diario", 0) 'TINYINT
        sql.AddField("Caja", Estacion) 'VARCHAR
        sql.AddField("OrigenDev", 0) 'INT
        sql.AddField("Corte", "") 'VARCHAR(12)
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
        ' propina is either a percentage of this sale's total or this diner's share of the fixed
        ' tip.
        sql.AddField("propina", propina)
        sql.CreateQuery()

        Dim res As String
        nVenta = 0
        ' SQLExec_id answers "Ok." followed by the new id, so "Ok.123" gives nVenta 123. Any other
        ' answer is shown and the method stops with nVenta at 0, before any line or comanda is
        ' touched.
        res = sql.SQLExec_id(sql.SQL)
        If res.StartsWith("Ok.") Then
            nVenta = Integer.Parse(res.Substring(3))
        Else
            MyMessage(res)
            Exit Sub
        End If

        ' Only a split account records in r_ventasporcobrar what this diner owes: total plus tip,
        ' so 300 and 30 give 330.
        If cuantosComensales > 1 Then
            sql.Reset()
            sql.CreateInsert("r_ventasporcobrar")
            sql.AddField("mesa", Mesa)
            sql.AddField("venta", nVenta)
            sql.AddField("comensal", Comensal)
            sql.AddField("importe", total + propina)
            sql.Exec()
        End If

        ' The diner's discount comes from r_cuentasPorComensal for this mesa and comensal. Without
        ' a row it stays 0.
        dtAux = sql.SQLTable("SELECT descuento FROM r_cuentasPorComensal WHERE mesa = '" & Mesa & "' AND comensal = '" & Replace(Comensal, "'", "''") & "'")
        descuentoComensal = 0.0

        If dtAux.Rows.Count <> 0 Then
            descuentoComensal = gf.Val2(dtAux.Rows(0).Item("descuento"))
        End If

        ' The same comandas are queried again, with the same filter, to write one partvta line
        ' each.
        dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'" & Condicion)
        For Each row1 As DataRow In dt.Rows
            dtAux = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & row1.Item("Articulo") & "'")
            ' The article must exist in prods and its tax code in impuestos, because row 0 of both
            ' is read without a count check.
            dtAux1 = sql.SQLTable("SELECT * FROM impuestos WHERE impuesto = '" & dtAux.Rows(0).Item("impuesto") & "'")
            sql.Reset()
            sql.CreateInsert("partvta")
            sql.AddField("VENTA", nVenta) 'INT
            sql.AddField("TIPO_DOC", "REM") 'CHAR(3)
            sql.AddField("serieDocumento", 0)
            sql.AddField("NO_REFEREN", 0) 'INT
            sql.AddField("ARTICULO", row1.Item("Articulo")) 'VARCHAR(20)
            sql.AddField("CANTIDAD", 1) 'DECIMAL(10,2)
            ' PRECIO is the comanda price without tax: price / (1 + rate / 100), so 116 at 16
            ' gives 100.
            sql.AddField("PRECIO", row1.Item("precio") / (1 + (dtAux1.Rows(0).Item("valor") / 100))) 'DECIMAL(15,2)
            sql.AddField("COSTO", 0) 'DECIMAL(15,2)
            ' A positive Descuento takes precedence. Otherwise the diner's discount from
            ' r_cuentasPorComensal goes on every line.
            If gf.Val2(Descuento) > 0 Then
                sql.AddField("DESCUENTO", CDbl(gf.Val2(Descuento)))
            Else
                sql.AddField("DESCUENTO", CDbl(descuentoComensal)) 'DECIMAL(15,2)')
            End If
            ' IMPUESTO stores the tax rate as a percent, not a tax amount.
            sql.AddField("IMPUESTO", dtAux1.Rows(0).Item("valor")) 'DECIMAL(15,2)
            sql.AddField("OBSERV", dtAux.Rows(0).Item("descrip")) 'VARCHAR(150)
            sql.AddField("PARTIDA", 0) 'TINYINT
            sql.AddField("Usuario", Uid) 'VARCHAR(15)
            sql.AddField("UsuFecha", Now) 'DATE
            sql.AddField("UsuHora", Format(Now, "HH:mm:ss")) 'CHAR(8)
            sql.AddField("ALMACEN", 1) 'BIT
            sql.AddField("LISTA", 1) 'INT
            sql.AddField("Clave", "") 'VARCHAR(10)
            sql.AddField("PRCANTIDAD", 1) 'DECIMAL(10,2)
            sql.AddField("PRDESCRIP", "") 'VARCHAR(100)
            sql.AddField("estado", "PE") 'CHAR(3)
            ' PrecioBase comes from prods.precio1, not from the comanda price.
            sql.AddField("PrecioBase", dtAux.Rows(0).Item("precio1")) 'DECIMAL(15,2)
            sql.AddField("Autorizado", 1) 'BIT
            sql.AddField("Caja", Estacion) 'VARCHAR
            sql.AddField("Devolucion", 0) 'DECIMAL(10,2)
            sql.AddField("DevConf", 0) 'DECIMAL(10,2)
            sql.AddField("ID_entrada", 0) 'INT
            sql.AddField("Invent", 1)
            sql.AddField("importe", 0)
            sql.AddField("kit", 0)
            sql.AddField("costo_u", dtAux.Rows(0).Item("costo_u"))
            sql.AddField("iespecial", 0)
            sql.AddField("verificado", 0)
            sql.AddField("donativo", 0)
            sql.AddField("A01", 0)
            sql.AddField("peso", 0)
            sql.AddField("lote", 0)
            sql.Exec()
            ' Every selection tied to this comanda through id_comanda becomes an extra line with
            ' zero price.
            dt1 = sql.SQLTable("SELECT * FROM r_seleccioncomensal WHERE id_comanda = " & row1.Item("id"))

            For Each rowS As DataRow In dt1.Rows
                ' Prefixing "" turns a DBNull selection into an empty string, so empty and null
                ' selections are both skipped.
                If Not clEmpty("" & rowS.Item("seleccion")) Then
                    sql.Reset()
                    sql.CreateInsert("partvta")
                    sql.AddField("VENTA", nVenta) 'INT
                    sql.AddField("TIPO_DOC", "REM") 'CHAR(3)
                    sql.AddField("serieDocumento", 0)
                    sql.AddField("NO_REFEREN", 0) 'INT
                    ' The article code is "P" plus the first six characters of the selection, so
                    ' "ARROZBLANCO" gives "PARROZB".
                    sql.AddField("ARTICULO", "P" & Mid(rowS.Item("seleccion"), 1, 6)) 'VARCHAR(20)
                    sql.AddField("CANTIDAD", 1) 'DECIMAL(10,2)
                    sql.AddField("PRECIO", 0) 'DECIMAL(15,2)
                    sql.AddField("COSTO", 0) 'DECIMAL(15,2)
                    sql.AddField("DESCUENTO", 0) 'DECIMAL(15,2)')
                    sql.AddField("IMPUESTO", 0) 'DECIMAL(15,2)
                    sql.AddField("OBSERV", rowS.Item("seleccion")) 'VARCHAR(150)
                    sql.AddField("PARTIDA", 0) 'TINYINT
                    sql.AddField("Usuario", Uid) 'VARCHAR(15)
                    sql.AddField("UsuFecha", Now) 'DATE
                    sql.AddField("UsuHora", Format(Now, "HH:mm:ss")) 'CHAR(8)
                    sql.AddField("ALMACEN", 1) 'BIT
                    sql.AddField("LISTA", 1) 'INT
                    sql.AddField("Clave", "") 'VARCHAR(10)
                    sql.AddField("PRCANTIDAD", 1) 'DECIMAL(10,2)
                    sql.AddField("PRDESCRIP", "") 'VARCHAR(100)
                    sql.AddField("estado", "PE") 'CHAR(3)
                    sql.AddField("PrecioBase", 0) 'DECIMAL(15,2)
                    sql.AddField("Autorizado", 1) 'BIT
                    sql.AddField("Devolucion", 0) 'DECIMAL(10,2)
                    sql.AddField("DevConf", 0) 'DECIMAL(10,2)
                    sql.AddField("ID_entrada", 0) 'INT
                    sql.AddField("Invent", 1)
                    sql.AddField("importe", 0)
                    sql.AddField("kit", 0)
                    ' costo_u is copied from the parent comanda's product, since dtAux still holds
                    ' that prods row.
                    sql.AddField("costo_u", dtAux.Rows(0).Item("costo_u"))
                    sql.AddField("iespecial", 0)
                    sql.AddField("verificado", 0)
                    sql.AddField("donativo", 0)
                    sql.AddField("A01", 0)
                    sql.AddField("peso", 0)
                    sql.AddField("lote", 0)
                    sql.Exec()
                End If
            Next

            ' A comanda's selections are deleted only after its line and all its selection lines
            ' are written.
            sql.SQLExec("DELETE FROM r_seleccioncomensal WHERE id_comanda = " & row1.Item("id"))
        Next
        ' The comandas are deleted last, with the same mesa and Condicion filter used to read
        ' them.
        sql.SQLExec("DELETE FROM r_comandas WHERE mesa = '" & Mesa & "'" & Condicion)
    End Sub

    ''' <summary>
    ''' Handles a press on the three-level menu. "Clasi" selects a classification, hides the 4
    ''' subclassification and 12 product buttons and loads its subclassifications. "Sub" selects a
    ''' subclassification, hides the product buttons and loads its dishes. "Prod" only records the
    ''' chosen dish, and any other Type does nothing.
    ''' </summary>
    Public Sub lenarDatos(controlCaption As String, Type As String, Color As Integer)
        Dim dt1 As DataTable

        If Type = "Clasi" Then
            dt1 = sql.SQLTable("SELECT * FROM r_clasificacion WHERE clasificacion = '" & Replace(controlCaption, "'", "''") & "'")
            txtClasificacion.Text = controlCaption.Trim
            txtSubClasificacion.Text = ""
            For i As Integer = 1 To 4
                ' Buttons are found by name, so btnSub1 to btnSub4 and btnProducto1 to
                ' btnProducto12 must exist on the form.
                Controls("btnSub" & i).Visible = False
            Next
            For i As Integer = 1 To 12
                Controls("btnProducto" & i).Visible = False
            Next

            txtPlatilloSeleccionado.Text = ""

            dtSubClasificacion = sql.SQLTable("SELECT * FROM r_subclasificacion WHERE clasificacion = '" & Replace(controlCaption, "'", "''") & "' ORDER BY clasificacion", ConnectionString)
            ' varSub returns to 1 before llenaSubClasificacion reads the new dtSubClasificacion.
            varSub = 1

            llenaSubClasificacion(Color)
        ElseIf Type = "Sub" Then
            txtSubClasificacion.Text = controlCaption
            For i As Integer = 1 To 12
                Controls("btnProducto" & i).Visible = False
            Next
            txtPlatilloSeleccionado.Text = ""

            ' varProd returns to 1 before a new product list is loaded.
            varProd = 1

            ' Dishes are filtered by the classification already in txtClasificacion and the
            ' subclassification just set, so a "Clasi" press must come before a "Sub" press.
            dtProductos = sql.SQLTable("SELECT * FROM r_menu WHERE clasificacion = '" & Replace(txtClasificacion.Text, "'", "''") & "' AND subclasificacion = '" & Replace(txtSubClasificacion.Text, "'", "''") & "' ORDER BY clasificacion")

            llenaProductos(Color)
        ElseIf Type = "Prod" Then
            txtPlatilloSeleccionado.Text = controlCaption
        End If
    End Sub
End Class
