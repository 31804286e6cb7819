' Builds a purchases-by-month report for the current year and uploads it as HTML. Main reads
' settings from cfd_datos, starts sq with the first row's credentials and stops unless access is
' authorized. It then totals completed purchases per month and turns the result into an array
' literal with txtData. It sets up a cReporte with a title, summary stats, pie chart and table
' settings, and passes the generated HTML to enviaHTML. ConnectionString and AppPath must be set
' before Main runs, because the queries and the log path depend on them.
Imports SQLCloudV24

Public Class MainClass
    Public ConnectionString As String
    Public sql As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' Ends as "Sin datos.", "Ok." or "Error." and stays empty when Main exits early for missing
    ''' settings or denied access.
    ''' </summary>
    Public ReturnValue As String = ""
    Public AppPath As String = ""
    Public sq As New SQLCloudV24.SQLCloud
    Public t As DataTable
    Public Sub Main()
        ' Only the first row of cfd_datos is read, here for credentials and later for the upload
        ' name. An empty table ends Main with ReturnValue still empty.
        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If t.Rows.Count = 0 Then Exit Sub

        sq.StartSQLCloud(t.Rows(0)("usuarioAzure"), t.Rows(0)("passwordazure"))
        log("Autorizado: " & sq.authorizedAccess)
        If sq.authorizedAccess = False Then Exit Sub

        sql.SetConnection(ConnectionString)
        ' SET LANGUAGE changes the month names DATENAME returns in that session, and those names
        ' feed the Mes labels below.
        sql.Execute("Set language 'spanish'; ")

        Dim sSQL As String
        Dim oResult As Object
        Dim iTotal As Object
        Dim rstDatos As DataTable
        Dim sHTML As String

        sSQL = ""
        ' Groups this year's purchases with estado 'CO' and tipo_doc 'COM' by a label made of the
        ' month number and the first three letters of the month name. For example, two March rows
        ' of 100+16 and 50+8 give a Total of 174.
        sSQL += "SELECT "
        sSQL += "CONCAT(MONTH(f_emision),' ',LEFT(DATENAME(MONTH,f_emision),3)) AS 'Mes', "
        sSQL += "ROUND(SUM(importe + impuesto),2) AS 'Total', "
        sSQL += "ROUND(SUM(costo), 2) As 'Costo' "
        sSQL += "FROM compras "
        sSQL += "WHERE YEAR(f_emision) =  YEAR(GETDATE()) "
        sSQL += "AND compras.estado = 'CO' AND compras.tipo_doc = 'COM' "
        sSQL += "GROUP BY CONCAT(MONTH(f_emision),' ', LEFT(DATENAME(MONTH,f_emision),3))"
        ' The key is text such as "10 oct", so rows are ordered by the month number instead.
        sSQL += "ORDER BY MIN(MONTH(f_emision))"
        oResult = sql.SQLTable("" & sSQL, ConnectionString)
        If oResult.Rows.Count = 0 Then
            ReturnValue = "Sin datos."
            log("Sin datos")
            Exit Sub
        End If

        Dim strJSON As String = txtData(oResult)
        Dim oRep As New cReporte
        rstDatos = sql.SQLTable("SELECT * FROM econfig")

        If rstDatos.Rows.Count = 0 Then
            oRep.Titulo = "FenriBex POS 20"
        Else
            oRep.Titulo = rstDatos.Rows(0)("empresa")
        End If

        oRep.Titulo2 = "Compras por mes " & DateTime.Now.Year

        ' DataTable.Compute returns DBNull when there is nothing to sum, so a fixed $0.00 stat is
        ' used instead of parsing.
        iTotal = oResult.Compute("SUM(Total)", String.Empty)
        If Not iTotal.Equals(DBNull.Value) Then
            oRep.AddStat("Total $", Decimal.Parse(iTotal).ToString("C2"), "")
        Else
            oRep.AddStat("Total $", "$0.00", "")
        End If
        iTotal = oResult.Compute("SUM(Costo)", String.Empty)
        If Not iTotal.Equals(DBNull.Value) Then
            oRep.AddStat("Costo $", Decimal.Parse(iTotal).ToString("C2"), "")
        Else
            oRep.AddStat("Costo $", "$0.00", "")
        End If

        oRep.StatsResponsive = True

        Dim listStat0 As New List(Of Object)
        listStat0.AddRange(New Object() {0, "StatValue", "currencyFormatter", "Direct", 1})
        oRep.StatsRelations.Add(listStat0)

        Dim listStat1 As New List(Of Object)
        listStat1.AddRange(New Object() {1, "StatValue", "currencyFormatter", "Direct", 2})
        oRep.StatsRelations.Add(listStat1)

        Dim lista1 As New List(Of String)
        lista1.Add("text-right")
        ' Keys 1 and 2 are the positions of Total and Costo in the query result, where Mes is
        ' column 0.
        oRep.tableProperties.Add(1, lista1)

        Dim lista2 As New List(Of String)
        lista2.Add("text-right")
        oRep.tableProperties.Add(2, lista2)

        oRep.tableFormat.Add(1, "currencyFormatter")
        oRep.tableFormat.Add(2, "currencyFormatter")

        oRep.sDivEnc = ""
        oRep.iDivEncAncho = 0

        oRep.sDivPie = ""
        oRep.iDivPieAncho = 0

        oRep.txtDatos = strJSON
        oRep.bChart = True
        oRep.bIs3D = False
        oRep.iChartAnchoDiv = 400
        oRep.iChartAncho = 400
        oRep.iChartAlto = 300
        oRep.sType = "PieChart"
        oRep.sLegend = "none"
        oRep.iChartColX = "0,1"
        oRep.bChartFilter1 = True
        oRep.iChartfilterColIndex1 = 1
        oRep.iChartfilterLabelIndex1 = "Compra:"
        oRep.bChartFilter2 = False
        oRep.iChartfilterColIndex2 = 3
        oRep.iChartfilterLabelIndex2 = "Utilidad:"

        oRep.bTable = True
        oRep.iTableAncho = 350
        oRep.bTableFilter1 = True
        oRep.bTableAllowMultiple1 = True
        oRep.iTablefilterColIndex1 = 0
        oRep.iTablefilterLabelIndex1 = "Mes:"
        oRep.bTableFilter2 = False
        oRep.bTableAllowMultiple2 = True
        oRep.iTablefilterColIndex2 = 4
        oRep.iTablefilterLabelIndex2 = ""

        sHTML = oRep.GeneraReporte

        ' Only the upload is guarded; failures in the queries or in report generation above
        ' propagate to the caller.
        Try
            enviaHTML("WR_COMPRAS_COMPRASXMES" & t.Rows(0)("areadenegocio") & ".html", sHTML)
            ReturnValue = "Ok."
        Catch ex As Exception
            ReturnValue = "Error."
            log("Error: " & ex.ToString)
        End Try

        log("Terminado!!!")


    End Sub
    Public Sub enviaHTML(strName As String, strHTML As String)
        ' The upload's result string is only logged, not checked, so ReturnValue becomes "Ok."
        ' whenever no exception is thrown.
        Dim sResult As String = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Compras por mes")
        log("SetBlob: " & sResult)
    End Sub
    Public Sub log(sData As String)
        sData &= vbCrLf
        ' Gives one log file per day, named by date under AppPath\Temp. A failed file write is
        ' ignored and does not stop the run, and the line still goes to the console.
        Dim logFl As String = String.Format("{0}\Temp\WR_comprasxmes{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            IO.File.AppendAllText(logFl, Now.ToString & " --- " & sData)
        Catch
        End Try

        Console.Write(Now.ToString & " --- " & sData)
    End Sub

    Public Function txtData(rstDatos As DataTable) As String
        Dim i As Integer
        Dim r As Integer
        Dim strJSON As String
        Dim strRow As String
        Dim j As Integer
        Dim cols As DataColumn
        Dim rows As DataRow
        Dim col As DataColumn

        ' Produces a JavaScript-style literal, not strict JSON: strings use single quotes and a
        ' header row of column names comes first. For columns Mes, Total, Costo and one row '3
        ' mar', 174, 90, the result is (['Mes','Total','Costo'],['3 mar',174,90] followed by a
        ' line break and then ]);.
        strJSON = "(["
        strJSON &= "["
        i = 0
        For Each cols In rstDatos.Columns
            i += 1
            strJSON &= "'" & cols.ColumnName & "'"
            If i < rstDatos.Columns.Count Then
                strJSON &= ","
            End If
        Next
        strJSON &= "],"
        r = 0
        For Each rows In rstDatos.Rows
            r += 1
            ' strRow starts with one bracket and gets a second at the first column. Substring(1)
            ' below drops the first, leaving one bracket per row.
            strRow = "["
            j = 0
            For Each col In rstDatos.Columns
                j += 1
                If j = 1 Then
                    strRow &= "["
                End If
                ' Numeric columns are written unquoted; all others are quoted, with embedded
                ' single quotes escaped as \'.
                If col.DataType.ToString <> "System.Double" And col.DataType.ToString <> "System.Decimal" And col.DataType.ToString <> "System.Integer" Then
                    If col.DataType.ToString = "System.DateTime" Then
                        ' Date values keep only the first 10 characters of their text form.
                        strRow &= "'" & Replace(rows(col.ColumnName).ToString, "'", "\'").Substring(0, 10) & "'"
                    Else
                        If rows(col.ColumnName).ToString <> "" Then
                            strRow &= "'" & Replace(rows(col.ColumnName).ToString, "'", "\'") & "'"
                        Else
                            strRow &= "'" & rows(col.ColumnName).ToString & "'"
                        End If
                    End If
                Else
                    strRow &= rows(col.ColumnName).ToString
                End If
                If j < rstDatos.Columns.Count Then
                    strRow &= ","
                End If
            Next
            strRow &= "]"
            ' Every row but the last ends with a comma, so the array has no trailing comma.
            If r < rstDatos.Rows.Count Then
                strRow &= ","
            End If
            strJSON &= strRow.Substring(1) & vbCrLf
        Next
        strJSON &= "]);"
        Return strJSON
    End Function
End Class
