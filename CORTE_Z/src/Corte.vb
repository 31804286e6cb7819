Imports SQLCloudV24

Partial Public Class MainClass
    'Las cifras del corte abierto de la estación con las consultas del CORTE X (094_My); CORTE Z y
    'CORTECIEGO las guardan en corteszx, de donde las junta el 116
    Public Efectivo, Cambio, TotalEfectivo As Decimal
    ''' <summary>
    ''' Filled by CalculaCorte; GuardaCorte sums them and CORTE Z loads them into its report, so
    ''' CalculaCorte must run before either reads them.
    ''' </summary>
    Public tIngresos, tEgresos, tVentas, tCredito, tProductos As DataTable

    ''' <summary>
    ''' Every query here reads only the open cut (flujo with corte = 0, ventas with cierre = 0 and
    ''' corte &lt;&gt; 'S'), so repeated runs see the same rows until CORTE Z marks them.
    ''' </summary>
    Public Sub CalculaCorte()
        ' ISNULL keeps the single aggregate row at 0 when nothing matches, so Rows(0)(0) is always
        ' there.
        Efectivo = Consulta("SELECT ISNULL(SUM(Importe), 0) As 'Ingreso' FROM flujo WHERE estacion = @p0 AND ing_eg = 'I' AND corte = 0 AND flujo.concepto2 = 'EFE'", Estacion).Rows(0)(0)
        Cambio = Consulta("SELECT ISNULL(SUM(Importe), 0) As 'Egreso' FROM flujo WHERE estacion = @p0 AND ing_eg = 'E' AND corte = 0 AND flujo.concepto2 = 'CAM'", Estacion).Rows(0)(0)
        ' Net cash: 1,000 taken in with 150 given back as change gives 850.
        TotalEfectivo = Efectivo - Cambio
        ' The first row is built from TotalEfectivo as 'Pago de clientes'; the other, non-cash
        ' incomes follow grouped by concepto2 and description.
        tIngresos = Consulta("SELECT Ingreso, concepto2, descrip FROM (SELECT CAST(@p1 AS float) AS 'Ingreso', 'EFE' AS 'concepto2', 'Pago de clientes' AS 'descrip' UNION ALL (Select CAST(SUM(Importe) AS float) As 'Ingreso', flujo.concepto2, coningre.descrip FROM flujo INNER JOIN coningre ON flujo.concepto = coningre.concepto WHERE estacion = @p0 AND ing_eg = 'I' AND corte = 0 AND flujo.concepto2 <> 'EFE' GROUP BY flujo.concepto2, coningre.descrip)) ingresos", Estacion, TotalEfectivo)
        ' Change (CAM) is left out here because Cambio already subtracts it.
        tEgresos = Consulta("SELECT SUM(Importe) As 'Egreso', flujo.concepto, conegre.descrip FROM flujo INNER JOIN conegre ON flujo.concepto = conegre.concepto WHERE estacion = @p0 AND ing_eg = 'E' AND corte = 0 AND concepto2 <> 'CAM' GROUP BY flujo.concepto, conegre.descrip", Estacion)
        ' A line's amount after its discount percentage, at the sale's exchange rate: price 100,
        ' quantity 2, discount 10, rate 1 gives 180.
        Dim importe As String = "(partvta.precio * (partvta.cantidad) * (1 - (partvta.descuento / 100)) * ventas.tipo_cam)"
        ' Ends with a space because GROUP BY is appended straight after it.
        Dim delCorte As String = "WHERE ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' Or ventas.tipo_doc = 'DV' Or ventas.tipo_doc = 'DEV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0 AND ventas.corte <> 'S' AND ventas.caja = @p0 "
        ' One row per sale; tax is amount × impuesto / 100, so 180 at 16 gives 28.8.
        tVentas = Consulta("SELECT (SELECT vtas.tipo_doc FROM ventas vtas WHERE vtas.venta = ventas.venta) AS 'tipo_doc', ventas.no_referen, SUM(" & importe & ") As 'Importe', SUM(" & importe & " * (partvta.impuesto / 100)) As 'Impuesto' FROM partvta INNER JOIN ventas ON ventas.venta = partvta.venta " & delCorte & "GROUP BY ventas.venta, ventas.no_referen ORDER BY ventas.no_referen", Estacion)
        ' Unpaid balance of sales with cobranza > 0; with no such sale SUM yields one NULL row,
        ' which Suma skips.
        tCredito = Consulta("SELECT SUM((ventas.importe + ventas.impuesto) - (ventas.pago1 + ventas.pago2 + ventas.pago3)) As 'Importe' FROM ventas WHERE ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' Or ventas.tipo_doc = 'DV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0 AND ventas.corte <> 'S' AND ventas.cobranza > 0 AND ventas.estacion = @p0", Estacion)
        ' Returns (DV, DEV) count their quantity only when partvta.invent <> 0; the inner join
        ' with lineas drops articles whose line is not in lineas.
        tProductos = Consulta("SELECT prods.articulo, prods.descrip, SUM(CASE WHEN ventas.tipo_doc = 'DV' OR ventas.tipo_doc = 'DEV' THEN CASE WHEN partvta.invent <> 0 THEN partvta.cantidad ELSE 0 END ELSE partvta.cantidad END) AS cantvend, SUM(" & importe & ") As 'Importe', SUM(" & importe & " * (partvta.impuesto / 100)) As 'Impuesto', SUM(" & importe & " * (1 + (partvta.impuesto / 100))) As 'Total' " &
                              "FROM ((partvta INNER JOIN ventas ON ventas.venta = partvta.venta) INNER JOIN prods ON partvta.articulo = prods.articulo) INNER JOIN lineas ON prods.linea = lineas.linea " & delCorte & "GROUP BY prods.articulo,prods.descrip ORDER BY prods.descrip", Estacion)
    End Sub

    ''' <summary>
    ''' Records the open cut of the station as a corteszx row of kind corte ("Z", "C" for the blind
    ''' cut) with the cashier's count, and gives its number (consec: station + CORTE + kind). The
    ''' cash expected in the drawer (totalcaja) is the net cash less the money taken out.
    ''' </summary>
    Public Function GuardaCorte(ByVal corte As String, ByVal importeCajero As Decimal) As Long
        CalculaCorte()
        ' A separate counter per station and kind: station "CAJA1" with corte "Z" gives
        ' "CAJA1CORTEZ".
        Dim dato As String = Estacion & "CORTE" & corte
        Dim consec As DataTable = Consulta("SELECT consec FROM consec WHERE dato = @p0", dato)
        Dim numero As Long = 1
        ' The first cut of that key is number 1 and creates its counter row.
        If consec.Rows.Count = 0 Then
            Consulta("INSERT INTO consec (consec, dato) VALUES (1, @p0)", dato)
        Else
            numero = consec.Rows(0)("consec") + 1
            Consulta("UPDATE consec SET consec = @p1 WHERE dato = @p0", dato, numero)
        End If
        ' The same value fills both guid and identificador, since @p0 appears twice.
        Dim guid As String = System.Guid.NewGuid.ToString.ToUpper
        ' Totalcaja is net cash less money out: 850 - 200 = 650; clientesatendidos is the count of
        ' sales in tVentas.
        Consulta("INSERT INTO corteszx (guid, identificador, corte, estacion, usufecha, usuhora, totalventas, impuesto, totalingresos, totalegresos, totalcaja, ventascredito, clientesatendidos, cajero, numerocorte, importeCajero) VALUES (@p0, @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14)",
                 guid, corte, Estacion, Now.ToString("yyyyMMdd"), Now.ToString("HH:mm:ss"), Suma(tVentas, "Importe"), Suma(tVentas, "Impuesto"), Suma(tIngresos, "Ingreso"), Suma(tEgresos, "Egreso"),
                 TotalEfectivo - Suma(tEgresos, "Egreso"), Suma(tCredito, "Importe"), tVentas.Rows.Count, Uid, numero, importeCajero)
        ' CORTE Z stamps this number on the flujo rows it closes and prints it as "Z n".
        Return numero
    End Function

    ''' <summary>
    ''' Gives 0 for an empty table and skips DBNull values.
    ''' </summary>
    Private Function Suma(ByVal t As DataTable, ByVal columna As String) As Decimal
        Suma = 0
        For Each f As DataRow In t.Rows
            If Not IsDBNull(f(columna)) Then Suma += CDec(f(columna))
        Next
    End Function

    ''' <summary>Runs SQL with its values as parameters @p0, @p1, ... and returns what it reads.</summary>
    Private Function Consulta(ByVal sSQL As String, ByVal ParamArray valores() As Object) As DataTable
        Dim dt As New DataTable
        ' Each call opens its own connection; INSERT and UPDATE run the same way and return an
        ' empty table.
        Using cn As New SqlConnection(ConnectionString), da As New SqlDataAdapter(sSQL, cn)
            For i As Integer = 0 To valores.Length - 1
                ' Parameters bind by position: the first value is @p0, the second @p1.
                da.SelectCommand.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            da.Fill(dt)
        End Using
        Return dt
    End Function
End Class
