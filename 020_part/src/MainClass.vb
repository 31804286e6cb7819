' Builds an accounts-receivable aging report and uploads it as HTML. Main reads cloud credentials
' from the first row of cfd_datos and stops unless SQLCloud grants access. It then queries open
' receivables joined to client names and turns the rows into a script array literal with txtData.
' A cReporte gets totals, chart and table settings, and its generated HTML is sent through
' enviaHTML. ReturnValue reports the outcome, and log writes each step to a daily file and the
' console, so ConnectionString and AppPath must be set before Main runs.
Imports SQLCloudV24

Public Class MainClass
    Public ConnectionString As String
    Public sql As New SQLServerTools
    Public ReturnValue As String = ""
    Public AppPath As String = ""
    Public sq As New SQLCloud
    Public t As DataTable
    Public Sub Main()
        ' If cfd_datos has no rows, Main exits before any logging and ReturnValue stays empty.
        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If t.Rows.Count = 0 Then
            Exit Sub
        End If
        sq.StartSQLCloud(t.Rows(0).Item("usuarioAzure"), t.Rows(0).Item("passwordazure"))
        log("Autorizado: " & sq.authorizedAccess)
        If Not sq.authorizedAccess Then
            Exit Sub
        End If
        sql.SetConnection(ConnectionString)
        Dim sSQL As String = ""
        sSQL += ""
        sSQL += "SELECT "
        sSQL += "cobranza.cliente, "
        sSQL += "clients.nombre, "
        ' The result columns are indexed 0 cliente, 1 nombre, 2 Documento, 3 Vencimiento, 4 Por
        ' Vencer, 5 Vencido, 6 T. Cambio and 7 Moneda, and the report settings below refer to
        ' these positions.
        sSQL += "CONCAT(cobranza.tipo_doc, ' ',  cobranza.no_referen) as Documento, "
        sSQL += "cobranza.fecha_venc AS 'Vencimiento', "
        ' A negative day difference means the due date is still ahead, so the balance converted by
        ' the exchange rate counts as Por Vencer, for example saldo 100 at tip_cam 17.5 gives
        ' 1750.00. A document due today gives 0 here and 0 in Vencido.
        sSQL += "CASE WHEN(DATEDIFF(day, cobranza.fecha_venc, GETDate() ))< 0  THEN CAST((cobranza.saldo * cobranza.tip_cam) AS DECIMAL (10,2)) ELSE 0  END As 'Por Vencer', "
        sSQL += "CASE WHEN(DATEDIFF(day, cobranza.fecha_venc, GETDate() ))> 0  THEN CAST((cobranza.saldo * cobranza.tip_cam) AS DECIMAL (10,2)) ELSE 0  END As 'Vencido', "
        sSQL += "cobranza.tip_cam AS 'T. Cambio', "
        sSQL += "cobranza.moneda AS 'Moneda' "
        sSQL += "FROM cobranza INNER JOIN clients ON cobranza.cliente = clients.cliente "
        sSQL += "WHERE cobranza.cobranza > 0 "
        sSQL += "ORDER BY cobranza.fecha_venc, cobranza.tipo_doc, cobranza.no_referen, cobranza.cliente, cobranza.moneda ASC"

        sSQL = "" & sSQL

        Dim vFrmt As DataTable = sql.SQLTable(sSQL, ConnectionString)

        If vFrmt.Rows.Count = 0 Then
            ReturnValue = "Sin datos."
            log("Sin datos")
            Exit Sub
        End If

        Dim sData As String = txtData(vFrmt)
        Dim reporte As New cReporte
        ' This is the only query that passes no connection string, so it runs on the connection
        ' set by SetConnection above.
        Dim dt As DataTable = sql.SQLTable("SELECT * FROM econfig")
        If dt.Rows.Count = 0 Then
            reporte.Titulo = "FenriBex POS 20"
        Else
            reporte.Titulo = dt.Rows(0).Item("empresa")
        End If
        reporte.Titulo2 = "Antigüedad de Saldos "
        ' Compute returns DBNull when the column has no non-null values, and that case is reported
        ' as $0.00. The sum is otherwise formatted as currency in the current culture.
        Dim xTotal As Object = vFrmt.Compute("SUM([Por Vencer])", String.Empty)
        If Not xTotal.Equals(DBNull.Value) Then
            reporte.AddStat("Por Vencer", Decimal.Parse(xTotal).ToString("C2"), "Total")
        Else
            reporte.AddStat("Por Vencer", "$0.00", "Total")
        End If
        Dim pg As Object = vFrmt.Compute("SUM(Vencido)", String.Empty)
        If Not pg.Equals(DBNull.Value) Then
            reporte.AddStat("Vencido", Decimal.Parse(pg).ToString("C2"), "Total")
        Else
            reporte.AddStat("Vencido", "$0.00", "Total")
        End If
        reporte.StatsResponsive = True


        Dim t1 As New List(Of Object)
        ' These two entries pair 0 with 4 and 1 with 5, which matches the order in which the Por
        ' Vencer and Vencido stats were added and the positions of their columns.
        t1.AddRange({0, "StatValue", "currencyFormatter", "Direct", 4}) 'colindex, webdata, function, htmltarget, statindex (opcional)
        reporte.StatsRelations.Add(t1)

        Dim t4 As New List(Of Object)
        t4.AddRange({1, "StatValue", "currencyFormatter", "Direct", 5})
        reporte.StatsRelations.Add(t4)

        Dim tp As New List(Of String)
        tp.Add("text-right")
        reporte.tableProperties.Add(4, tp)

        Dim tp2 As New List(Of String)
        tp2.Add("text-right")
        reporte.tableProperties.Add(5, tp2)

        reporte.tableFormat.Add(4, "currencyFormatter")

        reporte.tableFormat.Add(5, "currencyFormatter")

        reporte.sDivEnc = ""
        reporte.iDivEncAncho = 0
        reporte.sDivPie = ""
        reporte.iDivPieAncho = 0

        reporte.txtDatos = sData
        reporte.bChart = True
        reporte.bIs3D = True
        reporte.iChartAnchoDiv = 360

        reporte.iChartAncho = 350
        reporte.iChartAlto = 350
        reporte.sType = "PieChart"
        reporte.sLegend = "none"
        ' The chart draws client name (column 1) against Vencido (column 5) and filters on
        ' Vencido.
        reporte.iChartColX = "1,5"
        reporte.bChartFilter1 = True
        reporte.iChartfilterColIndex1 = 5
        reporte.iChartfilterLabelIndex1 = "Vencido:"
        reporte.bChartFilter2 = False
        reporte.iChartfilterColIndex2 = 1
        reporte.iChartfilterLabelIndex2 = ""


        reporte.bTable = True
        reporte.iTableAncho = 600
        reporte.bTableFilter1 = True
        reporte.bTableAllowMultiple1 = True
        ' The Cliente filter uses column 1, the client name, and not column 0, the client code.
        ' The fifth filter is turned off, so its column and label have no effect.
        reporte.iTablefilterColIndex1 = 1
        reporte.iTablefilterLabelIndex1 = "Cliente:"
        reporte.bTableFilter2 = True
        reporte.bTableAllowMultiple2 = True
        reporte.iTablefilterColIndex2 = 3
        reporte.iTablefilterLabelIndex2 = "Vencimiento:"
        reporte.bTableFilter3 = True
        reporte.bTableAllowMultiple3 = True
        reporte.iTablefilterColIndex3 = 2
        reporte.iTablefilterLabelIndex3 = "Documento:"
        reporte.bTableFilter4 = True
        reporte.bTableAllowMultiple4 = True
        reporte.iTablefilterColIndex4 = 7
        reporte.iTablefilterLabelIndex4 = "Moneda:"
        reporte.bTableFilter5 = False
        reporte.bTableAllowMultiple5 = True
        reporte.iTablefilterColIndex5 = 7
        reporte.iTablefilterLabelIndex5 = "Cobrador:"
        Dim sHTML As String
        sHTML = reporte.GeneraReporte()

        Try
            ' The blob name ends with the areadenegocio value from the first cfd_datos row. An
            ' exception from the upload or its log call is recorded, and ReturnValue becomes
            ' "Error." instead of "Ok.".
            enviaHTML("WR_COBRANZA_ANTIGUEDADSALDOS" & t.Rows(0).Item("areadenegocio") & ".html", sHTML)
        Catch ex As Exception
            ReturnValue = "Error."
            log("Error: " & ex.ToString)
            Exit Sub
        End Try

        ReturnValue = "Ok."
        log("Terminado!!!")

    End Sub
    Public Sub enviaHTML(ByVal strName As String, ByVal strHTML As String)
        ' Concatenating with an empty string turns a Nothing name or body into an empty string
        ' before the upload. The call's return value is logged.
        log("SetBlob: " & Me.sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Antiguedad de saldos"))
    End Sub
    Public Sub log(ByVal sData As String)
        Dim logfile As String
        sData = sData & vbCrLf
        ' One file is used per day, named AppPath\Temp\WR_Cobranza plus the date as yyyyMMdd. A
        ' failed write is ignored, so the console line is still printed.
        logfile = String.Format("{0}\Temp\WR_Cobranza{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            IO.File.AppendAllText(logfile, (Now.ToString & " --- " & sData))
        Catch
        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub
    ''' <summary>
    ''' Builds "([" plus a header row of quoted column names and one bracketed array per data row,
    ''' closed by "]);". For columns a (String) and b (Int32) and one row ("x", 3), the result is
    ''' ([['a','b'],['x',3] followed by a line break and ]);. Column names are not escaped.
    ''' </summary>
    Public Function txtData(ByVal rstDatos As DataTable) As String
        Dim rString As String = "(["

        rString = rString & "["

        Dim Sx As String
        Dim iFd As Integer = 0
        For Each drw1 As DataColumn In rstDatos.Columns
            iFd = iFd + 1
            rString = rString & "'" & drw1.ColumnName & "'"
            If iFd < rstDatos.Columns.Count Then
                rString = rString & ","
            End If
        Next
        rString = rString & "],"
        Dim iR As Integer = 0
        For Each drw As DataRow In rstDatos.Rows
            iR = iR + 1
            Sx = "["
            Dim iC As Integer = 0
            For Each col As DataColumn In rstDatos.Columns
                iC = iC + 1
                ' Sx starts as "[" and gains a second "[" at the first column. Substring(1) later
                ' drops the first one, so each row is written as a single bracketed list.
                If iC = 1 Then Sx = Sx & "["
                ' Numeric values are written unquoted. Everything else is quoted, with \, single
                ' quotes and line breaks escaped for the script literal.
                If Not col.DataType.ToString = "System.Double" And
                   Not col.DataType.ToString = "System.Decimal" And
                   Not col.DataType.ToString = "System.Int32" Then
                    If col.DataType.ToString = "System.DateTime" Then
                        ' This keeps the culture's short date text. A null date is written as an
                        ' empty string.
                        Sx = Sx & "'" & Replace(If(IsDBNull(drw(col.ColumnName)), "", CDate(drw(col.ColumnName)).ToShortDateString), "'", "\'") & "'"
                    Else
                        ' An empty value is written as ''. Any other text is escaped, with
                        ' backslashes escaped first so that the backslashes added for quotes and
                        ' line breaks are not doubled.
                        If Not drw(col.ColumnName).ToString = "" Then
                            Sx = Sx & "'" & Replace(Replace(Replace(Replace(drw(col.ColumnName).ToString, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "'"
                        Else
                            Sx = Sx & "'" & drw(col.ColumnName).ToString & "'"
                        End If
                    End If
                Else
                    Sx = Sx & drw(col.ColumnName).ToString
                End If
                If iC < rstDatos.Columns.Count Then
                    Sx = Sx & ","
                End If
            Next
            Sx = Sx & "]"
            ' Every row but the last gets a trailing comma, and each row ends with a line break.
            If iR < rstDatos.Rows.Count Then
                Sx = Sx & ","
            End If
            rString = rString & Sx.Substring(1) & vbCrLf
        Next
        rString = rString & "]);"
        Return rString
    End Function
End Class
