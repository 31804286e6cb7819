''' <summary>
''' Builds one complete HTML dashboard page as a string from the properties set on an instance. The
''' page has a row of summary stat cards, a Google Charts dashboard that binds optional numeric
''' range sliders and category pickers to a chart and a table, and buttons that export the table to
''' Excel, CSV and PDF. Callers set the properties and call AddStat once per card, then call
''' GeneraReporte, which reads all of that state, writes the page into strHTML and returns it. Each
''' numbered filter flag controls, under the same condition, its script variable, its container div,
''' its place in the dashboard binding and its event listener. When StatsResponsive is set,
''' StatsRelations drives a generated handler that recomputes card values from the rows left after
''' filtering.
''' </summary>
Public Class cReporte
    ''' <summary>
    ''' Written raw inside the page's h1 heading.
    ''' </summary>
    Public Property Titulo As String = ""
    ''' <summary>
    ''' Written raw inside the h3 subtitle. It is also the default base name of the Excel, CSV and
    ''' PDF exports, so a value of Ventas gives Ventas.xls, Ventas.csv and Ventas.pdf.
    ''' </summary>
    Public Property Titulo2 As String = ""
    ''' <summary>
    ''' Appended straight after google.visualization.arrayToDataTable with nothing in between, so it
    ''' must hold the whole call argument, parentheses included, for example
    ''' ([['Día','Total'],['Lun',10]]); with the header row first.
    ''' </summary>
    Public Property txtDatos As String = ""
    ''' <summary>
    ''' Counts the AddStat calls. The page script uses it as its loop bound for building cards, and
    ''' the card wrapper section is written only when it is above zero.
    ''' </summary>
    Public Property Stats As Integer = 0
    ''' <summary>
    ''' Titles, values and descriptions are comma-separated lists of single-quoted entries built by
    ''' AddStat. They become JavaScript array literals, so entry i of each list belongs to the same
    ''' card.
    ''' </summary>
    Public Property StatsTitles As String = ""
    Public Property StatsValues As String = ""
    Public Property StatsDescs As String = ""
    ''' <summary>
    ''' When true, GeneraReporte adds a selectHandler function and hooks it to every enabled filter
    ''' and to the table, so the card values follow the filters.
    ''' </summary>
    Public Property StatsResponsive As Boolean = False
    ''' <summary>
    ''' Each entry must be a List(Of Object), because the loops cast every item to that type. Index
    ''' 0 and index 1 are joined, 1 first, to form a card element id. Index 2 names a page formatter
    ''' variable. Index 3 is compared with "Relation". Index 4 is the summed column, and index 5 is
    ''' the second column in a relation. The position of an entry in the list gives the number in
    ''' its amount variables.
    ''' </summary>
    Public Property StatsRelations As New Generic.List(Of Object)

    ''' <summary>
    ''' Adds chart to the dashboard binding and writes the chart_div container. The chart wrapper
    ''' script itself is written whether or not this is set.
    ''' </summary>
    Public Property bChart As Boolean
    Public Property iChartAnchoDiv As Integer
    Public Property iChartAncho As Integer
    Public Property iChartAlto As Integer
    ''' <summary>
    ''' Written as the chartType of the chart wrapper, for example PieChart.
    ''' </summary>
    Public Property sType As String
    ''' <summary>
    ''' Written as legend.position in the chart options, for example bottom.
    ''' </summary>
    Public Property sLegend As String
    ''' <summary>
    ''' Picks whether is3D is written as true or false in the chart options.
    ''' </summary>
    Public Property bIs3D As Boolean
    ''' <summary>
    ''' A string written raw inside the chart view's columns array, so "0,2" gives columns [0,2] and
    ''' the chart shows only those data columns.
    ''' </summary>
    Public Property iChartColX As String

    ''' <summary>
    ''' Each of the five chart filter groups enables a NumberRangeFilter named slider, slider2
    ''' through slider5. The filter draws into slider_div, slider_div2 through slider_div5 and
    ''' filters the data column given by its ColIndex.
    ''' </summary>
    Public Property bChartFilter1 As Boolean
    Public Property iChartfilterColIndex1 As Integer
    ''' <summary>
    ''' Written between single quotes as the slider's label text.
    ''' </summary>
    Public Property iChartfilterLabelIndex1 As String
    Public Property bChartFilter2 As Boolean
    Public Property iChartfilterColIndex2 As Integer
    Public Property iChartfilterLabelIndex2 As String
    Public Property bChartFilter3 As Boolean
    Public Property iChartfilterColIndex3 As Integer
    Public Property iChartfilterLabelIndex3 As String
    Public Property bChartFilter4 As Boolean
    Public Property iChartfilterColIndex4 As Integer
    Public Property iChartfilterLabelIndex4 As String
    Public Property bChartFilter5 As Boolean
    Public Property iChartfilterColIndex5 As Integer
    Public Property iChartfilterLabelIndex5 As String

    ''' <summary>
    ''' Adds table to the dashboard binding and writes the table_div container. The Excel and PDF
    ''' exports read that same container.
    ''' </summary>
    Public Property bTable As Boolean
    Public Property iTableAncho As Integer
    ''' <summary>
    ''' Each of the five table filter groups enables a CategoryFilter named categoryPicker,
    ''' categoryPicker2 through categoryPicker5, drawn into the matching categoryPicker_div
    ''' container. AllowMultiple sets ui.allowMultiple, and the label gets a colon appended.
    ''' </summary>
    Public Property bTableFilter1 As Boolean
    Public Property bTableAllowMultiple1 As Boolean
    Public Property iTablefilterColIndex1 As Integer
    Public Property iTablefilterLabelIndex1 As String
    Public Property bTableFilter2 As Boolean
    Public Property bTableAllowMultiple2 As Boolean
    Public Property iTablefilterColIndex2 As Integer
    Public Property iTablefilterLabelIndex2 As String
    Public Property bTableFilter3 As Boolean
    Public Property bTableAllowMultiple3 As Boolean
    Public Property iTablefilterColIndex3 As Integer
    Public Property iTablefilterLabelIndex3 As String
    Public Property bTableFilter4 As Boolean
    Public Property bTableAllowMultiple4 As Boolean
    Public Property iTablefilterColIndex4 As Integer
    Public Property iTablefilterLabelIndex4 As String
    Public Property bTableFilter5 As Boolean
    Public Property bTableAllowMultiple5 As Boolean
    Public Property iTablefilterColIndex5 As Integer
    Public Property iTablefilterLabelIndex5 As String

    ''' <summary>
    ''' Maps a data column index to a formatter name. Only currencyFormatter and percentageFormatter
    ''' produce output, and any other value is passed over.
    ''' </summary>
    Public Property tableFormat As New Generic.Dictionary(Of Integer, String)
    ''' <summary>
    ''' Maps a data column index to a value that must be a List(Of String). Each string becomes a
    ''' className property on that column, which the table uses when it renders the column's cells.
    ''' </summary>
    Public Property tableProperties As New Generic.Dictionary(Of Integer, Object)

    Public Property sDivEnc As String = ""
    Public Property sDivPie As String = ""
    Public Property iDivEncAncho As Integer = 0
    Public Property iDivPieAncho As Integer = 0

    ''' <summary>
    ''' Holds the page from the last GeneraReporte call. It is cleared at the start of each call.
    ''' </summary>
    Public strHTML As String = ""

    ''' <summary>
    ''' Appends one quoted entry to each of the three stat lists and adds one to Stats. The first
    ''' call writes no leading comma, so two calls with Ventas and Costos give 'Ventas', 'Costos'.
    ''' Values go in verbatim between single quotes. The function returns 0 in every case.
    ''' </summary>
    Public Function AddStat(statTitle As String, statValue As String, Optional statDesc As String = "")
        ' Only an empty list takes the entry without a separator. Every later entry is prefixed
        ' with a comma and a space.
        If StatsTitles = "" Then
            StatsTitles = StatsTitles + "'" + statTitle + "'"
        Else
            StatsTitles = StatsTitles + ", '" + statTitle + "'"
        End If

        If StatsValues = "" Then
            StatsValues = StatsValues + "'" + statValue + "'"
        Else
            StatsValues = StatsValues + ", '" + statValue + "'"
        End If

        ' statDesc defaults to empty, but an empty '' entry is still appended. That keeps the
        ' three lists the same length, so values2[i] stays aligned with labels[i].
        If StatsDescs = "" Then
            StatsDescs = StatsDescs + "'" + statDesc + "'"
        Else
            StatsDescs = StatsDescs + ", '" + statDesc + "'"
        End If

        ' The page loop runs this many times. Changing the lists without going through AddStat can
        ' leave the count and the arrays out of step.
        Stats = Stats + 1
        Return 0
    End Function

    ''' <summary>
    ''' Writes the page in a fixed order and returns it. First come the head scripts and the card
    ''' script, then the dashboard function with its controls, chart, table, data, formatters,
    ''' column classes, binding and optional stats handler. The body markup follows, whose container
    ''' ids must match the containerId values written earlier, and the style blocks come last. The
    ''' result also stays in strHTML.
    ''' </summary>
    Public Function GeneraReporte() As String
        ' Resetting here stops a second call from appending a new page onto the previous one.
        strHTML = ""
        strHTML += "<!doctype html>" & vbCrLf
        strHTML += "<html>" & vbCrLf
        strHTML += "	" & vbCrLf
        strHTML += "	<head>" & vbCrLf
        strHTML += "	<meta http-equiv='Content-Type' content='text/html; charset=utf-8' />" & vbCrLf
        strHTML += "	<meta name='viewport' content='width=device-width, initial-scale=1, maximum-scale=1'>" & vbCrLf
        ' The charts loader has to come before the script below that calls google.charts.load.
        strHTML += "    <script type='text/javascript' src='https://www.gstatic.com/charts/loader.js'></script>" & vbCrLf
        strHTML += "	<script type='text/javascript' src='https://unpkg.com/jquery@latest/dist/jquery.min.js'></script>" & vbCrLf
        strHTML += "	<script type='text/javascript' src='https://cdnjs.cloudflare.com/ajax/libs/jspdf/1.0.272/jspdf.debug.js'></script>" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "	<script type='text/javascript'>" & vbCrLf
        strHTML += "" & vbCrLf
        ' The lists go in between brackets as they stand. With no stats the arrays are empty and
        ' the card loop runs zero times.
        strHTML += "			const labels = [" & StatsTitles & "];" & vbCrLf
        strHTML += "			const values1 = [" & StatsValues & "];" & vbCrLf
        strHTML += "			const values2 = [" & StatsDescs & "];" & vbCrLf
        strHTML += "" & vbCrLf
        ' The cards are built only after the document is parsed, because the .wrapper div they are
        ' appended to comes later in the markup.
        strHTML += "			document.addEventListener('DOMContentLoaded', function () {" & vbCrLf
        strHTML += "" & vbCrLf
        ' Stats is written as a number literal, so with three AddStat calls the loop runs for i
        ' equal to 0, 1 and 2.
        strHTML += "				for (var i = 0; i < " & Stats & "; i++) {" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "					const value = values1[i];" & vbCrLf
        strHTML += "					const descriptionValue = values2[i];" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "				" & vbCrLf
        ' The template literal builds one card. Its ids carry the loop index, so card 0 gets
        ' StatTitle0, StatValue0 and StatDesc0. StatsRelations entries rebuild those ids to update
        ' a value later.
        strHTML += "					const name = `" & vbCrLf
        strHTML += "						<div class='stat'>" & vbCrLf
        strHTML += "							<div id = StatTitle${i} class='stat-title'>${labels[i]}</div>" & vbCrLf
        strHTML += "							<div id = StatValue${i} class='stat-value'>${values1[i]}</div>" & vbCrLf
        strHTML += "							<div id = StatDesc${i} class='stat-desc'>${values2[i]}</div>" & vbCrLf
        strHTML += "						</div>`;" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "					var div = document.createElement('div');" & vbCrLf
        strHTML += "					div.id = 'div-datos';" & vbCrLf
        strHTML += "					div.innerHTML = name;" & vbCrLf
        ' The inline background and text colours set here take precedence over the .stats class
        ' colours in the style blocks, because inline styles win over class rules.
        strHTML += "					div.className = 'stats shadow';" & vbCrLf
        strHTML += "					div.style.backgroundColor = '#5b635b';" & vbCrLf
        strHTML += "					div.style.color = '#FFFFFF';" & vbCrLf
        strHTML += "" & vbCrLf
        ' The .wrapper div is written only when Stats is above zero. When Stats is zero this line
        ' is never reached, because the loop bound is 0.
        strHTML += "					document.querySelector('.wrapper').appendChild(div);" & vbCrLf
        strHTML += "				}" & vbCrLf
        strHTML += "			});" & vbCrLf
        strHTML += "	</script>" & vbCrLf
        strHTML += "	" & vbCrLf
        strHTML += "	<script type='text/javascript'>" & vbCrLf
        ' The controls package provides Dashboard and ControlWrapper, corechart and table provide
        ' the two wrappers, and gauge is loaded along with them.
        strHTML += "		google.charts.load('current', {'packages':['corechart', 'table', 'gauge', 'controls']});" & vbCrLf
        ' drawMainDashboard runs only once the packages have loaded, so every google.visualization
        ' call inside it can rely on them.
        strHTML += "		google.charts.setOnLoadCallback(drawMainDashboard);" & vbCrLf
        strHTML += "" & vbCrLf
        ' Exports the outerHTML of the element with the given id as an .xls download. Spaces and #
        ' are percent-encoded so the markup survives inside a data URL. Where
        ' navigator.msSaveOrOpenBlob exists, a Blob with a byte order mark is saved instead.
        strHTML += "		function exportTableToExcel(tableID, filename = ''){" & vbCrLf
        strHTML += "			var downloadLink;" & vbCrLf
        strHTML += "			var data_Type = 'application/vnd.ms-excel; charset=utf-8,%EF%BB%BF';" & vbCrLf
        strHTML += "			var table_Select = document.getElementById(tableID);" & vbCrLf
        strHTML += "			var table_HTML = table_Select.outerHTML.replace(/ /g, '%20').replace(/#/g, '%23');" & vbCrLf
        ' With no filename argument, the default is Titulo2 plus .xls, written as a literal into
        ' the page.
        strHTML += "			filename = filename?filename+'.xls':'" & Titulo2 & ".xls';" & vbCrLf
        strHTML += "				downloadLink = document.createElement('a');" & vbCrLf
        strHTML += "					document.body.appendChild(downloadLink);" & vbCrLf
        strHTML += "						if(navigator.msSaveOrOpenBlob){" & vbCrLf
        strHTML += "							var blob = new Blob(['\ufeff', table_Select.outerHTML], {" & vbCrLf
        strHTML += "							type: data_Type" & vbCrLf
        strHTML += "							});" & vbCrLf
        strHTML += "							navigator.msSaveOrOpenBlob( blob, filename);" & vbCrLf
        strHTML += "						}else{" & vbCrLf
        strHTML += "							downloadLink.href = 'data:' + data_Type + ', ' + table_HTML;" & vbCrLf
        strHTML += "							downloadLink.download = filename;" & vbCrLf
        strHTML += "							downloadLink.click();" & vbCrLf
        strHTML += "						}" & vbCrLf
        strHTML += "		}" & vbCrLf
        strHTML += "" & vbCrLf
        ' Collects every tr in the whole document, not only in one table. Each row's cell text is
        ' joined with commas and the rows with newlines, then the result is handed to downloadCSV.
        strHTML += "		function exportTableToCSV(filename) {" & vbCrLf
        strHTML += "			var csv = [];" & vbCrLf
        strHTML += "			var rows = document.querySelectorAll('table tr');" & vbCrLf
        strHTML += "					for (var i = 0; i < rows.length; i++) {" & vbCrLf
        strHTML += "						var row = [], cols = rows[i].querySelectorAll('td, th');" & vbCrLf
        strHTML += "							for (var j = 0; j < cols.length; j++) {" & vbCrLf
        strHTML += "								row.push(cols[j].innerText);" & vbCrLf
        strHTML += "							}" & vbCrLf
        strHTML += "					csv.push(row.join(','));" & vbCrLf
        strHTML += "					}" & vbCrLf
        strHTML += "					downloadCSV(csv.join('\n'), filename);" & vbCrLf
        strHTML += "		}" & vbCrLf
        strHTML += "" & vbCrLf
        ' Prefixes a byte order mark so spreadsheet programs read the text as UTF-8. A hidden link
        ' with an object URL is then clicked to start the download. The CSV button passes no name,
        ' so the file is named Titulo2 plus .csv.
        strHTML += "		function downloadCSV(csv, filename) {" & vbCrLf
        strHTML += "			var downloadLink;" & vbCrLf
        strHTML += "			csvFile = new Blob(['\ufeff' + csv], {type: 'text/plain; charset=utf-8'});" & vbCrLf
        strHTML += "			filename = filename?filename+'.csv':'" & Titulo2 & ".csv';" & vbCrLf
        strHTML += "			downloadLink = document.createElement('a');" & vbCrLf
        strHTML += "			downloadLink.href = window.URL.createObjectURL(csvFile);" & vbCrLf
        strHTML += "			downloadLink.download = filename;" & vbCrLf
        strHTML += "			downloadLink.style.display = 'none';" & vbCrLf
        strHTML += "			document.body.appendChild(downloadLink);" & vbCrLf
        strHTML += "			downloadLink.click();" & vbCrLf
        strHTML += "		}" & vbCrLf
        strHTML += "" & vbCrLf
        ' Renders the inner HTML of table_div into a portrait letter page measured in points,
        ' using bold courier at size 11. The file is saved as Titulo2 plus .pdf once rendering
        ' finishes.
        strHTML += "		function exportTableToPDF() {" & vbCrLf
        strHTML += "			var doc = new jsPDF('p', 'pt', 'letter');" & vbCrLf
        strHTML += "			var pdfname = '" & Titulo2 & "';" & vbCrLf
        strHTML += "			doc.setFontSize(11);" & vbCrLf
        strHTML += "			doc.setFont('courier');" & vbCrLf
        strHTML += "			doc.setFontType('bold');" & vbCrLf
        strHTML += "			var elementHTML = $('#table_div').html();" & vbCrLf
        strHTML += "			var specialElementHandlers = {" & vbCrLf
        ' Any element with id bypassme is skipped during rendering, because the handler returns
        ' true.
        strHTML += "				'#bypassme': function (element, renderer){" & vbCrLf
        strHTML += "					return true" & vbCrLf
        strHTML += "				}" & vbCrLf
        strHTML += "			};" & vbCrLf
        ' The values are in points because the document unit is pt. A 60 point left margin plus a
        ' 522 point content width keeps the text within the letter page.
        strHTML += "			margins = {" & vbCrLf
        strHTML += "				top: 15," & vbCrLf
        strHTML += "				bottom: 15," & vbCrLf
        strHTML += "				left: 60," & vbCrLf
        strHTML += "				width: 522 " & vbCrLf
        strHTML += "			};" & vbCrLf
        strHTML += "			doc.fromHTML(elementHTML, margins.left, margins.top, {" & vbCrLf
        strHTML += "				'width': margins.width," & vbCrLf
        strHTML += "				'elementHandlers': specialElementHandlers" & vbCrLf
        strHTML += "			}," & vbCrLf
        ' The save runs in the completion callback so the file is written only after fromHTML has
        ' finished laying out the content.
        strHTML += "			function (dispose){" & vbCrLf
        strHTML += "				doc.save(pdfname + '.pdf');" & vbCrLf
        strHTML += "			}," & vbCrLf
        strHTML += "			margins" & vbCrLf
        strHTML += "			);}" & vbCrLf
        strHTML += "" & vbCrLf
        ' Declares every enabled control, the chart and the table, loads the data, applies formats
        ' and column classes, then binds and draws. When StatsResponsive is set, it also defines
        ' and hooks selectHandler.
        strHTML += "		function drawMainDashboard() {" & vbCrLf
        strHTML += "			var dashboard = new google.visualization.Dashboard(" & vbCrLf
        strHTML += "				document.getElementById('dashboard_div'));" & vbCrLf
        strHTML += "" & vbCrLf

        ' The variable names written in these blocks must match the names used later in the bind
        ' list and in the statechange listeners. All three are driven by the same flag, so they
        ' stay consistent.
        If bChartFilter1 Then
            strHTML += "			var slider = new google.visualization.ControlWrapper({" & vbCrLf
            strHTML += "				'controlType': 'NumberRangeFilter'," & vbCrLf
            strHTML += "				'containerId': 'slider_div'," & vbCrLf
            strHTML += "				'options': {" & vbCrLf
            ' Written as a bare integer, so 2 filters the third data column.
            strHTML += "					'filterColumnIndex': " & iChartfilterColIndex1 & "," & vbCrLf
            strHTML += "					'ui': {" & vbCrLf
            strHTML += "						'label': '" & iChartfilterLabelIndex1 & "', " & vbCrLf
            strHTML += "						'labelStacking': 'vertical'," & vbCrLf
            strHTML += "						'labelTextStyle': { " & vbCrLf
            strHTML += "							'color': '#212121'," & vbCrLf
            strHTML += "							'fontSize': 14" & vbCrLf
            strHTML += "						}," & vbCrLf
            strHTML += "						'slider': { " & vbCrLf
            ' This first slider declares a 0 to 100 range, while sliders 2 to 5 declare 0 to 1000.
            strHTML += "							'minimum': 0, " & vbCrLf
            strHTML += "							'maximum': 100," & vbCrLf
            strHTML += "							'orientation': 'horizontal'," & vbCrLf
            strHTML += "							'thumbSize': 12 " & vbCrLf
            strHTML += "						}" & vbCrLf
            strHTML += "					}" & vbCrLf
            strHTML += "				}" & vbCrLf
            strHTML += "			});" & vbCrLf
            strHTML += "" & vbCrLf
        End If

        ' Same shape as the first slider, but it uses slider2, slider_div2 and the second column
        ' and label properties.
        If bChartFilter2 Then
            strHTML += "			var slider2 = new google.visualization.ControlWrapper({" & vbCrLf
            strHTML += "				'controlType': 'NumberRangeFilter'," & vbCrLf
            strHTML += "				'containerId': 'slider_div2'," & vbCrLf
            strHTML += "				'options': {" & vbCrLf
            strHTML += "					'filterColumnIndex': " & iChartfilterColIndex2 & "," & vbCrLf
            strHTML += "					'ui': {" & vbCrLf
            strHTML += "						'label': '" & iChartfilterLabelIndex2 & "', " & vbCrLf
            strHTML += "						'labelStacking': 'vertical'," & vbCrLf
            strHTML += "						'labelTextStyle': { " & vbCrLf
            strHTML += "							'color': '#212121'," & vbCrLf
            strHTML += "							'fontSize': 14" & vbCrLf
            strHTML += "						}," & vbCrLf
            strHTML += "						'slider': { " & vbCrLf
            strHTML += "							'minimum': 0, " & vbCrLf
            strHTML += "							'maximum': 1000, " & vbCrLf
            strHTML += "							'orientation': 'horizontal'," & vbCrLf
            strHTML += "							'thumbSize': 12, " & vbCrLf
            strHTML += "						}" & vbCrLf
            strHTML += "					}" & vbCrLf
            strHTML += "				}" & vbCrLf
            strHTML += "			});" & vbCrLf
            strHTML += "" & vbCrLf
        End If

        ' Third numeric range filter, drawn into slider_div3.
        If bChartFilter3 Then
            strHTML += "			var slider3 = new google.visualization.ControlWrapper({" & vbCrLf
            strHTML += "				'controlType': 'NumberRangeFilter'," & vbCrLf
            strHTML += "				'containerId': 'slider_div3'," & vbCrLf
            strHTML += "				'options': {" & vbCrLf
            strHTML += "					'filterColumnIndex': " & iChartfilterColIndex3 & "," & vbCrLf
            strHTML += "					'ui': {" & vbCrLf
            strHTML += "						'label': '" & iChartfilterLabelIndex3 & "', " & vbCrLf
            strHTML += "						'labelStacking': 'vertical'," & vbCrLf
            strHTML += "						'labelTextStyle': { " & vbCrLf
            strHTML += "							'color': '#212121'," & vbCrLf
            strHTML += "							'fontSize': 14" & vbCrLf
            strHTML += "						}," & vbCrLf
            strHTML += "						'slider': { " & vbCrLf
            strHTML += "							'minimum': 0, " & vbCrLf
            strHTML += "							'maximum': 1000, " & vbCrLf
            strHTML += "							'orientation': 'horizontal'," & vbCrLf
            strHTML += "							'thumbSize': 12, " & vbCrLf
            strHTML += "						}" & vbCrLf
            strHTML += "					}" & vbCrLf
            strHTML += "				}" & vbCrLf
            strHTML += "			});" & vbCrLf
            strHTML += "" & vbCrLf
        End If

        ' Fourth numeric range filter, drawn into slider_div4.
        If bChartFilter4 Then
            strHTML += "			var slider4 = new google.visualization.ControlWrapper({" & vbCrLf
            strHTML += "				'controlType': 'NumberRangeFilter'," & vbCrLf
            strHTML += "				'containerId': 'slider_div4'," & vbCrLf
            strHTML += "				'options': {" & vbCrLf
            strHTML += "					'filterColumnIndex': " & iChartfilterColIndex4 & "," & vbCrLf
            strHTML += "					'ui': {" & vbCrLf
            strHTML += "						'label': '" & iChartfilterLabelIndex4 & "', " & vbCrLf
            strHTML += "						'labelStacking': 'vertical'," & vbCrLf
            strHTML += "						'labelTextStyle': { " & vbCrLf
            strHTML += "							'color': '#212121'," & vbCrLf
            strHTML += "							'fontSize': 14" & vbCrLf
            strHTML += "						}," & vbCrLf
            strHTML += "						'slider': { " & vbCrLf
            strHTML += "							'minimum': 0, " & vbCrLf
            strHTML += "							'maximum': 1000, " & vbCrLf
            strHTML += "							'orientation': 'horizontal'," & vbCrLf
            strHTML += "							'thumbSize': 12, " & vbCrLf
            strHTML += "						}" & vbCrLf
            strHTML += "					}" & vbCrLf
            strHTML += "				}" & vbCrLf
            strHTML += "			});" & vbCrLf
            strHTML += "" & vbCrLf
        End If

        ' Fifth numeric range filter, drawn into slider_div5.
        If bChartFilter5 Then
            strHTML += "			var slider5 = new google.visualization.ControlWrapper({" & vbCrLf
            strHTML += "				'controlType': 'NumberRangeFilter'," & vbCrLf
            strHTML += "				'containerId': 'slider_div5'," & vbCrLf
            strHTML += "				'options': {" & vbCrLf
            strHTML += "					'filterColumnIndex': " & iChartfilterColIndex5 & "," & vbCrLf
            strHTML += "					'ui': {" & vbCrLf
            strHTML += "						'label': '" & iChartfilterLabelIndex5 & "', " & vbCrLf
            strHTML += "						'labelStacking': 'vertical'," & vbCrLf
            strHTML += "						'labelTextStyle': { " & vbCrLf
            strHTML += "							'color': '#212121'," & vbCrLf
            strHTML += "							'fontSize': 14" & vbCrLf
            strHTML += "						}," & vbCrLf
            strHTML += "						'slider': { " & vbCrLf
            strHTML += "							'minimum': 0, " & vbCrLf
            strHTML += "							'maximum': 1000, " & vbCrLf
            strHTML += "							'orientation': 'horizontal'," & vbCrLf
            strHTML += "							'thumbSize': 12, " & vbCrLf
            strHTML += "						}" & vbCrLf
            strHTML += "					}" & vbCrLf
            strHTML += "				}" & vbCrLf
            strHTML += "			});" & vbCrLf
            strHTML += "" & vbCrLf
        End If

        ' A CategoryFilter lists the distinct values of its column for picking. Typing is turned
        ' off, and the label gets a colon after the property text.
        If bTableFilter1 Then
            strHTML += "			var categoryPicker = new google.visualization.ControlWrapper({" & vbCrLf
            strHTML += "				'controlType': 'CategoryFilter'," & vbCrLf
            strHTML += "				'containerId': 'categoryPicker_div'," & vbCrLf
            strHTML += "				'options': {" & vbCrLf
            strHTML += "					'filterColumnIndex': " & iTablefilterColIndex1 & "," & vbCrLf
            strHTML += "					'ui': {" & vbCrLf
            strHTML += "						'label': '" & iTablefilterLabelIndex1 & ":', " & vbCrLf
            strHTML += "						'labelTextStyle': { " & vbCrLf
            strHTML += "							'color': '#212121'," & vbCrLf
            strHTML += "							'fontSize': 14" & vbCrLf
            strHTML += "						}," & vbCrLf
            strHTML += "						'allowTyping': false," & vbCrLf
            ' Only allowMultiple follows the flag. selectionMode is written as multiple in both
            ' cases.
            If bTableAllowMultiple1 Then
                strHTML += "			  'allowMultiple': true," & vbCrLf
            Else
                strHTML += "			  'allowMultiple': false," & vbCrLf
            End If
            strHTML += "						'selectionMode': 'multiple'" & vbCrLf
            strHTML += "					}" & vbCrLf
            strHTML += "				}" & vbCrLf
            strHTML += "			});" & vbCrLf
            strHTML += "" & vbCrLf
        End If

        ' Second category picker, with its own container categoryPicker_div2 and its own
        ' multiple-choice flag.
        If bTableFilter2 Then
            strHTML += "			var categoryPicker2 = new google.visualization.ControlWrapper({" & vbCrLf
            strHTML += "				'controlType': 'CategoryFilter'," & vbCrLf
            strHTML += "				'containerId': 'categoryPicker_div2'," & vbCrLf
            strHTML += "				'options': {" & vbCrLf
            strHTML += "					'filterColumnIndex': " & iTablefilterColIndex2 & "," & vbCrLf
            strHTML += "					'ui': {" & vbCrLf
            strHTML += "						'label': '" & iTablefilterLabelIndex2 & ":', " & vbCrLf
            strHTML += "						'labelTextStyle': { " & vbCrLf
            strHTML += "							'color': '#212121'," & vbCrLf
            strHTML += "							'fontSize': 14" & vbCrLf
            strHTML += "						}," & vbCrLf
            strHTML += "						'allowTyping': false," & vbCrLf
            If bTableAllowMultiple2 Then
                strHTML += "						'allowMultiple': true," & vbCrLf
            Else
                strHTML += "						'allowMultiple': false," & vbCrLf
            End If
            strHTML += "						'selectionMode': 'multiple'" & vbCrLf
            strHTML += "					}" & vbCrLf
            strHTML += "				}" & vbCrLf
            strHTML += "			});" & vbCrLf
            strHTML += "" & vbCrLf
        End If

        ' Third category picker, drawn into categoryPicker_div3.
        If bTableFilter3 Then
            strHTML += "			var categoryPicker3 = new google.visualization.ControlWrapper({" & vbCrLf
            strHTML += "				'controlType': 'CategoryFilter'," & vbCrLf
            strHTML += "				'containerId': 'categoryPicker_div3'," & vbCrLf
            strHTML += "				'options': {" & vbCrLf
            strHTML += "					'filterColumnIndex': " & iTablefilterColIndex3 & "," & vbCrLf
            strHTML += "					'ui': {" & vbCrLf
            strHTML += "						'label': '" & iTablefilterLabelIndex3 & ":', " & vbCrLf
            strHTML += "						'labelTextStyle': { " & vbCrLf
            strHTML += "							'color': '#212121'," & vbCrLf
            strHTML += "							'fontSize': 14" & vbCrLf
            strHTML += "						}," & vbCrLf
            strHTML += "						'allowTyping': false," & vbCrLf
            If bTableAllowMultiple3 Then
                strHTML += "						'allowMultiple': true," & vbCrLf
            Else
                strHTML += "						'allowMultiple': false," & vbCrLf
            End If
            strHTML += "						'selectionMode': 'multiple'" & vbCrLf
            strHTML += "					}" & vbCrLf
            strHTML += "				}" & vbCrLf
            strHTML += "			});" & vbCrLf
            strHTML += "" & vbCrLf
        End If

        ' Fourth category picker, drawn into categoryPicker_div4.
        If bTableFilter4 Then
            strHTML += "			var categoryPicker4 = new google.visualization.ControlWrapper({" & vbCrLf
            strHTML += "				'controlType': 'CategoryFilter'," & vbCrLf
            strHTML += "				'containerId': 'categoryPicker_div4'," & vbCrLf
            strHTML += "				'options': {" & vbCrLf
            strHTML += "					'filterColumnIndex': " & iTablefilterColIndex4 & "," & vbCrLf
            strHTML += "					'ui': {" & vbCrLf
            strHTML += "						'label': '" & iTablefilterLabelIndex4 & ":', " & vbCrLf
            strHTML += "						'labelTextStyle': { " & vbCrLf
            strHTML += "							'color': '#212121'," & vbCrLf
            strHTML += "							'fontSize': 14" & vbCrLf
            strHTML += "						}," & vbCrLf
            strHTML += "						'allowTyping': false," & vbCrLf
            If bTableAllowMultiple4 Then
                strHTML += "						'allowMultiple': true," & vbCrLf
            Else
                strHTML += "						'allowMultiple': false," & vbCrLf
            End If
            strHTML += "						'selectionMode': 'multiple'" & vbCrLf
            strHTML += "					}" & vbCrLf
            strHTML += "				}" & vbCrLf
            strHTML += "			});" & vbCrLf
            strHTML += "" & vbCrLf
        End If

        ' Fifth category picker, drawn into categoryPicker_div5.
        If bTableFilter5 Then
            strHTML += "			var categoryPicker5 = new google.visualization.ControlWrapper({" & vbCrLf
            strHTML += "				'controlType': 'CategoryFilter'," & vbCrLf
            strHTML += "				'containerId': 'categoryPicker_div5'," & vbCrLf
            strHTML += "				'options': {" & vbCrLf
            strHTML += "					'filterColumnIndex': " & iTablefilterColIndex5 & "," & vbCrLf
            strHTML += "					'ui': {" & vbCrLf
            strHTML += "						'label': '" & iTablefilterLabelIndex5 & ":', " & vbCrLf
            strHTML += "						'labelTextStyle': { " & vbCrLf
            strHTML += "							'color': '#212121'," & vbCrLf
            strHTML += "							'fontSize': 14" & vbCrLf
            strHTML += "						}," & vbCrLf
            strHTML += "						'allowTyping': false," & vbCrLf
            If bTableAllowMultiple5 Then
                strHTML += "						'allowMultiple': true," & vbCrLf
            Else
                strHTML += "						'allowMultiple': false," & vbCrLf
            End If
            strHTML += "						'selectionMode': 'multiple'" & vbCrLf
            strHTML += "					}" & vbCrLf
            strHTML += "				}" & vbCrLf
            strHTML += "			});" & vbCrLf
            strHTML += "" & vbCrLf
        End If

        ' The chart wrapper is always declared, but it is drawn only if bChart puts chart into the
        ' bind list.
        strHTML += "			var chart = new google.visualization.ChartWrapper({" & vbCrLf
        strHTML += "				'chartType': '" & sType & "'," & vbCrLf
        strHTML += "				'containerId': 'chart_div'," & vbCrLf
        ' With iChartColX set to 0,1, the view is [0,1], so the chart sees only the first two
        ' columns of the shared data.
        strHTML += "				'view': { 'columns': [" & iChartColX & "] }," & vbCrLf
        strHTML += "				'options': {" & vbCrLf
        strHTML += "					'filterColumnIndex': 0," & vbCrLf
        strHTML += "					'labelStacking': 'horizontal'," & vbCrLf
        strHTML += "					'label': 'Día:'," & vbCrLf
        strHTML += "					'chartArea':{" & vbCrLf
        strHTML += "						// leave room For y-axis labels" & vbCrLf
        strHTML += "						'width': '75%'" & vbCrLf
        strHTML += "						}," & vbCrLf
        strHTML += "					'height': '100%'," & vbCrLf
        strHTML += "					'width': '100%'," & vbCrLf
        strHTML += "					'legend': { 'position': '" & sLegend & "', 'textStyle': { 'color': '#757575', 'fontSize': 12 } }," & vbCrLf
        ' Only the literal true or false changes, and the rest of the options block is the same
        ' either way.
        If bIs3D Then
            strHTML += "			'is3D':true," & vbCrLf
        Else
            strHTML += "			'is3D':false," & vbCrLf
        End If

        strHTML += "					'pieSliceText': 'label'," & vbCrLf
        strHTML += "					'allowMultiple': true," & vbCrLf
        strHTML += "					'allowTyping': false," & vbCrLf
        strHTML += "					'backgroundColor': '#FFFFFF'," & vbCrLf
        strHTML += "					// 'colors': ['#333333', '#333333', '#333333', '#333333', '#333333']," & vbCrLf
        strHTML += "				}" & vbCrLf
        strHTML += "			});" & vbCrLf
        strHTML += "" & vbCrLf
        ' The cssClassNames entries name the classes that the style block at the end of the page
        ' colours, for example oddTableRow and selectedTableRow.
        strHTML += "			var table = new google.visualization.ChartWrapper({" & vbCrLf
        strHTML += "			'chartType': 'Table'," & vbCrLf
        strHTML += "			'containerId': 'table_div'," & vbCrLf
        strHTML += "			'options': {" & vbCrLf
        strHTML += "				'cssClassNames': { " & vbCrLf
        strHTML += "					headerRow: 'headerRow'," & vbCrLf
        strHTML += "					tableRow: 'tableRow'," & vbCrLf
        strHTML += "					oddTableRow: 'oddTableRow'," & vbCrLf
        strHTML += "					selectedTableRow: 'selectedTableRow'," & vbCrLf
        strHTML += "					headerCell: 'headerCell'," & vbCrLf
        strHTML += "					tableCell: 'tableCell'," & vbCrLf
        strHTML += "					rowNumberCell: 'rowNumberCell'" & vbCrLf
        strHTML += "				} " & vbCrLf
        strHTML += "			}" & vbCrLf
        strHTML += "			});" & vbCrLf
        strHTML += "" & vbCrLf
        ' The data table comes from txtDatos and is shared by the bound chart, the table and every
        ' control.
        strHTML += "			var data = google.visualization.arrayToDataTable" & txtDatos & vbCrLf
        strHTML += "		" & vbCrLf
        ' currencyFormatter shows 12.5 as $12.50. percentageFormatter only appends the suffix, so
        ' 12.5 shows as 12.50% and is not multiplied by 100. numberFormatter gives plain
        ' two-decimal values and is reached only through StatsRelations.
        strHTML += "			var currencyFormatter = new google.visualization.NumberFormat({" & vbCrLf
        strHTML += "				prefix: '$'," & vbCrLf
        strHTML += "				fractionDigits: 2," & vbCrLf
        strHTML += "			});" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "			var percentageFormatter = new google.visualization.NumberFormat({" & vbCrLf
        strHTML += "				suffix: '%'," & vbCrLf
        strHTML += "				fractionDigits: 2," & vbCrLf
        strHTML += "			});" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "			var numberFormatter = new google.visualization.NumberFormat({" & vbCrLf
        strHTML += "				fractionDigits: 2," & vbCrLf
        strHTML += "			});" & vbCrLf
        strHTML += "" & vbCrLf

        ' Each recognised entry writes a format call that rewrites the displayed values of that
        ' column. These calls come after the data line and before the draw, so the first render
        ' already shows the formats.
        For Each kvpol In tableFormat
            Dim iTempKey As Integer = kvpol.Key
            Dim sTempVal As String = kvpol.Value

            If sTempVal = "currencyFormatter" Then
                strHTML += "			currencyFormatter.format(data, " & iTempKey & ");" & vbCrLf
            ElseIf sTempVal = "percentageFormatter" Then
                strHTML += "			percentageFormatter.format(data, " & iTempKey & ");" & vbCrLf
            End If

        Next

        strHTML += "" & vbCrLf

        For Each kvpol2 In tableProperties
            Dim iTempKey2 As Integer = kvpol2.Key
            ' The Object value is cast to List(Of String) at this line, so an entry holding
            ' another type throws InvalidCastException here and no page is returned.
            Dim lstTempVal2 As List(Of String) = kvpol2.Value
            Dim sTempClassName As String

            For Each sTempClassName In lstTempVal2
                ' One setColumnProperty call is written for each string, in list order, and all of
                ' them use the className property name.
                strHTML = strHTML & "			data.setColumnProperty(" & iTempKey2 & ", 'className', '" & sTempClassName & "');" & vbCrLf
            Next
        Next

        strHTML += "" & vbCrLf

        'Binds
        Dim strFilters As String = ""
        ' strFilters collects the control variable names and strCharts the bound wrapper names.
        ' Each list is comma-separated, with a comma added only when the list already has an
        ' entry.
        Dim strCharts As String = ""

        ' Sliders come first, then pickers, always in number order. bChartFilter2 with
        ' bTableFilter1 gives slider2,categoryPicker.
        If bChartFilter1 Then
            strFilters += "slider"
        End If
        If bChartFilter2 Then
            If strFilters <> "" Then
                strFilters += ","
            End If
            strFilters += "slider2"
        End If
        If bChartFilter3 Then
            If strFilters <> "" Then
                strFilters += ","
            End If
            strFilters += "slider3"
        End If
        If bChartFilter4 Then
            If strFilters <> "" Then
                strFilters += ","
            End If
            strFilters += "slider4"
        End If
        If bChartFilter5 Then
            If strFilters <> "" Then
                strFilters += ","
            End If
            strFilters += "slider5"
        End If

        If bTableFilter1 Then
            If strFilters <> "" Then
                strFilters += ","
            End If
            strFilters += "categoryPicker"
        End If
        If bTableFilter2 Then
            If strFilters <> "" Then
                strFilters += ","
            End If
            strFilters += "categoryPicker2"
        End If
        If bTableFilter3 Then
            If strFilters <> "" Then
                strFilters += ","
            End If
            strFilters += "categoryPicker3"
        End If
        If bTableFilter4 Then
            If strFilters <> "" Then
                strFilters += ","
            End If
            strFilters += "categoryPicker4"
        End If
        If bTableFilter5 Then
            If strFilters <> "" Then
                strFilters += ","
            End If
            strFilters += "categoryPicker5"
        End If

        ' With both flags set the result is chart,table. With only bTable set it is table.
        If bChart Then
            strCharts += "chart"
        End If
        If bTable Then
            If strCharts <> "" Then
                strCharts += ","
            End If
            strCharts += "table"
        End If

        ' Every control in the first list filters every wrapper in the second list, all over the
        ' same data.
        strHTML += "			dashboard.bind([" & strFilters & "], [" & strCharts & "]);" & vbCrLf
        ' The draw comes after the formatters and column properties are applied, so they take
        ' effect in the first render.
        strHTML += "			dashboard.draw(data);" & vbCrLf

        'Actualizar Stats
        If StatsResponsive Then
            ' Every enabled category picker gets a statechange listener that calls selectHandler.
            ' selectHandler is declared further down in the same function, and JavaScript hoists
            ' function declarations, so the name is already defined when these lines run.
            If bTableFilter1 = True Then
                strHTML += "			google.visualization.events.addListener(categoryPicker, 'statechange', selectHandler);" & vbCrLf

            End If

            If bTableFilter2 = True Then
                strHTML += "			google.visualization.events.addListener(categoryPicker2, 'statechange', selectHandler);" & vbCrLf
            End If

            If bTableFilter3 = True Then
                strHTML += "			google.visualization.events.addListener(categoryPicker3, 'statechange', selectHandler);" & vbCrLf
            End If

            If bTableFilter4 = True Then
                strHTML += "			google.visualization.events.addListener(categoryPicker4, 'statechange', selectHandler);" & vbCrLf
            End If

            If bTableFilter5 = True Then
                strHTML += "			google.visualization.events.addListener(categoryPicker5, 'statechange', selectHandler);" & vbCrLf
            End If

            ' The sliders are hooked in the same way as the pickers, so moving any enabled filter
            ' recomputes the cards.
            If bChartFilter1 Then
                strHTML += "			google.visualization.events.addListener(slider, 'statechange', selectHandler);" & vbCrLf
            End If

            If bChartFilter2 Then
                strHTML += "			google.visualization.events.addListener(slider2, 'statechange', selectHandler);" & vbCrLf
            End If

            If bChartFilter3 Then
                strHTML += "			google.visualization.events.addListener(slider3, 'statechange', selectHandler);" & vbCrLf
            End If

            If bChartFilter4 Then
                strHTML += "			google.visualization.events.addListener(slider4, 'statechange', selectHandler);" & vbCrLf
            End If

            If bChartFilter5 Then
                strHTML += "			google.visualization.events.addListener(slider5, 'statechange', selectHandler);" & vbCrLf
            End If

            ' The table's ready event fires after each redraw, so the sums then read the rows the
            ' current filter state leaves.
            strHTML += "			google.visualization.events.addListener(table, 'ready', selectHandler);" & vbCrLf

            ' selectHandler works in three passes over StatsRelations: declare the accumulators,
            ' sum the columns over the table's rows, then compute the final values and write them
            ' into the cards.
            strHTML += "			function selectHandler(e) {" & vbCrLf

            ' The counter is reset before each pass so the variable names agree between passes.
            ' Entry 0 uses amount0, and a Relation entry at position 1 with columns 3 and 4 uses
            ' amount1_3 and amount1_4.
            Dim iStatCounter As Integer = 0

            For Each statRel As Generic.List(Of Object) In StatsRelations
                If statRel(3) = "Relation" Then
                    ' A Relation entry needs two running totals, one for each of its columns, both
                    ' starting at zero.
                    strHTML += "				var amount" & iStatCounter & "_" & statRel(4) & " = 0" & vbCrLf
                    strHTML += "				var amount" & iStatCounter & "_" & statRel(5) & " = 0" & vbCrLf
                Else
                    strHTML += "				var amount" & iStatCounter & " = 0" & vbCrLf
                End If
                iStatCounter = iStatCounter + 1
            Next

            ' table.getDataTable() returns the data the bound table currently shows, so the loop
            ' covers only the rows the active filters keep.
            strHTML += "				for (var i = 0; i < table.getDataTable().getNumberOfRows(); i++) {" & vbCrLf

            iStatCounter = 0

            For Each statRel2 As Generic.List(Of Object) In StatsRelations
                If statRel2(3) = "Relation" Then
                    ' The var is declared again on each row, but var in JavaScript is scoped to
                    ' the function, so the running total carries across iterations.
                    strHTML += "					var amount" & iStatCounter & "_" & statRel2(4) & " = amount" & iStatCounter & "_" & statRel2(4) & " + table.getDataTable().getValue(i, " & statRel2(4) & ");" & vbCrLf
                    strHTML += "					var amount" & iStatCounter & "_" & statRel2(5) & " = amount" & iStatCounter & "_" & statRel2(5) & " + table.getDataTable().getValue(i, " & statRel2(5) & ");" & vbCrLf
                Else
                    ' A plain entry sums the single column at index 4 into amountN.
                    strHTML += "					var amount" & iStatCounter & " = amount" & iStatCounter & " + table.getDataTable().getValue(i, " & statRel2(4) & ");" & vbCrLf
                End If
                iStatCounter = iStatCounter + 1
            Next

            strHTML += "				}" & vbCrLf

            iStatCounter = 0

            For Each statRel3 As Generic.List(Of Object) In StatsRelations
                If statRel3(3) = "Relation" Then
                    ' A relation becomes the second sum as a percentage of the first. With
                    ' amount1_3 at 200 and amount1_4 at 50, 50 / (200 / 100) gives 25, which
                    ' percentageFormatter shows as 25.00%. A first sum of zero makes JavaScript
                    ' division give Infinity or NaN.
                    strHTML += "				var amount" & iStatCounter & " = amount" & iStatCounter & "_" & statRel3(5) & " / (" & "amount" & iStatCounter & "_" & statRel3(4) & " / 100) " & vbCrLf
                End If
                ' The target id is index 1 followed by index 0, so StatValue and 2 address the
                ' value div of the third card. The named formatter turns the number into the
                ' displayed text.
                strHTML += "				document.getElementById('" & statRel3(1) & statRel3(0) & "').innerText = " & statRel3(2) & ".formatValue(amount" & iStatCounter & ");" & vbCrLf
                iStatCounter = iStatCounter + 1
            Next

            strHTML += "			}" & vbCrLf
        End If

        ' Closes drawMainDashboard. When StatsResponsive is off, the function ends right after the
        ' draw call.
        strHTML += "		}" & vbCrLf
        strHTML += "	</script>" & vbCrLf
        strHTML += "	</head>" & vbCrLf
        strHTML += "	<!DOCTYPE html>" & vbCrLf
        strHTML += "	<html lang='en'>" & vbCrLf
        strHTML += "  " & vbCrLf
        strHTML += "	<head>" & vbCrLf
        strHTML += "		<meta charset='UTF-8'>" & vbCrLf
        strHTML += "		<meta name='viewport' content='width=device-width, initial-scale=1.0'>" & vbCrLf
        strHTML += "		<title>Empresa, S.A. de C.V.</title>" & vbCrLf
        ' The Bootstrap stylesheet supplies the container, row, col-md-*, bg-dark, mt-4 and btn
        ' classes used throughout the body.
        strHTML += "		<link href='https://stackpath.bootstrapcdn.com/bootstrap/4.5.2/css/bootstrap.min.css' rel='stylesheet'>" & vbCrLf
        strHTML += "		<style>" & vbCrLf
        strHTML += "			.btns {" & vbCrLf
        strHTML += "				margin-top: 10px;" & vbCrLf
        strHTML += "				margin-bottom: 10px;" & vbCrLf
        strHTML += "			}" & vbCrLf
        strHTML += "		</style>" & vbCrLf
        strHTML += "	</head>" & vbCrLf
        strHTML += "	" & vbCrLf
        strHTML += "	<body class='bg-style'>" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "		<div class='container-fluid bg-dark text-white text-center py-4'>" & vbCrLf
        ' Titulo and Titulo2 go into the heading markup unescaped, so any HTML they contain is
        ' rendered as markup.
        strHTML += "			<h1>" & Titulo & "</h1>" & vbCrLf
        strHTML += "			<h3>" & Titulo2 & "</h3>" & vbCrLf
        strHTML += "		</div>" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "		<divdiv></divdiv>" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "		<div class='container mt-4'>" & vbCrLf
        strHTML += "	" & vbCrLf

        ' The card wrapper is written only when there are stats. Its wrapper class is the element
        ' the card script selects with querySelector.
        If Stats > 0 Then
            strHTML += "			<div class='row rowstyle cm'>" & vbCrLf
            strHTML += "				<div class='col-md-12 mb-4'>" & vbCrLf
            strHTML += "					<div id='seccion1'>" & vbCrLf
            strHTML += "						<div class='wrapper d-flex flex-wrap justify-content-center dynamicStyle'>" & vbCrLf
            strHTML += "							<!-- Dynamic content will be inserted here -->" & vbCrLf
            strHTML += "						</div>" & vbCrLf
            strHTML += "					</div>" & vbCrLf
            strHTML += "				</div>" & vbCrLf
            strHTML += "			</div>   " & vbCrLf
        End If

        strHTML += "" & vbCrLf
        strHTML += "			<div class='row rowstyle cm'>" & vbCrLf
        strHTML += "" & vbCrLf

        ' The filter containers are written only when a chart or table is bound. Their ids match
        ' the containerId values set in the control wrappers, so each control finds its div. The
        ' pickers come before the sliders here, which affects layout only, not binding.
        If strCharts <> "" Then
            strHTML += "				<div class='row mt-4 ml-4 subrows'>" & vbCrLf
            strHTML += "" & vbCrLf
            If bTableFilter1 Then
                strHTML += "					<div class='col'>" & vbCrLf
                strHTML += "						<div id='categoryPicker_div' class='mb-4'></div>" & vbCrLf
                strHTML += "					</div>" & vbCrLf
                strHTML += "" & vbCrLf
            End If
            If bTableFilter2 Then
                strHTML += "					<div class='col'>" & vbCrLf
                strHTML += "						<div id='categoryPicker_div2' class='mb-4'></div>" & vbCrLf
                strHTML += "					</div>" & vbCrLf
                strHTML += "" & vbCrLf
            End If
            If bTableFilter3 Then
                strHTML += "					<div class='col'>" & vbCrLf
                strHTML += "						<div id='categoryPicker_div3' class='mb-4'></div>" & vbCrLf
                strHTML += "					</div>" & vbCrLf
                strHTML += "" & vbCrLf
            End If
            If bTableFilter4 Then
                strHTML += "					<div class='col'>" & vbCrLf
                strHTML += "						<div id='categoryPicker_div4' class='mb-4'></div>" & vbCrLf
                strHTML += "					</div>" & vbCrLf
                strHTML += "" & vbCrLf
            End If
            If bTableFilter5 Then
                strHTML += "					<div class='col'>" & vbCrLf
                strHTML += "						<div id='categoryPicker_div5' class='mb-4'></div>" & vbCrLf
                strHTML += "					</div>" & vbCrLf
                strHTML += "" & vbCrLf
            End If

            If bChartFilter1 Then
                strHTML += "					<div class='col'>" & vbCrLf
                strHTML += "						<div id='slider_div' class='mb-4 sliderClass'></div>" & vbCrLf
                strHTML += "					</div>" & vbCrLf
                strHTML += "" & vbCrLf
            End If
            If bChartFilter2 Then
                strHTML += "					<div class='col'>" & vbCrLf
                strHTML += "						<div id='slider_div2' class='mb-4 sliderClass'></div>" & vbCrLf
                strHTML += "					</div>" & vbCrLf
                strHTML += "" & vbCrLf
            End If
            If bChartFilter3 Then
                strHTML += "					<div class='col'>" & vbCrLf
                strHTML += "						<div id='slider_div3' class='mb-4 sliderClass'></div>" & vbCrLf
                strHTML += "					</div>" & vbCrLf
                strHTML += "" & vbCrLf
            End If
            If bChartFilter4 Then
                strHTML += "					<div class='col'>" & vbCrLf
                strHTML += "						<div id='slider_div4' class='mb-4 sliderClass'></div>" & vbCrLf
                strHTML += "					</div>" & vbCrLf
                strHTML += "" & vbCrLf
            End If
            If bChartFilter5 Then
                strHTML += "					<div class='col'>" & vbCrLf
                strHTML += "						<div id='slider_div5' class='mb-4 sliderClass'></div>" & vbCrLf
                strHTML += "					</div>" & vbCrLf
                strHTML += "" & vbCrLf
            End If
            strHTML += "				</div>" & vbCrLf
        End If

        strHTML += "" & vbCrLf
        strHTML += "" & vbCrLf

        ' table_div holds the rendered table, and it is also the source for the Excel and PDF
        ' export buttons.
        If bTable Then
            strHTML += "				<div class='col-md-6'>" & vbCrLf
            strHTML += "					<div id='table_div' class='mb-4'></div>" & vbCrLf
            strHTML += "				</div>        " & vbCrLf
            strHTML += "" & vbCrLf
        End If

        ' chart_div matches the containerId of the chart wrapper, and it is written only when
        ' bChart is set.
        If bChart Then
            strHTML += "				<div class='col-md-6 text-center'>" & vbCrLf
            strHTML += "					<div id='chart_div'></div>" & vbCrLf
            strHTML += "				</div>        " & vbCrLf
            strHTML += "" & vbCrLf
        End If

        strHTML += "			</div>" & vbCrLf
        strHTML += "	" & vbCrLf
        strHTML += "			<div class='row rowstyle cm'>" & vbCrLf
        strHTML += "				<div class='col-md-4 text-center'>" & vbCrLf
        ' The doubled quotes in the Visual Basic string produce plain double quotes in the page,
        ' so the handler receives the id table_div.
        strHTML += "  				<button class='btn btn-success btns' onclick='exportTableToExcel(""table_div"")'>Exportar a Excel</button>" & vbCrLf
        strHTML += "				</div>" & vbCrLf
        strHTML += "				<div class='col-md-4 text-center'>" & vbCrLf
        ' Called with no argument, so downloadCSV falls back to Titulo2 plus .csv.
        strHTML += "					<button class='btn btn-warning btns' onclick='exportTableToCSV()'>Exportar a CSV</button>" & vbCrLf
        strHTML += "				</div>" & vbCrLf
        strHTML += "				<div class='col-md-4 text-center'>" & vbCrLf
        strHTML += "					<button class='btn btn-danger btns' onclick='exportTableToPDF()'>Exportar a PDF</button>" & vbCrLf
        strHTML += "				</div>" & vbCrLf
        strHTML += "			</div>" & vbCrLf
        strHTML += "		</div>" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "		<div class='container-fluid bg-dark text-white text-center py-4'>" & vbCrLf
        ' The timestamp is the server's time when the page is generated, formatted by
        ' DateTime.ToString with the current culture.
        strHTML += "			<h5>Actualización: " & DateTime.Now.ToString() & "</h5>" & vbCrLf
        strHTML += "			<p>Soluciones Ejemplo</p>" & vbCrLf
        strHTML += "		</div>" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "		<script src='https://code.jquery.com/jquery-3.5.1.slim.min.js'></script>" & vbCrLf
        strHTML += "		<script src='https://cdn.jsdelivr.net/npm/@popperjs/core@2.9.2/dist/umd/popper.min.js'></script>" & vbCrLf
        strHTML += "		<script src='https://stackpath.bootstrapcdn.com/bootstrap/4.5.2/js/bootstrap.min.js'></script>" & vbCrLf
        strHTML += "	</body>" & vbCrLf
        strHTML += "	" & vbCrLf
        strHTML += "	</html>" & vbCrLf
        strHTML += "  " & vbCrLf
        ' This style block comes after the body. Its table class names match the cssClassNames set
        ' on the table wrapper.
        strHTML += "<style>" & vbCrLf
        strHTML += "th {" & vbCrLf
        strHTML += "    padding: 12px 15px;" & vbCrLf
        strHTML += "    text-align: left;" & vbCrLf
        strHTML += "    background-color: #758075; " & vbCrLf
        strHTML += "    color: white;" & vbCrLf
        strHTML += "    font-weight: 600;" & vbCrLf
        strHTML += "    font-size: 1rem;" & vbCrLf
        strHTML += "    text-transform: uppercase;" & vbCrLf
        strHTML += "    box-shadow: 0 2px 4px rgba(0, 0, 0, 0.1);" & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += ".bg-style {" & vbCrLf
        strHTML += "    background-color: #b2b9b2; " & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += ".subrows{" & vbCrLf
        strHTML += "	width: 90%;" & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += ".sliderClass{" & vbCrLf
        strHTML += "	width: 100%;" & vbCrLf
        strHTML += "	display:flex;" & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += ".rowstyle {" & vbCrLf
        strHTML += "    background-color: #e2e5e2; " & vbCrLf
        strHTML += "	margin-top: 40px;" & vbCrLf
        strHTML += "	margin-bottom: 40px;" & vbCrLf
        strHTML += "	border: medium solid #232323;" & vbCrLf
        strHTML += "	border-radius: 15px;" & vbCrLf
        strHTML += "	text-align: center;" & vbCrLf
        strHTML += "	padding-left: 10px;" & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "" & vbCrLf
        ' oddTableRow and tableRow alternate the backgrounds of the table rows through the classes
        ' mapped in cssClassNames.
        strHTML += ".oddTableRow {" & vbCrLf
        strHTML += "    background-color: #e2e5e2; " & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += ".tableRow {" & vbCrLf
        strHTML += "    background-color: #F8F8F8; " & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "tr:hover {" & vbCrLf
        strHTML += "    background-color: #bac0ba; " & vbCrLf
        strHTML += "    transition: background-color 0.3s ease;" & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += ".selectedTableRow {" & vbCrLf
        strHTML += "    background-color: #acb3ac;" & vbCrLf
        strHTML += "    transition: background-color 0.3s ease;" & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "table {" & vbCrLf
        strHTML += "    width: 100%;" & vbCrLf
        strHTML += "    border-collapse: collapse;" & vbCrLf
        strHTML += "    font-family: 'Roboto', sans-serif;" & vbCrLf
        strHTML += "    margin: 200px 0;" & vbCrLf
        strHTML += "    box-shadow: 0 2px 10px rgba(0, 0, 0, 0.1);" & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "td, th {" & vbCrLf
        strHTML += "    padding: 10px 15px;" & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "td {" & vbCrLf
        strHTML += "    border-bottom: 1px solid #E0E0E0;" & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += ".table-container {" & vbCrLf
        strHTML += "    overflow-x: auto;" & vbCrLf
        strHTML += "    margin: 200px 0;" & vbCrLf
        strHTML += "    border-radius: 8px;" & vbCrLf
        strHTML += "    border: 1px solid #E0E0E0;" & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        ' .shadow is defined again in the next style block. That later rule has the same
        ' specificity, so it is the one the cards get.
        strHTML += ".shadow {" & vbCrLf
        strHTML += "    box-shadow: 0 1px 3px rgba(0, 0, 0, 0.12), 0 1px 2px rgba(0, 0, 0, 0.24);" & vbCrLf
        strHTML += "}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "</style>" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "<style>" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += ".wrapper {" & vbCrLf
        strHTML += "    display: flex;" & vbCrLf
        strHTML += "    flex-wrap: wrap;" & vbCrLf
        strHTML += "}  " & vbCrLf
        ' These base rules for the stat cards apply between the two breakpoints below. The inline
        ' colours set by the card script still override the background and text colour.
        strHTML += "	.stats {" & vbCrLf
        strHTML += "		display: flex;" & vbCrLf
        strHTML += "		flex-direction: column;" & vbCrLf
        strHTML += "		align-items: center;" & vbCrLf
        strHTML += "		justify-content: center;" & vbCrLf
        strHTML += "		background-color: #87CEFA;" & vbCrLf
        strHTML += "		color: #000000;" & vbCrLf
        strHTML += "		border-radius: 1rem;" & vbCrLf
        strHTML += "		margin: 0.5rem;" & vbCrLf
        strHTML += "	}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "	.shadow {" & vbCrLf
        strHTML += "		box-shadow: 0 1px 3px 0 rgb(0 0 0 / 0.1), 0 1px 2px -1px rgb(0 0 0 / 0.1);" & vbCrLf
        strHTML += "	}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "	.stat-title {" & vbCrLf
        strHTML += "		font-size: 1rem;" & vbCrLf
        strHTML += "		color: rgb(197, 194, 194);" & vbCrLf
        strHTML += "		color: white;" & vbCrLf
        strHTML += "	}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "	.stat-value {" & vbCrLf
        strHTML += "		font-size: 2rem;" & vbCrLf
        strHTML += "		font-weight: 800;" & vbCrLf
        strHTML += "	}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "	.stat-desc {" & vbCrLf
        strHTML += "		font-size: 0.75rem;" & vbCrLf
        strHTML += "		color: white;" & vbCrLf
        strHTML += "	}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "	/* Media query For smartphones */" & vbCrLf
        ' On screens 575.98px wide or narrower, the cards get padding, a border and larger text.
        strHTML += "	@media (max-width: 575.98px) {" & vbCrLf
        strHTML += "		.stats {" & vbCrLf
        strHTML += "			display: flex;" & vbCrLf
        strHTML += "			flex-direction: column;" & vbCrLf
        strHTML += "			align-items: center;" & vbCrLf
        strHTML += "			justify-content: center;" & vbCrLf
        strHTML += "			background-color: #111111;" & vbCrLf
        strHTML += "			color: #fff;" & vbCrLf
        strHTML += "			border-radius: 1rem;" & vbCrLf
        strHTML += "			border: 1px solid gray;" & vbCrLf
        strHTML += "			padding: 1rem;" & vbCrLf
        strHTML += "			margin: 0.5rem;" & vbCrLf
        strHTML += "		}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "		.stat-title {" & vbCrLf
        strHTML += "			font-size: 1.25rem;" & vbCrLf
        strHTML += "		}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "		.stat-value {" & vbCrLf
        strHTML += "			font-size: 2.5rem;" & vbCrLf
        strHTML += "		}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "		.stat-desc {" & vbCrLf
        strHTML += "			font-size: 1rem;" & vbCrLf
        strHTML += "		}" & vbCrLf
        strHTML += "	}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "	/* Media query For desktops */" & vbCrLf
        ' On screens at least 992px wide, the cards get the same enlarged look as on small
        ' screens. Widths in between keep the base rules.
        strHTML += "	@media (min-width: 992px) {" & vbCrLf
        strHTML += "		.stats {" & vbCrLf
        strHTML += "			display: flex;" & vbCrLf
        strHTML += "			flex-direction: column;" & vbCrLf
        strHTML += "			align-items: center;" & vbCrLf
        strHTML += "			justify-content: center;" & vbCrLf
        strHTML += "			background-color: #111111;" & vbCrLf
        strHTML += "			color: #fff;" & vbCrLf
        strHTML += "			border-radius: 1rem;" & vbCrLf
        strHTML += "			border: 1px solid gray;" & vbCrLf
        strHTML += "			padding: 1rem;" & vbCrLf
        strHTML += "			margin: 0.5rem;" & vbCrLf
        strHTML += "		}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "		.stat-title {" & vbCrLf
        strHTML += "			font-size: 1.25rem;" & vbCrLf
        strHTML += "		}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "		.stat-value {" & vbCrLf
        strHTML += "			font-size: 2.5rem;" & vbCrLf
        strHTML += "		}" & vbCrLf
        strHTML += "" & vbCrLf
        strHTML += "		.stat-desc {" & vbCrLf
        strHTML += "			font-size: 1rem;" & vbCrLf
        strHTML += "		}" & vbCrLf
        strHTML += "  	}" & vbCrLf
        strHTML += "</style>" & vbCrLf
        strHTML += "</html>" & vbCrLf

        ' Returns the same text that stays in strHTML until the next call.
        Return strHTML
    End Function
End Class
