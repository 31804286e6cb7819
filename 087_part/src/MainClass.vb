' Builds and publishes an HTML report of completed purchases from the last three months, grouped
' by supplier and item. Main reads cloud credentials and a business-area suffix from the first
' cfd_datos row and stops if the SQLCloud session is not authorized. It then queries the purchase
' lines and turns them into a JavaScript array literal with txtData. It configures a cReporte with
' totals, a pie chart and table filters, then uploads the generated HTML through enviaHTML.
' ConnectionString and AppPath must be set before Main runs, and the outcome is left in
' ReturnValue.
Imports SQLCloudV24
Imports System.IO

Public Class MainClass
    Public ConnectionString As String
    Public sql As New SQLCloudV24.SQLServerTools()
    Public ReturnValue As String = ""
    Public AppPath As String = ""

    Public sq As New SQLCloudV24.SQLCloud()
    Public t As DataTable

    Public Sub Main()
        ' Row 0 of this table supplies the credentials here and the file-name suffix later; when
        ' the table is empty Main returns with ReturnValue still "".
        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If t.Rows.Count = 0 Then
            Exit Sub
        End If
        sq.StartSQLCloud(t.Rows(0)("usuarioAzure"), t.Rows(0)("passwordazure"))
        log("Autorizado: " & sq.authorizedAccess())
        ' An unauthorized session also returns without changing ReturnValue.
        If Not sq.authorizedAccess() Then
            Exit Sub
        End If

        sql.SetConnection(ConnectionString)

        Dim rr, sImporte, sCantidad

        Dim sSQL As String = ""
        sSQL &= ""
        sSQL &= "SELECT "
        ' The month label is the unpadded month number plus a three-letter name, such as "3 Mar".
        ' The ORDER BY sorts by year and month, not on this string.
        sSQL &= "CONCAT(MONTH(f_emision),' ',LEFT(DATENAME(MONTH,f_emision),3)) AS 'Mes', "
        sSQL &= "proveed.nombre As Proveedor, "
        sSQL &= "prods.descrip As 'Descripción', "
        sSQL &= "partcomp.articulo as Articulo, "
        sSQL &= "partcomp.cantidad AS Cantidad, "
        ' Unit price after the percentage discount, converted by the purchase exchange rate; for
        ' example precio 100, descuento 10 and tipo_cam 20 give 100 × 0.9 × 20 = 1800, and with
        ' cantidad 3 the Importe below is 5400.
        sSQL &= "(partcomp.precio * (1 - (partcomp.descuento / 100)) * compras.tipo_cam) As 'Precio', "
        sSQL &= "(partcomp.precio * partcomp.cantidad * (1 - (partcomp.descuento / 100)) * compras.tipo_cam) As 'Importe' "
        sSQL &= "FROM partcomp, compras, prods, proveed "
        sSQL &= "WHERE partcomp.compra = compras.compra AND partcomp.articulo = prods.articulo AND compras.proveedor = proveed.proveedor AND compras.estado = 'CO' "
        ' The window starts exactly three months before the current server time, time of day
        ' included, so the oldest day is only partly covered.
        sSQL &= " AND f_emision >= DATEADD(MONTH,-3,  GETDATE()) "
        sSQL &= "ORDER BY YEAR(f_emision), MONTH(f_emision), proveed.nombre, prods.descrip "
        ' The column order Mes, Proveedor, Descripción, Articulo, Cantidad, Precio, Importe fixes
        ' indexes 0 to 6, which the formatting, chart and filter settings below refer to.
        rr = sql.SQLTable("" & sSQL, ConnectionString)

        If rr.Rows.Count = 0 Then
            ReturnValue = "Sin datos."
            log("Sin datos")
            Exit Sub
        Else
            Dim sDatos As String = txtData(rr)
            Dim r As New cReporte

            ' This call passes no connection string, so it relies on the SetConnection call made
            ' earlier in Main.
            Dim rParam As DataTable = sql.SQLTable("SELECT * FROM econfig")
            If rParam.Rows.Count = 0 Then
                r.Titulo = "FenriBex POS 20"
            Else
                r.Titulo = rParam.Rows(0)("empresa")
            End If

            r.Titulo2 = "Compras por proveedor por articulo "

            'totales y subtotales y mucho mas

            sImporte = rr.Compute("SUM(Importe)", String.Empty)
            ' Compute returns DBNull when every Importe is null, so the total falls back to
            ' "$0.00"; otherwise it is formatted as currency in the current culture.
            If sImporte.Equals(DBNull.Value) = False Then
                r.AddStat("Importe $", Decimal.Parse(sImporte).ToString("C2"), "Total")
            Else
                r.AddStat("Importe $", "$0.00", "Total")
            End If
            sCantidad = rr.Compute("SUM(Cantidad)", String.Empty)
            If sCantidad.Equals(DBNull.Value) = False Then
                r.AddStat("Cantidad", sCantidad.ToString(), "No.")
            Else
                r.AddStat("Cantidad", "0", "No.")
            End If

            r.StatsResponsive = True

            Dim dStatRelation0 As New List(Of Object)
            ' The leading 0 and 1 match the order of the two AddStat calls, and 6 and 4 are the
            ' Importe and Cantidad column indexes.
            dStatRelation0.AddRange(New Object() {0, "StatValue", "currencyFormatter", "Direct", 6})
            r.StatsRelations.Add(dStatRelation0)

            Dim dStatRelation1 As New List(Of Object)
            dStatRelation1.AddRange(New Object() {1, "StatValue", "numberFormatter", "Direct", 4})
            r.StatsRelations.Add(dStatRelation1)


            Dim myList4 As New List(Of String)
            myList4.Add("text-right")
            ' Indexes 4 to 6 are the numeric columns Cantidad, Precio and Importe; only Precio and
            ' Importe also get the currency formatter.
            r.tableProperties.Add(4, myList4)

            Dim myList5 As New List(Of String)
            myList5.Add("text-right")
            r.tableProperties.Add(5, myList5)

            Dim myList6 As New List(Of String)
            myList6.Add("text-right")
            r.tableProperties.Add(6, myList6)

            r.tableFormat.Add(5, "currencyFormatter")
            r.tableFormat.Add(6, "currencyFormatter")


            r.sDivEnc = ""
            r.iDivEncAncho = 0
            r.sDivPie = ""
            r.iDivPieAncho = 0
            r.txtDatos = sDatos

            '4.b   Grafico de pastel
            r.bChart = True
            r.bIs3D = True
            r.iChartAnchoDiv = 360
            r.iChartAncho = 350
            r.iChartAlto = 350
            r.sType = "PieChart"
            r.sLegend = "none"
            ' In query order, indexes 1 and 6 are Proveedor and Importe.
            r.iChartColX = "1,6"
            r.bChartFilter1 = True
            r.iChartfilterColIndex1 = 4
            r.iChartfilterLabelIndex1 = "Cantidad:"
            r.bChartFilter2 = True
            r.iChartfilterColIndex2 = 6
            r.iChartfilterLabelIndex2 = "Importe"
            r.bTable = True
            r.iTableAncho = 600
            r.bTableFilter1 = True
            r.bTableAllowMultiple1 = True
            r.iTablefilterColIndex1 = 0
            r.iTablefilterLabelIndex1 = "Mes:"
            r.bTableFilter2 = True
            r.bTableAllowMultiple2 = True
            r.iTablefilterColIndex2 = 1
            r.iTablefilterLabelIndex2 = "Proveedor:"
            r.bTableFilter3 = True
            r.bTableAllowMultiple3 = True
            ' Index 2 is the Descripción column.
            r.iTablefilterColIndex3 = 2
            r.iTablefilterLabelIndex3 = "Articulo:"
            r.bTableFilter4 = False
            r.bTableAllowMultiple4 = True
            r.iTablefilterColIndex4 = 6
            r.iTablefilterLabelIndex4 = "Moneda:"
            r.bTableFilter5 = False
            r.bTableAllowMultiple5 = True
            r.iTablefilterColIndex5 = 7
            r.iTablefilterLabelIndex5 = "Cobrador:"


            Dim html As String = r.GeneraReporte()

            Try
                ' The file name ends with the areadenegocio value of the config row; for "01" it
                ' is WR_COMPRAS_COMPRASXPROVXART01.html. Any exception from the upload is logged
                ' and leaves ReturnValue as "Error.".
                enviaHTML("WR_COMPRAS_COMPRASXPROVXART" & t.Rows(0)("areadenegocio") & ".html", html)
            Catch ex As Exception
                ReturnValue = "Error."
                log("Error: " + ex.ToString())
                Exit Sub
            End Try

            ReturnValue = "Ok."
            log("Terminado!!!")
        End If

    End Sub


    Public Sub enviaHTML(ByVal strName As String, ByVal strHTML As String)
        ' The blob name, the HTML and a fixed description are passed on, and the string that comes
        ' back is only logged.
        Dim sb As String = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Compras por proveedor por artículo")
        log("SetBlob: " + sb)
    End Sub

    Public Sub log(ByVal sData As String)
        sData = sData & vbCrLf
        ' One log file per day, named by yyyyMMdd, in AppPath\Temp; a failed file write is
        ' ignored, and the console copy is still written.
        Dim sFileName As String = String.Format("{0}\Temp\WR_Comprasxprovxart{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            File.AppendAllText(sFileName, Now.ToString() & " --- " & sData)
        Catch
        End Try
        System.Console.Write(Now.ToString() & " --- " & sData)
    End Sub

    ''' <summary>
    ''' Builds "([" followed by a header array of quoted column names, then one array per row, then
    ''' "]);"; a table with columns A (string) and B (Decimal) and one row x/5 gives
    ''' ([['A','B'],['x',5] + CRLF + ]);.
    ''' </summary>
    Public Function txtData(ByVal rstDatos As DataTable) As String

        Dim sDatos As String = "(["
        sDatos += "["
        Dim iTotCols As Integer = 0
        Dim column As DataColumn
        For Each column In rstDatos.Columns
            iTotCols = iTotCols + 1
            sDatos = sDatos & "'" & column.ColumnName & "'"
            If iTotCols < rstDatos.Columns.Count Then
                sDatos = sDatos & ","
            Else
            End If
        Next


        sDatos = sDatos & "],"

        Dim iTotRows As Integer = 0
        For Each rowDatos As DataRow In rstDatos.Rows
            iTotRows = iTotRows + 1
            Dim sRec As String = "["
            Dim iTotFields As Integer = 0
            For Each column In rstDatos.Columns
                iTotFields = iTotFields + 1
                If iTotFields = 1 Then
                    sRec = sRec & "["
                End If
                ' Double and Decimal values are written unquoted through ToString, so their
                ' decimal separator follows the current culture.
                If column.DataType.ToString = "System.Double" Or column.DataType.ToString = "System.Decimal" Or column.DataType.ToString = "System.Integer" Then
                    sRec = sRec & rowDatos.Item(column.ColumnName).ToString
                Else
                    If column.DataType.ToString = "System.DateTime" Then
                        ' Only the first 10 characters of the date's text form are kept.
                        sRec = sRec & "'" & Replace(rowDatos.Item(column.ColumnName).ToString, "'", "\'").Substring(0, 10) & "'"
                    Else
                        ' \, single quotes and line breaks are backslash-escaped to keep the
                        ' string literal intact. Empty and null values are written as ''.
                        If Not rowDatos.Item(column.ColumnName).ToString = "" Then
                            sRec = sRec & "'" & Replace(Replace(Replace(Replace(rowDatos.Item(column.ColumnName).ToString, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "'"
                        Else
                            sRec = sRec & "'" & rowDatos.Item(column.ColumnName).ToString & "'"
                        End If
                    End If
                End If
                If iTotFields < rstDatos.Columns.Count Then
                    sRec = sRec & ","
                Else
                End If
            Next
            sRec = sRec & "]"
            If iTotRows < rstDatos.Rows.Count Then
                sRec = sRec & ","
            Else
            End If
            ' sRec began with an extra "[" added on the first field; Substring(1) drops it, so
            ' each row is one bracketed array followed by its comma and a line break.
            sDatos = sDatos & sRec.Substring(1) & vbCrLf

        Next
        sDatos = sDatos & "]);"
        Return sDatos
    End Function
End Class
