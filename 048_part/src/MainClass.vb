' Builds and publishes an HTML report of confirmed purchases that still carry an unpaid balance in
' accounts payable. Main reads the first row of cfd_datos for cloud credentials and a
' business-area suffix, and stops early if SQLCloud does not authorize access. It then queries the
' open purchases, turns them into array text through txtData, and configures a cReporte with
' stats, a column chart and a filterable table. Finally, enviaHTML uploads the result as a blob.
' ReturnValue ends as "Sin datos.", "Ok." or "Error.", or stays empty on an early exit.
' ConnectionString and AppPath must be set before Main runs.
Imports System
Imports SQLCloudV24
Imports System.Data
Imports System.Linq
Imports System.IO

Public Class MainClass

    Public ConnectionString As String
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Stays "" when Main exits before the query, because cfd_datos is empty or access is not
    ''' authorized.
    ''' </summary>
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Base folder for the daily log; log writes under its Temp subfolder.
    ''' </summary>
    Public AppPath As String = ""

    'Empieza!!!
    Public sq As New SQLCloud
    ''' <summary>
    ''' Holds the cfd_datos rows; only row 0 is read, here for credentials and later for the
    ''' business area in the upload name.
    ''' </summary>
    Public t As System.Data.DataTable
    Public Sub Main()
        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If t.Rows.Count = 0 Then Exit Sub

        sq.StartSQLCloud(t.Rows(0)("usuarioAzure"), t.Rows(0)("passwordazure"))
        log("Autorizado: " & sq.authorizedAccess())
        If sq.authorizedAccess() = False Then Exit Sub

        sql.SetConnection(ConnectionString)

        Dim sCompras As String = ""
        sCompras = sCompras & ""
        sCompras = sCompras & "SELECT "
        sCompras = sCompras & "proveed.nombre as Proveedor, "
        sCompras = sCompras & "Concat(compras.Tipo_doc, ' ', compras.factura) As 'Docto.', "
        sCompras = sCompras & "compras.Importe + compras.Impuesto As Total, "
        sCompras = sCompras & "(compras.Importe + compras.Impuesto)-cuenxpag.Saldo as Pagado, "
        sCompras = sCompras & "cuenxpag.Saldo, "
        sCompras = sCompras & "compras.F_Emision as Emision, "
        sCompras = sCompras & "cuenxpag.fecha_venc AS 'Vcto.', "
        ' Days past due, floored at zero: a payable due 10 days ago gives 10, and one due tomorrow
        ' gives 0.
        sCompras = sCompras & "CASE WHEN(DATEDIFF(day, cuenxpag.fecha_venc, GETDate() ))> 0  THEN DATEDIFF(day, cuenxpag.fecha_venc, GETDate() ) ELSE 0  END As 'Dias Vencida', "
        ' Month number, a space, then the first three letters of the month name; table filter
        ' column 8 reads this column.
        sCompras = sCompras & "CONCAT(MONTH(cuenxpag.fecha_venc),' ',LEFT(DATENAME(MONTH,cuenxpag.fecha_venc),3)) AS 'Mes' "
        ' cuenxpag is joined through the WHERE condition, and proveed through INNER JOIN. The
        ' result has nine columns, which later indices assume: 0 Proveedor, 1 Docto., 2 Total, 3
        ' Pagado, 4 Saldo, 5 Emision, 6 Vcto., 7 Dias Vencida, 8 Mes.
        sCompras = sCompras & "From cuenxpag, compras "
        sCompras = sCompras & "INNER JOIN proveed  On proveed.proveedor = compras.proveedor "
        sCompras = sCompras & "Where compras.cuenxpag = cuenxpag.cuenxpag And compras.Estado = 'CO' "
        ' Keeps only purchases in state 'CO' of type 'COM' whose payable still has a positive
        ' balance. Pagado is Total minus Saldo, so a 1000 total with 400 owed shows 600 paid.
        sCompras = sCompras & "And compras.Tipo_doc = 'COM' And cuenxpag.Saldo > 0 "
        sCompras = sCompras & "Order By compras.f_emision, "
        sCompras = sCompras & "compras.compra"
        Dim rstCompras As Object = sql.SQLTable("" & sCompras, ConnectionString)

        If rstCompras.Rows.Count = 0 Then
            ReturnValue = "Sin datos."
            log("Sin datos")
        Else

            Dim txtDatos As String = txtData(rstCompras)

            Dim oReporte As New cReporte
            ' Called without a connection string, after SetConnection has already been run with
            ' the same one.
            Dim tEconfig = sql.SQLTable("SELECT * FROM econfig")
            If tEconfig.Rows.Count = 0 Then
                oReporte.Titulo = "FenriBex POS 20"
            Else
                oReporte.Titulo = tEconfig.Rows(0)("empresa")
            End If
            oReporte.Titulo2 = "Compras Vs CXP "

            ' Compute returns DBNull when there is nothing to sum, so the fallback shows $0.00.
            ' ToString("C2") formats with the current culture's currency.
            Dim totalCompras = rstCompras.Compute("SUM(Total)", String.Empty)
            If Not totalCompras.Equals(DBNull.Value) Then
                oReporte.AddStat("Total $", Decimal.Parse(totalCompras).ToString("C2"))
            Else
                oReporte.AddStat("Total $", "$0.00")
            End If

            Dim saldoTotal = rstCompras.Compute("SUM(Saldo)", String.Empty)
            If Not saldoTotal.Equals(DBNull.Value) Then
                oReporte.AddStat("Saldo $", Decimal.Parse(saldoTotal).ToString("C2"), "Total")
            Else
                oReporte.AddStat("Saldo $", "$0.00", "Total")
            End If
            oReporte.StatsResponsive = True

            Dim StatsRelationsValor1 As New List(Of Object)()
            ' The first element is the stat's position in the order it was added, and the last
            ' matches its table column: Total at 2, then Saldo at 4 below.
            StatsRelationsValor1.AddRange(New Object() {0, "StatValue", "currencyFormatter", "Direct", 2})
            oReporte.StatsRelations.Add(StatsRelationsValor1)

            Dim StatsRelationsValor2 As New List(Of Object)()
            StatsRelationsValor2.AddRange(New Object() {1, "StatValue", "currencyFormatter", "Direct", 4})
            oReporte.StatsRelations.Add(StatsRelationsValor2)


            ' Right-aligns the money columns 2–4 and the days-overdue column 7; only 2–4 also get
            ' currency formatting.
            Dim oTableProperties = New List(Of String)
            oTableProperties.Add("text-right")
            oReporte.tableProperties.Add(2, oTableProperties)
            Dim oTableProperties3 = New List(Of String)
            oTableProperties3.Add("text-right")
            oReporte.tableProperties.Add(3, oTableProperties3)
            Dim oTableProperties4 = New List(Of String)
            oTableProperties4.Add("text-right")
            oReporte.tableProperties.Add(4, oTableProperties4)
            Dim oTableProperties7 = New List(Of String)
            oTableProperties7.Add("text-right")
            oReporte.tableProperties.Add(7, oTableProperties7)

            oReporte.tableFormat.Add(2, "currencyFormatter")
            oReporte.tableFormat.Add(3, "currencyFormatter")
            oReporte.tableFormat.Add(4, "currencyFormatter")
            oReporte.sDivEnc = ""
            oReporte.iDivEncAncho = 0
            oReporte.sDivPie = ""
            oReporte.iDivPieAncho = 0

            oReporte.txtDatos = txtDatos


            oReporte.bChart = True
            oReporte.bIs3D = True
            oReporte.iChartAnchoDiv = 360
            oReporte.iChartAncho = 350
            oReporte.iChartAlto = 350
            oReporte.sType = "ColumnChart"
            oReporte.sLegend = "none"
            ' Charts supplier against Total, Pagado and Saldo, with the slider filter on Saldo
            ' (column 4).
            oReporte.iChartColX = "0,2,3,4"
            oReporte.bChartFilter1 = True
            oReporte.iChartfilterColIndex1 = 4
            oReporte.iChartfilterLabelIndex1 = "Saldo:"
            oReporte.bChartFilter2 = False
            oReporte.iChartfilterColIndex2 = 1
            oReporte.iChartfilterLabelIndex2 = ""

            oReporte.bTable = True
            oReporte.iTableAncho = 600

            oReporte.bTableFilter1 = True
            oReporte.bTableAllowMultiple1 = True
            ' The table filters use Mes (8), Proveedor (0) and Docto. (1), each allowing multiple
            ' selection.
            oReporte.iTablefilterColIndex1 = 8
            oReporte.iTablefilterLabelIndex1 = "Mes:"

            oReporte.bTableFilter2 = True
            oReporte.bTableAllowMultiple2 = True
            oReporte.iTablefilterColIndex2 = 0
            oReporte.iTablefilterLabelIndex2 = "Proveedor:"

            oReporte.bTableFilter3 = True
            oReporte.bTableAllowMultiple3 = True
            oReporte.iTablefilterColIndex3 = 1
            oReporte.iTablefilterLabelIndex3 = "Documento:"

            ' GeneraReporte runs outside the Try, so only upload failures set "Error."
            Dim sHTML As String = oReporte.GeneraReporte()
            Try
                ' Appending areadenegocio gives each business area its own blob name.
                enviaHTML("WR_COMPRAS_COMPRASVSCXP" & t.Rows(0)("areadenegocio") & ".html", sHTML)
                ReturnValue = "Ok."
            Catch ex As Exception
                ReturnValue = "Error."
                log("Error: " & ex.ToString())
            End Try
            log("Terminado!!!")
        End If

    End Sub

    Public Sub enviaHTML(ByVal strName As String, ByVal strHTML As String)
        ' The third argument is the blob's description; the returned text is only logged.
        Dim sRes As String = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Compras vs cuentas por pagar")
        log("SetBlob: " & sRes)
    End Sub

    Public Sub log(ByVal sData As String)
        sData = sData & vbNewLine
        ' One file per day, e.g. a run on the 5th of a month writes to Temp\WR_ComprasVScxp plus
        ' yyyyMMdd for that date, then .txt.
        Dim archivoLog As Object = String.Format("{0}\Temp\WR_ComprasVScxp{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' A failed write is swallowed, so logging never stops the report; the console line
            ' below is still written.
            File.AppendAllText(archivoLog, Now.ToString & " --- " & sData)
        Catch
            'no podemos escribir en el log
        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub

    ''' <summary>
    ''' Produces "([['Proveedor',...],[row1],\n[row2]\n]);", where the first inner array holds
    ''' column names and each following one holds a row. Every line ends with a newline except the
    ''' header line.
    ''' </summary>
    Function txtData(rstDatos As System.Data.DataTable) As String
        Dim wclEncabezados As String = "(["
        Dim wclRenglon As String
        Dim ncolumn As Integer
        Dim columnsCount As Integer
        Dim nRow As Integer
        Dim rowsCount As Integer
        wclEncabezados = wclEncabezados & "["
        Dim lvColumn As DataColumn
        Dim lvRow As DataRow
        ncolumn = 0
        For Each lvColumn In rstDatos.Columns
            ncolumn = ncolumn + 1
            wclEncabezados = wclEncabezados & "'" & lvColumn.ColumnName & "'"
            If ncolumn < rstDatos.Columns.Count Then
                wclEncabezados = wclEncabezados & ","
            End If
        Next
        wclEncabezados = wclEncabezados & "],"
        nRow = 0
        For Each lvRow In rstDatos.Rows
            nRow = nRow + 1
            ' Starts the row with "[" and the first column adds another; the extra leading bracket
            ' is cut by Substring(1) when the row is appended.
            wclRenglon = "["
            ncolumn = 0
            For Each lvColumn In rstDatos.Columns
                ncolumn = ncolumn + 1
                If ncolumn = 1 Then
                    wclRenglon = wclRenglon & "["
                End If
                ' Double, Decimal and Int32 values go out unquoted as numbers; every other type is
                ' written as a quoted string.
                If lvColumn.DataType.ToString() <> "System.Double" And lvColumn.DataType.ToString() <> "System.Decimal" And lvColumn.DataType.ToString() <> "System.Int32" Then
                    If lvColumn.DataType.ToString() = "System.DateTime" Then
                        ' Keeps only the date part, in the short date form; null dates become ''.
                        If IsDBNull(lvRow(lvColumn.ColumnName)) Then
                            wclRenglon = wclRenglon & "''"
                        Else
                            wclRenglon = wclRenglon & "'" & Replace(CDate(lvRow(lvColumn.ColumnName)).ToShortDateString(), "'", "\'") & "'"
                        End If
                    Else
                        ' Empty or null values become ''; others have \, ' and line breaks escaped
                        ' so the string literal stays closed.
                        If lvRow(lvColumn.ColumnName).ToString() <> "" Then
                            wclRenglon = wclRenglon & "'" & Replace(Replace(Replace(Replace(lvRow(lvColumn.ColumnName).ToString(), "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "'"
                        Else
                            wclRenglon = wclRenglon & "'" & lvRow(lvColumn.ColumnName).ToString() & "'"
                        End If
                    End If
                Else
                    wclRenglon = wclRenglon & lvRow(lvColumn.ColumnName).ToString()
                End If
                If ncolumn < rstDatos.Columns.Count Then
                    wclRenglon = wclRenglon & ","
                End If
            Next
            wclRenglon = wclRenglon & "]"
            ' Rows are comma-separated; the last row gets no trailing comma before the closing
            ' "]);".
            If nRow < rstDatos.Rows.Count Then
                wclRenglon = wclRenglon & ","
            End If
            wclEncabezados = wclEncabezados & wclRenglon.Substring(1) & vbNewLine
        Next
        wclEncabezados = wclEncabezados & "]);"
        Return wclEncabezados
    End Function

End Class
