' Builds a sales-by-article HTML report and uploads it to cloud storage. Main reads the first
' cfd_datos row for cloud credentials and stops unless SQLCloud grants access. It then totals
' completed sales lines per description, line and brand, and txtData turns the rows into an array
' literal for cReporte. cReporte receives that text along with stats, chart and table settings,
' and enviaHTML uploads GeneraReporte's output as a blob. ReturnValue ends as "Sin datos.",
' "Error." or "Ok.", but stays "" on the two earliest exits. Each step is logged through log, so
' ConnectionString and AppPath must be set before Main runs.
Imports System.IO


Public Class MainClass
    Public ConnectionString As String
    Public sql As New SQLCloudV24.SQLServerTools
    Public ReturnValue As String = ""
    Public AppPath As String = ""
    Public sq As New SQLCloudV24.SQLCloud
    ''' <summary>
    ''' Holds the cfd_datos rows read in Main; row 0 later supplies areadenegocio for the uploaded
    ''' file name.
    ''' </summary>
    Public t As DataTable

    Public Sub Main()

        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

        ' With no configuration row there are no credentials, so Main leaves without setting
        ' ReturnValue.
        If t.Rows.Count = 0 Then
            Exit Sub
        Else
        End If

        sq.StartSQLCloud(t.Rows(0).Item("usuarioAzure"), t.Rows(0).Item("passwordazure"))

        log("Autorizado: " & sq.authorizedAccess())

        If sq.authorizedAccess = False Then
            Exit Sub
        End If

        ' The econfig query below passes no connection string, so this connection is set before it
        ' runs.
        sql.SetConnection(ConnectionString)

        Dim strSQL As String = ""

        strSQL &= "SELECT "
        strSQL &= "prods.DESCRIP as 'Descripción', "
        strSQL &= "Round(sum(partvta.cantidad), 2) As 'Cantidad', "
        ' Net amount per line is price × (cantidad − a01) × (1 − descuento/100) × tipo_cam, e.g.
        ' 10 × (3 − 1) × 0.9 × 1 = 18.
        strSQL &= "Round(sum(partvta.precio * (partvta.cantidad - partvta.a01) * (1 - (partvta.descuento / 100)) * ventas.tipo_cam), 2) As 'Importe', "
        strSQL &= "prods.linea as 'Linea', "
        strSQL &= "prods.marca as 'Marca' "
        strSQL &= "FROM partvta "
        strSQL &= "INNER JOIN ventas ON ventas.venta = partvta.venta "
        strSQL &= "INNER JOIN prods ON partvta.articulo = prods.articulo "
        strSQL &= "INNER JOIN clients ON ventas.cliente = clients.cliente "
        ' Only completed ('CO') invoices, returns (DV, DEV) and remissions (REM) whose cierre is 0
        ' are counted.
        strSQL &= "WHERE ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' OR ventas.tipo_doc = 'DV' OR ventas.tipo_doc = 'DEV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0 "
        strSQL &= "GROUP BY prods.DESCRIP, prods.LINEA, prods.MARCA "
        ' Column order here is relied on below: 0 Descripción, 1 Cantidad, 2 Importe, 3 Linea, 4
        ' Marca.
        strSQL &= "ORDER BY SUM(partvta.cantidad) "

        Dim rstDatos = sql.SQLTable("" & strSQL, ConnectionString)

        If rstDatos.Rows.Count = 0 Then
            Me.ReturnValue = "Sin datos."
            log("Sin datos")
            Exit Sub
        End If

        Dim txt = txtData(rstDatos)

        Dim oEstilos As New cReporte
        Dim rstConfig As DataTable

        rstConfig = sql.SQLTable("SELECT * FROM econfig")
        If rstConfig.Rows.Count = 0 Then
            ' Fallback title when econfig has no rows.
            oEstilos.Titulo = "FenriBex POS 20"
        Else
            oEstilos.Titulo = rstConfig.Rows(0)!empresa
        End If

        With oEstilos
            oEstilos.Titulo2 = "Ventas por articulo acumulado"
            ' Compute yields DBNull when no Importe value exists, so the stat falls back to
            ' "$0.00"; otherwise the total is formatted as currency.
            Dim VentasImp = rstDatos.Compute("SUM(Importe)", String.Empty)
            If VentasImp.Equals(DBNull.Value) = False Then
                .AddStat("Ventas $", Decimal.Parse(VentasImp).ToString("C2"), "Importe")
            Else
                .AddStat("Ventas $", "$0.00", "Importe")
            End If
            Dim VentasCant = rstDatos.Compute("SUM(Cantidad)", String.Empty)
            If VentasCant.Equals(DBNull.Value) = False Then
                .AddStat("Ventas", VentasCant.ToString(), "Unidades")
            Else
                .AddStat("Ventas", "0", "Unidades")
            End If

            .StatsResponsive = True

            Dim parameterList2 As New List(Of Object)
            parameterList2.AddRange(New Object() {0, "StatValue", "currencyFormatter", "Direct", 2})
            .StatsRelations.Add(parameterList2)

            Dim parameterListfmt As New List(Of Object)
            parameterListfmt.AddRange(New Object() {1, "StatValue", "numberFormatter", "Direct", 1})
            .StatsRelations.Add(parameterListfmt)

            Dim parameterLisR As New List(Of String)
            parameterLisR.AddRange(New String() {"text-right"})
            ' Keys 1 and 2 match the Cantidad and Importe positions in the SELECT list.
            .tableProperties.Add(1, parameterLisR)
            Dim parameterLisR2 As New List(Of String)
            parameterLisR2.AddRange(New String() {"text-right"})
            .tableProperties.Add(2, parameterLisR2)
            .tableFormat.Add(2, "currencyFormatter")

            .sDivEnc = ""
            .iDivEncAncho = 0
            .sDivPie = ""
            .iDivPieAncho = 0
            .txtDatos = txt

            .bChart = True
            .bIs3D = True
            .iChartAnchoDiv = 400
            .iChartAncho = 350
            .iChartAlto = 350
            .sType = "PieChart"
            .sLegend = "none"
            ' Chart uses description and quantity, with filters on Importe (2) and Cantidad (1).
            .iChartColX = "0,1"
            .bChartFilter1 = True
            .iChartfilterColIndex1 = 2
            .iChartfilterLabelIndex1 = "Importe vendido:"
            .bChartFilter2 = True
            .iChartfilterColIndex2 = 1
            .iChartfilterLabelIndex2 = "Cantidad vendida:"

            .bTable = True
            .iTableAncho = 500

            .bTableFilter1 = True
            .bTableAllowMultiple1 = True
            ' Table filters use Linea (3) and Marca (4); reordering the SELECT list would break
            ' these indexes.
            .iTablefilterColIndex1 = 3
            .iTablefilterLabelIndex1 = "Línea:"
            .bTableFilter2 = True
            .bTableAllowMultiple2 = True
            .iTablefilterColIndex2 = 4
            .iTablefilterLabelIndex2 = "Marca:"

        End With

        Dim strReporte As String = oEstilos.GeneraReporte()

        Try
            ' Any exception while uploading sets ReturnValue to "Error." and skips the "Ok."
            ' result.
            enviaHTML("WR_VENTAS_VXCACUM" & t.Rows(0).Item("areadenegocio") & ".html", strReporte)
        Catch ex As Exception
            Me.ReturnValue = "Error."
            log("Error: " & ex.ToString())
            Exit Sub
        End Try
        Me.ReturnValue = "Ok."
        log("Terminado!!!")
    End Sub

    Public Sub enviaHTML(strName As String, strHTML As String)

        ' SetDescriptionCloudBlob's returned text is only written to the log.
        Dim logGen As String = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Ventas artículo acumulado")

        log("SetBlob: " & logGen)
    End Sub
    Sub log(sData As String)

        sData = sData & vbNewLine

        ' One log file per day, named from the current date in yyyyMMdd form under AppPath\Temp.
        Dim Filelog = String.Format("{0}\Temp\WR_Ventasartacum{1:yyyyMMdd}.txt", AppPath, Now)

        Try 'check for and handle file-inuse exceptions here.
            File.AppendAllText(Filelog, Now.ToString & " --- " & sData)
        Catch

        End Try

        ' Runs even when the file append fails, so the message still reaches the console.
        Console.Write(Now.ToString & " --- " & sData)
    End Sub

    ''' <summary>
    ''' Produces "([" + header row + data rows + "]);"; e.g. columns Descripción, Cantidad and one
    ''' row Pan, 3 give "([['Descripción','Cantidad'],['Pan',3]" then a line break and "]);".
    ''' </summary>
    Public Function txtData(rstDatos As DataTable) As String
        Dim cad = "(["
        cad &= "["
        Dim i, j As Integer
        i = 0
        For Each column As DataColumn In rstDatos.Columns
            i = i + 1
            cad &= "'" & column.ColumnName & "'"
            If i < rstDatos.Columns.Count Then cad &= ","
        Next

        cad &= "],"
        j = 0
        For Each row As DataRow In rstDatos.Rows
            j = j + 1
            Dim cad1 As String = "["
            Dim k As Integer = 0

            For Each column As DataColumn In rstDatos.Columns
                k = k + 1
                ' cad1 already starts with "[", so the first column adds a second one;
                ' Substring(1) at the end removes the extra bracket.
                If k = 1 Then cad1 &= "["
                ' Double, Decimal and Int32 values are written unquoted. All other values are
                ' quoted, with embedded \, single quotes and line breaks escaped.
                If column.DataType.ToString <> "System.Double" And column.DataType.ToString <> "System.Decimal" And column.DataType.ToString <> "System.Int32" Then
                    If column.DataType.ToString = "System.DateTime" Then
                        ' Keeps the first 10 characters of the value's culture-formatted text.
                        cad1 &= "'" & Replace(row(column.ColumnName).ToString, "'", "\'").Substring(0, 10) & "'"
                    Else
                        If row(column.ColumnName).ToString <> "" Then
                            cad1 &= "'" & Replace(Replace(Replace(Replace(row(column.ColumnName).ToString, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "'"
                        Else
                            cad1 &= "'" & row(column.ColumnName).ToString & "'"
                        End If
                    End If
                Else
                    cad1 &= row(column.ColumnName).ToString
                End If
                If k < rstDatos.Columns.Count Then cad1 &= ","
            Next
            cad1 &= "]"
            ' Every row but the last gets a trailing comma, and each row is followed by a line
            ' break.
            If j < rstDatos.Rows.Count Then cad1 &= ","
            cad &= cad1.Substring(1) & vbNewLine
        Next
        cad &= "]);"
        Return cad
    End Function

End Class
