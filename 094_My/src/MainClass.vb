' Builds and shows a cash-register cut ("corte X") report for one station. corteX queries flow and
' sales rows that no cut has closed yet and works out net cash. It loads each result set into the
' report object under a named data source, adds header variables, and then shows the report.
' Callers set ConnectionString, AppPath, Estacion and Uid before calling Main, because every query
' and the report path are built from them. TraeSiguiente supplies the cut number from a per-key
' counter in the consec table. Any exception raised during corteX, including one from
' TraeSiguiente, is written to the console instead of propagating.
Imports SQLCloudV24

Public Class MainClass

    ''' <summary>
    ''' Report object shared by the class; corteX loads the template, data and variables into it and
    ''' then shows it.
    ''' </summary>
    Public r As New ReportesCLOUD
    Public ConnectionString As String = ""
    Public AppPath As String = ""
    Public sqlLocal As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' Replaced by a new instance on every corteX call and used for all of that call's queries.
    ''' </summary>
    Public sql As SQLServerTools
    ''' <summary>
    ''' Station code used as flujo.estacion, as ventas.caja (or ventas.estacion for credit sales),
    ''' and as the prefix of the cut-counter key.
    ''' </summary>
    Public Estacion As String = ""
    Public Uid As String = ""
    Public MyParameters As String = ""

    'Estos parámetros habilitan o deshabilitan apartados en el reporte
    Public bIngresos As Boolean = True
    ''' <summary>
    ''' Each flag only becomes a 1 or 0 column in the "Detalle" data source; every query below still
    ''' runs whatever the flags say.
    ''' </summary>
    Public bEgresos As Boolean = True
    Public bTotalEnCaja As Boolean = True
    Public bVentasDelCorte As Boolean = True
    Public bVentasACredito As Boolean = True
    Public bVentasDetalladas As Boolean = True
    Public bVentasPorProducto As Boolean = True

    ''' <summary>
    ''' Entry point; it delegates straight to corteX.
    ''' </summary>
    Public Sub Main()
        corteX()
    End Sub

    Public Sub corteX()
        Try
            Dim Efectivo As Decimal
            Dim Cambio As Decimal
            Dim TotalEfectivo As Decimal
            Dim resIngresos As Object
            Dim resEgresos As Object
            Dim resIngresosPorConcepto As Object
            Dim resEgresosPorConcepto As Object
            Dim resVentasDelCorte As Object
            Dim resVentasACredito As Object
            Dim resConfiguracion As Object
            Dim resProductos As Object

            sqlLocal.SetConnection(ConnectionString)
            Dim resConfig As Object = sqlLocal.SQLTable("SELECT * FROM configtouch", ConnectionString)

            ' A fresh connection object per call, so repeated calls do not reuse the previous
            ' call's instance.
            sql = New SQLCloudV24.SQLServerTools
            sql.SetConnection(ConnectionString)
            '
            'Traemos los datos de ingresos
            resIngresos = sql.SQLTable("SELECT ISNULL(SUM(Importe), 0) As 'Ingreso' FROM flujo WHERE estacion = '" & Replace(Estacion, "'", "''") & "' AND ing_eg = 'I' AND corte = 0 AND flujo.concepto2 = 'EFE'", ConnectionString)
            '
            'Traemos los datos de egresos
            resEgresos = sql.SQLTable("SELECT ISNULL(SUM(Importe), 0) As 'Egreso' FROM flujo WHERE estacion = '" & Replace(Estacion, "'", "''") & "' AND ing_eg = 'E' AND corte = 0 AND flujo.concepto2 = 'CAM'", ConnectionString)
            '
            Efectivo = resIngresos.Rows(0)(0)
            ' Efectivo is cash income (concepto2 'EFE') and Cambio is change handed back (egress
            ' 'CAM'); ISNULL in both queries turns an empty sum into 0, and the DBNull checks
            ' cover the same case again.
            If IsDBNull(resIngresos.Rows(0)(0)) Then Efectivo = 0 Else Efectivo = resIngresos.Rows(0)(0)
            Cambio = 0
            If IsDBNull(resEgresos.Rows(0)(0)) Then Cambio = 0 Else Cambio = resEgresos.Rows(0)(0)
            '
            TotalEfectivo = Efectivo - Cambio
            ' For example, 1500 of cash income and 200 of change give 1300. The next query embeds
            ' this value as a literal through InvariantCulture, so it is written as 1300.50 and
            ' not 1300,50 on a comma-decimal machine, and it becomes the 'EFE' row placed ahead of
            ' the per-concept income rows.
            Console.WriteLine("Total efectivo: " & TotalEfectivo.ToString())
            '
            'Traemos los ingresos
            resIngresosPorConcepto = sql.SQLTable("SELECT Ingreso, concepto2, descrip FROM (SELECT CAST(" & TotalEfectivo.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AS float) AS 'Ingreso', 'EFE' AS 'concepto2', 'Pago de clientes' AS 'descrip' UNION ALL (Select CAST(SUM(Importe) AS float) As 'Ingreso', flujo.concepto2, coningre.descrip FROM flujo INNER JOIN coningre ON flujo.concepto = coningre.concepto WHERE estacion = '" & Replace(Estacion, "'", "''") & "' AND ing_eg = 'I' AND corte = 0 AND flujo.concepto2 <> 'EFE' GROUP BY flujo.concepto2, coningre.descrip)) ingresos", ConnectionString)
            '
            'Traemos los egresos
            resEgresosPorConcepto = sql.SQLTable("SELECT SUM(Importe) As 'Egreso', flujo.concepto, conegre.descrip FROM flujo INNER JOIN conegre ON flujo.concepto = conegre.concepto WHERE estacion = '" & Replace(Estacion, "'", "''") & "' AND ing_eg = 'E' AND corte = 0 AND concepto2 <> 'CAM' GROUP BY flujo.concepto, conegre.descrip", ConnectionString)
            '
            'Traemos las ventas
            Dim sql2 As Object = ""
            ' One row per sale document, in which tipo_doc comes from a correlated subquery
            ' because it is not in the GROUP BY. Each line is worth
            ' precio*cantidad*(1-descuento/100)*tipo_cam, so 100*2*(1-10/100)*1 = 180, and at 16%
            ' tax the Impuesto is 28.8.
            sql2 = sql2 & "SELECT "
            sql2 = sql2 & "(SELECT vtas.tipo_doc FROM ventas vtas WHERE vtas.venta = ventas.venta) AS 'tipo_doc', ventas.no_referen, "
            sql2 = sql2 & "SUM((partvta.precio * (partvta.cantidad) * (1 - (partvta.descuento / 100)) * ventas.tipo_cam)) As 'Importe', "
            sql2 = sql2 & "SUM((partvta.precio * (partvta.cantidad) * (1 - (partvta.descuento / 100)) * ventas.tipo_cam) * (partvta.impuesto / 100)) As 'Impuesto' "
            sql2 = sql2 & "FROM partvta INNER JOIN ventas ON ventas.venta = partvta.venta "
            sql2 = sql2 & "WHERE ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' Or ventas.tipo_doc = 'DV' Or ventas.tipo_doc = 'DEV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0 "
            sql2 = sql2 & "AND ventas.corte <> 'S' AND ventas.caja = '" & Replace(Estacion, "'", "''") & "' GROUP BY ventas.venta, ventas.no_referen ORDER BY ventas.no_referen"
            resVentasDelCorte = sql.SQLTable(sql2, ConnectionString)
            '
            'Traemos las ventas a crédito
            sql2 = ""
            sql2 = sql2 & "SELECT "
            sql2 = sql2 & "SUM((ventas.importe + ventas.impuesto) - (ventas.pago1 + ventas.pago2 + ventas.pago3)) As 'Importe' "
            sql2 = sql2 & "FROM ventas "
            sql2 = sql2 & "WHERE ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' Or ventas.tipo_doc = 'DV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0 "
            sql2 = sql2 & "AND ventas.corte <> 'S' AND ventas.cobranza > 0 AND ventas.estacion = '" & Replace(Estacion, "'", "''") & "'"
            resVentasACredito = sql.SQLTable(sql2, ConnectionString)
            '
            'Traemos el detalle
            sql2 = ""
            ' Per-product totals. For 'DV'/'DEV' documents the quantity counts only when
            ' partvta.invent is non-zero. Total = Importe*(1+impuesto/100). The inner join with
            ' lineas leaves out products whose linea has no match there.
            sql2 = sql2 & "SELECT "
            sql2 = sql2 & "prods.articulo, "
            sql2 = sql2 & "prods.descrip, "
            sql2 = sql2 & "SUM(CASE WHEN ventas.tipo_doc = 'DV' OR ventas.tipo_doc = 'DEV' THEN CASE WHEN partvta.invent <> 0 THEN partvta.cantidad ELSE 0 END ELSE partvta.cantidad END) AS cantvend, "
            sql2 = sql2 & "SUM((partvta.precio * (partvta.cantidad) * (1 - (partvta.descuento / 100)) * ventas.tipo_cam)) As 'Importe', "
            sql2 = sql2 & "SUM((partvta.precio * (partvta.cantidad) * (1 - (partvta.descuento / 100)) * ventas.tipo_cam) * (partvta.impuesto / 100)) As 'Impuesto', "
            sql2 = sql2 & "SUM((partvta.precio * (partvta.cantidad) * (1 - (partvta.descuento / 100)) * ventas.tipo_cam) * (1 + (partvta.impuesto / 100))) As 'Total' "
            sql2 = sql2 & "FROM ((partvta INNER JOIN ventas ON ventas.venta = partvta.venta) INNER JOIN prods ON partvta.articulo = prods.articulo) INNER JOIN lineas ON prods.linea = lineas.linea "
            sql2 = sql2 & "WHERE ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' Or ventas.tipo_doc = 'DV' Or ventas.tipo_doc = 'DEV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0 "
            sql2 = sql2 & " AND ventas.corte <> 'S' AND ventas.caja = '" & Replace(Estacion, "'", "''") & "'"
            sql2 = sql2 & "GROUP BY prods.articulo,prods.descrip "
            sql2 = sql2 & "ORDER BY prods.descrip "
            resProductos = sql.SQLTable(sql2, ConnectionString)
            '
            'Traemos los parámetros
            sql2 = ""
            ' Builds a one-row SELECT of constants with no FROM clause; the columns are
            ' comma-separated, so the last one must have no trailing comma.
            sql2 = sql2 & "SELECT "
            If bIngresos Then sql2 = sql2 & "1 AS 'mostrarIngresos', " Else sql2 = sql2 & "0 AS 'mostrarIngresos', "
            If bEgresos Then sql2 = sql2 & "1 AS 'mostrarEgresos', " Else sql2 = sql2 & "0 AS 'mostrarEgresos', "
            If bTotalEnCaja Then sql2 = sql2 & "1 AS 'mostrarTotalEnCaja', " Else sql2 = sql2 & "0 AS 'mostrarTotalEnCaja', "
            If bVentasDelCorte Then sql2 = sql2 & "1 AS 'mostrarVentasDelCorte', " Else sql2 = sql2 & "0 AS 'mostrarVentasDelCorte', "
            If bVentasACredito Then sql2 = sql2 & "1 AS 'mostrarVentasACredito', " Else sql2 = sql2 & "0 AS 'mostrarVentasACredito', "
            If bVentasDetalladas Then sql2 = sql2 & "1 AS 'mostrarVentasDetalladas', " Else sql2 = sql2 & "0 AS 'mostrarVentasDetalladas', "
            If bVentasPorProducto Then sql2 = sql2 & "1 AS 'mostrarVentasPorProducto' " Else sql2 = sql2 & "0 AS 'mostrarVentasPorProducto' "
            resConfiguracion = sql.SQLTable(sql2, ConnectionString)
            '
            r.LoadReport(AppPath & "\mrt\CorteXNet.mrt")
            r.LoadData(resIngresosPorConcepto, "Ingresos")
            r.LoadData(resEgresosPorConcepto, "Egresos")
            r.LoadData(resVentasDelCorte, "Ventas")
            r.LoadData(resVentasACredito, "Credito")
            r.LoadData(resProductos, "Productos")
            r.LoadData(resConfiguracion, "Detalle")
            Console.WriteLine(resIngresosPorConcepto.Rows.Count.ToString())
            Dim resEmpresa As Object = sql.SQLTable("SELECT * FROM econfig", ConnectionString)
            ' Reserves the next cut number under the key Estacion & "CORTEXNET" (station C1 gives
            ' "C1CORTEXNET"); the counter advances even if a later step fails.
            r.AddVariable("numeroDeCorte", TraeSiguiente(Estacion & "CORTEXNET").ToString)
            r.AddVariable("usuario", Uid)
            r.AddVariable("estacion", Estacion)
            ' Takes sucursal from the first econfig row; an empty econfig raises an error here,
            ' and the outer handler catches it.
            r.AddVariable("sucursal", resEmpresa.Rows(0).Item("sucursal"))
            ' "c2" formats the amounts as currency with two decimals under the current culture.
            r.AddVariable("efectivo", Efectivo.ToString("c2"))
            r.AddVariable("cambio", Cambio.ToString("c2"))
            r.AddVariable("totalEfectivo", TotalEfectivo.ToString("c2"))
            Console.WriteLine(TotalEfectivo.ToString())
            ' Called after every data source and variable has been added and before ShowReport.
            r.SincronizaDatos()
            r.ShowReport()
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Returns the next value of the counter stored under Campo. A missing row is inserted with 1
    ''' and 1 is returned. Otherwise the stored value plus one is written back and returned, so a
    ''' stored 7 becomes 8. SQLExec reports success with the exact text "Ok."; anything else throws.
    ''' The local r hides the report field of the same name.
    ''' </summary>
    Public Function TraeSiguiente(ByVal Campo As String) As Long
        Dim sql As New SQLCloudV24.SQLServerTools
        sql.SetConnection(ConnectionString)

        Dim r As Object = sql.SQLTable("SELECT dato,consec FROM consec WHERE dato = '" & Replace(Campo, "'", "''") & "'", ConnectionString)
        If r.Rows.Count = 0 Then
            Dim Ap As Object = sql.SQLExec("INSERT INTO  consec  (consec, dato) VALUES (1, '" & Replace(Campo, "'", "''") & "')")
            Console.WriteLine(Ap)
            If Ap <> "Ok." Then Throw New Exception("Ocurrio un error al actualizar los consecutivos: " & Ap)
            Return 1
        Else
            ' The new value comes from the row read above, not from an increment done in SQL.
            Dim ap As Object = sql.SQLExec("UPDATE consec SET consec = " & r.Rows(0).Item("Consec") + 1 & " WHERE dato = '" & Replace(Campo, "'", "''") & "'")
            If ap <> "Ok." Then Throw New Exception("Ocurrio un error al actualizar los consecutivos.")
            Return r.Rows(0).Item("Consec") + 1
        End If
    End Function

End Class
