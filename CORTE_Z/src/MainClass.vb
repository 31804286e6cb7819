Imports SQLCloudV24

''' <summary>
''' The day's final cut (Z) of the station: the figures of CORTE X recorded in corteszx, the cash
''' flow and the sales they sum closed, so that the next X or Z starts afresh, and the cut printed
''' on the station's ticket printer (shown when it has none).
''' </summary>
Public Class MainClass
    Public ConnectionString As String = ""
    Public AppPath As String = ""
    Public Estacion As String = ""
    Public Uid As String = ""
    Public MyParameters As String = ""

    Public Sub Main()
        Try
            Dim numero As Long = GuardaCorte("Z", 0)
            'Lo que sumó este corte ya no entra en el siguiente: el CORTE X lee flujo con corte = 0 y ventas con corte <> 'S'
            Consulta("UPDATE flujo SET corte = 1, numerocorte = @p1, fechacorte = @p2 WHERE estacion = @p0 AND corte = 0", Estacion, numero, Now.ToString("yyyyMMdd"))
            Consulta("UPDATE ventas SET corte = 'S' WHERE estado = 'CO' AND cierre = 0 AND corte <> 'S' AND caja = @p0", Estacion)

            Dim r As New ReportesCLOUD
            r.LoadReport(AppPath & "\mrt\CorteXNet.mrt")
            r.LoadData(tIngresos, "Ingresos")
            r.LoadData(tEgresos, "Egresos")
            r.LoadData(tVentas, "Ventas")
            r.LoadData(tCredito, "Credito")
            r.LoadData(tProductos, "Productos")
            r.LoadData(Consulta("SELECT 1 AS 'mostrarIngresos', 1 AS 'mostrarEgresos', 1 AS 'mostrarTotalEnCaja', 1 AS 'mostrarVentasDelCorte', 1 AS 'mostrarVentasACredito', 1 AS 'mostrarVentasDetalladas', 1 AS 'mostrarVentasPorProducto'"), "Detalle")
            r.AddVariable("numeroDeCorte", "Z " & numero)
            r.AddVariable("usuario", Uid)
            r.AddVariable("estacion", Estacion)
            Dim empresa As DataTable = Consulta("SELECT sucursal FROM econfig")
            If empresa.Rows.Count > 0 Then r.AddVariable("sucursal", empresa.Rows(0)("sucursal"))
            r.AddVariable("efectivo", Efectivo.ToString("c2"))
            r.AddVariable("cambio", Cambio.ToString("c2"))
            r.AddVariable("totalEfectivo", TotalEfectivo.ToString("c2"))
            r.SincronizaDatos()
            Dim impresora As DataTable = Consulta("SELECT pticket FROM estaciones WHERE estacion = @p0", Estacion)
            If impresora.Rows.Count > 0 AndAlso impresora.Rows(0)("pticket") & "" <> "" Then r.PrintReport(impresora.Rows(0)("pticket"), False) Else r.ShowReport()
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub
End Class
