' Builds a purchases-by-supplier HTML report and hands it to the cloud service. Main reads the
' first row of cfd_datos to get the cloud credentials and the business area, then stops unless
' access is authorized. It then sums completed purchases per supplier and turns the rows into a
' script array literal with txtData. It fills a cReporte with stats, a pie chart and a table, and
' sends the generated HTML through enviaHTML. The outcome goes to ReturnValue and to log, so
' ConnectionString and AppPath must be set before Main is called.
Imports System.IO
Imports SQLCloudV24

Public Class MainClass
    ''' <summary>
    ''' Used by both SQLTable calls that take a connection string and by SetConnection, so it has to
    ''' be assigned before Main runs.
    ''' </summary>
    Public ConnectionString As String
#Region "StdVars"
    Public sql As SQLCloudV24.SQLServerTools = New SQLCloudV24.SQLServerTools
    Public ReturnValue As String = ""
    Public AppPath As String = ""
    Public sq As SQLCloudV24.SQLCloud = New SQLCloud
    ''' <summary>
    ''' Holds the configuration row read at the start of Main; it is read again when the output file
    ''' name is built, so it must not be replaced in between.
    ''' </summary>
    Public t As DataTable
#End Region

    Sub Main()

        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

        ' With no configuration row nothing runs and ReturnValue keeps its starting value.
        If t.Rows.Count = 0 Then
        Else
            sq.StartSQLCloud(t.Rows(0).Item("usuarioAzure"), t.Rows(0).Item("passwordazure"))
            log("Autorizado: " & sq.authorizedAccess())

            ' If access is refused, Main leaves before any purchase query and ReturnValue is left
            ' unchanged.
            If Not sq.authorizedAccess() Then
                Exit Sub
            End If

            ' The econfig query further down passes no connection string, so this call comes
            ' before it.
            sql.SetConnection(ConnectionString)

            Dim sSQL As String = ""

            sSQL = sSQL & ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "proveed.nombre As 'Proveedor', "

            sSQL = sSQL & "SUM( partcomp.cantidad ) AS cantidad, "
            ' Each line is worth price times quantity, less the discount percent, converted by the
            ' exchange rate; for example 100 × 2 × (1 − 10/100) × 1 = 180.
            sSQL = sSQL & "SUM((partcomp.precio * partcomp.cantidad * (1 - (partcomp.descuento / 100)) * compras.tipo_cam)) As 'Importe', "
            sSQL = sSQL & "SUM((partcomp.precio * partcomp.cantidad * (1 - (partcomp.descuento / 100)) * compras.tipo_cam) * (partcomp.impuesto / 100) ) As 'Impuesto', "
            ' Continuing the example with a 16 percent tax, Impuesto is 180 × 0.16 = 28.8 and
            ' Total is 180 × 1.16 = 208.8.
            sSQL = sSQL & "SUM((partcomp.precio * partcomp.cantidad * (1 - (partcomp.descuento / 100)) * compras.tipo_cam) * (1 + (partcomp.impuesto / 100) )) As 'Total' "
            sSQL = sSQL & "FROM partcomp, compras, proveed "
            ' The three tables are joined in the WHERE clause, and only purchases in state 'CO'
            ' are counted.
            sSQL = sSQL & "WHERE partcomp.compra = compras.compra AND compras.proveedor = proveed.proveedor AND compras.estado = 'CO' "
            sSQL = sSQL & "GROUP BY proveed.nombre "
            sSQL = sSQL & "ORDER BY proveed.nombre "

            ' The result columns are Proveedor, cantidad, Importe, Impuesto and Total, at indices
            ' 0 to 4. Every column index used for the stats, the table and the chart below refers
            ' to this order.
            Dim rstCompras As Object = sql.SQLTable("" & sSQL, ConnectionString)

            ' If no supplier has completed purchases, no report is generated.
            If rstCompras.Rows.Count = 0 Then
                ReturnValue = "Error."
                log("Sin datos")
            Else
                Dim tDatos As String = txtData(rstCompras)

                Dim oRptDatos As cReporte = New cReporte
                Dim rstTienda As DataTable = sql.SQLTable("SELECT * FROM econfig")

                If rstTienda.Rows.Count = 0 Then
                    oRptDatos.Titulo = "FenriBex POS 20"
                Else
                    oRptDatos.Titulo = rstTienda.Rows(0).Item("empresa")
                End If

                oRptDatos.Titulo2 = "Compras por Proveedor "

                ' Compute returns DBNull when there is nothing to sum, so that case gets a literal
                ' zero instead. The "C2" format follows the current culture.
                Dim iTotVen As Object = rstCompras.Compute("SUM(Total)", String.Empty)

                If Not iTotVen.Equals(DBNull.Value) Then
                    oRptDatos.AddStat("Total $", Decimal.Parse(iTotVen).ToString("C2"), "Total")
                Else
                    oRptDatos.AddStat("Total $", "$0.00", "Total")
                End If

                ' The filter name "Cantidad" matches the column "cantidad", because DataTable
                ' column lookup ignores case when the name is unique.
                Dim iCant As Object = rstCompras.Compute("SUM(Cantidad)", String.Empty)

                If Not iCant.Equals(DBNull.Value) Then
                    oRptDatos.AddStat("Cantidad", iCant.ToString(), "No.")
                Else
                    oRptDatos.AddStat("Cantidad", "0", "No.")
                End If

                oRptDatos.StatsResponsive = True

                Dim tbDatosA As List(Of Object) = New List(Of Object)
                ' The leading number matches the order of the AddStat calls above (0 is the Total
                ' stat), and the trailing number is the matching column index (4 is Total).
                tbDatosA.AddRange({0, "StatValue", "currencyFormatter", "Direct", 4})
                oRptDatos.StatsRelations.Add(tbDatosA)

                Dim tbDatosB As List(Of Object) = New List(Of Object)
                ' Links stat 1 (Cantidad) to column 1, the quantity column.
                tbDatosB.AddRange({1, "StatValue", "numberFormatter", "Direct", 1})
                oRptDatos.StatsRelations.Add(tbDatosB)

                Dim tbTableCols1 As List(Of String) = New List(Of String)
                tbTableCols1.Add("text-right")
                ' Columns 1 to 4 are right-aligned, while column 0, the supplier name, keeps its
                ' default alignment.
                oRptDatos.tableProperties.Add(1, tbTableCols1)

                Dim tbTableCols2 As List(Of String) = New List(Of String)
                tbTableCols2.Add("text-right")
                oRptDatos.tableProperties.Add(2, tbTableCols2)

                Dim tbTableCols3 As List(Of String) = New List(Of String)
                tbTableCols3.Add("text-right")
                oRptDatos.tableProperties.Add(3, tbTableCols3)

                Dim tbTableCols4 As List(Of String) = New List(Of String)
                tbTableCols4.Add("text-right")
                oRptDatos.tableProperties.Add(4, tbTableCols4)

                ' Only the money columns, Importe, Impuesto and Total, get the currency formatter;
                ' the quantity column does not.
                oRptDatos.tableFormat.Add(2, "currencyFormatter")
                oRptDatos.tableFormat.Add(3, "currencyFormatter")
                oRptDatos.tableFormat.Add(4, "currencyFormatter")

                oRptDatos.sDivEnc = ""
                oRptDatos.iDivEncAncho = 0

                oRptDatos.sDivPie = ""
                oRptDatos.iDivPieAncho = 0


                'Datos para Chart
                oRptDatos.txtDatos = tDatos

                oRptDatos.bChart = True
                oRptDatos.bIs3D = True
                oRptDatos.iChartAnchoDiv = 360
                oRptDatos.iChartAncho = 350
                oRptDatos.iChartAlto = 350
                oRptDatos.sType = "PieChart"
                oRptDatos.sLegend = "none"
                ' Names columns 0 and 4, the supplier name and Total.
                oRptDatos.iChartColX = "0,4"
                oRptDatos.bChartFilter1 = True
                ' The first chart filter works on column 1 (cantidad), and the second on column 4
                ' (Total).
                oRptDatos.iChartfilterColIndex1 = 1
                oRptDatos.iChartfilterLabelIndex1 = "Cantidad:"
                oRptDatos.bChartFilter2 = True
                oRptDatos.iChartfilterColIndex2 = 4
                oRptDatos.iChartfilterLabelIndex2 = "Importe"


                oRptDatos.bTable = True
                oRptDatos.iTableAncho = 600
                oRptDatos.bTableFilter1 = True
                oRptDatos.bTableAllowMultiple1 = True
                oRptDatos.iTablefilterColIndex1 = 0
                oRptDatos.iTablefilterLabelIndex1 = "Proveedor:"

                ' Of the table filters, only filter 1, on the supplier column (index 0), is
                ' switched on.
                oRptDatos.bTableFilter2 = False
                oRptDatos.bTableAllowMultiple2 = True
                oRptDatos.iTablefilterColIndex2 = 1
                oRptDatos.iTablefilterLabelIndex2 = "Proveedor:"

                oRptDatos.bTableFilter3 = False
                oRptDatos.bTableAllowMultiple3 = True
                oRptDatos.iTablefilterColIndex3 = 2
                oRptDatos.iTablefilterLabelIndex3 = "Articulo:"

                oRptDatos.bTableFilter4 = False
                oRptDatos.bTableAllowMultiple4 = True
                oRptDatos.iTablefilterColIndex4 = 6
                oRptDatos.iTablefilterLabelIndex4 = "Moneda:"

                oRptDatos.bTableFilter5 = False
                oRptDatos.bTableAllowMultiple5 = True
                oRptDatos.iTablefilterColIndex5 = 7
                oRptDatos.iTablefilterLabelIndex5 = "Cobrador:"



                Dim strHTML As String = oRptDatos.GeneraReporte()

                Try
                    ' The file name ends with the areadenegocio value from the configuration row.
                    ' Any exception here is logged and leaves ReturnValue as "Error."
                    enviaHTML("WR_COMPRAS_COMPRASXPROVEEDOR" & t.Rows(0).Item("areadenegocio") & ".html", strHTML)
                Catch ex As Exception
                    ReturnValue = "Error."
                    log("Error: " & ex.ToString())
                    Exit Sub
                End Try

                ReturnValue = "Ok."
                log("Terminado!!!")
            End If
        End If
    End Sub

    Public Sub enviaHTML(ByVal strName As String, ByVal strHTML As String)
        ' Prefixing with "" forces both arguments to strings. The message returned by the call is
        ' only logged.
        Dim strMsg As String = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Compras por proveedor")
        log("SetBlob: " & strMsg)

    End Sub

    Sub log(ByVal sData As String)
        sData = sData & vbNewLine
        ' The date in the name gives one log file per day under AppPath\Temp.
        Dim sFileName As String = String.Format("{0}\Temp\WR_Comprasxprov{1:yyyyMMdd}.txt", AppPath, Now)

        ' A failed file write is ignored, so the console line below is still printed.
        Try
            File.AppendAllText(sFileName, Now.ToString() & " --- " & sData)
        Catch ex As Exception
        End Try

        Console.Write(Now.ToString() & " --- " & sData)
    End Sub

    ''' <summary>
    ''' Builds "([header],row,...]);" for the chart data. For one row ('Norte', 2, 180, 28.8, 208.8)
    ''' the output is
    ''' ([['Proveedor','cantidad','Importe','Impuesto','Total'],['Norte',2,180,28.8,208.8] followed
    ''' by a line break and ]);.
    ''' </summary>
    Public Function txtData(rstDatos As DataTable) As String
        Dim sData As String = "(["

        Dim iColumns As Integer = 0, iRegsC As Integer

        sData = sData & "["

        For Each rstField As DataColumn In rstDatos.Columns

            With rstField
                iColumns = iColumns + 1
                sData = sData & "'" & .ColumnName & "'"

                If iColumns < rstDatos.Columns.Count Then
                    sData = sData & ","
                End If

            End With
        Next

        sData = sData & "],"

        iRegsC = 0

        Dim sRowData As String
        Dim iCol As Integer

        For Each iReg As DataRow In rstDatos.Rows

            With iReg
                iRegsC = iRegsC + 1
                sRowData = "["
                iCol = 0

                For Each rstField As DataColumn In rstDatos.Columns


                    iCol = iCol + 1
                    ' Each row starts with a doubled "[". The Substring(1) at the end of the row
                    ' removes one of them, so each row ends up with a single opening bracket.
                    If iCol = 1 Then
                        sRowData = sRowData & "["
                    End If

                    ' Double and Decimal values are written without quotes; every other type is
                    ' quoted as a string.
                    If Not (rstField.DataType.ToString() = "System.Double") _
                        And Not (rstField.DataType.ToString() = "System.Decimal") _
                        And Not (rstField.DataType.ToString() = "System.Integer") Then

                        If rstField.DataType.ToString() = "System.DateTime" Then
                            ' Keeps only the first 10 characters of the date's text form.
                            sRowData = sRowData & "'" & Replace(iReg(rstField.ColumnName).ToString(), "'", "\'").Substring(0, 10) & "'"
                        Else
                            If Not (iReg(rstField.ColumnName).ToString() = "") Then
                                ' \, single quotes and line breaks are escaped because each value
                                ' sits inside a single-quoted script string.
                                sRowData = sRowData & "'" & Replace(Replace(Replace(Replace(iReg(rstField.ColumnName).ToString(), "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "'"
                            Else
                                ' An empty value becomes '' and needs no escaping.
                                sRowData = sRowData & "'" & iReg(rstField.ColumnName).ToString() & "'"
                            End If
                        End If
                    Else
                        sRowData = sRowData & iReg(rstField.ColumnName).ToString()
                    End If

                    If iCol < rstDatos.Columns.Count Then
                        sRowData = sRowData & ","
                    End If

                Next
                sRowData = sRowData & "]"

                ' A comma goes between rows but not after the last one, so the closing "]);"
                ' follows the final row directly.
                If iRegsC < rstDatos.Rows.Count Then
                    sRowData = sRowData & ","
                End If

                sData = sData & sRowData.Substring(1) & vbNewLine
            End With
        Next

        sData = sData & "]);"

        Return sData
    End Function


End Class
