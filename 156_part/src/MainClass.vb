' Reads settings from the database, sums today's amounts per payment concept into a small table,
' turns that table into an HTML report with a pie chart and a table, and uploads the HTML as a
' blob. Main drives the whole flow and needs ConnectionString, and AppPath for logging, set before
' it is called. It takes credentials from the first settings row and stops early when that table
' is empty or access is refused. txtData turns the summary into the array text the report
' consumes, enviaHTML uploads the page, and log records each step in a daily file and on the
' console.
Imports System.IO
Imports SQLCloudV24
Public Class MainClass
    Public ConnectionString As String
    Public sql As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' Stays empty when Main returns before the summary query, either because there are no settings
    ''' rows or because access is refused.
    ''' </summary>
    Public ReturnValue As String = ""
    Public AppPath As String = ""

    Public sq As New SQLCloudV24.SQLCloud
    Public t As DataTable

    Public Sub Main()
        ' Only the first row is read, for credentials here and later for the suffix of the
        ' uploaded file name.
        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If t.Rows.Count = 0 Then
            Return
        End If
        sq.StartSQLCloud(t.Rows(0)("usuarioAzure"), t.Rows(0)("passwordazure"))
        log("Autorizado: " & sq.authorizedAccess())
        If Not sq.authorizedAccess() Then : Return : End If

        Dim Res As String
        sql.SetConnection(ConnectionString)
        Dim sqlT As Object
        Dim sSQL As String = ""
        sSQL = sSQL & "SELECT "
        sSQL = sSQL & "'EFE' AS 'Concepto',"
        ' First branch gives one row whose total adds today's EFE amounts and subtracts today's
        ' CAM amounts. This fragment, and those ending at 30 and 46, has no trailing space, so the
        ' next fragment must keep starting right after a quote or parenthesis.
        sSQL = sSQL & "ROUND(SUM(CASE WHEN concepto2 = 'EFE' THEN importe WHEN concepto2 = 'CAM' THEN importe * -1 END), 2) AS 'Total'"
        sSQL = sSQL & "FROM flujo "
        sSQL = sSQL & "WHERE fecha = CONVERT (date, GETDATE())"
        sSQL = sSQL & "AND (concepto2 = 'EFE' OR concepto2 = 'CAM') "
        sSQL = sSQL & "UNION "
        sSQL = sSQL & "SELECT "
        ' Second branch gives one row per remaining concept, with today's summed amount.
        sSQL = sSQL & "concepto2 AS 'Concepto', "
        sSQL = sSQL & "ROUND(SUM(importe), 2) AS 'Total' "
        sSQL = sSQL & "FROM flujo "
        sSQL = sSQL & "WHERE fecha = CONVERT (date, GETDATE()) "
        sSQL = sSQL & "AND concepto2 <> 'EFE' AND concepto2 <> 'CAM' "
        sSQL = sSQL & "GROUP BY concepto2 "
        sSQL = sSQL & "UNION "
        sSQL = sSQL & "SELECT "
        sSQL = sSQL & "'CXC' AS 'Concepto', "
        ' Third branch gives today's unpaid balance (amount plus tax minus the four payments) for
        ' completed, unclosed documents of the listed types. The CASE turns a NULL sum from no
        ' matching rows into 0.
        sSQL = sSQL & "ROUND(CASE WHEN ROUND(SUM(importe+impuesto) - SUM(pago1+pago2+pago3+pago4), 2) IS NULL THEN 0 ELSE ROUND(SUM(importe+impuesto) - SUM(pago1+pago2+pago3+pago4), 2) END, 2) AS 'Total' "
        sSQL = sSQL & "FROM ventas "
        sSQL = sSQL & "WHERE "
        sSQL = sSQL & "f_emision = CONVERT (date, GETDATE())"
        sSQL = sSQL & "AND cobranza > 0 "
        sSQL = sSQL & "AND ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' OR ventas.tipo_doc = 'DV' OR ventas.tipo_doc = 'DEV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0 "
        sqlT = sql.SQLTable("" & sSQL, ConnectionString)
        If sqlT.Rows.Count = 0 Then
            ReturnValue = "Sin datos."
            log("Sin datos")
            Return
        Else
            Dim dtEmpresa As DataTable
            Dim salida As String
            salida = txtData(sqlT)
            Dim rep As New cReporte
            ' Passes no connection string and relies on SetConnection above.
            dtEmpresa = sql.SQLTable("SELECT * FROM econfig")
            If dtEmpresa.Rows.Count = 0 Then
                rep.Titulo = "FenriBex POS 20"
            Else
                rep.Titulo = dtEmpresa.Rows(0)("empresa")
            End If
            rep.Titulo2 = "Venta por tipo de pago " & DateTime.Now.Date
            Dim col As Object
            ' Sums Total across all rows, skipping nulls. It yields DBNull only when every Total
            ' is null, and the else branch then shows zero.
            col = sqlT.Compute("SUM(Total)", [String].Empty)
            If Not col.Equals(DBNull.Value) Then
                ' The summed object is parsed through its string form and shown as currency with
                ' two decimals in the current culture.
                rep.AddStat("Total $", Decimal.Parse(col).ToString("C2"), "")
            Else
                rep.AddStat("Total $", "$0.00", "")
            End If
            rep.StatsResponsive = True
            Dim lR As New List(Of Object)
            lR.AddRange(New Object() {0, "StatValue", "currencyFormatter", "Direct", 1})
            rep.StatsRelations.Add(lR)
            Dim la As List(Of String)
            la = New List(Of String)
            la.Add("text-right")
            ' Column 1 is Total: it is right-aligned and uses the same currency formatter as the
            ' stat above. Column 0 is Concepto.
            rep.tableProperties.Add(1, la)
            rep.tableFormat.Add(1, "currencyFormatter")
            'item header
            rep.sDivEnc = ""
            rep.iDivEncAncho = 0
            rep.sDivPie = ""
            rep.iDivPieAncho = 0
            rep.txtDatos = salida
            rep.bChart = True
            rep.bIs3D = False
            rep.iChartAnchoDiv = 320
            rep.iChartAncho = 300
            rep.iChartAlto = 300
            rep.sType = "PieChart"
            rep.sLegend = "top"

            rep.iChartColX = "0,1"
            rep.bChartFilter1 = True
            rep.iChartfilterColIndex1 = 1
            rep.iChartfilterLabelIndex1 = "Importe"
            rep.bChartFilter2 = False
            rep.iChartfilterColIndex2 = 0
            rep.iChartfilterLabelIndex2 = ""

            rep.bTable = True
            rep.iTableAncho = 320
            rep.bTableFilter1 = True
            rep.bTableAllowMultiple1 = True
            rep.iTablefilterColIndex1 = 0
            rep.iTablefilterLabelIndex1 = "Concepto:"
            rep.bTableFilter2 = False
            rep.bTableAllowMultiple2 = True
            rep.iTablefilterColIndex2 = 4
            rep.iTablefilterLabelIndex2 = ""
            Res = rep.GeneraReporte
            Try
                ' The area value from the settings row goes into the name, so each area writes its
                ' own blob. An exception here sets ReturnValue to "Error." and leaves Main.
                enviaHTML("WR_FLUJO_VENTASXCONC" & t.Rows(0)("areadenegocio") & ".html", Res)
            Catch ex As Exception
                ReturnValue = "Error."
                log("Error: " & ex.ToString)
                Exit Sub
            End Try
            ReturnValue = "Ok."
            log("Terminado!!!")
            Return
        End If

    End Sub
    Sub enviaHTML(ByVal strName As String, ByVal strHTML As String)
        Dim sResultado As String
        sResultado = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Ventas por concepto de pago")
        log("SetBlob: " & sResultado)
    End Sub
    Sub log(ByVal sData As String)
        Dim strF As String = ""
        sData &= vbNewLine
        ' Builds AppPath\Temp\WR_flujo followed by the current date as yyyyMMdd, so a new file
        ' starts each calendar day.
        strF = String.Format("{0}\Temp\WR_flujo{1:yyyyMMdd}.txt", AppPath, Now())
        Try
            ' Write failures are swallowed so that the console line below is still written.
            File.AppendAllText(strF, DateAndTime.Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(DateAndTime.Now.ToString & " --- " & sData)
    End Sub
    ''' <summary>
    ''' Builds a header row of quoted column names followed by one bracketed row per record. For two
    ''' rows EFE 120.5 and CXC 0 this gives "([['Concepto','Total'],['EFE',120.5]," then a newline,
    ''' "['CXC',0]" then a newline, then "]);".
    ''' </summary>
    Function txtData(ByVal rstDatos As DataTable) As String
        Dim strRegresa As String = "(["
        Dim i As Integer = 0
        Dim c As Integer = 0
        Dim r As Integer = 0
        Dim renglon As String

        strRegresa = strRegresa & "["

        For Each col As DataColumn In rstDatos.Columns
            c = c + 1
            strRegresa = strRegresa & "'" & col.ColumnName & "'"
            If c < rstDatos.Columns.Count Then
                strRegresa = strRegresa & ","
            End If
        Next
        strRegresa = strRegresa & "],"

        For Each row As DataRow In rstDatos.Rows
            r = r + 1
            renglon = "["
            i = 0
            For Each col As DataColumn In rstDatos.Columns
                i = i + 1
                If i = 1 Then
                    renglon = renglon & "["
                End If
                ' Double, Decimal and Int32 values are written unquoted. Every other type is
                ' quoted, with its single quotes escaped.
                If col.DataType.ToString <> "System.Double" And col.DataType.ToString <> "System.Decimal" And col.DataType.ToString <> "System.Int32" Then
                    If col.DataType.ToString = "System.DateTime" Then
                        ' Keeps the first ten characters of the date's string form, so the result
                        ' depends on the current culture's date format.
                        renglon = renglon & "'" & Replace(row(col.ColumnName).ToString, "'", "\'").Substring(0, 10) & "'"
                    Else
                        If row(col.ColumnName).ToString <> "" Then
                            renglon = renglon & "'" & Replace(row(col.ColumnName).ToString, "'", "\'") & "'"
                        Else
                            renglon = renglon & "'" & row(col.ColumnName).ToString & "'"
                        End If

                    End If
                Else
                    renglon = renglon & row(col.ColumnName).ToString
                End If
                If i < rstDatos.Columns.Count Then
                    renglon = renglon & ","
                End If
            Next
            renglon = renglon & "]"
            If r < rstDatos.Rows.Count Then
                renglon = renglon & ","
            End If
            ' Substring(1) drops the "[" set at 163, because 168 already opened the row's bracket.
            strRegresa = strRegresa & renglon.Substring(1) & vbNewLine
        Next
        strRegresa = strRegresa & "]);"
        Return strRegresa
    End Function

End Class
