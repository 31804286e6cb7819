' Builds a client catalog report as HTML and stores it as a cloud blob, using the first row of
' cfd_datos for the cloud login and for part of the blob name. Main reads that row, stops unless
' SQLCloud grants access, queries clients joined to their zone, type, seller and collector, and
' turns the result into array text with txtData. It then fills a cReporte with that text and
' display settings, renders the HTML and uploads it through enviaHTML. ConnectionString and
' AppPath must be set before Main runs, and ReturnValue holds "Sin datos.", "Error." or "Ok." for
' the caller when those outcomes are reached.
Imports SQLCloudV24

Public Class MainClass

#Region "Inicializacion y variables"
    'Parámetros SQL
    Public ConnectionString As String

    'App
    Public sql As New SQLCloudV24.SQLServerTools
    Public ReturnValue As String = ""
    Public AppPath As String = ""

    Public sq As New SQLCloudV24.SQLCloud
    ''' <summary>
    ''' Holds the cfd_datos result, which is read again after the report is rendered to build the
    ''' blob name.
    ''' </summary>
    Public t As DataTable
#End Region

    Public Sub Main()

        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If t.Rows.Count = 0 Then
            Return
            'Sin datos
        End If

        sq.StartSQLCloud(t.Rows(0)("usuarioAzure"), t.Rows(0)("passwordazure"))
        log("Autorizado: " & sq.authorizedAccess)
        ' Without authorized access, Main returns before any report query and leaves ReturnValue
        ' unchanged.
        If Not sq.authorizedAccess Then Return

        sql.SetConnection(ConnectionString)

        'SQL PARA EL REPORTE
        Dim total, sel As Object, subsql As String
        subsql = ""
        subsql &= ""
        subsql &= "SELECT "
        subsql &= "clients.cliente as 'Cliente', "
        subsql &= "clients.RFC as 'RFC', "
        subsql &= "clients.nombre as 'Nombre', "
        subsql &= "clients.telefono as 'Telefono', "

        subsql &= "zonas.descrip AS Zona, "
        subsql &= "tipos.descrip AS 'T. de Cliente', "
        subsql &= "vends.nombre AS Vendedor, "
        subsql &= "cobrad.nombre AS Cobrador "

        subsql &= "FROM clients " &
                  "INNER JOIN zonas ON clients.zona = zonas.zona " &
                  "INNER JOIN tipos On clients.tipo = tipos.tipo " &
                  "INNER JOIN vends On vends.vend = clients.vend " &
                  "INNER JOIN cobrad ON cobrad.cobrador = clients.cobrador  "

        subsql &= "WHERE clients.cliente <> 'SYS' "

        subsql &= "ORDER BY clients.cliente "

        ' sel is declared As Object, so Rows and Compute on it are resolved late, at run time.
        sel = sql.SQLTable("" & subsql, ConnectionString)
        If sel.Rows.Count = 0 Then
            ReturnValue = "Sin datos."
            log("Sin datos")
            Return
        End If

        Dim sdata As String = txtData(sel)

        Dim reporte As New cReporte


        ' This is the only query here that passes no connection string, so it has to come after
        ' SetConnection.
        Dim t3 As DataTable = sql.SQLTable("SELECT * FROM econfig")
        If t3.Rows.Count = 0 Then
            reporte.Titulo = "FenriBex POS 20"
        Else
            reporte.Titulo = t3.Rows(0)("empresa")
        End If
        reporte.Titulo2 = "Catalogo general de Clientes "
        ' Compute counts the non-null Cliente values in the result, and a DBNull result falls back
        ' to a count of "0".
        total = sel.Compute("COUNT(Cliente)", String.Empty)
        If Not total.Equals(DBNull.Value) Then
            reporte.AddStat("Clientes", total.ToString, "")
        Else
            reporte.AddStat("Clientes", "0", "")
        End If
        reporte.sDivEnc = ""
        reporte.iDivEncAncho = 0
        reporte.sDivPie = ""
        reporte.iDivPieAncho = 0
        reporte.txtDatos = sdata
        reporte.bChart = False
        reporte.bIs3D = True
        reporte.iChartAnchoDiv = 360
        reporte.iChartAncho = 350
        reporte.iChartAlto = 350
        reporte.sType = "PieChart"
        reporte.sLegend = "none"
        reporte.iChartColX = "0,1"
        reporte.bChartFilter1 = False
        reporte.iChartfilterColIndex1 = 1
        reporte.iChartfilterLabelIndex1 = "Existencia:"
        reporte.bChartFilter2 = False
        reporte.iChartfilterColIndex2 = 1
        reporte.iChartfilterLabelIndex2 = ""

        reporte.bTable = True
        reporte.iTableAncho = 600
        reporte.bTableFilter1 = True
        reporte.bTableAllowMultiple1 = True
        ' Filter column indexes follow the SELECT order, where Cliente is 0, RFC 1, Nombre 2,
        ' Telefono 3, Zona 4, T. de Cliente 5, Vendedor 6 and Cobrador 7.
        reporte.iTablefilterColIndex1 = 0
        reporte.iTablefilterLabelIndex1 = "Cliente:"
        reporte.bTableFilter2 = True
        reporte.bTableAllowMultiple2 = True
        reporte.iTablefilterColIndex2 = 4
        reporte.iTablefilterLabelIndex2 = "Zona   :"
        reporte.bTableFilter3 = True
        reporte.bTableAllowMultiple3 = True
        reporte.iTablefilterColIndex3 = 5
        reporte.iTablefilterLabelIndex3 = "Tipo   :"
        reporte.bTableFilter4 = True
        reporte.bTableAllowMultiple4 = True
        reporte.iTablefilterColIndex4 = 6
        reporte.iTablefilterLabelIndex4 = "Vendedor:"
        reporte.bTableFilter5 = True
        reporte.bTableAllowMultiple5 = True
        reporte.iTablefilterColIndex5 = 7
        reporte.iTablefilterLabelIndex5 = "Cobrador:"
        Dim shtml As String = reporte.GeneraReporte()
        Try
            ' The blob name adds the business-area value of the config row, so a value of 3 gives
            ' WR_VENTAS_CLIENTES3.html. Any exception is logged in full and sets ReturnValue to
            ' "Error.".
            Call enviaHTML("WR_VENTAS_CLIENTES" & t.Rows(0)("areadenegocio") & ".html", shtml)
        Catch ex As Exception
            ReturnValue = "Error."
            Call log("Error: " & ex.ToString)
            Exit Sub
        End Try

        ReturnValue = "Ok."
        log("Terminado!!!")

    End Sub

    Sub enviaHTML(ByVal strName As String, ByVal strHTML As String)
        Dim rta As String

        ' The "" & prefixes turn both arguments into strings, and the returned text is only
        ' logged.
        rta = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Catálogo de clientes")

        Call log("SetBlob: " & rta)
    End Sub

    Sub log(ByVal sData As String)
        sData &= vbNewLine
        ' One log file per day under AppPath\Temp, named with the current date such as
        ' WR_Ventas20240115.txt.
        Dim strPath As Object = $"{AppPath}\Temp\WR_Ventas{Now:yyyyMMdd}.txt"
        Try
            IO.File.AppendAllText(strPath, Now.ToString & " --- " & sData)
        Catch
        End Try
        System.Console.Write(Now.ToString & " --- " & sData)
    End Sub

    Function txtData(ByVal rstDatos As DataTable) As String
        Dim sdata As String
        Dim sRow As String, iNCell As Integer, iRow As Integer
        ' Builds a nested array literal wrapped in "(" and ");". The first inner array holds the
        ' quoted column names, and each data row follows it on its own line.
        sdata = "(["
        sdata &= "["
        iNCell = 0
        For Each ocol As DataColumn In rstDatos.Columns
            iNCell += 1
            sdata &= "'" & ocol.ColumnName & "'"
            If iNCell < rstDatos.Columns.Count Then
                sdata &= ","
            End If
        Next
        sdata &= "],"
        iRow = 0
        For Each dRow As DataRow In rstDatos.Rows
            iRow += 1
            sRow = "["
            iNCell = 0
            For Each ocol As DataColumn In rstDatos.Columns
                iNCell += 1
                ' On the first cell this makes sRow start with "[[". The Substring(1) below drops
                ' one bracket, so each row ends up as a single bracketed array.
                If iNCell = 1 Then sRow &= "["
                If ocol.DataType.ToString = "System.Double" Or ocol.DataType.ToString = "System.Decimal" Or ocol.DataType.ToString = "System.Integer" Then
                    sRow &= dRow(ocol.ColumnName).ToString
                Else

                    If ocol.DataType.ToString = "System.DateTime" Then
                        ' Only the first ten characters of the date's text form are kept.
                        sRow &= "'" & Replace(dRow(ocol.ColumnName).ToString, "'", "\'").Substring(0, 10) & "'"
                    Else
                        If dRow(ocol.ColumnName).ToString <> "" Then
                            ' Backslashes are escaped first so the backslashes added for quotes,
                            ' CR and LF are not doubled. For example, O'Neil becomes 'O\'Neil'.
                            sRow &= "'" & Replace(Replace(Replace(Replace(dRow(ocol.ColumnName).ToString, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "'"
                        Else
                            sRow &= "'" & dRow(ocol.ColumnName).ToString & "'"
                        End If
                    End If

                End If
                If iNCell < rstDatos.Columns.Count Then
                    sRow &= ","
                End If
            Next
            sRow &= "]"
            ' The last row gets no trailing comma. With two columns and one row, the result is
            ' "([['Cliente','Nombre'],['A1','Ana']" plus a newline and "]);".
            If iRow < rstDatos.Rows.Count Then
                sRow &= ","
            End If
            sdata &= sRow.Substring(1) & vbNewLine
        Next
        sdata &= "]);"
        Return sdata
    End Function

End Class
