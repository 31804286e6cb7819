''' <summary>
''' Builds a web report of outstanding collection balances per client, together with each client's
''' salesperson, collector and zone, and publishes it as an HTML blob. ConnectionString must be set
''' before Main is called, and AppPath must be set for file logging. Main reads the configuration
''' row from cfd_datos and authenticates the cloud helper with that row's credentials. It then runs
''' the grouped query and turns the result into an array literal through txtData. A cReporte is
''' configured with a total stat, a pie chart and a filterable table, and its generated HTML goes to
''' enviaHTML. ReturnValue records the outcome, and log echoes each step to a daily file and to the
''' console.
''' </summary>
Public Class MainClass

    Public ConnectionString As String

    Public sql As New SQLCloudV24.SQLServerTools

    Public ReturnValue As String = ""
    Public AppPath As String = ""
    Public sq As New SQLCloudV24.SQLCloud

    ''' <summary>
    ''' Row 0 of this table supplies the credentials and the areadenegocio suffix of the blob name,
    ''' so it is read again at the very end of Main.
    ''' </summary>
    Public t As DataTable
    Public Sub Main()

        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

        ' Without a configuration row there are no credentials, so Main stops here without logging
        ' and leaves ReturnValue unchanged. The unauthorized return below also leaves ReturnValue
        ' unchanged.
        If t.Rows.Count = 0 Then
            Return
        End If
        sq.StartSQLCloud(t.Rows(0).Item("usuarioAzure"), t.Rows(0).Item("passwordazure"))
        log("Autorizado: " & sq.authorizedAccess)

        If Not sq.authorizedAccess Then Return

        ' The econfig query further down is the only one that passes no connection string, and it
        ' runs after this call.
        sql.SetConnection(ConnectionString)


        Dim sSQL As String = ""
        sSQL &= "SELECT "
        sSQL &= "cobranza.cliente, "
        sSQL &= "clients.nombre, "
        ' Each document's balance is converted by its exchange rate before summing. For example,
        ' saldo 100 at tip_cam 17.5 adds 1750 to that client's total.
        sSQL &= "SUM( cobranza.saldo * cobranza.tip_cam ) AS 'Saldo', "
        sSQL &= "vends.vend AS Vendedor, "
        sSQL &= "cobrad.cobrador AS Cobrador, "
        sSQL &= "zonas.descrip AS Zona "
        sSQL &= "FROM cobranza "
        sSQL &= "INNER JOIN clients ON clients.cliente = cobranza.cliente "
        sSQL &= "INNER JOIN zonas ON clients.zona = zonas.zona "
        sSQL &= "INNER JOIN vends On vends.vend = clients.vend "
        sSQL &= "INNER JOIN cobrad ON cobrad.cobrador = clients.cobrador "
        sSQL &= "WHERE cobranza.cobranza > 0 "
        sSQL &= "GROUP BY cobranza.cliente, clients.nombre, vends.vend, cobrad.cobrador, zonas.descrip "
        ' Saldo sorts ascending. Desc applies only to cobranza.cliente.
        sSQL &= "ORDER By Saldo, cobranza.cliente Desc"

        Dim rst As Object = sql.SQLTable("" & sSQL, ConnectionString)
        If rst.Rows.Count = 0 Then
            ReturnValue = "Sin datos."
            log("Sin datos")
            Exit Sub
        End If

        ' The column order here fixes the indexes used by the stats, chart and filters below: 0
        ' cliente, 1 nombre, 2 Saldo, 3 Vendedor, 4 Cobrador, 5 Zona.
        Dim data = txtData(rst)

        Dim ss As String

        Dim rpt As New cReporte

        ' Compute yields DBNull when no Saldo value is present, which is why the else branch shows
        ' a literal zero. C2 formats with the current culture's currency settings.
        Dim v = rst.Compute("SUM(Saldo)", String.Empty)

        If Not v.Equals(DBNull.Value) Then
            rpt.AddStat("Saldo", Decimal.Parse(v).ToString("C2"), "")
        Else
            rpt.AddStat("Saldo", "$0.00", "")
        End If

        rpt.StatsResponsive = True
        Dim Relations As List(Of Object) = New List(Of Object)
        Relations.AddRange(New Object() {0, "StatValue", "currencyFormatter", "Direct", 2})
        rpt.StatsRelations.Add(Relations)

        Dim aux As List(Of String) = New List(Of String)
        aux.Add("text-right")
        ' Index 2 is Saldo, so only that table column is right-aligned and currency-formatted.
        rpt.tableProperties.Add(2, aux)
        rpt.tableFormat.Add(2, "currencyFormatter")

        Dim rstEmpresa = sql.SQLTable("SELECT * FROM econfig")
        If rstEmpresa.Rows.Count = 0 Then
            rpt.Titulo = "FenriBex POS 20"
        Else
            rpt.Titulo = rstEmpresa.Rows(0)("empresa")
        End If
        rpt.Titulo2 = "Cobranza por vendedor "
        rpt.sDivEnc = ""
        rpt.iDivEncAncho = 0
        rpt.sDivPie = ""
        rpt.iDivPieAncho = 0
        rpt.txtDatos = data

        rpt.bChart = True
        rpt.bIs3D = True
        rpt.iChartAnchoDiv = 360
        rpt.iChartAncho = 350
        rpt.iChartAlto = 350
        rpt.sType = "PieChart"
        rpt.sLegend = "none"
        ' Columns 1 and 2 are nombre and Saldo.
        rpt.iChartColX = "1,2"
        rpt.bChartFilter1 = True
        rpt.iChartfilterColIndex1 = 2
        rpt.iChartfilterLabelIndex1 = "Saldo:"
        rpt.bChartFilter2 = False
        rpt.iChartfilterColIndex2 = 1
        rpt.iChartfilterLabelIndex2 = ""

        rpt.bTable = True
        rpt.iTableAncho = 600
        rpt.bTableFilter1 = True
        rpt.bTableAllowMultiple1 = True
        rpt.iTablefilterColIndex1 = 1
        rpt.iTablefilterLabelIndex1 = "Cliente:"
        rpt.bTableFilter2 = True
        rpt.bTableAllowMultiple2 = True
        rpt.iTablefilterColIndex2 = 2
        rpt.iTablefilterLabelIndex2 = "Saldo:"
        rpt.bTableFilter3 = True
        rpt.bTableAllowMultiple3 = True
        rpt.iTablefilterColIndex3 = 3
        rpt.iTablefilterLabelIndex3 = "Vendedor:"
        rpt.bTableFilter4 = True
        rpt.bTableAllowMultiple4 = True
        rpt.iTablefilterColIndex4 = 4
        rpt.iTablefilterLabelIndex4 = "Cobrador:"
        rpt.bTableFilter5 = True
        rpt.bTableAllowMultiple5 = True
        rpt.iTablefilterColIndex5 = 5
        rpt.iTablefilterLabelIndex5 = "Zona:"


        ss = rpt.GeneraReporte

        Try
            ' The business-area suffix from the configuration row makes the blob name distinct per
            ' area. Any exception raised while publishing ends Main with ReturnValue set to Error.
            enviaHTML("WR_COBRANZA_COBRANZAXVEND" & t.Rows(0)("areadenegocio") & ".html", ss)
        Catch ex As Exception
            ReturnValue = "Error."
            log("Error: " & ex.ToString)
            Exit Sub

        End Try

        ReturnValue = "Ok."
        log("Terminado!!!")

    End Sub


    Public Sub enviaHTML(strName As String, strHTML As String)

        'publica reporte web
        Dim s = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Cobranza por vendedor")
        log("SetBlob: " & s)


    End Sub

    Public Sub log(sData As String)

        sData &= vbCrLf

        ' The yyyyMMdd stamp gives one log file per day under AppPath\Temp.
        Dim sFile As String = String.Format("{0}\Temp\WR_CobranzaVendedor{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            System.IO.File.AppendAllText(sFile, Now.ToString + " --- " + sData)
        Catch

        End Try

        Console.Write(Now.ToString + " --- " + sData)
    End Sub

    ''' <summary>
    ''' Produces text of the form ([[header],[row],...]); with column names first, then one
    ''' bracketed line per row. Every row except the last ends in a comma.
    ''' </summary>
    Function txtData(ByVal rstDatos As DataTable) As String
        Dim i As Integer
        Dim x As Integer
        Dim sData As String

        txtData = "(["
        txtData &= "["
        i = 0
        For Each column As DataColumn In rstDatos.Columns
            i = i + 1
            txtData = txtData & "'" & column.ColumnName & "'"
            If i < rstDatos.Columns.Count Then txtData = txtData & ","
        Next
        txtData = txtData & "],"

        x = 0
        For Each row As DataRow In rstDatos.Rows
            x = x + 1

            sData = "["
            i = 0 'ubicacion de campo
            For Each column As DataColumn In rstDatos.Columns
                i = i + 1
                If i = 1 Then sData &= "["
                ' Double and Decimal values are written bare. Every other type is written inside
                ' single quotes.
                If Not column.DataType.ToString = "System.Double" And Not column.DataType.ToString = "System.Decimal" And Not column.DataType.ToString = "System.Integer" Then
                    If column.DataType.ToString = "System.DateTime" Then
                        ' Only the first 10 characters of the culture-formatted date-time are
                        ' kept.
                        sData = sData & "'" & Replace(row.Item(column.ColumnName).ToString, "'", "\'").Substring(0, 10) & "'"
                    Else
                        If Not row.Item(column.ColumnName).ToString = "" Then
                            ' \, single quotes and line breaks are escaped because each value
                            ' sits inside a single-quoted literal.
                            sData = sData & "'" & Replace(Replace(Replace(Replace(row.Item(column.ColumnName).ToString, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "'"
                        Else
                            sData = sData & "'" & row.Item(column.ColumnName).ToString & "'"
                        End If
                    End If
                Else
                    sData = sData & row.Item(column.ColumnName).ToString
                End If
                If i < rstDatos.Columns.Count Then sData = sData & ","
            Next
            sData = sData & "]"
            If x < rstDatos.Rows.Count Then sData = sData & ","
            ' sData began with [ and gained a second [ at the first column, so Substring(1) drops
            ' one. For example, a row with nombre Ana and Saldo 5.5 becomes ['Ana',5.5], on its
            ' own line.
            txtData = txtData & sData.Substring(1) & vbCrLf
        Next
        ' Closes the outer array opened at the start.
        txtData = txtData & "]);"
        Return txtData
    End Function

End Class
