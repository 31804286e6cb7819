' Shows a status grid of sales terminals and checks each terminal's own database against the
' central database for a chosen date range. The caller sets ConnectionString and AppPath, then
' calls Main, which connects the shared sql helper, lists the terminals and opens the form as a
' modal dialog. The refresh button runs RefreshGrid. For each terminal it runs the same sales and
' cash-flow totals twice: once on the central rows filtered by terminal and once on the terminal's
' own database. It then colours the row by whether the two agree. The export button writes the
' grid to a CSV file under AppPath, and resizing rescales every control proportionally.
Imports System.ComponentModel
Imports System.IO
Imports System.Globalization

Public Class MainClass
    Public ConnectionString As String
    Public AppPath As String
    ''' <summary>
    ''' Helper bound to the central database once Main calls SetConnection; SetGrid and RefreshGrid
    ''' run all their central queries through it.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools
    Public StopGrid As Boolean = False
    Public Uid As String = ""
    Public gf As New SQLCloudV24.GlobalFunctions
    ''' <summary>
    ''' Invariant culture makes parsing of the last-contact timestamp independent of the machine's
    ''' regional settings.
    ''' </summary>
    Private provider As CultureInfo = CultureInfo.InvariantCulture


    ''' <summary>
    ''' The order matters: the grid must exist before SetGrid fills it, and the connection must be
    ''' set before SetGrid queries terminales; ShowDialog blocks until the form closes.
    ''' </summary>
    Public Sub Main()

        InitializeComponent()
        sql.SetConnection(ConnectionString)
        SetGrid()
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Fills only the first three columns (terminal, description, status) with no comparison
    ''' figures; prepending "" turns a null database value into an empty string.
    ''' </summary>
    Sub SetGrid()
        DataGridView1.Rows.Clear()
        Dim tbTerminales As DataTable
        tbTerminales = sql.SQLTable("SELECT * FROM terminales ORDER BY terminal")
        Dim lcont = 0
        For Each row As DataRow In tbTerminales.Rows
            DataGridView1.Rows.Add()
            DataGridView1.Rows(lcont).Cells(0).Value = row.Item("terminal")
            DataGridView1.Rows(lcont).Cells(1).Value = "" & row.Item("description")
            DataGridView1.Rows(lcont).Cells(2).Value = "" & row.Item("status")
            lcont += 1
        Next
    End Sub
    ''' <summary>
    ''' The Static locals keep the previous size between Resize events, so each call scales controls
    ''' by the change since the last event rather than since startup.
    ''' </summary>
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Static lAntHeight As Single
        Static lAntWidth As Single
        Static lMinHeight As Single
        Static lMinWidth As Single
        ' On the first event the current size is recorded and 80% of it becomes the minimum width
        ' or height that the checks below enforce.
        If lAntWidth = 0 Then
            lAntWidth = MyBase.Width
            lMinWidth = MyBase.Width * 0.8
        End If
        If lAntHeight = 0 Then
            lAntHeight = MyBase.Height - 20
            lMinHeight = MyBase.Height * 0.8
        End If
        If Me.Height < lMinHeight Then
            Me.Height = lMinHeight
        End If
        If Me.Width < lMinWidth Then
            Me.Width = lMinWidth
        End If
        If Me.WindowState <> FormWindowState.Maximized Then
            If Me.Height < lMinHeight Then
                Me.Height = lMinHeight - 100
            End If
            If Me.Width < lMinWidth Then
                Me.Width = lMinWidth - 100
            End If

        End If
        ' Scaling uses the size from before this event; storing the new size afterwards makes the
        ' next event measure only its own change.
        AjustaControlesForm(Me, lAntHeight, lAntWidth)
        lAntHeight = Me.Height
        lAntWidth = Me.Width
    End Sub

    ''' <summary>
    ''' Scales position, size and font of each top-level control of the form by the percentage
    ''' change. For example, a width going from 800 to 1000 gives PorcCambioRelW = 25, so a Left of
    ''' 100 becomes 125 and a width of 200 becomes 250.
    ''' </summary>
    Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        Dim ctl As Control
        Dim PorcCambioRelH As Double
        Dim PorcCambioRelW As Double
        Dim FuenteLbl As Single
        If Formulario.Height <> AntHeight Or Formulario.Width <> AntWidth Then
            PorcCambioRelH = ((Formulario.Height - AntHeight) * 100) / AntHeight
            PorcCambioRelW = ((Formulario.Width - AntWidth) * 100) / AntWidth
            For Each ctl In Formulario.Controls
                ctl.Top += ctl.Top * PorcCambioRelH / 100
                ctl.Left += ctl.Left * PorcCambioRelW / 100
                ctl.Width += ctl.Width * PorcCambioRelW / 100
                ctl.Height += ctl.Height * PorcCambioRelH / 100
                ' The font follows 80% of the width change: a 10pt font with a 25% wider form
                ' becomes 10 + 25*0.8*10/100 = 12pt.
                FuenteLbl = ctl.Font.Size + (PorcCambioRelW * 0.8 * ctl.Font.Size / 100)
                Dim FuenteAnt As Font = ctl.Font
                ctl.Font = New Font(FuenteAnt.FontFamily, FuenteLbl, FuenteAnt.Style)
                ' Disposes the replaced font unless it is the form's own font, which other
                ' controls may still share.
                If FuenteAnt IsNot Formulario.Font Then
                    FuenteAnt.Dispose()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid row by row; a failure for one terminal is caught inside the loop, so the
    ''' other terminals are still processed.
    ''' </summary>
    Sub RefreshGrid()
        Try

            DataGridView1.Rows.Clear()
            Dim tbTerminales As DataTable
            tbTerminales = sql.SQLTable("SELECT * FROM terminales ORDER BY terminal")
            Dim cont = 0
            ' Dates are sent as yyyyMMdd strings, and BETWEEN includes both ends of the range.
            Dim dataini = Me.dteInicial.Value.ToString("yyyyMMdd")
            Dim dataFin = dteFinal.Value.ToString("yyyyMMdd")

            For Each row As DataRow In tbTerminales.Rows
                Try

                    ' Doubling single quotes keeps a terminal code that contains a quote inside
                    ' the SQL string literal.
                    Dim sTerminal As String = ("" & row.Item("terminal")).Replace("'", "''")
                    Dim sSQL
                    sSQL = "SELECT "
                    'ventas
                    sSQL += "(SELECT COUNT(*) FROM ventas WHERE estado = 'CO' AND cierre = 0 AND f_emision BETWEEN '" & dataini & "' AND '" & dataFin & "' AND terminal = '" & sTerminal & "') As NTickets, "
                    ' Line total is quantity * prcantidad * price less the percentage discount
                    ' plus the percentage tax, rounded to 2 decimals; for example 2 * 1 * 10 * 0.9
                    ' * 1.16 = 20.88. ISNULL returns 0 when nothing matches.
                    sSQL += "(SELECT ROUND(ISNULL(SUM(pv.cantidad * pv.prcantidad * ( pv.precio * (1 - (pv.descuento/100)) * (1+(pv.impuesto/100) ) ) ), 0), 2) " &
                        " FROM partvta pv INNER JOIN ventas v ON pv.venta = v.venta " &
                        "WHERE v.estado = 'CO' AND v.cierre = 0 AND v.f_emision BETWEEN '" & dataini & "' AND '" & dataFin & "' AND terminal = '" & sTerminal & "') As TotalVentas, "
                    sSQL += "(SELECT COUNT(*) FROM flujo WHERE fecha BETWEEN '" & dataini & "' AND '" & dataFin & "' AND terminal = '" & sTerminal & "') As NFlujo, "
                    ' 'I' movements add their amount and 'E' movements subtract it; any other
                    ' value yields NULL, which SUM ignores.
                    sSQL += "(SELECT ISNULL( SUM(CASE WHEN ING_EG = 'I' THEN importe WHEN ING_EG = 'E' THEN (importe * -1) End), 0) FROM flujo WHERE fecha BETWEEN '" & dataini & "' AND '" & dataFin & "' AND terminal = '" & sTerminal & "') As TotalFlujo "

                    Console.WriteLine(sSQL)
                    Dim tbRep As DataTable

                    tbRep = sql.SQLTable(sSQL)
                    DataGridView1.Rows.Add()
                    DataGridView1.Rows(cont).Cells(0).Value = row.Item("terminal")
                    DataGridView1.Rows(cont).Cells(1).Value = "" & row.Item("description")
                    DataGridView1.Rows(cont).Cells(2).Value = "" & row.Item("status")
                    Dim sconnTer As String
                    Dim tsFecha As String = ""
                    Try
                        ' ParseExact returns an unspecified-kind date, and ToLocalTime treats that
                        ' as UTC; if parsing fails the column stays empty and the row is still
                        ' filled.
                        tsFecha = Date.ParseExact("" & row.Item("ultimocontacto"), "yyyy-MM-dd HH:mm:ss", provider).ToLocalTime.ToString("yyyy-MM-dd HH:mm:ss")
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try

                    DataGridView1.Rows(cont).Cells(3).Value = tsFecha
                    DataGridView1.Rows(cont).Cells(4).Value = tbRep.Rows(0).Item("NTickets")
                    DataGridView1.Rows(cont).Cells(6).Value = tbRep.Rows(0).Item("TotalVentas")
                    DataGridView1.Rows(cont).Cells(9).Value = tbRep.Rows(0).Item("NFlujo")
                    DataGridView1.Rows(cont).Cells(11).Value = tbRep.Rows(0).Item("TotalFlujo")


                    ' Each terminal row carries its own server, catalog and credentials, which are
                    ' used to reach that terminal's database directly.
                    sconnTer = "Data Source=" & row.Item("data_source") & ";Initial Catalog=" & row.Item("initial_catalog") & ";User ID=" & row.Item("user_id") & ";Password=" & row.Item("password") & ";Persist Security Info=True"
                    ' Opening and closing the connection first means an unreachable terminal
                    ' raises its error here, so control goes to the row's error handling before
                    ' any terminal query runs.
                    Using sqlConnection4 As New System.Data.SqlClient.SqlConnection(sconnTer)
                        sqlConnection4.Open()
                        sqlConnection4.Close()
                        sqlConnection4.Dispose()
                    End Using

                    Dim sqlT As New SQLCloudV24.SQLServerTools
                    sqlT.SetConnection(sconnTer)


                    ' Same four figures as the central query, but without the terminal filter,
                    ' because the terminal's database holds only its own data.
                    Dim sSQLT
                    sSQLT = "SELECT "
                    'ventas
                    sSQLT += "(SELECT COUNT(*) FROM ventas WHERE estado = 'CO' AND cierre = 0 AND f_emision BETWEEN '" & dataini & "' AND '" & dataFin & "') As NTickets, "
                    sSQLT += "(SELECT ROUND(ISNULL(SUM(pv.cantidad * pv.prcantidad * ( pv.precio * (1 - (pv.descuento/100)) * (1+(pv.impuesto/100) ) ) ), 0), 2) " &
                        " FROM partvta pv INNER JOIN ventas v ON pv.venta = v.venta " &
                        "WHERE v.estado = 'CO' AND v.cierre = 0 AND v.f_emision BETWEEN '" & dataini & "' AND '" & dataFin & "') As TotalVentas, "
                    sSQLT += "(SELECT COUNT(*) FROM flujo WHERE fecha BETWEEN '" & dataini & "' AND '" & dataFin & "') As NFlujo, "
                    sSQLT += "(SELECT ISNULL( SUM(CASE WHEN ING_EG = 'I' THEN importe WHEN ING_EG = 'E' THEN (importe * -1) End), 0) FROM flujo WHERE fecha BETWEEN '" & dataini & "' AND '" & dataFin & "') As TotalFlujo "

                    Console.WriteLine(sSQLT)
                    Dim tbRepT As DataTable

                    tbRepT = sqlT.SQLTable(sSQLT)
                    DataGridView1.Rows(cont).Cells(5).Value = tbRepT.Rows(0).Item("NTickets")
                    DataGridView1.Rows(cont).Cells(7).Value = tbRepT.Rows(0).Item("TotalVentas")
                    DataGridView1.Rows(cont).Cells(10).Value = tbRepT.Rows(0).Item("NFlujo")
                    DataGridView1.Rows(cont).Cells(12).Value = tbRepT.Rows(0).Item("TotalFlujo")

                    ' Column 8 is the sales difference and column 13 the cash-flow difference,
                    ' both computed as central minus terminal.
                    DataGridView1.Rows(cont).Cells(8).Value = tbRep.Rows(0).Item("TotalVentas") - tbRepT.Rows(0).Item("TotalVentas")
                    DataGridView1.Rows(cont).Cells(13).Value = tbRep.Rows(0).Item("TotalFlujo") - tbRepT.Rows(0).Item("TotalFlujo")

                    ' Green only when both differences are exactly zero; any mismatch, even a
                    ' rounding one, gives yellow.
                    If tbRep.Rows(0).Item("TotalVentas") - tbRepT.Rows(0).Item("TotalVentas") = 0 And tbRep.Rows(0).Item("TotalFlujo") - tbRepT.Rows(0).Item("TotalFlujo") = 0 Then
                        DataGridView1.Rows(cont).DefaultCellStyle.BackColor = Color.LightGreen
                    Else
                        DataGridView1.Rows(cont).DefaultCellStyle.BackColor = Color.Yellow
                    End If

                    Console.WriteLine("OK: " & row.Item("terminal"))

                    cont += 1
                Catch ex As Exception
                    ' A failed terminal is shown in red, with the error text in the status column
                    ' and its terminal and difference figures set to 0.
                    DataGridView1.Rows(cont).DefaultCellStyle.BackColor = Color.Red
                    Console.WriteLine("Failed: " & row.Item("terminal"))
                    Console.WriteLine("Error: " & ex.ToString)
                    Dim errstring As String = ex.ToString
                    ' When the exception text contains this code, a fixed Spanish message replaces
                    ' the full exception text shown in the status column.
                    If errstring.IndexOf("0x80131904") >= 0 Then
                        errstring = "Problema de comunicación (VPN)"
                    End If
                    DataGridView1.Rows(cont).Cells(2).Value = "Error: " & errstring
                    DataGridView1.Rows(cont).Cells(5).Value = 0
                    DataGridView1.Rows(cont).Cells(7).Value = 0
                    DataGridView1.Rows(cont).Cells(10).Value = 0
                    DataGridView1.Rows(cont).Cells(12).Value = 0

                    DataGridView1.Rows(cont).Cells(8).Value = 0
                    DataGridView1.Rows(cont).Cells(13).Value = 0

                    cont += 1
                End Try
            Next
        Catch ex1 As Exception
            ' Catches failures outside the per-terminal loop, such as the central terminales
            ' query; these are only written to the console.
            Console.WriteLine("Error: " & ex1.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the whole CSV in memory: first a header row of the column titles, then one line per
    ''' data row, with each cell escaped by CampoCSV.
    ''' </summary>
    Sub ExportarCSV()
        Try

            Dim sDatos As String = ""

            'Se obtienen los encabezados
            Dim sEncabezado As New List(Of String)
            For Each col As DataGridViewColumn In DataGridView1.Columns
                sEncabezado.Add(col.HeaderText)
                sDatos += col.HeaderText & ","
            Next
            ' Drops the trailing comma; with no columns Substring(0, -1) throws, and the catch
            ' below reports it in a message box.
            sDatos = sDatos.Substring(0, sDatos.Length - 1)
            sDatos += Environment.NewLine

            'Se obtienen los datos de las filas
            Dim sDatosRows As New List(Of String)
            For Each row As DataGridViewRow In DataGridView1.Rows
                ' Skips the empty placeholder row that the grid adds for new entries.
                If row.IsNewRow = False Then 'Para omitir la ultima fila contenedora 

                    For Each cell As DataGridViewCell In row.Cells
                        sDatos += (CampoCSV(cell.Value) & ",") 'Se obtiene el valor de cada celda con el simbolo , y se concatena a la sDatos
                    Next
                    sDatos = sDatos.Substring(0, sDatos.Length - 1)
                    sDatos += Environment.NewLine
                End If
            Next
            'Para generar Datos
            Dim path = AppPath & "\estatusterminales"

            If Not Directory.Exists(path) Then
                Directory.CreateDirectory(path)
            End If

            ' Time parts are not zero-padded, so 9:05 gives "_9_5"; two exports within the same
            ' minute use the same name.
            Dim File As String = path & "\Estatus" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & ".csv"

            ' FileMode.Create replaces an existing file of the same name; WriteLine adds one more
            ' line break after the final row.
            Using writer As StreamWriter = New StreamWriter(System.IO.File.Open(File, FileMode.Create))
                writer.WriteLine(sDatos)
            End Using
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.ToString)
            MessageBox.Show("Error: " & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Quotes a field only when it contains a comma, quote, CR or LF, doubling inner quotes; for
    ''' example a"b,c becomes "a""b,c". Nothing becomes an empty field.
    ''' </summary>
    Private Function CampoCSV(valor As Object) As String
        Dim s As String = "" & valor
        If s.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" & s.Replace("""", """""") & """"
        End If
        Return s
    End Function

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        RefreshGrid()
    End Sub

    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        ExportarCSV()
    End Sub
    ''' <summary>
    ''' Returns the trimmed text of a value, or "" when ToString fails, as it does for Nothing.
    ''' </summary>
    Function cNull(dato As Object) As String
        Try
            Return dato.ToString.Trim()
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Appends a timestamped line to the current day's log under AppPath\Temp and echoes it to the
    ''' console.
    ''' </summary>
    Public Sub logFile(sData As String)
        sData = sData & vbCrLf
        ' Deletes only the log from exactly ten days ago, so files from days on which the method
        ' never ran are not removed later.
        Dim fileDelete = String.Format("{0}\Temp\Concentrador_ticket{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10))
        If System.IO.File.Exists(fileDelete) Then
            System.IO.File.Delete(fileDelete)
        End If
        Dim file = String.Format("{0}\Temp\Concentrador_ticket{1:yyyyMMdd}.txt", AppPath, Now)
        ' Errors while appending are ignored, for example a missing Temp folder, which
        ' AppendAllText does not create; the console line is still written.
        Try
            System.IO.File.AppendAllText(file, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub


End Class
