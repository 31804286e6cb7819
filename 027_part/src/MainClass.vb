' Builds an in-stock product catalog report and uploads it as HTML to cloud blob storage. Main
' reads cloud credentials from cfd_datos and stops unless access is authorized. It then queries
' products with stock, turns them into a JavaScript array literal with txtData, configures a
' cReporte, and hands the generated HTML to enviaHTML. ReturnValue holds the outcome text on the
' no-data, upload-error and success paths. log records each step. ConnectionString and AppPath
' must be set before Main runs.
Imports SQLCloudV24
Public Class MainClass
	Public ConnectionString As String
	Public sql As New SQLCloudV24.SQLServerTools
	Public ReturnValue As String = ""
	Public AppPath As String = ""
	Dim sq As New SQLCloudV24.SQLCloud

	Public t As DataTable

	Public Sub Main()
		' Only the first row of cfd_datos is used: its credentials here and its areadenegocio in
		' the upload file name. An empty table ends Main without logging.
		t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
		If t.Rows.Count = 0 Then Exit Sub
		sq.StartSQLCloud(t.Rows(0)("usuarioAzure"), t.Rows(0)("passwordazure"))
		log("Autorizado: " & sq.authorizedAccess)
		If sq.authorizedAccess = False Then Exit Sub
		sql.SetConnection(ConnectionString)
		Dim sSQL As String = ""

		sSQL &= "SELECT  "
		sSQL &= "prods.DESCRIP as 'Descripción', "
		sSQL &= "prods.existencia As 'Cantidad', "
		sSQL &= "prods.linea as 'Linea', "
		sSQL &= "prods.marca as 'Marca' "
		sSQL &= "FROM prods "
		sSQL &= "WHERE articulo <> 'SYS' "
		sSQL &= "AND existencia > 0  "
		sSQL &= "ORDER BY existencia DESC "
		' The aliases become the DataTable column names, which the SUM below and the header row
		' built by txtData depend on.
		Dim DTable As Object = sql.SQLTable("" & sSQL, ConnectionString)
		Dim result As Object
		If DTable.Rows.Count = 0 Then
			returnValue = "Sin datos."
			log("Sin datos")
			Exit Sub
		End If
		Dim sDatos As String = txtData(DTable)

		Dim r As New cReporte
		Dim tEmpresas As DataTable = sql.SQLTable("SELECT * FROM econfig")
		If tEmpresas.Rows.Count = 0 Then
			r.Titulo = "FenriBex POS 20"
		Else
			r.Titulo = tEmpresas.Rows(0)("empresa")
		End If
		r.Titulo2 = "Existencia General de articulos "
		' SUM yields DBNull when there is no value to add, so the stat falls back to "0".
		result = DTable.Compute("SUM(Cantidad)", String.Empty)
		If Not result.Equals(DBNull.Value) Then
			r.addstat("Inventario", result.ToString, "Unidades")
		Else
			r.addstat("Inventario", "0", "Unidades")
		End If


		r.StatsResponsive = True
		Dim statrel As New List(Of Object)
		statrel.AddRange({0, "StatValue",
												"numberFormatter",
												"Direct",
												1})
		r.StatsRelations.Add(statrel)

		Dim columnClasses As New List(Of String)
		columnClasses.Add("text-right")
		' Key 1 is the position of Cantidad in the query's column order.
		r.tableProperties.Add(1, columnClasses)


		r.sDivEnc = ""
		r.iDivEncAncho = 0
		r.sDivPie = ""
		r.iDivPieAncho = 0
		r.txtDatos = sDatos
		r.bChart = False
		r.bIs3D = True
		r.iChartAnchoDiv = 360
		r.iChartAncho = 350
		r.iChartAlto = 350
		r.sType = "PieChart"
		r.sLegend = "none"
		r.iChartColX = "0,1"
		r.bChartFilter1 = True
		r.iChartfilterColIndex1 = 1
		r.iChartfilterLabelIndex1 = "Existencia:"
		r.bChartFilter2 = False
		r.iChartfilterColIndex2 = 1

		r.iChartfilterLabelIndex2 = ""

		r.bTable = True
		r.iTableAncho = 600

		r.bTableFilter1 = True
		r.bTableAllowMultiple1 = True
		' Index 2 is Linea in the query's column order, and index 3 in the second filter is Marca.
		r.iTablefilterColIndex1 = 2
		r.iTablefilterLabelIndex1 = "Línea:"

		r.bTableFilter2 = True
		r.bTableAllowMultiple2 = True
		r.iTablefilterColIndex2 = 3
		r.iTablefilterLabelIndex2 = "Marca:"

		Dim html As String = r.GeneraReporte()
		Try
			' Any exception from the upload is logged and sets "Error." instead of "Ok.".
			enviaHTML("WR_INVENTARIO_CATGRAL" & t.Rows(0)("areadenegocio") & ".html", html)
		Catch ex As Exception
			returnValue = "Error."
			log("Error: " & ex.ToString)
			Exit Sub
		End Try
		returnValue = "Ok."
		log("Terminado!!!")
	End Sub
	Public Sub enviaHTML(strName As String, strHTML As String)

		Dim sret As String = sq.SetDescriptionCloudBlob("" & strName, "" & strHTML, "Catálogo de artículos general")
		log("SetBlob: " & sret)
	End Sub
	Public Sub log(sData As String)
		sData &= vbCrLf
		' The yyyyMMdd suffix starts a new log file each day under AppPath\Temp.
		Dim path = String.Format("{0}\Temp\WR_Catalogogral{1:yyyyMMdd}.txt", AppPath, Now())
		Try
			' A failed file write is ignored so the console copy below is still written.
			IO.File.AppendAllText(path, Now.ToString & " --- " & sData)
		Catch

		End Try
		Console.Write(Now.ToString & " --- " & sData)
	End Sub

	''' <summary>
	''' Returns "([" followed by a header array of column names, then one array per row, closed by
	''' "]);". For example, a row of "Tornillo", 5, "A", "B" with a numeric Cantidad becomes
	''' ['Tornillo',5,'A','B'].
	''' </summary>
	Public Function txtData(rstDatos As DataTable) As String

		Dim sresp As String = "(["
		Dim iRow As Integer, iCol As Integer
		sresp &= "["
		iCol = 0
		For Each column As DataColumn In rstDatos.Columns
			iCol += 1
			sresp &= "'" & column.ColumnName & "'"
			If iCol < rstDatos.Columns.Count Then sresp &= ","

		Next
		sresp &= "],"
		iRow = 0
		For Each row As DataRow In rstDatos.Rows
			iRow += 1
			Dim sLinea As String = "["
			iCol = 0
			For Each column As DataColumn In rstDatos.Columns
				iCol += 1
				If iCol = 1 Then sLinea &= "["
				' Only Double, Decimal and Int32 values are written unquoted; every other type
				' becomes a single-quoted string with \, apostrophes and line breaks escaped.
				If column.DataType.ToString <> "System.Double" And column.DataType.ToString <> "System.Decimal" And column.DataType.ToString <> "System.Int32" Then
					If column.DataType.ToString = "System.DateTime" Then
						' Dates keep only the first 10 characters of their text form.
						sLinea &= "'" & Replace(row(column.ColumnName).ToString, "'", "\'").Substring(0, 10) & "'"
					Else
						If row(column.ColumnName).ToString <> "" Then
							sLinea &= "'" & Replace(Replace(Replace(Replace(row(column.ColumnName).ToString, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "'"
						Else
							sLinea &= "'" & row(column.ColumnName).ToString & "'"
						End If
					End If
				Else
					sLinea &= "" & row(column.ColumnName).ToString
				End If
				If iCol < rstDatos.Columns.Count Then sLinea &= ","
			Next
			sLinea &= "]"
			' Rows are separated by commas, with none after the last row.
			If iRow < rstDatos.Rows.Count Then sLinea &= ","

			' The first column adds a second "[", so dropping the leading character leaves exactly
			' one opening bracket per row.
			sresp &= sLinea.Substring(1) & vbCrLf
		Next
		sresp &= "]);"
		Return sresp
	End Function
End Class
