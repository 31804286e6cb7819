' Shows a modal list of completed REM and DEV sales that have a GUID, have status 'Ok.' and are
' not yet invoiced. From the list the user either opens an invoicing web page for the chosen sale
' or runs a stored script that emails it. Main builds the controls, connects sqlt and shows the
' dialog. Load then fills the grid, and the cell, key and button handlers end in returnControl or
' EjecutaNetScript. The chosen sale number is left in ReturnValue, which is empty when the dialog
' is cancelled. EjecutaNetScript loads script code from the formatosdelta table through
' scriptsConnectionString. ObtieneParametro reads values out of MyParameters, a string of the form
' ?name=value?name=value.
Imports SQLCloudV24
Public Class MainClass
    Public ConnectionString As String
    Public SQLCloud As SQLCloud
    Public POS As Object
    ''' <summary>
    ''' Uid and Estacion start as "SYS". They are sent to the email script and to every script run.
    ''' </summary>
    Public Uid As String = "SYS"
    Public Estacion As String = "SYS"
    Public AppPath As String = ""
    ''' <summary>
    ''' Holds the VENTA value of the chosen row after returnControl, or "" after Cancel.
    ''' </summary>
    Public ReturnValue As String = ""
    Public sqlt As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' Expected in the ?name=value?name=value form that ObtieneParametro parses.
    ''' </summary>
    Public MyParameters As String = ""
    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Used only to read formatosdelta. Sales, clients and cfd_datos are read through
    ''' ConnectionString.
    ''' </summary>
    Public scriptsConnectionString As String

    ''' <summary>
    ''' AppPath must be set before Main is called, because inicializaComponentes loads the button
    ''' images from it at once.
    ''' </summary>
    Sub Main()
        'Recupera parámetros del sistema
        inicializaComponentes()

        'Asigna la conexión a SQLCloud
        sqlt.SetConnection(ConnectionString)

        ' ShowDialog raises Load, which runs the grid query. It returns once returnControl or
        ' Cancel closes the form.
        Me.ShowDialog()
    End Sub


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.AcceptButton = btnAceptar
        Me.CancelButton = btnCancelar

        ' Setting DataSource creates the eight query columns at indexes 0 to 7. Index 5 is the
        ' GUID, and indexes 6 and 7 hold only the literal texts 'Facturar' and 'Correo'.
        DataGridView1.DataSource = gf.SQLTable("SELECT VENTA, clients.nombre As 'CLIENTE', LTrim(RTrim(serieDocumento)) As 'SERIE', no_referen As 'NO. DOC', importe + impuesto As 'TOTAL', ventas.GUID, 'Facturar' As 'FACTURAR', 'Correo' As 'CORREO' FROM ventas, clients WHERE clients.cliente = ventas.cliente AND ventas.statusazure = 'Ok.' AND ventas.GUID IS NOT NULL AND (tipo_doc = 'REM' OR tipo_doc = 'DEV') AND ventas.estado = 'CO' AND facturado IS NULL ORDER BY venta DESC", ConnectionString)

        DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ' The two button columns are appended after the eight data columns, so they sit at indexes
        ' 8 and 9. CellClick, DoubleClick and CellPainting test those indexes, so any change to
        ' the query's column list moves them.
        setButtonColumn("Facturar", 80, "FACTURAR", "Left", "")
        setButtonColumn("Correo", 80, "CORREO", "Left", "")

        'Oculta columnas 
        DataGridView1.Columns(5).Visible = False
        ' Indexes 6 and 7 are hidden because buttons 8 and 9 show the same texts.
        DataGridView1.Columns(6).Visible = False
        DataGridView1.Columns(7).Visible = False

        DataGridView1.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataGridView1.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        ' "c2" shows the sum of importe and impuesto as currency with two decimals in the current
        ' culture, so 1160 shows as $1,160.00 where that culture uses $.
        DataGridView1.Columns(4).DefaultCellStyle.Format = "c2"
        DataGridView1.AutoResizeColumn(1)
        DataGridView1.AutoResizeColumn(2)
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        returnControl()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Clears ReturnValue so the caller can tell a cancel from a chosen sale.
        ReturnValue = ""
        Me.Close()
    End Sub

    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        ' With FullRowSelect, the click also selects the row, so SelectedRows(0) below is the
        ' clicked row.
        If DataGridView1.CurrentCell Is Nothing = False Then
            If e.ColumnIndex = 8 Then           'Facturar
                returnControl()

            ElseIf e.ColumnIndex = 9 Then           'Enviar correo
                ' The GUID comes from the hidden guid column of the selected row. The script's
                ' return text is discarded.
                EjecutaNetScript("ENVIARCORREO", "", Uid, Estacion, True, "?Usuario=" & Uid & "?Estacion=" & Estacion & "?guid=" & DataGridView1.Rows(DataGridView1.SelectedRows(0).Index).Cells("guid").Value.ToString)
            End If
        End If

    End Sub

    Private Sub DataGridView1_DoubleClick(sender As Object, e As EventArgs) Handles DataGridView1.DoubleClick
        If DataGridView1.CurrentCell Is Nothing = False Then
            If DataGridView1.CurrentCell.ColumnIndex <> 8 And DataGridView1.CurrentCell.ColumnIndex <> 9 Then
                ' Double-clicking any cell outside the two button columns only shows that row's
                ' index.
                MsgBox(DataGridView1.CurrentCell.RowIndex)
            End If
        End If
    End Sub

    Private Sub DataGridView1_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridView1.CellPainting
        Try
            ' Header cells have RowIndex -1, so they are left to default painting.
            If e.ColumnIndex = 8 AndAlso e.RowIndex >= 0 Then
                ' The cell is painted in full first, and the image is then drawn 3 pixels in from
                ' its top-left corner.
                e.Paint(e.CellBounds, DataGridViewPaintParts.All)

                ' crear una variable para el estilo y valores iniciales
                Dim buttonCell As DataGridViewButtonCell
                buttonCell = TryCast(DataGridView1.Rows(e.RowIndex).Cells(8), DataGridViewButtonCell)

                Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/facturar2.jpg")
                e.Graphics.DrawImage(img, e.CellBounds.Left + 3, e.CellBounds.Top + 3)
                ' Handled stops the grid from painting the cell again over the image. The image
                ' file is read from disk on every paint of every row, and a missing file shows its
                ' message box each time.
                e.Handled = True
            ElseIf e.ColumnIndex = 9 AndAlso e.RowIndex >= 0 Then
                e.Paint(e.CellBounds, DataGridViewPaintParts.All)

                ' crear una variable para el estilo y valores iniciales
                Dim buttonCell As DataGridViewButtonCell
                buttonCell = TryCast(DataGridView1.Rows(e.RowIndex).Cells(8), DataGridViewButtonCell)

                Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/correo.png")
                e.Graphics.DrawImage(img, e.CellBounds.Left + 3, e.CellBounds.Top + 3)
                e.Handled = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyValue = Keys.Enter Then
            ' Enter acts only when a row is selected, since returnControl reads SelectedRows(0).
            If DataGridView1.SelectedRows.Count = 0 Then
                Exit Sub
            End If
            returnControl()
        End If
    End Sub

    Private Sub returnControl()
        Dim rows As Object

        ' cfd_datos is checked for at least one row. Only the first row's rfcazure is used.
        rows = sqlt.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If rows.Rows.Count = 0 Then
            MsgBox("No ha capturado sus datos de la cuenta de la nube, capturelos en la barra de tareas y despues de un clic en Registrarse en la nube")
        Else
            ' The tax id is trimmed and uppercased, so " abc " becomes "ABC". The sale GUID is
            ' appended as is. The URL opens in the default browser.
            ' The setting AutoFacturaUrl of the program's .config points the portal elsewhere.
            Dim portal As String = "https://facturacion.example/autofactura.aspx"
            If Not String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings("AutoFacturaUrl")) Then portal = System.Configuration.ConfigurationManager.AppSettings("AutoFacturaUrl")
            Dim url As String = portal & "?rfc=" & rows.Rows(0)("rfcazure").ToString.Trim.ToUpper & "&cuid=" & DataGridView1.Rows(DataGridView1.SelectedRows(0).Index).Cells("guid").Value
            ' Mono's shell execute opens no URL; there the desktop's opener shows it.
            If IO.Path.DirectorySeparatorChar = "/"c Then Process.Start("xdg-open", url) Else Process.Start(url)

            ' The dialog returns the value in column 0, VENTA, of the selected row.
            ReturnValue = DataGridView1.Rows(DataGridView1.SelectedRows(0).Index).Cells(0).Value
            Me.Close()
        End If
    End Sub

    Sub setButtonColumn(sColumn As String, intWidth As Integer, sCaption As String, align As String, sFormat As String)
        ' dc is typed as Object, so the property sets below are late-bound.
        Dim dc As Object = New DataGridViewButtonColumn()
        dc.Width = intWidth
        dc.HeaderText = sCaption
        ' Only "Right" or "Left" change the alignment. Any other text keeps the column's default.
        If align = "Right" Then
            dc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If
        If align = "Left" Then
            dc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End If
        If String.IsNullOrEmpty(sFormat) = False Then dc.DefaultCellStyle.Format = sFormat
        ' DataPropertyName ties each button's text to the data field of that name.
        dc.DataPropertyName = sColumn
        dc.Name = sColumn
        DataGridView1.Columns.Add(dc)
    End Sub


    ''' <summary>
    ''' Finds a parameter by name, ignoring case. It returns the text after '=' up to the next '?',
    ''' or "" when MyParameters is empty or the name is not found.
    ''' </summary>
    Function ObtieneParametro(strParametro As String) As String
        Dim blnFound As Boolean
        Dim iOp As Integer
        Dim iCol As Integer
        Dim p As String
        Dim strUserArguments As String

        strUserArguments = MyParameters
        blnFound = True

        'Si no existe identificador de parámetros regresa una cadena vacía
        If strUserArguments = "" Then
            Return ""
        End If

        ' Each pass looks at the first ?name=value pair. It either stops on a match or cuts the
        ' string down to start at the next '?'.
        While (blnFound)
            'busca un operador
            iOp = strUserArguments.IndexOf("?")

            'Busca un separador ?pagina=siguiente
            iCol = strUserArguments.IndexOf("=")

            ' For MyParameters "?Usuario=SYS?Estacion=X", the first pass has iOp 0 and iCol 8, so
            ' p becomes "Usuario". The name slice is right only because each pass's string starts
            ' with '?'.
            If iOp >= 0 And iCol >= 0 Then
                'recupera el parámetro
                p = Mid(strUserArguments, iOp + 2, iCol - 1)

                'Si el parámetro es el actual toma el valor de lo contrario continua buscando
                If UCase(p) = UCase(strParametro) Then
                    'Busca el siguiente operador que debe de existir
                    blnFound = False
                    ' On a match, for example, Mid from iCol + 2 (10) gives "SYS?Estacion=X". The
                    ' next '?' is found at index 3, which leaves "SYS".
                    iOp = iCol + 2
                    strUserArguments = Mid(strUserArguments, iOp)

                    iCol = strUserArguments.IndexOf("?")
                    If iCol >= 0 Then
                        'buscar operadpor
                        strUserArguments = Mid(strUserArguments, 1, iCol)
                    Else
                        'No hay más valores
                    End If
                Else
                    'ir al siguiente operador
                    strUserArguments = Mid(strUserArguments, iCol + 2)
                    ' Without a match, the string becomes "SYS?Estacion=X". The next '?' is found
                    ' at 3, and the string is cut to "?Estacion=X" for the next pass, which then
                    ' returns "X".
                    iOp = strUserArguments.IndexOf("?")
                    iCol = strUserArguments.IndexOf("=")

                    If iOp >= 0 And iCol >= 0 Then
                        'Actualizar el valore 
                        strUserArguments = Mid(strUserArguments, iOp + 1)
                    Else
                        'No está el parámetro
                        blnFound = False
                        strUserArguments = ""
                    End If
                End If
            Else
                'No está el parámetro
                blnFound = False
                strUserArguments = ""
            End If
        End While

        ' This holds the value if a match was found, and "" otherwise.
        Return strUserArguments
    End Function

    ''' <summary>
    ''' Ejecuta un proceso en la memoria, el procedimiento es buscado en la tabla de formatosdelta
    ''' </summary>
    ''' <param name="Procedimiento">Es el nombre del procedimiento almacenado en la tabla formatosdelta</param>
    ''' <param name="Referencias">DLLS usadas por NetScripts</param>
    ''' <param name="Uid">Usuario del sistema ejecutando NetScript</param>
    ''' <param name="Estacion">Estación de trabajo o IP</param>
    ''' <param name="CompileOnMemory">Compila y ejecuta en memoria</param>
    ''' <param name="MyParameters">Parámetros pasados al NetScript</param>
    ''' <remarks>
    ''' If the NetScript inherites directly for SQLCloudTools, should decorate the word overrides on procedures inside the NetScript
    ''' </remarks>
    ''' <example>
    ''' es.EjecutaNetScript(Procedimiento, Referencias, Uid, Estacion, True, MyParameters)
    ''' Public Overrides Overloads Function RunAssembly() As Boolean
    ''' End Function
    ''' </example>
    Function EjecutaNetScript(Procedimiento As String, Referencias As String, Uid As String, Estacion As String, CompileOnMemory As Boolean, MyParameters As String, Optional NetObject As Object = Nothing) As String
        Try

            ' The script's code, its usufecha value and its reference list are read from the
            ' formatosdelta row whose formato equals Procedimiento. Single quotes are doubled, so
            ' O'X is queried as O''X.
            Dim sqlct As New SQLCloudTools
            Dim rows As DataTable
            rows = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            ' An unknown procedure returns "", and nothing is run.
            If rows Is Nothing Or rows.Rows.Count = 0 Then
                Return ""
            End If

            ' The caller's references come first, joined to the stored ones with ';'. For example,
            ' "a.dll" plus a stored "{app}/b.dll" with AppPath "/opt/x" gives
            ' "a.dll;/opt/x/b.dll".
            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(rows.Rows(0)("referencias").ToString(), "{app}", AppPath)
            Else
                Referencias = "" & Replace(rows.Rows(0)("referencias").ToString(), "{app}", AppPath)
            End If

            ' The result of RunAssembly goes only to the console. The value the caller gets is the
            ' script's return value, read afterwards from the same sqlct.
            Console.WriteLine(sqlct.RunAssembly(rows.Rows(0)("codigo").ToString(), Procedimiento, rows.Rows(0)("usufecha").ToString(), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return sqlct.getReturnValue

        Catch ex As Exception
            ' Exceptions come back as text starting with "Error: " rather than being raised, so
            ' callers must check the returned string.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function


    Sub inicializaComponentes()
        '' Crea el objeto DataGrid.
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        ' The grid's initialization is bracketed by BeginInit and EndInit, which comes at the end
        ' of this method.
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()

        '''
        ''' DataGridView1
        '''
        Dim clStyle As New DataGridViewCellStyle
        clStyle.BackColor = Color.LightSteelBlue
        clStyle.Font = New Font("Arial", 9.75, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        clStyle.ForeColor = Color.Black
        Me.DataGridView1.AlternatingRowsDefaultCellStyle = clStyle

        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(33, 32)
        Me.DataGridView1.Name = "DataGridView1"
        ' Rows are 60 pixels high to hold the images drawn by CellPainting.
        Me.DataGridView1.RowTemplate.Height = 60
        Me.DataGridView1.Size = New System.Drawing.Size(797, 457)
        Me.DataGridView1.TabIndex = 0
        Me.DataGridView1.Dock = DockStyle.Top
        ' EditProgrammatically keeps users from typing into cells, so clicks only select rows or
        ' press the buttons.
        Me.DataGridView1.EditMode = DataGridViewEditMode.EditProgrammatically
        Me.DataGridView1.BackgroundColor = Color.SlateGray
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.Controls.Add(Me.DataGridView1)

        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnAceptar.BackColor = System.Drawing.Color.White
        Me.btnAceptar.Location = New System.Drawing.Point(15, 465)
        Me.btnAceptar.Name = "btnBuscar"
        Me.btnAceptar.Size = New System.Drawing.Size(250, 96)
        Me.btnAceptar.TabIndex = 7
        Me.btnAceptar.Text = ""
        Me.btnAceptar.UseVisualStyleBackColor = False
        ' Reading the image throws if the file is missing under AppPath, which stops
        ' inicializaComponentes before the form is shown.
        Me.btnAceptar.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/aceptar.jpg")
        Me.Controls.Add(Me.btnAceptar)

        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnCancelar.BackColor = System.Drawing.Color.White
        Me.btnCancelar.Location = New System.Drawing.Point(280, 465)
        Me.btnCancelar.Name = "btnBuscar"
        Me.btnCancelar.Size = New System.Drawing.Size(250, 96)
        Me.btnCancelar.TabIndex = 8
        Me.btnCancelar.Text = ""
        Me.btnCancelar.UseVisualStyleBackColor = False
        Me.btnCancelar.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/cancelar.jpg")
        Me.Controls.Add(Me.btnCancelar)

        '' frmLogin.
        Me.AutoScaleDimensions = New System.Drawing.SizeF(11.0!, 21.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(600, 355)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Crear factura por medio del portal"

        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
