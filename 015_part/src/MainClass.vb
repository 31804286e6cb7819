' Main reads credentials and a business-area suffix from the first row of cfd_datos, starts the
' SQLCloud session, and stops unless access is authorized. It then totals completed sales per
' emission date, builds a cReporte with summary stats, chart and table settings, and uploads the
' generated HTML through enviaHTML. txtData turns the query result into the array text the report
' receives as its data, and log writes each step to a daily file and the console. ReturnValue ends
' as "Sin datos.", "Error." or "Ok." depending on where Main stops, and stays empty on the earlier
' exits.
Imports SQLCloudV24.SQLServerTools
Imports SQLCloudV24.SQLCloud
Imports System.IO
Imports SQLCloudV24
Imports System.Data.SqlClient

Public Class MainClass

    Public ConnectionString As String
    Public sql As New SQLServerTools
    Public ReturnValue As String = ""
    Public AppPath As String = ""
    Public sq As New SQLCloud
    Public t As DataTable

    Sub Main()

        ' ConnectionString must be assigned before Main runs; row 0 of cfd_datos supplies the
        ' Azure user and password here and the areadenegocio suffix of the uploaded file name
        ' later.
        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If t.Rows.Count = 0 Then Exit Sub

        sq.StartSQLCloud(t.Rows(0)("usuarioAzure"), t.Rows(0)("passwordazure"))
        log("Autorizado: " & sq.authorizedAccess)
        If Not sq.authorizedAccess Then Exit Sub
        ' SetConnection runs only after authorization; the econfig query below is the one SQLTable
        ' call made without a connection string.
        sql.SetConnection(ConnectionString)

        Dim strSQL As String = ""
        Dim rst

        strSQL = ""
        strSQL &= "SELECT "
        strSQL &= "f_emision as 'Fecha', "
        strSQL &= "ROUND(SUM(importe + impuesto), 2) AS 'Total', "
        strSQL &= "ROUND(SUM(costo), 2) AS 'Costo', "
        strSQL &= "ROUND((SUM(importe+impuesto) - SUM(costo)),2) As Utilidad "
        strSQL &= "FROM ventas "
        ' Going back 7 days from today's date covers eight calendar days including today, so a run
        ' on the 10th returns the 3rd through the 10th; only completed ('CO'), unclosed (cierre =
        ' 0) FAC, DV, DEV and REM documents count.
        strSQL &= "WHERE f_emision >= DATEADD(DAY,-7, CONVERT (date, GETDATE())) "
        strSQL &= "AND ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' OR ventas.tipo_doc = 'DV' OR ventas.tipo_doc = 'DEV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0 "
        strSQL &= "GROUP BY f_emision "
        strSQL &= "ORDER BY f_emision DESC "


        rst = sql.SQLTable("" & strSQL, ConnectionString)

        If rst.Rows.Count = 0 Then
            ReturnValue = "Sin datos."
            log("Sin datos")
            Exit Sub
        End If

        Dim rstData As String = txtData(rst)

        Dim rp As New cReporte

        Dim t2 = sql.SQLTable("SELECT * FROM econfig")
        If t2.Rows.Count <> 0 Then
            rp.Titulo = t2.Rows(0)("empresa")
        Else
            rp.Titulo = "FenriBex POS 20"
        End If

        rp.Titulo2 = "Ventas últimos 8 días"

        ' Compute sums the per-day columns again for the stat boxes; a result is DBNull only when
        ' that column has no non-null values, and each branch below then shows zero instead.
        Dim sumaTotal = rst.Compute("SUM(Total)", String.Empty)
        Dim sumaCosto = rst.Compute("SUM(Costo)", String.Empty)
        Dim sumaUtilidad = rst.Compute("SUM(Utilidad)", String.Empty)

        If Not sumaTotal.Equals(DBNull.Value) Then
            rp.AddStat("Total $", Decimal.Parse(sumaTotal).ToString("C2"), "")
        Else
            rp.AddStat("Total $", "$0.00", "")
        End If

        If Not sumaCosto.Equals(DBNull.Value) Then
            rp.AddStat("Costo $", Decimal.Parse(sumaCosto).ToString("C2"), "")
        Else
            rp.AddStat("Costo $", "$0.00", "")
        End If

        If Not sumaUtilidad.Equals(DBNull.Value) Then
            If Not sumaTotal.Equals(DBNull.Value) And Not sumaCosto.Equals(DBNull.Value) Then
                ' Margin as a ratio, e.g. Utilidad 250 over Total 1000 gives 0.25, shown as
                ' "25.00%".
                Dim PorUtil As Decimal = sumaUtilidad / sumaTotal
                rp.AddStat("Utilidad $", Decimal.Parse(sumaUtilidad).ToString("C2"), PorUtil.ToString("0.00%"))
            Else
                rp.AddStat("Utilidad $", Decimal.Parse(sumaUtilidad).ToString("C2"), "0.00%")
            End If

        Else
            rp.AddStat("Utilidad $", "$0.00", "0.00%")
        End If

        rp.StatsResponsive = True

        Dim nRelation As New List(Of Object)
        ' The trailing numbers match column positions in the query, where Fecha is 0 and Total,
        ' Costo and Utilidad are 1, 2 and 3, so the first three entries tie stats 0 to 2 to the
        ' currency formatter.
        nRelation.AddRange(New Object() {0, "StatValue", "currencyFormatter", "Direct", 1})
        rp.StatsRelations.Add(nRelation)

        nRelation = New List(Of Object)
        nRelation.AddRange(New Object() {1, "StatValue", "currencyFormatter", "Direct", 2})
        rp.StatsRelations.Add(nRelation)

        nRelation = New List(Of Object)
        nRelation.AddRange(New Object() {2, "StatValue", "currencyFormatter", "Direct", 3})
        rp.StatsRelations.Add(nRelation)

        nRelation = New List(Of Object)
        ' The fourth entry relates columns 1 and 3, the same Utilidad-over-Total ratio as PorUtil,
        ' to the third stat's description with a percentage formatter.
        nRelation.AddRange(New Object() {2, "StatDesc", "percentageFormatter", "Relation", 1, 3})
        rp.StatsRelations.Add(nRelation)

        Dim tProperty As New List(Of String)
        tProperty.Add("text-right")
        ' Keys 1 to 3 are the three money columns, which get right alignment here and the currency
        ' formatter below.
        rp.tableProperties.Add(1, tProperty)

        tProperty = New List(Of String)
        tProperty.Add("text-right")
        rp.tableProperties.Add(2, tProperty)

        tProperty = New List(Of String)
        tProperty.Add("text-right")
        rp.tableProperties.Add(3, tProperty)
        rp.tableFormat.Add(1, "currencyFormatter")
        rp.tableFormat.Add(2, "currencyFormatter")
        rp.tableFormat.Add(3, "currencyFormatter")


        rp.sDivEnc = ""
        rp.iDivEncAncho = 0
        rp.sDivPie = ""
        rp.iDivPieAncho = 0
        rp.txtDatos = rstData

        'Grafica o tabla
        rp.bChart = True
        rp.bIs3D = False
        rp.iChartAnchoDiv = 400
        rp.iChartAncho = 400
        rp.iChartAlto = 300
        rp.sType = "ColumnChart"
        rp.sLegend = "none"
        rp.iChartColX = "0,1,2,3"

        rp.bChartFilter1 = True
        ' Chart filters use column 1 (Total) and column 3 (Utilidad).
        rp.iChartfilterColIndex1 = 1
        rp.iChartfilterLabelIndex1 = "Venta:"

        rp.bChartFilter2 = True
        rp.iChartfilterColIndex2 = 3
        rp.iChartfilterLabelIndex2 = "Utilidad:"

        rp.bTable = True
        rp.iTableAncho = 350
        rp.bTableFilter1 = True
        rp.bTableAllowMultiple1 = True
        ' The table filter works on column 0, the Fecha column, and allows several days to be
        ' picked at once.
        rp.iTablefilterColIndex1 = 0
        rp.iTablefilterLabelIndex1 = "Día:"

        rp.bTableFilter2 = False
        rp.bTableAllowMultiple2 = True
        rp.iTablefilterColIndex2 = 4
        rp.iTablefilterLabelIndex2 = ""

        Dim sTexto As String = rp.GeneraReporte()

        Try
            ' With areadenegocio "2" the blob is named WR_VENTAS_VENTAS8DIAS2.html; an upload
            ' exception is logged in full and leaves ReturnValue as "Error.".
            enviaHTML("WR_VENTAS_VENTAS8DIAS" & t.Rows(0)("areadenegocio") & ".html", sTexto)
        Catch ex As Exception
            ReturnValue = "Error."
            log("Error: " & ex.ToString)
            Exit Sub
        End Try

        ReturnValue = "Ok."
        log("Terminado!!!")

    End Sub

    Sub enviaHTML(strName As String, strHTML As String)
        ' The result of SetDescriptionCloudBlob is written to the log.
        log("SetBlob: " & sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Ventas últimos 8 días"))
    End Sub

    Sub log(sData As String)
        sData = sData & vbNewLine
        ' The yyyyMMdd stamp gives one log file per day under AppPath\Temp; a failed file write is
        ' ignored, so the console line is still printed.
        Dim logfile = String.Format("{0}\Temp\WR_flujo{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            System.IO.File.AppendAllText(logfile, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub

    ' rst to array
    Function txtData(ByVal rstDatos As DataTable) As String

        Dim xr As Integer
        Dim xc As Integer
        Dim j As String

        ' The result starts with "([", then a header row of quoted column names, then one
        ' bracketed row per data row, and ends with "]);".
        j = "(["
        j &= "["
        xc = 0
        For Each col As DataColumn In rstDatos.Columns
            xc += 1
            j &= "'" & col.ColumnName & "'"
            If xc < rstDatos.Columns.Count Then j &= ","
        Next
        j &= "],"

        xr = 0
        For Each row As DataRow In rstDatos.Rows
            xr += 1
            Dim cad As String
            cad = "["
            xc = 0
            For Each col As DataColumn In rstDatos.Columns
                xc += 1
                ' cad already starts with "[" and gets a second one on the first column;
                ' Substring(1) below removes one, so each row opens with a single bracket.
                If xc = 1 Then cad &= "["
                ' Columns whose type matches one of these names are written bare; every other
                ' value is quoted, with single quotes escaped as \'.
                If Not col.DataType.ToString = "System.Double" And Not col.DataType.ToString = "System.Decimal" And Not col.DataType.ToString = "System.Integer" Then 'Solo números, sin comillas
                    If col.DataType.ToString = "System.DateTime" Then
                        ' Only the first ten characters of the date text are kept, which drops the
                        ' time part when the date itself takes ten characters, as in dd/MM/yyyy.
                        cad &= "'" & Replace(row.Item(col.ColumnName).ToString, "'", "\'", 1, -1, CompareMethod.Binary).Substring(0, 10) & "'"
                    Else
                        If row.Item(col.ColumnName).ToString <> "" Then
                            cad &= "'" & Replace(row.Item(col.ColumnName).ToString, "'", "\'", 1, -1, CompareMethod.Binary) & "'"
                        Else
                            cad &= "'" & row.Item(col.ColumnName).ToString & "'"
                        End If
                    End If
                Else
                    cad &= row.Item(col.ColumnName).ToString
                End If
                If xc < rstDatos.Columns.Count Then cad &= ","
            Next
            cad &= "]"
            ' Every row but the last gets a trailing comma, e.g. ['03/01/2000',1500.5,900,600.5],
            ' then the final row without one.
            If xr < rstDatos.Rows.Count Then cad &= ","
            j &= cad.Substring(1) & vbNewLine
        Next
        j &= "]);"

        Return j

    End Function

End Class
