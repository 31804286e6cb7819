' Builds a "sales by client type" report and uploads it as an HTML page. Main reads cloud
' credentials from the first row of cfd_datos and stops unless the cloud client reports authorized
' access. It then aggregates completed, unclosed sales documents, turns the result into an array
' literal with txtData, configures a cReporte with stats, chart and table filters, and sends the
' generated HTML through enviaHTML. ConnectionString and AppPath are read but never assigned here.
' ReturnValue ends as "Sin datos.", "Error." or "Ok.", and stays "" on the two earliest exits.
Imports SQLCloudV24
Imports System.IO
Public Class MainClass
    Public ConnectionString As String
    Public sql As New SQLServerTools
    Public ReturnValue As String = ""
    Public AppPath As String = ""

    Public sq As New SQLCloud

    Public t As DataTable
    Sub Main()
        ' The first row of cfd_datos supplies the cloud user, the password and the business area
        ' used in the uploaded file name; an empty table ends Main silently.
        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If t.Rows.Count = 0 Then
            Exit Sub
        End If

        sq.StartSQLCloud(t.Rows(0).Item("usuarioAzure"), t.Rows(0).Item("passwordazure"))
        log("Autorizado: " & sq.authorizedAccess())
        ' Unauthorized access ends Main without setting ReturnValue.
        If sq.authorizedAccess() = False Then
            Exit Sub
        End If

        ' Set before the econfig query below, which is the only SQLTable call that passes no
        ' connection string.
        sql.SetConnection(ConnectionString)

        Dim sSql As String = ""
        sSql = sSql & ""
        sSql = sSql & " SELECT "
        sSql = sSql & " ventas.vend as 'Vendedor', "
        sSql = sSql & " clients.tipo, "
        sSql = sSql & " clients.nombre As 'Nombre', "
        sSql = sSql & " SUM( partvta.cantidad ) AS cantvend, "

        ' Per line: precio × (cantidad − a01) × (1 − descuento/100) × tipo_cam, e.g. 100 × (5 − 1)
        ' × 0.9 × 1 = 360; with impuesto 16, Impuesto is 57.6 and Total is 417.6. cantvend sums
        ' the full cantidad, without subtracting a01.
        sSql = sSql & " SUM((partvta.precio *(partvta.cantidad - partvta.a01)* (1 - (partvta.descuento / 100)) * ventas.tipo_cam)) As 'Importe', "
        sSql = sSql & " SUM((partvta.precio *(partvta.cantidad - partvta.a01)* (1 - (partvta.descuento / 100)) * ventas.tipo_cam) * (partvta.impuesto / 100) ) As 'Impuesto', "
        sSql = sSql & " SUM((partvta.precio *(partvta.cantidad - partvta.a01)* (1 - (partvta.descuento / 100)) * ventas.tipo_cam) * (1 + (partvta.impuesto / 100) )) As 'Total' "
        ' The inner joins to clients, tipos and vends keep only sales whose client, client type
        ' and seller all have matching rows.
        sSql = sSql & " FROM ((partvta LEFT JOIN ventas ON ventas.venta = partvta.venta) INNER JOIN clients ON ventas.cliente = clients.cliente) INNER JOIN tipos ON clients.tipo = tipos.tipo INNER JOIN vends ON vends.vend = ventas.vend "
        sSql = sSql & " WHERE ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' Or ventas.tipo_doc = 'DV' Or ventas.tipo_doc = 'DEV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0 "
        ' Each output row is one client and seller pair. The resulting column positions are
        ' Vendedor 0, tipo 1, Nombre 2, cantvend 3, Importe 4, Impuesto 5 and Total 6, and the
        ' indices set on oRep below follow this order.
        sSql = sSql & " GROUP BY clients.tipo, ventas.cliente, tipos.descrip, clients.nombre, ventas.cliente, ventas.vend, vends.nombre "
        sSql = sSql & " ORDER BY clients.tipo, clients.nombre "

        ' rs is declared as Object, so Rows and Compute below are late-bound.
        Dim rs As Object = sql.SQLTable("" & sSql & "", ConnectionString)
        If rs.Rows.Count = 0 Then
            Me.ReturnValue = "Sin datos."
            log("Sin datos")
            Exit Sub
        End If

        Dim txtDatos = txtData(rs)
        Dim oRep As New cReporte
        Dim rs2 = sql.SQLTable("SELECT * FROM econfig")
        ' Without an econfig row, a fixed title is used instead of the company name.
        If rs2.Rows.Count = 0 Then
            oRep.Titulo = "FenriBex POS 20"
        Else
            oRep.Titulo = rs2.Rows(0).Item("empresa")
        End If
        oRep.Titulo2 = "Ventas por tipo de cliente"

        ' Compute returns DBNull when there is nothing to sum. Otherwise the value is parsed back
        ' from its string and formatted as currency in the current culture.
        Dim totalVentas = rs.Compute("SUM(Total)", String.Empty)
        If totalVentas.Equals(DBNull.Value) = False Then
            oRep.AddStat("Ventas", Decimal.Parse(totalVentas).ToString("C2"), "Total $")
        Else
            oRep.AddStat("Ventas", "$0.00", "Total $")
        End If

        Dim totalUnidades = rs.Compute("SUM(cantvend)", String.Empty)
        If totalUnidades.Equals(DBNull.Value) = False Then
            oRep.AddStat("Ventas", totalUnidades.ToString, "Unidades")
        Else
            oRep.AddStat("Ventas", "0", "Unidades")
        End If

        oRep.StatsResponsive = True
        Dim fila0 As New List(Of Object)
        ' The leading 0 and 1 follow the order of the AddStat calls above; the trailing 6 and 3
        ' equal the column positions of Total and cantvend.
        fila0.AddRange(New Object() {0, "StatValue", "currencyFormatter", "Direct", 6})
        oRep.StatsRelations.Add(fila0)


        Dim fila1 As New List(Of Object)
        fila1.AddRange(New Object() {1, "StatValue", "numberFormatter", "Direct", 3})
        oRep.StatsRelations.Add(fila1)

        Dim stylesA = New List(Of String)
        stylesA.Add("text-right")
        ' Keys 3, 4 and 5 are the positions of cantvend, Importe and Impuesto.
        oRep.tableProperties.Add(3, stylesA)

        Dim stylesB = New List(Of String)
        stylesB.Add("text-right")
        oRep.tableProperties.Add(4, stylesB)

        Dim stylesC = New List(Of String)
        stylesC.Add("text-right")
        oRep.tableProperties.Add(5, stylesC)

        oRep.tableFormat.Add(4, "currencyFormatter")
        oRep.tableFormat.Add(5, "currencyFormatter")

        oRep.sDivEnc = ""
        oRep.iDivEncAncho = 0

        oRep.sDivPie = ""
        oRep.iDivPieAncho = 0

        oRep.txtDatos = txtDatos
        oRep.bChart = True
        '3d
        oRep.bIs3D = True

        oRep.iChartAnchoDiv = 360
        oRep.iChartAncho = 350
        oRep.iChartAlto = 350
        oRep.sType = "PieChart"
        oRep.sLegend = "none"

        ' Positions 2 and 6 are Nombre and Total.
        oRep.iChartColX = "2,6"

        'filtro 1
        oRep.bChartFilter1 = True
        oRep.iChartfilterColIndex1 = 4
        oRep.iChartfilterLabelIndex1 = "Importe:"

        'filtro 2
        oRep.bChartFilter2 = False
        oRep.iChartfilterColIndex2 = 2
        oRep.iChartfilterLabelIndex2 = ""

        oRep.bTable = True
        oRep.iTableAncho = 600

        oRep.bTableFilter1 = True
        oRep.bTableAllowMultiple1 = True
        ' The table filters use positions 1, 2 and 0, which are the client type, client name and
        ' seller.
        oRep.iTablefilterColIndex1 = 1
        oRep.iTablefilterLabelIndex1 = "Tipo de Cliente:"

        oRep.bTableFilter2 = True
        oRep.bTableAllowMultiple2 = True
        oRep.iTablefilterColIndex2 = 2
        oRep.iTablefilterLabelIndex2 = "Cliente:"

        oRep.bTableFilter3 = True
        oRep.bTableAllowMultiple3 = True
        oRep.iTablefilterColIndex3 = 0
        oRep.iTablefilterLabelIndex3 = "Vendedor:"

        oRep.bTableFilter4 = False
        oRep.bTableAllowMultiple4 = True
        oRep.iTablefilterColIndex4 = 7
        oRep.iTablefilterLabelIndex4 = "Moneda:"

        oRep.bTableFilter5 = False
        oRep.bTableAllowMultiple5 = True
        oRep.iTablefilterColIndex5 = 7
        oRep.iTablefilterLabelIndex5 = "Cobrador:"

        Dim _Html = oRep.GeneraReporte
        Try
            ' Only the upload is inside this Try; an exception anywhere earlier in Main propagates
            ' to the caller.
            enviaHTML("WR_VENTAS_VENTASXTIPOCLIENTE" & t.Rows(0).Item("areadenegocio") & ".html", _Html)
        Catch ex As Exception
            ReturnValue = "Error."
            log("Error: " & ex.ToString())
            Exit Sub
        End Try

        ReturnValue = "Ok."
        log("Terminado!!!")

    End Sub
    Sub enviaHTML(strName As String, strHTML As String)
        ' Concatenating with "" turns a Nothing argument into an empty string.
        Dim sRes = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Ventas por tipo de cliente")
        log("SetBlob: " & sRes)
    End Sub
    Sub log(sData As String)
        sData = sData & vbCrLf
        ' One log file per day under AppPath\Temp, named with the current date as yyyyMMdd.
        Dim sFilename As Object = String.Format("{0}\Temp\WR_Ventasxtipocliente{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            System.IO.File.AppendAllText(sFilename, Now.ToString & " --- " & sData)
        Catch

        End Try
        ' The console copy is written even when the file append failed and was ignored.
        Console.Write(Now.ToString & " --- " & sData)
    End Sub
    ''' <summary>
    ''' Returns "([" + header row + data rows + "]);". For one row with columns a and b it gives
    ''' ([['a','b'],[1,'x'] followed by CRLF and then ]);. Every row except the last ends with a
    ''' comma.
    ''' </summary>
    Function txtData(rstDatos As DataTable) As String

        Dim Contador = 0
        Dim txt As String = "(["

        txt = txt & "["
        For Each c As DataColumn In rstDatos.Columns
            Contador = Contador + 1
            txt = txt & "'" & c.ColumnName & "'"
            If Contador < rstDatos.Columns.Count Then
                txt = txt & ","
            End If
        Next
        txt = txt & "],"
        Contador = 0
        For Each r As DataRow In rstDatos.Rows
            Contador = Contador + 1
            Dim fila As String = "["
            Dim Contador2 As Integer = 0
            For Each c As DataColumn In rstDatos.Columns
                Contador2 = Contador2 + 1
                If Contador2 = 1 Then
                    fila = fila & "["
                End If
                ' Types outside this list are written quoted, with \, single quotes and line
                ' breaks escaped.
                ' Types in the list are written bare, as numbers.
                If c.DataType.ToString <> "System.Double" And c.DataType.ToString <> "System.Decimal" And c.DataType.ToString <> "System.Int32" Then
                    If c.DataType.ToString = "System.DateTime" Then
                        ' Keeps the first ten characters of the value's ToString; a shorter string
                        ' makes Substring throw.
                        fila = fila & "'" & Replace(r(c.ColumnName).ToString, "'", "\'").Substring(0, 10) & "'"
                    Else
                        If r(c.ColumnName).ToString <> "" Then
                            ' Backslashes are escaped first, so the backslashes added for quotes
                            ' and line breaks are not doubled.
                            fila = fila & "'" & Replace(Replace(Replace(Replace(r(c.ColumnName).ToString, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "'"
                        Else
                            ' An empty value is written as '' because there is nothing to escape.
                            fila = fila & "'" & r(c.ColumnName).ToString & "'"
                        End If
                    End If
                Else
                    fila = fila & r(c.ColumnName).ToString
                End If
                If Contador2 < rstDatos.Columns.Count Then
                    fila = fila & ","
                End If
            Next
            fila = fila & "]"
            If Contador < rstDatos.Rows.Count Then
                fila = fila & ","
            End If
            ' The first column added a second "[", and Substring(1) drops the row's leading "[",
            ' so each row carries exactly one opening bracket.
            txt = txt & fila.Substring(1) & vbCrLf
        Next
        txt = txt & "]);"

        Return txt
    End Function

End Class
