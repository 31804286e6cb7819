''' <summary>
''' Builds a monthly income-by-concept report and hands the resulting HTML to a cloud service. Main
''' reads a configuration row from cfd_datos, authorizes with its credentials and runs a three-part
''' UNION query over flujo and ventas. It turns the result into array text through txtData, fills a
''' cReporte with summary stats and chart and table settings, and sends the HTML through enviaHTML.
''' ConnectionString and AppPath must be set before Main runs. Every step writes to a daily file and
''' the console through log, and ReturnValue records the outcome.
''' </summary>
Public Class MainClass
    Public ConnectionString As String
    Public sql As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' Set to "Sin datos.", "Ok." or "Error."; it stays empty when cfd_datos has no rows or
    ''' authorization fails.
    ''' </summary>
    Public ReturnValue As String = ""
    Public AppPath As String = ""

    Public sq As New SQLCloudV24.SQLCloud


    ''' <summary>
    ''' Row 0 of cfd_datos supplies the cloud credentials and the areadenegocio suffix used in the
    ''' uploaded file name.
    ''' </summary>
    Public t As DataTable
    Sub Main()

        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' An empty configuration table ends Main without logging or setting ReturnValue.
        If t.Rows.Count = 0 Then

        Else
            sq.StartSQLCloud(t.Rows(0)("usuarioAzure"), t.Rows(0)("passwordazure"))
            log("Autorizado: " & sq.authorizedAccess())
            If Not sq.authorizedAccess() Then
                ' Stops before any query when authorization fails, leaving ReturnValue empty.
                Exit Sub
            End If

            Dim sSQL As String = ""
            ' Needed because the econfig query later passes no connection string.
            sql.SetConnection(ConnectionString)

            ' The first branch nets EFE against CAM per month label, so EFE 500 and CAM 120 give
            ' one row 'EFE' with 380. The window starts one month before now, so rows can fall
            ' under two month labels.
            sSQL &= "SELECT "
            sSQL &= "CONCAT(MONTH(fecha),' ',LEFT(DATENAME(MONTH,fecha),3)) AS 'Mes', "
            sSQL &= "'EFE' AS 'Concepto',"
            sSQL &= "ROUND(SUM(CASE WHEN concepto2 = 'EFE' THEN importe WHEN concepto2 = 'CAM' THEN importe * -1 END), 2) AS 'Total' "
            sSQL &= "FROM flujo "
            sSQL &= "WHERE fecha >= DATEADD(MONTH,-1,  GETDATE()) "
            sSQL &= "AND (concepto2 = 'EFE' OR concepto2 = 'CAM') "
            sSQL &= "GROUP BY CONCAT(MONTH(fecha),' ',LEFT(DATENAME(MONTH,fecha),3)) "
            sSQL &= "UNION "
            ' The second branch totals every other concepto2 separately per month label.
            sSQL &= "SELECT "
            sSQL &= "CONCAT(MONTH(fecha),' ',LEFT(DATENAME(MONTH,fecha),3)) AS 'Mes', "
            sSQL &= "concepto2 AS 'Concepto', "
            sSQL &= "ROUND(SUM(importe), 2) AS 'Total' "
            sSQL &= "FROM flujo "
            sSQL &= "WHERE fecha >= DATEADD(MONTH,-1,  GETDATE()) "
            sSQL &= "AND concepto2 <> 'EFE' AND concepto2 <> 'CAM' "
            sSQL &= "GROUP BY CONCAT(MONTH(fecha),' ',LEFT(DATENAME(MONTH,fecha),3)), concepto2  "

            sSQL &= "UNION "
            ' The third branch gives the open receivable per month (importe plus impuesto minus
            ' the four payments) as concept CXC. A NULL difference becomes 0. UNION also drops
            ' duplicate rows across branches.
            sSQL &= "SELECT "
            sSQL &= "CONCAT(MONTH(f_emision),' ',LEFT(DATENAME(MONTH,f_emision),3)) AS 'Mes', "
            sSQL &= "'CXC' AS 'Concepto', "
            sSQL &= "ROUND(CASE WHEN ROUND(SUM(importe+impuesto) - SUM(pago1+pago2+pago3+pago4), 2) IS NULL THEN 0 ELSE ROUND(SUM(importe+impuesto) - SUM(pago1+pago2+pago3+pago4), 2) END, 2) AS 'Total' "
            sSQL &= "FROM ventas "
            sSQL &= "WHERE "
            sSQL &= "f_emision >= DATEADD(MONTH,-1,  GETDATE()) "
            sSQL &= "AND cobranza > 0 "
            sSQL &= "AND ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' OR ventas.tipo_doc = 'DV' OR ventas.tipo_doc = 'DEV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0 "
            sSQL &= " GROUP BY CONCAT(MONTH(f_emision),' ',LEFT(DATENAME(MONTH,f_emision),3))  "


            Dim rstDatos As DataTable = sql.SQLTable("" & sSQL, ConnectionString)

            If rstDatos.Rows.Count = 0 Then

                ReturnValue = "Sin datos."

                log("Sin datos")
                Exit Sub
            End If


            Dim sDatos As String = txtData(rstDatos)

            Dim rep As New cReporte

            Dim rstReporte As DataTable

            rstReporte = sql.SQLTable("SELECT * FROM econfig")

            If rstReporte.Rows.Count = 0 Then
                rep.Titulo = "FenriBex POS 20"
            Else
                rep.Titulo = rstReporte.Rows(0)("empresa")
            End If

            rep.Titulo2 = "Ingresos por concepto por estacion por mes " & Date.Now.Date

            Dim oData As Object


            ' Compute returns DBNull when no row matches the filter, hence the fallback. The total
            ' includes CXC, so EFE 380, DEB 200 and CXC 50 give Total 630, Efectivo 380, Tarjeta
            ' 200 and Otros 50.
            oData = rstDatos.Compute("SUM(Total)", "Concepto NOT IN ('CORTZ', 'CORTX')")
            If Not oData.Equals(DBNull.Value) Then
                rep.AddStat("Total $", Decimal.Parse(oData.ToString()).ToString("C2"), "")
            Else
                rep.AddStat("Total $", "$0.00", "")
            End If

            oData = rstDatos.Compute("SUM(Total)", "Concepto = 'EFE'")
            If Not oData.Equals(DBNull.Value) Then
                rep.AddStat("Efectivo $", Decimal.Parse(oData.ToString()).ToString("C2"), "Total")
            Else
                rep.AddStat("Efectivo $", "$0.00", "Total")
            End If

            oData = rstDatos.Compute("SUM(Total)", "Concepto = 'DEB' OR Concepto = 'CRE'")
            If Not oData.Equals(DBNull.Value) Then
                rep.AddStat("Tarjeta $", Decimal.Parse(oData.ToString()).ToString("C2"), "Total")
            Else
                rep.AddStat("Tarjeta $", "$0.00", "Total")
            End If

            oData = rstDatos.Compute("SUM(Total)", "Concepto NOT IN ('EFE', 'CRE', 'DEB', 'CORTZ', 'CORTX')")
            If Not oData.Equals(DBNull.Value) Then
                rep.AddStat("Otros $", Decimal.Parse(oData.ToString()).ToString("C2"), "Total")
            Else
                rep.AddStat("Otros $", "$0.00", "Total")
            End If

            Dim list As New List(Of String)
            list.Add("text-right")
            ' Column 2 is Total, so it is right-aligned and formatted as currency in the table.
            rep.tableProperties.Add(2, list)
            rep.tableFormat.Add(2, "currencyFormatter")

            rep.sDivEnc = ""
            rep.iDivEncAncho = 0

            rep.sDivPie = ""
            rep.iDivPieAncho = 0
            rep.txtDatos = sDatos
            rep.bChart = True
            rep.bIs3D = False
            rep.iChartAnchoDiv = 320
            rep.iChartAncho = 300
            rep.iChartAlto = 300
            rep.sType = "LineChart"
            rep.sLegend = "top"
            rep.iChartColX = "1,2"
            rep.bChartFilter1 = True
            rep.iChartfilterColIndex1 = 2
            rep.iChartfilterLabelIndex1 = "Importe"
            rep.bChartFilter2 = False
            rep.iChartfilterColIndex2 = 0
            rep.iChartfilterLabelIndex2 = ""
            rep.bTable = True
            rep.iTableAncho = 320
            rep.bTableFilter1 = True
            rep.bTableAllowMultiple1 = True
            ' Table filters use column 0 (Mes) and column 1 (Concepto), matching the query's
            ' column order.
            rep.iTablefilterColIndex1 = 0
            rep.iTablefilterLabelIndex1 = "Mes:"
            rep.bTableFilter2 = True
            rep.bTableAllowMultiple2 = True
            rep.iTablefilterColIndex2 = 1
            rep.iTablefilterLabelIndex2 = "Concepto:"
            Dim sHTML As String = rep.GeneraReporte()
            ' Only the send is guarded; failures in the queries or report building propagate out
            ' of Main.
            Try
                ' The business area from the configuration row keeps each area's file name
                ' distinct.
                enviaHTML("WR_FLUJO_INGRESOSANTVSACT" & t.Rows(0)("areadenegocio") & ".html", sHTML)
                ReturnValue = "Ok."
            Catch ex As Exception
                ReturnValue = "Error."
                log("Error: " & ex.ToString())
            End Try

            log("Terminado!!!")

        End If
    End Sub

    Sub enviaHTML(strName As String, strHTML As String)
        Dim sRes As String
        ' The "" & prefixes coerce the arguments to String before they go to the cloud call.
        sRes = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Ingresos por concepto de pago, mes actual contra el anterior")
        log("SetBlob: " & sRes)
    End Sub

    Public Sub log(sData As String)
        sData &= vbNewLine
        ' One log file per day, named from the current date as yyyyMMdd under AppPath\Temp.
        Dim fileName As String = String.Format("{0}\Temp\WR_flujoxconxmesactvsant{1:yyyyMMdd}.txt", AppPath, Now())
        Try

            IO.File.AppendAllText(fileName, Now.ToString() & " --- " & sData)
        Catch
        End Try
        Console.Write(Now.ToString() & " --- " & sData)
    End Sub

    ''' <summary>
    ''' Produces text shaped like "([['Mes','Concepto','Total'],['3 Mar','EFE',380],...]);". It has
    ''' a header of column names, then one bracketed line per row, with commas between rows but none
    ''' after the last.
    ''' </summary>
    Public Function txtData(rstDatos As DataTable) As String

        ' Se crea la variable para enviar los datos de las columnas
        Dim sSerie As Integer

        Dim sDatos As String

        sDatos = "(["
        sDatos &= "["
        ' Se crea la serie de datos
        sSerie = 0

        For Each oColumn As DataColumn In rstDatos.Columns
            '   añadir uno al contador 
            sSerie = sSerie + 1
            '   añadir el nombre de la columna
            sDatos += "'" & oColumn.ColumnName & "'"
            '   checar si es el ultimo parametro para ponerle coma
            If sSerie < rstDatos.Columns.Count Then sDatos &= ","
        Next

        sDatos &= "],"


        ' Se crea la serie de datos
        sSerie = 0

        Dim sLine As String
        For Each oRow As DataRow In rstDatos.Rows
            '   añadir uno al contador 
            sSerie = sSerie + 1
            sLine = "["
            Dim sSerietmp As Integer = 0
            For Each oColumn As DataColumn In rstDatos.Columns
                sSerietmp = sSerietmp + 1
                If sSerietmp = 1 Then
                    sLine &= "["
                End If
                ' Double, Decimal and Int32 values are written bare. Any other type is quoted,
                ' with embedded single quotes escaped as \' so the array text stays valid.
                If oColumn.DataType.ToString <> "System.Double" And oColumn.DataType.ToString <> "System.Decimal" And oColumn.DataType.ToString <> "System.Int32" Then
                    If oColumn.DataType.ToString = "System.DateTime" Then
                        ' For DateTime values only the first 10 characters of ToString are kept.
                        sLine &= "'" & Replace(oRow(oColumn.ColumnName).ToString(), "'", "\'").Substring(0, 10) & "'"
                    Else
                        If oRow(oColumn.ColumnName).ToString() <> "" Then
                            sLine &= "'" & Replace(oRow(oColumn.ColumnName).ToString(), "'", "\'") & "'"
                        Else
                            ' Empty values become ''.
                            sLine &= "'" & oRow(oColumn.ColumnName).ToString() & "'"
                        End If
                    End If
                Else
                    sLine &= oRow(oColumn.ColumnName).ToString()
                End If
                If sSerietmp < rstDatos.Columns.Count Then sLine &= ","
            Next
            sLine &= "]"
            If sSerie < rstDatos.Rows.Count Then sLine &= ","
            sDatos &= sLine.Substring(1) & vbNewLine
        Next

        ' Se agrega el final al texto
        sDatos &= "]);"

        Return sDatos
    End Function
End Class
