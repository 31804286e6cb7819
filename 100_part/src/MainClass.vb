' Shows the terminales table in a read-only grid inside a dialog and lets the user add, edit or
' delete terminals, rescaling controls whenever the form or Panel2 is resized. Main needs
' ConnectionString and AppPath set first: it points sql at the database, makes sure the
' sincConexion column and its index exist, builds the grid columns, fills them, then blocks in
' ShowDialog. Each button handler does its database work and then reloads or trims the grid. The
' resize handlers keep the last size in module fields and scale child controls by the percentage
' change since that size. Errors are logged to a daily file under AppPath\Temp and echoed to the
' console.
Imports System.Data.SqlClient
Imports SQLCloudV24
Imports System.Globalization
Imports System.IO

Public Class MainClass
    ''' <summary>
    ''' Must be set before Main, which hands it to sql; the new and edit handlers also pass it on.
    ''' </summary>
    Public ConnectionString As String
    ''' <summary>
    ''' Base folder for the row icon under imagenes and for log files under Temp; must be set before
    ''' Main.
    ''' </summary>
    Public AppPath As String

    Public sql As New SQLServerTools
    ''' <summary>
    ''' Passed to the edit form and to the delete confirmation; empty unless the caller sets it.
    ''' </summary>
    Public Uid As String = ""

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub Main()
        InitializeComponent()

        ' Comes first because every later step queries through sql.
        sql.SetConnection(ConnectionString)

        Try
            ' ActualizaDB catches its own errors, so setup continues after a failed upgrade.
            ' PreparaGrid must run before LlenaGrid because rows are added as five positional
            ' values matching its columns. An exception from PreparaGrid, such as a missing icon
            ' file, skips ShowDialog and is written only to the console.
            ActualizaDB()
            PreparaGrid()
            LlenaGrid()
            Me.ShowDialog()
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Safe to run on every start: each statement is guarded by IF NOT EXISTS or IS NULL, so a
    ''' second run changes nothing. The first failing statement is logged and the remaining steps
    ''' are skipped.
    ''' </summary>
    Private Sub ActualizaDB()
        Try
            Console.WriteLine("Crea Col: " & sql.SQLExec("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'terminales' AND column_name = 'sincConexion')ALTER TABLE terminales ADD sincConexion INT"))
            Console.WriteLine(sql.SQLExec("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name='idx_terminales_sincConexion' AND  object_id = OBJECT_ID('terminales')) CREATE NONCLUSTERED INDEX [idx_terminales_sincConexion] ON [terminales] (sincConexion)"))
            ' Backfills existing rows so sincConexion holds 0 instead of NULL.
            Console.WriteLine("Actualiza col: " & sql.SQLExec("UPDATE terminales SET sincConexion = 0 WHERE sincConexion IS NULL"))
        Catch ex As Exception
            logFile("Error al generar al caneda de conexión: " & ex.ToString)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' A zero here means the baseline has not been captured yet; the first Resize event fills it
    ''' in.
    ''' </summary>
    Private PanelAntiguaAltura As Single                     ' variable de módulo
    Private PanelAntiguoAncho As Single                      ' variable de módulo
    Private FormAntiguaAltura As Single                     ' variable de módulo
    Private FormAntiguoAncho As Single                      ' variable de módulo

    ''' <summary>
    ''' Minimums are 80% of the size seen on the first resize; later resizes are clamped up to them.
    ''' </summary>
    Private PanelAlturaMin As Single                        ' variable de módulo
    Private PanelAnchoMin As Single                         ' variable de módulo
    Private FormAlturaMin As Single                         ' variable de módulo
    Private FormAnchoMin As Single                          ' variable de módulo

    Private Sub Panel2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel2.Resize
        ' Example: if the panel is first 500x300, the width baseline is 500 with a minimum of 400,
        ' and the height baseline is 280 with a minimum of 240. Because the height baseline is 20
        ' less than the real height, this first call finds a 20 px change and scales controls by
        ' 20/280, about 7.14%.
        If PanelAntiguoAncho = 0 Then                              ' requiere Get del tamaño original
            PanelAntiguoAncho = Panel2.Width
            PanelAnchoMin = Panel2.Width * 0.8
        End If

        If PanelAntiguaAltura = 0 Then                              ' requiere Get del tamaño original
            PanelAntiguaAltura = Panel2.Height - 20
            PanelAlturaMin = Panel2.Height * 0.8
        End If

        If Panel2.Height < PanelAlturaMin Then Panel2.Height = PanelAlturaMin
        If Panel2.Width < PanelAnchoMin Then Panel2.Width = PanelAnchoMin
        ' ajustamos los controles del Formulario con respecto a su altura y anchura original
        AjustaControlesPanel(Panel2, PanelAntiguaAltura, PanelAntiguoAncho)

        ' Saving the size makes the next call scale relative to it, so changes compound step by
        ' step rather than being measured from the original size.
        PanelAntiguaAltura = Panel2.Height                          ' salva la última altura
        PanelAntiguoAncho = Panel2.Width                          ' salva la última anchura
    End Sub

    ''' <summary>
    ''' Top and Height scale by the height percentage, Left and Width by the width percentage.
    ''' Example: widening 400 to 500 is 25%, so a control at Left 40 with Width 80 becomes 50 and
    ''' 100. Only direct children move, and results are rounded to whole pixels on each call.
    ''' </summary>
    Public Sub AjustaControlesPanel(ByVal Panel1 As System.Windows.Forms.Panel, ByVal AntHeight As Single, ByVal AntWidth As Single)
        ' Procedimiento que escala los controles del Formulario con respecto a su altura y anchura original
        If Panel1.Height <> AntHeight Or Panel1.Width <> AntWidth Then              ' si ha cambiado de tamaño
            Dim PorcentajeAltura As Double = ((Panel1.Height - AntHeight) * 100) / AntHeight      ' calcula el % de cambio en la altura
            Dim PorcentajeAnchura As Double = ((Panel1.Width - AntWidth) * 100) / AntWidth            ' calcula el % de cambio en la anchura
            Dim objeto As Windows.Forms.Control                                                    ' objeto genérico('' aquí puede reconocerse)
            For Each objeto In Panel1.Controls                                         ' para cada objeto (el tipo lo toma de la colección)
                objeto.Top = objeto.Top + (PorcentajeAltura * objeto.Top) / 100                 ' aplica el nuevo %
                objeto.Left = objeto.Left + (PorcentajeAnchura * objeto.Left) / 100                 ' aplica el nuevo %
                objeto.Width = objeto.Width + (PorcentajeAnchura * objeto.Width) / 100              ' aplica el nuevo %
                objeto.Height = objeto.Height + (PorcentajeAltura * objeto.Height) / 100            ' aplica el nuevo %
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same scheme as Panel2_Resize, applied to the form itself; the scaling routine also resizes
    ''' fonts.
    ''' </summary>
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If FormAntiguoAncho = 0 Then                              ' requiere Get del tamaño original
            FormAntiguoAncho = Me.Width
            FormAnchoMin = Me.Width * 0.8
        End If

        If FormAntiguaAltura = 0 Then                              ' requiere Get del tamaño original
            FormAntiguaAltura = Me.Height - 20
            FormAlturaMin = Me.Height * 0.8
        End If

        If Me.Height < FormAlturaMin Then Me.Height = FormAlturaMin
        If Me.Width < FormAnchoMin Then Me.Width = FormAnchoMin

        If Me.WindowState <> FormWindowState.Maximized Then
            If Me.Height < FormAlturaMin Then Me.Height = FormAlturaMin - 100
            If Me.Width < FormAnchoMin Then Me.Width = FormAnchoMin - 100
        End If

        ' ajustamos los controles del Formulario con respecto a su altura y anchura original
        AjustaControlesForm(Me, FormAntiguaAltura, FormAntiguoAncho)

        FormAntiguaAltura = Me.Height                          ' salva la última altura
        FormAntiguoAncho = Me.Width                          ' salva la última anchura
    End Sub

    ''' <summary>
    ''' Works like AjustaControlesPanel, but also resizes fonts. Non-grid fonts grow by 80% of the
    ''' width change: 25% wider turns 10 pt into 12 pt. Height changes never affect fonts. Grids
    ''' keep their font and have their column widths scaled instead.
    ''' </summary>
    Public Sub AjustaControlesForm(ByVal Formulario As System.Windows.Forms.Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        ' Procedimiento que escala los controles del Formulario con respecto a su altura y anchura original
        If Formulario.Height <> AntHeight Or Formulario.Width <> AntWidth Then              ' si ha cambiado de tamaño
            Dim PorcentajeAltura As Double = ((Formulario.Height - AntHeight) * 100) / AntHeight      ' calcula el % de cambio en la altura
            Dim PorcentajeAnchura As Double = ((Formulario.Width - AntWidth) * 100) / AntWidth            ' calcula el % de cambio en la anchura
            Dim objeto As Windows.Forms.Control                                                    ' objeto genérico('' aquí puede reconocerse)
            For Each objeto In Formulario.Controls                                         ' para cada objeto (el tipo lo toma de la colección)
                objeto.Top = objeto.Top + (PorcentajeAltura * objeto.Top) / 100                 ' aplica el nuevo %
                objeto.Left = objeto.Left + (PorcentajeAnchura * objeto.Left) / 100                 ' aplica el nuevo %
                objeto.Width = objeto.Width + (PorcentajeAnchura * objeto.Width) / 100              ' aplica el nuevo %
                objeto.Height = objeto.Height + (PorcentajeAltura * objeto.Height) / 100            ' aplica el nuevo %
                If TypeOf (objeto) Is DataGridView Then
                    AdjustDataGridViewCellFontAndWidth(objeto, PorcentajeAnchura)
                Else
                    Dim f As Single = objeto.Font.Size + (PorcentajeAnchura * 0.8 * objeto.Font.Size) / 100
                    objeto.Font = New Font(objeto.Font.FontFamily, f, objeto.Font.Style)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only column widths change, by the same percentage as the form width: at 25%, a 120 px column
    ''' becomes 150.
    ''' </summary>
    Public Sub AdjustDataGridViewCellFontAndWidth(ByVal dataGridView As DataGridView, ByVal WidthPercentage As Double)
        Dim width As Int32
        For Each column As DataGridViewColumn In dataGridView.Columns
            width = column.Width + (WidthPercentage * column.Width) / 100
            column.Width = width
        Next
    End Sub

    ''' <summary>
    ''' Column positions are fixed: 0 icon, 1 Terminal, 2 Descripcion, 3 status, 4 fecha. LlenaGrid
    ''' and the buttons read cells by these indexes, so reordering breaks them. A second call would
    ''' add another set of columns.
    ''' </summary>
    Public Sub PreparaGrid()
        Dim icoImage As New DataGridViewImageColumn()
        Dim x As Integer

        icoImage.HeaderText = ""
        ' Image.FromFile throws if the file is missing, and Main's catch receives it.
        icoImage.Image = Image.FromFile(AppPath & "/imagenes/terminal_small.png")

        grid.Columns.Add(icoImage)

        x = grid.Columns.Add("Terminal", "Terminal")
        grid.Columns(x).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        x = grid.Columns.Add("Descripcion", "Descripción")
        grid.Columns(x).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        x = grid.Columns.Add("status", "Estado")
        grid.Columns(x).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        x = grid.Columns.Add("fecha", "Ultima fecha conexión")
        grid.Columns(x).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        grid.ReadOnly = True
        grid.AllowUserToAddRows = False
        grid.AllowUserToDeleteRows = False
    End Sub

    ''' <summary>
    ''' Rebuilds every row from the table, sorted by terminal. If a row fails, the error is logged
    ''' and the rows added so far stay.
    ''' </summary>
    Public Sub LlenaGrid()
        Try
            Dim ci As CultureInfo = CultureInfo.InvariantCulture
            Dim dt As DataTable = sql.SQLTable("SELECT * FROM terminales ORDER BY terminal")
            Dim rowN As Integer = 0
            Dim f1 As String = ""

            grid.Rows.Clear()
            For Each row As DataRow In dt.Rows

                ' cNull turns DBNull or Nothing into "", so a terminal with no last contact shows
                ' a blank date.
                If cNull(row("ultimocontacto")) <> "" Then
                    ' The text must match this exact format, or ParseExact throws and ends the
                    ' reload. The parsed value has no kind, so ToLocalTime treats it as UTC and
                    ' the cell shows local time in the same format.
                    f1 = DateTime.ParseExact("" & row("ultimocontacto"), "yyyy-MM-dd HH:mm:ss", ci).ToLocalTime.ToString("yyyy-MM-dd HH:mm:ss")
                Else
                    f1 = ""
                End If

                ' Concatenating with "" turns a DBNull status into "", so Cells(3).Value.ToString
                ' below always has a string.
                rowN = grid.Rows.Add(Image.FromFile(AppPath & "/imagenes/terminal_small.png"), row("terminal"), row("description"), "" & row("status"), f1)
                grid.Rows(rowN).Height = 100

                ' The status prefix sets the row colour: "Error:" gives red, "Ok." gives green,
                ' and anything else keeps the default.
                If grid.Rows(rowN).Cells(3).Value.ToString.StartsWith("Error:") Then
                    For Each cell As DataGridViewCell In grid.Rows(rowN).Cells
                        cell.Style.BackColor = Color.Red
                    Next
                ElseIf grid.Rows(rowN).Cells(3).Value.ToString.StartsWith("Ok.") Then
                    For Each cell As DataGridViewCell In grid.Rows(rowN).Cells
                        cell.Style.BackColor = Color.Green
                    Next
                End If
            Next

            dt.Dispose()
        Catch ex As Exception
            logFile("Error al actualizar: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed text. For Nothing, ToString throws, which is caught and turned into "".
    ''' </summary>
    Public Function cNull(ByVal dato) As String
        Try
            Return dato.ToString.Trim
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Keeps one log file per day, named with yyyyMMdd. Each call deletes the file dated exactly
    ''' ten days earlier, then appends a timestamped line. Write failures are ignored, but the line
    ''' always goes to the console.
    ''' </summary>
    Public Sub logFile(ByVal sData As String)
        sData &= vbCrLf
        Dim filePath As Object = String.Format("{0}\Temp\LogTerminales{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10))

        If File.Exists(filePath) Then
            System.IO.File.Delete(filePath)
        End If

        filePath = String.Format("{0}\Temp\LogTerminales{1:yyyyMMdd}.txt", AppPath, Now)

        Try
            System.IO.File.AppendAllText(filePath, Now.ToString & " --- " & sData)
        Catch ex As Exception

        End Try

        Console.Write(Now.ToString & " --- " & sData)
    End Sub

    Private Sub btnNewTerminal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewTerminal.Click
        Dim f As New frmMantTerminales

        f.ConnectionString = Me.ConnectionString
        f.NewTerminal()

        ' Reload so the new terminal appears in the grid.
        LlenaGrid()
    End Sub

    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click
        Dim f As frmMantTerminales

        If grid.SelectedCells Is Nothing Then
            Return
        ElseIf grid.SelectedCells.Count = 0 Then
            Return
        End If

        ' Column 1 holds the terminal code. When several rows are selected, only the row of the
        ' first selected cell is used.
        Console.WriteLine(grid.Rows(grid.SelectedCells(0).RowIndex).Cells(1).Value.ToString)

        f = New frmMantTerminales

        f.ConnectionString = Me.ConnectionString
        f.Uid = Me.Uid
        f.AppPath = Me.AppPath
        f.EditTerminal(grid.Rows(grid.SelectedCells(0).RowIndex).Cells(1).Value.ToString)

        ' Reload to show the edits.
        LlenaGrid()
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If grid.SelectedCells Is Nothing Then
            Return
        ElseIf grid.SelectedCells.Count = 0 Then
            Return
        End If

        Dim d As New SolbeRix.FenriBexDialogs
        Dim terminal As String = grid.Rows(grid.SelectedCells(0).RowIndex).Cells(1).Value.ToString

        ' Deletes only when Question returns True.
        If d.Question("Desea eliminar la terminal: " & terminal, Uid, AppPath) Then
            ' Doubling single quotes keeps a terminal name containing ' inside the SQL literal.
            sql.SQLExec("DELETE FROM terminales WHERE terminal = '" & terminal.Replace("'", "''") & "'")

            ' ToList copies the rows, so removing from grid.Rows does not disturb the loop. Every
            ' row with that terminal is removed without reloading the grid.
            For Each row As DataGridViewRow In grid.Rows.Cast(Of DataGridViewRow).ToList
                If row.Cells(1).Value = terminal Then
                    grid.Rows.Remove(row)
                End If
            Next
        End If
    End Sub

End Class
