' Builds an HTML report of supplier payables that are not yet due and stores it through the cloud
' client. Main reads credentials and a business-area code from the first row of cfd_datos, starts
' the cloud client and stops unless access is authorized. It then queries open payables, turns
' them into a JavaScript array literal with txtData, configures a cReporte and passes the
' generated HTML to enviaHTML. ConnectionString must be set before Main runs, and log records each
' step to a daily file and the console.
Option Strict Off
Imports System.Data.SqlClient
Imports SQLCloudV24

Public Class MainClass
    Public ConnectionString As String
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Ends as "Sin datos.", "Ok." or "Error."; it stays empty when Main returns early because
    ''' cfd_datos has no row or access is refused.
    ''' </summary>
    Public ReturnValue As String = ""
    Public AppPath As String = ""
    Public sq As New SQLCloud
    ''' <summary>
    ''' Kept after the first query so the upload step can read areadenegocio once the report is
    ''' built.
    ''' </summary>
    Public t As DataTable
    Public Sub Main()
        ' Only the first row is used; with no rows Main returns without logging anything.
        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If t.Rows.Count = 0 Then Return
        sq.StartSQLCloud(t.Rows(0).Item("usuarioAzure"), t.Rows(0).Item("passwordazure"))
        log("Autorizado: " & sq.authorizedAccess)
        If sq.authorizedAccess = False Then
            Return
        End If
        ' Later calls that pass no connection string, such as the econfig lookup, rely on this
        ' setting.
        sql.SetConnection(ConnectionString)

        Dim dTemp As Object, dPorVencer As Object, sHTML As String
        Dim sTemp As String = ""
        sTemp += ""
        sTemp += "SELECT "
        sTemp += "cuenxpag.proveedor, "
        sTemp += "proveed.nombre, "
        sTemp += "CONCAT(cuenxpag.tipo_doc, ' ', " & " cuenxpag.no_referen) as Documento, "
        sTemp += "cuenxpag.fecha_venc AS 'Vencimiento', "
        ' Por Vencer is the balance times the exchange rate, cast to two decimals, e.g. saldo 100
        ' at tip_cam 17.5 gives 1750.00.
        sTemp += "CASE WHEN(DATEDIFF(day, cuenxpag.fecha_venc, GETDate() ))< 0 " & " THEN CAST((cuenxpag.saldo * cuenxpag.tip_cam) AS DECIMAL (10,2))    END As 'Por Vencer', "
        sTemp += "cuenxpag.tip_cam AS 'T. Cambio', "
        sTemp += "cuenxpag.moneda AS 'Moneda' "
        sTemp += "FROM cuenxpag INNER JOIN proveed ON proveed.proveedor = cuenxpag.proveedor "
        ' DATEDIFF(day, fecha_venc, GETDATE()) is negative only when the due date is after today,
        ' so items due today or earlier are left out.
        sTemp += "WHERE cuenxpag.saldo > 0 and (DATEDIFF(day, cuenxpag.fecha_venc, GETDate() ))< 0 "
        ' Desc applies only to moneda; the other sort keys stay ascending.
        sTemp += "ORDER BY Vencimiento, cuenxpag.tipo_doc, cuenxpag.no_referen, cuenxpag.proveedor, cuenxpag.moneda Desc"

        dTemp = sql.SQLTable("" & sTemp, ConnectionString)

        If dTemp.Rows.Count = 0 Then
            ReturnValue = "Sin datos."
            log("Sin datos")
            Return
        End If
        Dim sDatos As String = txtData(dTemp)
        Dim Reporte As New cReporte
        Dim rtEmpresa As DataTable
        rtEmpresa = sql.SQLTable("SELECT * FROM econfig")
        If rtEmpresa.Rows.Count = 0 Then
            Reporte.Titulo = "FenriBex POS 20"
        Else
            Reporte.Titulo = rtEmpresa.Rows(0).Item("empresa")
        End If
        Reporte.Titulo2 = "Vencimientos de Saldos CXP "
        ' SUM yields DBNull when every Por Vencer is null, for example when all rows have a null
        ' tip_cam, which the next check handles.
        dPorVencer = dTemp.Compute("SUM([Por Vencer])", String.Empty)
        If Not dPorVencer.Equals(DBNull.Value) Then ' there really are items...
            ' C2 formats with the current culture's currency symbol and two decimals.
            Reporte.AddStat("Por Vencer", Decimal.Parse(dPorVencer).ToString("C2"), "Total $")
        Else
            Reporte.AddStat("Por Vencer", "$0.00", "Total $")
        End If
        Reporte.StatsResponsive = True
        Dim propertiesList As New List(Of Object)
        propertiesList.AddRange(New Object() {0, "StatValue", "currencyFormatter", "Direct", 4})
        Reporte.StatsRelations.Add(propertiesList)

        Dim propertiesList1 As New List(Of String)
        propertiesList1.Add("text-right")
        ' Counting the query's columns from zero, 1 is nombre, 2 Documento, 3 Vencimiento, 4 Por
        ' Vencer and 6 Moneda, which matches the filter labels and chart columns below.
        Reporte.tableProperties.Add(1, propertiesList1)
        Reporte.tableFormat.Add(4, "currencyFormatter")
        Reporte.sDivEnc = ""
        Reporte.iDivEncAncho = 0
        Reporte.sDivPie = ""
        Reporte.iDivPieAncho = 0
        Reporte.txtDatos = sDatos
        Reporte.bChart = True
        Reporte.bIs3D = True
        Reporte.iChartAnchoDiv = 360
        Reporte.iChartAncho = 350
        Reporte.iChartAlto = 350
        Reporte.sType = "PieChart"
        Reporte.sLegend = "none"
        Reporte.iChartColX = "1,4"
        Reporte.bChartFilter1 = True
        Reporte.iChartfilterColIndex1 = 4
        Reporte.iChartfilterLabelIndex1 = "Por vencer:"
        Reporte.bChartFilter2 = False
        Reporte.iChartfilterColIndex2 = 1
        Reporte.iChartfilterLabelIndex2 = ""
        Reporte.bTable = True
        Reporte.iTableAncho = 600
        Reporte.bTableFilter1 = True
        Reporte.bTableAllowMultiple1 = True
        Reporte.iTablefilterColIndex1 = 1
        Reporte.iTablefilterLabelIndex1 = "Proveedor:"
        Reporte.bTableFilter2 = True
        Reporte.bTableAllowMultiple2 = True
        Reporte.iTablefilterColIndex2 = 3
        Reporte.iTablefilterLabelIndex2 = "Vencimiento:"
        Reporte.bTableFilter3 = True
        Reporte.bTableAllowMultiple3 = True
        Reporte.iTablefilterColIndex3 = 2
        Reporte.iTablefilterLabelIndex3 = "Documento:"
        Reporte.bTableFilter4 = True
        Reporte.bTableAllowMultiple4 = True
        Reporte.iTablefilterColIndex4 = 6
        Reporte.iTablefilterLabelIndex4 = "Moneda:"
        Reporte.bTableFilter5 = False
        Reporte.bTableAllowMultiple5 = True
        Reporte.iTablefilterColIndex5 = 7
        ' This fifth filter is switched off, so its column and label are not meant to take effect.
        Reporte.iTablefilterLabelIndex5 = "Cobrador:"

        sHTML = Reporte.GeneraReporte

        Try
            ' The name carries the business area, e.g. area 01 gives WR_CXP_VENCIMIENTOS01.html;
            ' any exception from the upload turns into "Error." with the full text logged.
            enviaHTML("WR_CXP_VENCIMIENTOS" & t.Rows(0).Item("areadenegocio") & ".html", sHTML)
            ReturnValue = "Ok."
        Catch ex As Exception
            ReturnValue = "Error."
            log("Error: " & ex.ToString)
        End Try
        log("Terminado!!!")
    End Sub
    Public Sub enviaHTML(ByVal strName As String, ByVal strHTML As String)
        ' The string returned by the cloud call is only logged, not checked.
        Dim sTemp As String = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Vencimientos (cuentas por pagar)")
        log("SetBlob: " & sTemp)
    End Sub
    Public Sub log(sData As String)
        sData += vbNewLine
        ' One log file per day under AppPath\Temp, named with the yyyyMMdd date.
        Dim sPathFile As String = String.Format("{0}\Temp\WR_CXPVencimientos{1:yyyyMMdd}.txt", AppPath, Now)
        ' File errors are swallowed so logging cannot stop the report; the console line below is
        ' still written.
        Try
            System.IO.File.AppendAllText(sPathFile, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub
    ''' <summary>
    ''' Produces a header array of quoted column names followed by one array per row, wrapped in
    ''' "([" and "]);", e.g. columns a and b with row x, 1.5 give ([['a','b'],['x',1.5] followed by
    ''' a line break and ]);.
    ''' </summary>
    Public Function txtData(rstDatos As DataTable) As String
        Dim iRow As Integer, iColumn As Integer, sData As String
        sData = "(["
        sData += "["
        iColumn = 0
        For Each oColumn As DataColumn In rstDatos.Columns
            iColumn += 1
            sData += "'" & oColumn.ColumnName & "'"
            If iColumn < rstDatos.Columns.Count Then
                sData += ","
            End If
        Next
        sData += "],"
        iRow = 0

        For Each oRow As DataRow In rstDatos.Rows
            iRow += 1
            Dim sRow As String = "["
            Dim iFields As Integer = 0
            For Each oColumn As DataColumn In rstDatos.Columns
                iFields += 1
                If iFields = 1 Then
                    ' The first field adds a second bracket, and the Substring(1) further down
                    ' drops the leading one, so each row starts with a single "[".
                    sRow += "["
                End If
                ' Numeric columns go in unquoted and all others single-quoted with embedded \,
                ' quotes and line breaks escaped, so the text parses as a JavaScript array literal.
                If oColumn.DataType.ToString <> "System.Double" And oColumn.DataType.ToString <> "System.Decimal" And oColumn.DataType.ToString <> "System.Integer" Then
                    If oColumn.DataType.ToString = "System.DateTime" Then
                        ' Keeps the first ten characters of the date's text, the date part when
                        ' the culture writes day, month and year in ten characters.
                        sRow += "'" & Replace(oRow.Item(oColumn.ColumnName).ToString, "'", "\'").Substring(0, 10) & "'"
                    Else
                        If oRow(oColumn.ColumnName).ToString <> "" Then
                            sRow += "'" & Replace(Replace(Replace(Replace(oRow.Item(oColumn.ColumnName).ToString, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "'"
                        Else
                            ' Empty values go in as '' with no escaping needed.
                            sRow += "'" & oRow(oColumn.ColumnName).ToString & "'"
                        End If
                    End If
                Else
                    sRow += oRow(oColumn.ColumnName).ToString
                End If
                If iFields < rstDatos.Columns.Count Then
                    sRow += ","
                End If
            Next
            sRow += "]"
            ' A comma follows every row except the last, keeping the array literal well formed.
            If iRow < rstDatos.Rows.Count Then
                sRow += ","
            End If
            sData += sRow.Substring(1) & vbNewLine
        Next
        sData += "]);"

        Return sData
    End Function
End Class
