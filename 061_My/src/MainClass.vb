''' <summary>
''' Builds a sales-by-payment-concept HTML report for the current month and uploads it as a cloud
''' blob. Main reads the first cfd_datos row for cloud credentials and the business area, starts the
''' SQLCloud session, and stops unless access is authorized. It then runs one UNION query over flujo
''' and ventas, turns the rows into an array literal with txtData, configures a cReporte and passes
''' the generated HTML to enviaHTML. ConnectionString and AppPath must be set before Main runs. The
''' early exits before the report query leave ReturnValue unchanged; later exits set it to "Sin
''' datos.", "Error." or "Ok.".
''' </summary>
Public Class MainClass
    Public ConnectionString As String

    Public sql As New SQLCloudV24.SQLServerTools
    Public ReturnValue As String = ""
    Public AppPath As String = ""
    Public sq As New SQLCloudV24.SQLCloud
    Public t As DataTable

    Sub Main()
        '------------------------------------------------
        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' With no configuration row, Main returns before logging anything and leaves ReturnValue
        ' as it was.
        If t.Rows.Count = 0 Then
            Exit Sub
        End If

        '------------------------------------------------

        sq.StartSQLCloud(t.Rows(0)("usuarioAzure"), t.Rows(0)("passwordazure"))
        log("Autorizado: " & sq.authorizedAccess())
        If sq.authorizedAccess() = False Then
            Exit Sub
        End If

        ' The econfig query below passes no connection string, unlike the other SQLTable calls.
        sql.SetConnection(ConnectionString)

        Dim sQuery As String = ""

        sQuery = ""
        sQuery += "SELECT "
        sQuery += "flujo.fecha as 'Fecha', "
        sQuery += "'EFE' AS 'Concepto',"
        ' EFE amounts add and CAM amounts subtract on the same date, so EFE 100 and CAM 30 on one
        ' day give a single EFE row of 70.
        sQuery += "ROUND(SUM(CASE WHEN concepto2 = 'EFE' THEN importe WHEN concepto2 = 'CAM' THEN importe * -1 END), 2) AS 'Total' "
        sQuery += "FROM flujo "
        sQuery += "WHERE MONTH(fecha) = MONTH(GETDATE()) and YEAR(fecha) = YEAR(GETDATE()) "
        sQuery += "AND (concepto2 = 'EFE' OR concepto2 = 'CAM') "
        sQuery += "GROUP BY flujo.fecha "
        ' UNION drops rows that are identical in all three columns, so two matching
        ' date/concept/total rows would collapse into one.
        sQuery += "UNION "
        sQuery += "SELECT "
        sQuery += "flujo.fecha as 'Fecha', "
        sQuery += "concepto2 AS 'Concepto', "
        sQuery += "ROUND(SUM(importe), 2) AS 'Total' "
        sQuery += "FROM flujo "
        sQuery += "WHERE MONTH(fecha) = MONTH(GETDATE()) and YEAR(fecha) = YEAR(GETDATE()) "
        ' Every other concept is totalled per date and concept without sign changes.
        sQuery += "AND concepto2 <> 'EFE' AND concepto2 <> 'CAM' "
        sQuery += "GROUP BY flujo.fecha, concepto2  "
        sQuery += "UNION "
        sQuery += "SELECT "
        sQuery += "ventas.f_emision as 'Fecha', "
        sQuery += "'CXC' AS 'Concepto', "
        ' CXC is the amount invoiced (importe+impuesto) minus the four payments, with a NULL
        ' result turned into 0. For example, 1160 invoiced and 500 paid gives 660.
        sQuery += "ROUND(CASE WHEN ROUND(SUM(importe+impuesto) - SUM(pago1+pago2+pago3+pago4), 2) IS NULL THEN 0 ELSE ROUND(SUM(importe+impuesto) - SUM(pago1+pago2+pago3+pago4), 2) END, 2) AS 'Total' "
        sQuery += "FROM ventas "
        sQuery += "WHERE "
        sQuery += "MONTH(f_emision) = MONTH(GETDATE()) and YEAR(f_emision) = YEAR(GETDATE()) "
        sQuery += "AND cobranza > 0 "
        sQuery += "AND ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' OR ventas.tipo_doc = 'DV' OR ventas.tipo_doc = 'DEV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0 "
        sQuery += " GROUP BY ventas.f_emision  "

        ' The result is late-bound as Object, so Rows and Compute resolve at run time.
        Dim rstData As Object = sql.SQLTable("" + sQuery, ConnectionString)

        If rstData.Rows.Count = 0 Then
            ReturnValue = "Sin datos."
            log("Sin datos")
            Exit Sub
        End If

        Dim sdatos As String = txtData(rstData)

        Dim Obj As New cReporte

        Dim rstC As DataTable = sql.SQLTable("SELECT * FROM econfig")
        If rstC.Rows.Count = 0 Then
            Obj.Titulo = "FenriBex POS 20"
        Else
            Obj.Titulo = rstC.Rows(0)("empresa")
        End If
        Obj.Titulo2 = "Venta por tipo de pago ultimos 8 días " & Date.Now.Date()


        Dim sResultado As String

        ' Compute sums the Total column over every row, including CXC, and returns DBNull when no
        ' value can be summed.
        Dim total As Object = rstData.Compute("SUM(Total)", String.Empty)
        If Not total.Equals(System.DBNull.Value) Then
            Obj.AddStat("Total $", Decimal.Parse(total).ToString("C2"), "")
        Else
            Obj.AddStat("Total $", "$0.00", "")

        End If

        Dim tableProperties As List(Of String)

        Obj.StatsResponsive = True

        Dim stat1 As New List(Of Object)
        stat1.AddRange({0, "StatValue", "currencyFormatter", "Direct", 2})
        Obj.StatsRelations.Add(stat1)

        tableProperties = New List(Of String)()
        tableProperties.Add("text-right")
        ' Column index 2 is Total, the third column of the SELECT, so it is right-aligned and
        ' currency-formatted.
        Obj.tableProperties.Add(2, tableProperties)
        Obj.tableFormat.Add(2, "currencyFormatter")


        Obj.sDivEnc = ""
        Obj.iDivEncAncho = 0
        Obj.sDivPie = ""
        Obj.iDivPieAncho = 0

        Obj.txtDatos = sdatos

        Obj.bChart = True
        Obj.bIs3D = True
        Obj.iChartAnchoDiv = 320
        Obj.iChartAncho = 300
        Obj.iChartAlto = 300
        Obj.sType = "LineChart"
        Obj.sLegend = "rigth"
        Obj.iChartColX = "1,2"
        '' Filtros
        Obj.bChartFilter1 = True
        ' Chart filter 1 works on column 2, the same Total column.
        Obj.iChartfilterColIndex1 = 2
        Obj.iChartfilterLabelIndex1 = "Importe"
        Obj.bChartFilter2 = False
        Obj.iChartfilterColIndex2 = 0
        Obj.iChartfilterLabelIndex2 = ""

        Obj.bTable = True
        Obj.iTableAncho = 320
        ''filtros
        Obj.bTableFilter1 = True
        Obj.bTableAllowMultiple1 = True
        ' Table filters use columns 0 and 1, which match Fecha and Concepto in the SELECT order.
        Obj.iTablefilterColIndex1 = 0
        Obj.iTablefilterLabelIndex1 = "Fecha:"
        Obj.bTableFilter2 = True
        Obj.bTableAllowMultiple2 = True
        Obj.iTablefilterColIndex2 = 1
        Obj.iTablefilterLabelIndex2 = "Concepto:"

        sResultado = Obj.GeneraReporte()

        Try
            ' Adding areadenegocio to the blob name gives each business area its own file. Any
            ' exception from the upload is logged, and ReturnValue becomes "Error.".
            enviaHTML("WR_FLUJO_VENTASXCONC8D" & t.Rows(0)("areadenegocio") & ".html", sResultado)

        Catch ex As Exception
            ReturnValue = "Error."
            log("Error: " & ex.ToString())
            Exit Sub

        End Try

        ReturnValue = "Ok."

        log("Terminado!!!")

    End Sub

    Sub enviaHTML(ByVal strName As String, ByVal strHTML As String)

        '----------------------------
        Dim res As String = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Ventas por concepto de pago 8 días")
        log("SetBlob: " & res)
        '----------
    End Sub

    Sub log(sData As String)

        sData += vbCrLf

        ' There is one log file per day, named yyyyMMdd under AppPath\Temp.
        Dim sFilePath As Object = String.Format("{0}\Temp\WR_ventasxcon8dias{1:yyyyMMdd}.txt", AppPath, Now)

        ' A failure to write the file is swallowed so that the console write still happens.
        Try
            IO.File.AppendAllText(sFilePath, Now.ToString() + " --- " + sData)
        Catch ex As Exception
        End Try

        Console.Write(Now.ToString() + " --- " + sData)


    End Sub

    ''' <summary>
    ''' Returns text such as ([['Fecha','Concepto','Total'],['&lt;short date&gt;','EFE',70]]); with
    ''' one row per line. Only Double- and Decimal-typed columns are written unquoted. Dates are
    ''' written as short date strings and other values as quoted text, with ' escaped to \'.
    ''' </summary>
    Function txtData(ByVal rstDatos As DataTable) As String
        Dim Query As String = ""
        Dim iCont As Integer
        Dim ic As Integer
        Dim rowVals As String

        'encabezado
        Query = "(["
        Query = Query + "["
        iCont = 0
        For Each dcX As DataColumn In rstDatos.Columns
            iCont = iCont + 1
            Query = Query + "'" + dcX.ColumnName + "'"
            If iCont < rstDatos.Columns.Count Then
                Query += ","
            End If
        Next
        Query = Query + "],"

        iCont = 0
        For Each rowD As DataRow In rstDatos.Rows
            iCont = iCont + 1

            rowVals = "["
            ic = 0
            For Each dcX As DataColumn In rstDatos.Columns
                ic = ic + 1

                If ic = 1 Then
                    rowVals = rowVals + "["
                End If

                ' This compares the names returned by DataType.ToString, so only the exact strings
                ' listed select the numeric branch.
                If dcX.DataType.ToString <> "System.Double" And dcX.DataType.ToString <> "System.Decimal" And dcX.DataType.ToString <> "System.Integer" Then
                    If dcX.DataType.ToString = "System.DateTime" Then
                        '' FECHA
                        rowVals = rowVals + "'" + If(IsDBNull(rowD(dcX.ColumnName)), "", Replace(CDate(rowD(dcX.ColumnName)).ToShortDateString, "'", "\'")) + "'"
                    Else
                        '' TEXTO

                        If rowD(dcX.ColumnName).ToString <> "" Then
                            ' Escaping quotes keeps a value such as O'Neil from ending the
                            ' single-quoted literal.
                            rowVals = rowVals + "'" + Replace(rowD(dcX.ColumnName).ToString, "'", "\'") + "'"
                        Else
                            ' Null or empty values become ''.
                            rowVals = rowVals + "'" + rowD(dcX.ColumnName).ToString + "'"
                        End If

                    End If
                Else
                    '' NUMERO
                    rowVals = rowVals + "" + rowD(dcX.ColumnName).ToString + ""
                End If

                If ic < rstDatos.Columns.Count Then
                    rowVals = rowVals + ","
                End If

            Next
            rowVals = rowVals + "]"

            ' A comma follows every row except the last, which keeps the array literal valid.
            If iCont < rstDatos.Rows.Count Then
                rowVals = rowVals + ","
            End If

            ' Substring(1) drops the "[" that opens rowVals, so each row starts with the "[" added
            ' for the first column. The result reads ([['Fecha','Concepto','Total'],[...],[...]]);
            Query = Query + rowVals.Substring(1) + vbCrLf

        Next

        ' This closes the outer array and the parenthesis opened at the start.
        Query = Query + "]);"

        Return Query

    End Function

End Class
