' Runs a touch-screen point-of-sale form. Main reads optional "?name=value" parameters, opens the
' database tools, seeds the default menu buttons, builds the controls and then shows the form
' modally. Two WebBrowser panes display generated menu pages. Their Navigating handlers intercept
' link clicks by URL prefix to open categories, add products, collect option quantities, edit
' buttons or run procedures. Each product added through productoNuevo is written at once to the
' ventas and partvta tables and mirrored as a grid row, and calculaImporte recomputes the shared
' total and impuesto fields that parking, charging and recovering a sale rely on.
Imports SolbeRix

Partial Public Class MainClass

    ''' <summary>
    ''' Root folder of the installation. Images are loaded from its interface\imagenes subfolder,
    ''' the WebBrowser handlers strip its interface folder from clicked URLs, and it is handed to
    ''' every RunFromDatabase call.
    ''' </summary>
    Public AppPath As String = ""
    ''' <summary>
    ''' Used to open both SQLServerTools instances and passed with the table reads and external
    ''' routines throughout the class.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Breadcrumb text passed to createRight for the right-hand page. A category click in the left
    ''' pane resets it to one "&gt;name" entry, while a click in the right pane appends another.
    ''' </summary>
    Public navigation As String = ""
    Public Uid As String = ""
    Public Estacion As String
    ''' <summary>
    ''' Most recent category opened. The right pane is redrawn from it after options are confirmed,
    ''' a right button is edited or a new right button is created, and it becomes the parent of that
    ''' new button.
    ''' </summary>
    Public lastBotton As String = ""
    ''' <summary>
    ''' Number of the sale being built, matching the venta column of ventas and partvta. Zero means
    ''' no sale is open, so the next productoNuevo call inserts a new ventas row and stores its id
    ''' here.
    ''' </summary>
    Public Venta As Integer = 0
    ''' <summary>
    ''' Filled from the usuarios table in Main and passed to each touchScreen.interfaceWeb that
    ''' builds a menu page.
    ''' </summary>
    Public esSupervisor As Boolean
    ''' <summary>
    ''' Created and connected in Main. All later table reads and writes, apart from publicarCambios,
    ''' go through this instance, and its statement builder (Reset, CreateInsert, AddField) is
    ''' shared, so one statement must be finished before the next is begun.
    ''' </summary>
    Public sql As SQLCloudV24.SQLServerTools
    Public tools As New SQLCloudV24.SQLCloudTools
    ''' <summary>
    ''' Filters the touchscreen and touchopciones rows this form reads and seeds, and is sent to the
    ''' button editor.
    ''' </summary>
    Public unidadDeNegocio As String = "BAR"
    ''' <summary>
    ''' Connected first in Main and used only for the configtouch read there.
    ''' </summary>
    Public sqlLocal As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' Sum of the grid's importe column, tax and discount included, set by calculaImporte. impuesto
    ''' below is the tax share of it, and the amount saved as importe on ventas is total minus
    ''' impuesto.
    ''' </summary>
    Public total As Decimal = 0
    Public impuesto As Decimal = 0

    ''' <summary>
    ''' Supplies Val2, used where grid cells and the discount reply enter arithmetic, and
    ''' FormatoDecimal for the amount sent to COBROTOUCH.
    ''' </summary>
    Public gf As New SQLCloudV24.GlobalFunctions
    ''' <summary>
    ''' Value of the sucursal column from the first econfig row. On charging it becomes the sale's
    ''' serieDocumento and the consec key for its number.
    ''' </summary>
    Public Sucursal As String = ""
    Public messages As mensajes
    ' Variables para modificación de precios
    Public opcionesButton As New List(Of touchScreen.Button)
    'Variables para salvar venta
    Public maxCantidad As Decimal = 0
    ''' <summary>
    ''' Percentage applied to the current sale. The OPT_DESCUENTO procedure sets it, it is copied
    ''' into each new partvta line and grid row, and it is cleared with the sale.
    ''' </summary>
    Public descuento As Decimal = 0
    ''' <summary>
    ''' Receives the first ';'-separated part of the TOUCHDESCUENTO reply.
    ''' </summary>
    Public autorizaDescuento As String = ""
    'Parametros adicionales
    Public MyParameters As String = ""
    ''' <summary>
    ''' These parameters come from MyParameters through ObtieneParametro in Main. sFormatoDecimal
    ''' and sArticulosConImpuesto get defaults there when absent; the others stay empty.
    ''' </summary>
    Public sFormatoDecimal As String = ""
    Public sArticulosConImpuesto As String = ""
    Public sPregunta As String = ""
    ''' <summary>
    ''' Shared holder for the last status text from SQLExec or an external routine. Success is
    ''' recognised throughout by the exact text "Ok.".
    ''' </summary>
    Public sResultado As String = ""
    Public sEmpresa As String = ""
    Public sPorPantalla As String = ""
    Public sImpresora As String = ""

    ''' <summary>
    ''' Lays out the form by hand. A 150-pixel bottom panel holds the message label, total box,
    ''' product entry box and six paging buttons, and above it a nested split places Web1, Web2 and
    ''' the grid side by side. This must run after AppPath is set, because the button images are
    ''' read from disk, and before formateaGrid, which adds columns to the grid placed here.
    ''' </summary>
    Public Sub iniciaComponentes()
        Panel1.Controls.Add(lblMensajes)
        Panel1.Controls.Add(txtTotal)
        Panel1.Controls.Add(Label1)
        Panel1.Controls.Add(txtProducto)

        Panel1.Controls.Add(bLeftUp)
        Panel1.Controls.Add(bLeftDown)

        Panel1.Controls.Add(bRightUp)
        Panel1.Controls.Add(bRightDown)


        Panel1.Controls.Add(bGridUp)
        Panel1.Controls.Add(bGridDown)

        ' Bottom docking keeps the control strip along the lower edge at any window size. The dock
        ' overrides the fixed location and width, leaving only the 150-pixel height in effect.
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 560)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1127, 150)
        Me.Panel1.TabIndex = 0
        Me.Panel1.BackColor = Color.DarkSeaGreen


        ' The outer split holds Web1 in its first panel and a second split in its other panel;
        ' that inner split holds Web2 and the grid.
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.Controls.Add(Me.SplitContainer1)


        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)


        Me.SplitContainer1.Panel1.Controls.Add(Me.Web1)

        Me.SplitContainer2.Panel1.Controls.Add(Me.Web2)
        Me.SplitContainer2.Panel2.Controls.Add(Me.dgv)

        ' Splitter distances are pixels from the left edge of each container, so Web1 starts 65
        ' pixels wide and Web2 115 pixels wide.
        Me.SplitContainer1.SplitterDistance = 65
        Me.SplitContainer2.SplitterDistance = 115

        '
        'Web1
        '
        Me.Web1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Web1.Location = New System.Drawing.Point(0, 0)
        Me.Web1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.Web1.Name = "Web1"
        Me.Web1.Size = New System.Drawing.Size(424, 714)
        Me.Web1.TabIndex = 0
        '
        'Web2
        '
        Me.Web2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Web2.Location = New System.Drawing.Point(0, 0)
        Me.Web2.MinimumSize = New System.Drawing.Size(20, 20)
        Me.Web2.Name = "Web2"
        Me.Web2.Size = New System.Drawing.Size(424, 714)
        Me.Web2.TabIndex = 1
        '
        'txtProducto
        '
        Me.txtProducto.BackColor = Color.Black
        Me.txtProducto.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtProducto.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProducto.ForeColor = Color.Lime
        Me.txtProducto.Location = New System.Drawing.Point(0, 76)
        Me.txtProducto.Name = "txtProducto"
        Me.txtProducto.Size = New System.Drawing.Size(1127, 30)
        Me.txtProducto.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial Black", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(566, 85)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(225, 48)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "T O T A L $"
        '
        'txtTotal
        '
        Me.txtTotal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTotal.BackColor = Color.Black
        Me.txtTotal.Font = New System.Drawing.Font("Arial Black", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTotal.ForeColor = Color.Lime
        Me.txtTotal.Location = New System.Drawing.Point(814, 85)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.Size = New System.Drawing.Size(301, 54)
        Me.txtTotal.TabIndex = 2
        ' The total box is display-only. calculaImporte writes the formatted amount, and the user
        ' can neither tab into it nor type in it.
        Me.txtTotal.Text = "0.00"
        Me.txtTotal.TabStop = False
        Me.txtTotal.ReadOnly = True
        Me.txtTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblMensajes
        '
        Me.lblMensajes.AutoSize = True
        Me.lblMensajes.BackColor = System.Drawing.Color.White
        Me.lblMensajes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMensajes.Location = New System.Drawing.Point(12, 80)
        Me.lblMensajes.Name = "lblMensajes"
        Me.lblMensajes.Size = New System.Drawing.Size(30, 25)
        Me.lblMensajes.TabIndex = 3
        Me.lblMensajes.Text = "..."
        '
        'dgv
        '
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv.Location = New System.Drawing.Point(0, 0)
        Me.dgv.Name = "dgv"
        ' Tall rows suit finger use. With program-only editing, quantities and prices change only
        ' through code, such as the MODIFICAPARTIDA path on click.
        Me.dgv.RowTemplate.Height = 72
        Me.dgv.Size = New System.Drawing.Size(415, 560)
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.EditMode = DataGridViewEditMode.EditProgrammatically
        Me.dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dgv.TabIndex = 0

        'Botones 
        bLeftUp.Location = New System.Drawing.Point(0, 0)
        bLeftUp.Name = "bLeftUp"
        bLeftUp.Size = New System.Drawing.Size(150, 50)
        bLeftUp.TabIndex = 4
        bLeftUp.Text = ""
        bLeftUp.UseVisualStyleBackColor = True
        bLeftUp.BackColor = System.Drawing.Color.White
        ' Image.FromFile throws if the file is missing, and the exception ends Main through its
        ' Catch before the form is shown.
        bLeftUp.Image = ResizeImage(Image.FromFile(AppPath + "/interface/imagenes/up.png"))

        bLeftDown.Location = New System.Drawing.Point(150, 0)
        bLeftDown.Name = "Down"
        bLeftDown.Size = New System.Drawing.Size(150, 50)
        bLeftDown.TabIndex = 4
        bLeftDown.Text = ""
        bLeftDown.UseVisualStyleBackColor = True
        bLeftDown.BackColor = System.Drawing.Color.White
        bLeftDown.Image = ResizeImage(Image.FromFile(AppPath + "/interface/imagenes/down.png"))

        bRightUp.Location = New System.Drawing.Point(320, 0)
        bRightUp.Name = "bLeftUp"
        bRightUp.Size = New System.Drawing.Size(150, 50)
        bRightUp.TabIndex = 4
        bRightUp.Text = ""
        bRightUp.UseVisualStyleBackColor = True
        bRightUp.BackColor = System.Drawing.Color.White
        bRightUp.Image = ResizeImage(Image.FromFile(AppPath + "/interface/imagenes/up.png"))

        bRightDown.Location = New System.Drawing.Point(470, 0)
        bRightDown.Name = "Down"
        bRightDown.Size = New System.Drawing.Size(150, 50)
        bRightDown.TabIndex = 4
        bRightDown.Text = ""
        bRightDown.UseVisualStyleBackColor = True
        bRightDown.BackColor = System.Drawing.Color.White
        bRightDown.Image = ResizeImage(Image.FromFile(AppPath + "/interface/imagenes/down.png"))

        bGridUp.Location = New System.Drawing.Point(860, 0)
        bGridUp.Name = "bLeftUp"
        bGridUp.Size = New System.Drawing.Size(150, 50)
        bGridUp.TabIndex = 4
        bGridUp.Text = ""
        bGridUp.UseVisualStyleBackColor = True
        bGridUp.BackColor = System.Drawing.Color.White
        bGridUp.Image = ResizeImage(Image.FromFile(AppPath + "/interface/imagenes/up.png"))

        bGridDown.Location = New System.Drawing.Point(1010, 0)
        bGridDown.Name = "Down"
        bGridDown.Size = New System.Drawing.Size(150, 50)
        bGridDown.TabIndex = 4
        bGridDown.Text = ""
        bGridDown.UseVisualStyleBackColor = True
        bGridDown.BackColor = System.Drawing.Color.White
        bGridDown.Image = ResizeImage(Image.FromFile(AppPath + "/interface/imagenes/down.png"))

        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 22.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(1273, 714)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial Narrow", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        ' Main later replaces these settings with a borderless window sized to the primary monitor
        ' before showing the form.
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

        Me.Text = "Touch Screen"
    End Sub

    ''' <summary>
    ''' Scales any image to a fixed 80×80 bitmap, ignoring its aspect ratio, so all paging-button
    ''' icons come out the same size.
    ''' </summary>
    Public Shared Function ResizeImage(ByVal InputImage As Image) As Image
        Return New Bitmap(InputImage, New Size(80, 80))
    End Function


    ''' <summary>
    ''' Looks up one value in MyParameters, which holds pairs in the form ?name=value?name=value.
    ''' Names match case-insensitively, and the text after the matching '=' up to the next '?' is
    ''' returned. It returns an empty string when MyParameters is empty, the name is absent or the
    ''' remaining text lacks a '?' or '='. Example: with "?FormatoDecimal=#,##0.00?Empresa=1",
    ''' asking for "empresa" skips the first pair and returns "1".
    ''' </summary>
    Function ObtieneParametro(strParametro As String) As String
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Extrae un parametro de la lista de paramtros                        ''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim sResultado As String = MyParameters
        Dim pos1 As Integer
        Dim pos2 As Integer
        Dim resto As String
        Dim seguir As Boolean = True

        If MyParameters = "" Then Return ""

        While seguir = True
            ' Each pass expects the remaining text to begin with '?', and the name is read from
            ' just after it up to the first '='.
            pos1 = sResultado.IndexOf("?")
            pos2 = sResultado.IndexOf("=")
            If pos1 >= 0 And pos2 >= 0 Then
                ' Mid is 1-based, so start pos1 + 2 is the character after a leading '?', and
                ' length pos2 - 1 is then the name length. For "?Empresa=1" this gives Mid(s, 2,
                ' 7) = "Empresa".
                resto = Mid(sResultado, pos1 + 2, pos2 - 1)
                If UCase(resto) = UCase(strParametro) Then
                    seguir = False
                    ' pos2 + 2 is the 1-based position just after '=', so Mid keeps the value and
                    ' whatever follows. Cutting at the next '?' leaves the bare value, e.g.
                    ' "#,##0.00" from "#,##0.00?Empresa=1".
                    pos1 = pos2 + 2
                    sResultado = Mid(sResultado, pos1)

                    pos2 = sResultado.IndexOf("?")
                    If pos2 >= 0 Then sResultado = Mid(sResultado, 1, pos2)
                Else
                    ' No match: drop everything through this pair's '=', then resume at the next
                    ' '?' so the next pass again starts on a name. With no further '?' and '=',
                    ' the search ends with an empty result.
                    sResultado = Mid(sResultado, pos2 + 2)
                    pos1 = sResultado.IndexOf("?")
                    pos2 = sResultado.IndexOf("=")
                    If pos1 >= 0 And pos2 >= 0 Then
                        ' Mid(s, pos1 + 1) starts exactly at the '?' because pos1 is 0-based, so
                        ' "#,##0.00?Empresa=1" becomes "?Empresa=1".
                        sResultado = Mid(sResultado, pos1 + 1)
                    Else
                        seguir = False
                        sResultado = ""
                    End If

                End If
            Else
                seguir = False
                sResultado = ""
            End If
        End While

        Return sResultado
    End Function

    ''' <summary>
    ''' Entry point for the screen, where order matters. Parameters are parsed before anything reads
    ''' them, and sql is created before botonesIniciales and the menu builders query through it.
    ''' esSupervisor is set before the left menu is built, and the grid columns exist before any
    ''' sale row can be added. ShowDialog blocks until the form closes; any exception on the way is
    ''' written to the console and the form is not shown.
    ''' </summary>
    Public Sub Main()
        Try

            sqlLocal.SetConnection(ConnectionString)

            'PArameros Opcionales
            sFormatoDecimal = ObtieneParametro("FormatoDecimal")
            sArticulosConImpuesto = ObtieneParametro("ArticulosConImpuesto")
            ' Defaults when a parameter is absent: a two-decimal grouped number format, and "0"
            ' for ArticulosConImpuesto. Both are passed on to the article editor routine.
            If sFormatoDecimal = "" Then sFormatoDecimal = "##,###,##0.00"
            If sArticulosConImpuesto = "" Then sArticulosConImpuesto = "0"

            sEmpresa = ObtieneParametro("Empresa")
            sPorPantalla = ObtieneParametro("PorPantalla")
            sImpresora = ObtieneParametro("Impresora")


            Dim mtable As Object = sqlLocal.SQLTable("SELECT * FROM configtouch", ConnectionString)

            ' This is the instance used from here on, so it must exist before botonesIniciales
            ' runs.
            sql = New SQLCloudV24.SQLServerTools
            sql.SetConnection(ConnectionString)
            ' A blank station name falls back to ESTACION01. Trim would throw on Nothing, so
            ' Estacion must be assigned before Main is called.
            If Estacion.Trim = "" Then Estacion = "ESTACION01"
            'Revisando si es supervisor o gerente
            esSupervisor = False
            ' Single quotes in the user id are doubled so the name fits inside the SQL string
            ' literal.
            Dim t As Object = sql.SQLTable("SELECT supervisor FROM usuarios WHERE usuario = '" & Replace(Uid, "'", "''") & "'", ConnectionString)
            ' Only a supervisor value of 1 marks the user as supervisor; no matching user leaves
            ' it False.
            If t.Rows.Count > 0 Then If t.Rows(0)("supervisor") = 1 Then esSupervisor = True


            Dim t2 As DataTable = sql.SQLTable("SELECT * FROM econfig", ConnectionString)
            ' Only the first econfig row is used; with no rows Sucursal stays empty.
            If t2.Rows.Count > 0 Then Sucursal = t2.Rows(0).Item("sucursal")

            messages = New mensajes

            ' Seeds any missing default buttons before the left menu is read, so a fresh database
            ' shows the standard options on first start.
            botonesIniciales()
            iniciaComponentes()
            creaInterfasIzquierda()

            formateaGrid()

            ' A borderless form at the origin, sized to the primary monitor, fills the screen for
            ' touch use.
            Me.FormBorderStyle = FormBorderStyle.None
            Me.Location = New Point(0, 0)
            Me.Size = SystemInformation.PrimaryMonitorSize
            Me.ShowDialog()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each paging button moves focus to its pane and lets the message loop apply the change with
    ''' DoEvents. Only then does it send Page Up or Page Down, which go to whichever control has
    ''' focus; without the focus step the key would reach another control instead.
    ''' </summary>
    Private Sub bLeftUp_Click(sender As Object, e As EventArgs) Handles bLeftUp.Click
        Web1.Focus()
        Application.DoEvents()
        SendKeys.Send("{PGUP}")
    End Sub

    Private Sub bLeftDown_Click(sender As Object, e As EventArgs) Handles bLeftDown.Click
        Web1.Focus()
        Application.DoEvents()
        SendKeys.Send("{PGDN}")
    End Sub

    Private Sub bRightUp_Click(sender As Object, e As EventArgs) Handles bRightUp.Click
        Web2.Focus()
        Application.DoEvents()
        SendKeys.Send("{PGUP}")
    End Sub

    Private Sub bRightDown_Click(sender As Object, e As EventArgs) Handles bRightDown.Click
        Web2.Focus()
        Application.DoEvents()
        SendKeys.Send("{PGDN}")
    End Sub

    Private Sub bGridUp_Click(sender As Object, e As EventArgs) Handles bGridUp.Click
        dgv.Focus()
        Application.DoEvents()
        SendKeys.Send("{PGUP}")
    End Sub

    Private Sub bGridDown_Click(sender As Object, e As EventArgs) Handles bGridDown.Click
        dgv.Focus()
        Application.DoEvents()
        SendKeys.Send("{PGDN}")
    End Sub

    ''' <summary>
    ''' Ensures the eleven built-in left-menu procedures exist for the current business unit. Each
    ''' is looked up by unit and button name and inserted only when missing, so rows already present
    ''' are never overwritten, including ones edited later. Every seeded row has action
    ''' PROCEDIMIENTO and its own name as parametro, matching the cases in ejecutaProcedimiento.
    ''' orden 1 to 11 fixes their order in the left menu.
    ''' </summary>
    Public Sub botonesIniciales()
        Dim boton As String = ""
        Dim t As DataTable

        boton = "OPT_COBRAR"
        t = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & boton & "'", ConnectionString)
        If t.Rows.Count = 0 Then
            ' Reset clears the statement builder before a new insert is composed, and each Exec
            ' sends one row.
            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_COBRAR")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 1)
            sql.AddField("descripcion", "COBRAR CUENTA")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "pagar.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_COBRAR")
            sql.AddField("opciones", "")
            sql.Exec()
        End If

        boton = "OPT_ALTAMODARTICULO"
        t = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & boton & "'", ConnectionString)
        If t.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_ALTAMODARTICULO")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 2)
            sql.AddField("descripcion", "ALTA O MODIFICACIÓN DE UN ARTÍCULO")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "productos.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_ALTAMODARTICULO")
            sql.AddField("opciones", "")
            sql.Exec()
        End If

        boton = "OPT_VENTAPENDIENTE"
        t = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & boton & "'", ConnectionString)
        If t.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_VENTAPENDIENTE")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 3)
            sql.AddField("descripcion", "DEJA COMO PENDIENTE LA VENTA ACTUAL")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "ventapendiente.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_VENTAPENDIENTE")
            sql.AddField("opciones", "")
            sql.Exec()
        End If

        boton = "OPT_LISTAVPENDIENTES"
        t = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & boton & "'", ConnectionString)
        If t.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_LISTAVPENDIENTES")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 4)
            sql.AddField("descripcion", "MUESTRA LISTA DE VENTAS PENDIENTES")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "ventaspendientes.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_LISTAVPENDIENTES")
            sql.AddField("opciones", "")
            sql.Exec()
        End If

        boton = "OPT_DESCUENTO"
        t = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & boton & "'", ConnectionString)
        If t.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_DESCUENTO")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 5)
            sql.AddField("descripcion", "DESCUENTO")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "descuento1.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_DESCUENTO")
            sql.AddField("opciones", "")
            sql.Exec()
        End If

        boton = "OPT_CORTE"
        t = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & boton & "'", ConnectionString)
        If t.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_CORTE")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 6)
            sql.AddField("descripcion", "CORTE PARCIAL")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "corte.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_CORTE")
            sql.AddField("opciones", "")
            sql.Exec()
        End If

        boton = "OPT_CORTEZ"
        t = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & boton & "'", ConnectionString)
        If t.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_CORTEZ")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 7)
            sql.AddField("descripcion", "CORTE TOTAL")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "corte.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_CORTEZ")
            sql.AddField("opciones", "")
            sql.Exec()
        End If

        boton = "OPT_CORTECIEGO"
        t = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & boton & "'", ConnectionString)
        If t.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_CORTECIEGO")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 8)
            sql.AddField("descripcion", "CORTE CIEGO")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "modificar.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_CORTECIEGO")
            sql.AddField("opciones", "")
            sql.Exec()
        End If

        boton = "OPT_INGRESO"
        t = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & boton & "'", ConnectionString)
        If t.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_INGRESO")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 9)
            sql.AddField("descripcion", "INGRESAR DINERO AL CAJÓN DE DINERO")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "ingreso.png")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_INGRESO")
            sql.AddField("opciones", "")
            sql.Exec()
        End If

        boton = "OPT_EGRESO"
        t = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & boton & "'", ConnectionString)
        If t.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_EGRESO")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 10)
            sql.AddField("descripcion", "RETIRAR DINERO DEL CAJÓN DE DINERO")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "egreso.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_EGRESO")
            sql.AddField("opciones", "")
            sql.Exec()
        End If

        boton = "OPT_FACTURAR"
        t = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & boton & "'", ConnectionString)
        If t.Rows.Count = 0 Then
            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_FACTURAR")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 11)
            sql.AddField("descripcion", "FACTURAR")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "facturar2.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_FACTURAR")
            sql.AddField("opciones", "")
            sql.Exec()
        End If

        t = Nothing
    End Sub

    ''' <summary>
    ''' Enter submits the typed code. "SALIR" first tries to park or discard the open sale and
    ''' closes the form if that succeeds; otherwise the text is added as a product with quantity 1
    ''' at catalog price. The down arrow runs BUSCAPRODUCTOSTOUCH on the typed words and puts its
    ''' reply back into the box, ready for Enter.
    ''' </summary>
    Private Sub txtProducto_KeyUp(sender As Object, e As KeyEventArgs) Handles txtProducto.KeyUp
        Dim lista As String
        Dim myCommand As Object
        If e.KeyCode = Keys.Enter Then
            If Not String.IsNullOrEmpty(txtProducto.Text) Then
                Select Case txtProducto.Text.Trim.ToUpper
                    Case "SALIR"
                        ' When DejaVentaPendiente returns False the form stays open, and SALIR
                        ' falls through to the product lookup below like any other code.
                        If DejaVentaPendiente() = True Then
                            Me.Close()
                            Exit Sub
                        End If
                End Select


                ' A price of -1 tells productoNuevo to use the catalog price. Its status text is
                ' not shown on this path, and the box is cleared for the next entry either way.
                productoNuevo(txtProducto.Text, 1, -1)
                txtProducto.Text = ""
                txtProducto.Focus()
            End If


        End If
        If e.KeyCode = Keys.Down Then
            Dim tl As New SQLCloudV24.SQLCloudTools
            ' Spaces become SQL wildcards so the words match in order with anything between them;
            ' e.g. "agua mineral" becomes LIKE '%agua%mineral%'. Quotes are doubled, and the
            ' listed price includes tax as precio1 × (1 + valor / 100).
            myCommand = "SELECT prods.articulo, prods.descrip, prods.precio1 * (1 + (impuestos.valor/100)) AS 'precio1' FROM prods, impuestos WHERE prods.impuesto = impuestos.impuesto AND prods.descrip Like '%" & Replace(txtProducto.Text.Replace(" ", "%"), "'", "''") & "%'" & _
            " AND prods.articulo <> 'RMOVISTAR' AND prods.articulo <> 'RTELCEL' AND prods.articulo <> 'RIUSACELL' AND prods.articulo <> 'RUNEFON' AND prods.articulo <> 'RNEXTEL' ORDER BY prods.descrip"
            ' The search routine receives the whole query as its parameter, and its returned text
            ' overwrites the entry box.
            lista = tl.RunFromDatabase("BUSCAPRODUCTOSTOUCH", ConnectionString, myCommand, Uid, Estacion, AppPath, vbNullString, "")
            txtProducto.Text = lista
        End If
    End Sub

    ''' <summary>
    ''' Decides what happens to the open sale before the screen moves on, returning True when the
    ''' caller may continue; with no open sale it returns True at once. If the user answers exactly
    ''' "No" to keeping it, its partvta lines and then its ventas header are deleted. Any other
    ''' answer saves the amount without tax and the tax on the header and offers a ticket. A
    ''' statement that does not return "Ok." shows an error and returns False.
    ''' </summary>
    Function DejaVentaPendiente() As Boolean
        Dim sPreguntaVP As String
        If Me.Venta > 0 Then
            sPreguntaVP = tools.RunFromDatabase("PREGUNTA", ConnectionString, "?Mensaje=Desea dejar la venta como pendiente", Uid, Estacion, AppPath, Nothing, "")
            If sPreguntaVP = "No" Then
                ' Lines are removed before the header so no partvta row is left pointing at a
                ' deleted sale. If the line delete fails, the header is kept.
                sResultado = sql.SQLExec("DELETE FROM partvta WHERE venta = " & Me.Venta)
                If sResultado = "Ok." Then
                    sResultado = sql.SQLExec("DELETE FROM ventas WHERE venta = " & Me.Venta)
                    If sResultado = "Ok." Then
                        Return True
                    Else
                        messages.showMessage("Error: No se puede dejar la venta como pendiente" & vbCrLf & vbCrLf & _
                                             "Causa: " & sResultado, "FenriBex POS")
                        Return False
                    End If
                Else
                    messages.showMessage("Error: No se puede dejar la venta como pendiente" & vbCrLf & vbCrLf & _
                                        "Causa: " & sResultado, "FenriBex POS")
                    Return False
                End If
            Else
                ' importe stores the amount without tax: with total 116 and impuesto 16, the
                ' header gets importe 100 and impuesto 16.
                sResultado = sql.SQLExec("UPDATE ventas SET importe = (" & Me.total - Me.impuesto & "), impuesto = " & Me.impuesto & " WHERE venta = " & Me.Venta)
                If sResultado = "Ok." Then
                    sPreguntaVP = tools.RunFromDatabase("PREGUNTA", ConnectionString, "?Mensaje=Desea imprimir el ticket de la venta pendiente", Uid, Estacion, AppPath, Nothing, "")
                    ' Only the exact reply "Si" prints. The ticket routine receives company,
                    ' screen, printer and sale number in ?name=value form.
                    If sPreguntaVP = "Si" Then
                        tools.RunFromDatabase("VENTASP NTS", ConnectionString, "?Empresa=" & sEmpresa & "?PorPantalla=" & sPorPantalla & "?Impresora=" & sImpresora & "?Venta=" & Me.Venta & "?DiseniandoMe=NO?DesglosarImpuesto=SI", Uid, Estacion, AppPath, Nothing, "")
                    End If
                    Return True
                Else
                    messages.showMessage("Error: No se puede dejar la venta como pendiente" & vbCrLf & vbCrLf & _
                                       "Causa: " & sResultado, "FenriBex POS")
                    Return False
                End If
            End If

        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Clears the in-memory sale only, leaving database rows untouched. With Venta back at zero,
    ''' the next product starts a new sale.
    ''' </summary>
    Public Sub ReiniciaVenta()
        Me.Venta = 0
        Me.total = 0
        Me.impuesto = 0
        Me.descuento = 0
        ' The integer 0 is converted to the text "0"; the currency format returns at the next
        ' calculaImporte.
        txtTotal.Text = 0
        dgv.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid for the sale in Venta from its partvta lines in id_salida order, so the
    ''' caller must set Venta and clear the grid first. Stored prices exclude tax, so each row's
    ''' displayed price and importe are recomputed with the formula productoNuevo uses, and the
    ''' totals are then refreshed.
    ''' </summary>
    Public Sub RecuperaVenta()
        Dim myArticulo As String = ""
        Dim myObserv As String = ""
        Dim myCantidad As Decimal = 0
        Dim myPrecioSinI As Decimal = 0
        Dim myImpuesto As Decimal = 0
        Dim myPrecio As Decimal = 0
        Dim myDescuento As Decimal = 0
        Dim id As Integer = 0
        Dim mtable As DataTable


        mtable = sql.SQLTable("SELECT articulo, observ, cantidad, precio, descuento, impuesto, id_salida FROM partvta WHERE venta = " & Me.Venta & " ORDER BY id_salida", ConnectionString)
        For i As Integer = 0 To mtable.Rows.Count - 1
            myArticulo = mtable.Rows(i).Item("articulo").ToString.Trim
            myObserv = mtable.Rows(i).Item("observ").ToString.Trim
            myCantidad = Convert.ToDecimal(mtable.Rows(i).Item("cantidad").ToString)
            myPrecioSinI = Convert.ToDecimal(mtable.Rows(i).Item("precio").ToString)
            myImpuesto = Convert.ToDecimal(mtable.Rows(i).Item("impuesto").ToString)
            ' Example: precio 100 with impuesto 16 gives 116. With cantidad 2 and descuento 10,
            ' the importe passed below is 116 × 2 × 0.9 = 208.8.
            myPrecio = myPrecioSinI * (1 + (myImpuesto / 100))
            myDescuento = Convert.ToDecimal(mtable.Rows(i).Item("descuento").ToString)
            id = Convert.ToInt32(mtable.Rows(i).Item("id_salida").ToString)
            ' Arguments follow the grid column order set in formateaGrid, with id_salida in the
            ' hidden last column.
            AddRow(myArticulo, myObserv, myCantidad, myPrecio, myPrecio * myCantidad * (1 - (myDescuento / 100)), myDescuento, myImpuesto, id)
        Next

        mtable = Nothing
        calculaImporte()
        Me.txtProducto.Focus()

    End Sub

    ''' <summary>
    ''' Clicking a line runs MODIFICAPARTIDA with its id_salida, which replies CANCEL, DELETE or
    ''' anything else. Any other reply leads to the line being reread from partvta. Its observ text,
    ''' quantity, tax-inclusive price, importe and discount are then written back to the grid before
    ''' the totals are recomputed.
    ''' </summary>
    Private Sub dgv_MouseClick(sender As Object, e As MouseEventArgs) Handles dgv.MouseClick
        If dgv.SelectedRows.Count = 0 Then Exit Sub
        ' Column 7 is the hidden id column holding the partvta id_salida.
        Dim id As Integer = dgv.SelectedRows(0).Cells(7).Value
        Dim sResultado As String = tools.RunFromDatabase("MODIFICAPARTIDA", ConnectionString, id.ToString, Uid, Estacion, AppPath, Nothing, "")

        Dim MyPrice As Decimal
        Dim MyImpuesto As Decimal
        Dim MyDescuento As Decimal
        Dim mtable

        If sResultado = "CANCEL" Then
            Exit Sub
        ElseIf sResultado = "DELETE" Then
            ' On DELETE only the grid row is removed here, and totals are recomputed from the
            ' remaining rows.
            dgv.Rows.Remove(dgv.SelectedRows(0))
            calculaImporte()
            Exit Sub
        End If


        'Recuperando datos actualizados
        mtable = sql.SQLTable("SELECT * FROM partvta WHERE id_salida = " & id, ConnectionString)

        ' If the line no longer exists, the grid row is left as it was.
        If mtable.Rows.Count = 0 Then
            Console.WriteLine("No se localizo la partida que se desea modificar")
            Exit Sub
        End If

        MyPrice = mtable.Rows(0)("precio")
        MyImpuesto = mtable.Rows(0)("impuesto")
        MyDescuento = mtable.Rows(0)("descuento")
        'Calculando el precio con impuesto
        MyPrice = MyPrice * (1 + (MyImpuesto / 100))

        dgv.SelectedRows(0).Cells(1).Value = mtable.Rows(0)("observ")
        dgv.SelectedRows(0).Cells(2).Value = mtable.Rows(0)("cantidad")
        dgv.SelectedRows(0).Cells(3).Value = MyPrice
        ' Same formula as RecuperaVenta: tax-inclusive unit price × quantity × (1 − discount /
        ' 100).
        dgv.SelectedRows(0).Cells(4).Value = MyPrice * mtable.Rows(0)("cantidad") * (1 - (MyDescuento / 100))
        dgv.SelectedRows(0).Cells(5).Value = MyDescuento

        ' Calculando el importe general
        calculaImporte()

    End Sub

    ''' <summary>
    ''' Intercepts link clicks in the left menu page. The URL is upper-cased and stripped of the
    ''' installation's interface folder, and its leading word picks the action. Each recognised
    ''' action cancels the navigation, so the generated page stays loaded. BOTONES opens a category
    ''' on the right, MODIFICAR and NUEVO_BOTON_IZQUIERDO edit or add a left button and redraw the
    ''' menu, and PROCEDIMIENTO runs a built-in procedure.
    ''' </summary>
    Private Sub Web1_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles Web1.Navigating
        Dim url As String = ""
        url = e.Url.OriginalString.ToUpper.Replace(AppPath.ToUpper & "\INTERFACE\", "").Trim
        ' A left-menu click starts a fresh breadcrumb, unlike the right pane, which extends it.
        navigation = ""
        If url.StartsWith("BOTONES") Then
            Try
                e.Cancel = True
                ' Substring skips the seven letters of BOTONES plus one separator character. The
                ' other prefixes are cut the same way, e.g. 14 for the thirteen letters of
                ' PROCEDIMIENTO.
                Dim boton As String = url.Substring(8)
                navigation += ">" & boton
                lastBotton = boton
                creaInterfasDerecha(boton)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        If url.StartsWith("MODIFICAR") Then
            e.Cancel = True
            Dim boton As String = url.Substring(10)
            modificaBoton(boton, "IZQUIERDA", "")
            creaInterfasIzquierda()

        End If


        If url.StartsWith("NUEVO_BOTON_IZQUIERDO") Then
            e.Cancel = True
            modificaBoton("", "IZQUIERDA", "")
            creaInterfasIzquierda()

        End If


        If url.StartsWith("PUBLICAR") Then
            e.Cancel = True
        End If

        If url.StartsWith("PROCEDIMIENTO") Then
            Try
                e.Cancel = True
                ' The name arrives upper-cased. Errors inside the procedure are caught and logged
                ' here so the browser event itself does not fail.
                Dim myProcedure As String = url.Substring(14)
                ejecutaProcedimiento(myProcedure)

            Catch ex As Exception
                Console.WriteLine("Error en procedimiento: " & ex.ToString)
            End Try
        End If


        Console.WriteLine("Url izquierdo: " & url)
    End Sub

    ''' <summary>
    ''' Asks for confirmation, with No as the default button. It then starts an SQLCloud session
    ''' using two columns of the first cfd_datos row and sends a CREATE TABLE statement for menudef.
    ''' It returns without a message when cfd_datos is empty, and shows the session's error text if
    ''' starting fails.
    ''' </summary>
    Public Sub publicarCambios()
        Dim result As MsgBoxResult = MsgBox("Desea publicar los cambios al menú?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)

        If result = MsgBoxResult.No Then

            Exit Sub
        End If


        Dim t As DataTable = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If t.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim myCloud As New SQLCloudV24.SQLCloud
        myCloud.StartSQLCloud(t.Rows(0)("rfcazure"), t.Rows(0)("passwordazure"))
        If myCloud.MensajeError <> "" Then
            messages.showMessage("Error al iniciar SQLCloud: " & myCloud.MensajeError, "FenriBex POS")
            Exit Sub
        End If


        Dim sResultado As String = ""
        sResultado = myCloud.SQLExec("CREATE TABLE menudef (ID INTEGER PRIMARY KEY ASC, unidaddenegocio AS TEXT, version AS NUMERIC, touchscreen TEXT, ")

    End Sub

    ''' <summary>
    ''' Dispatches the built-in left-menu procedures by name, case-insensitively; unmatched names do
    ''' nothing. Most cases only launch an external routine with the connection, user, station and
    ''' application path. OPT_COBRAR, OPT_DESCUENTO, OPT_VENTAPENDIENTE and OPT_LISTAVPENDIENTES
    ''' also change the current sale.
    ''' </summary>
    Public Sub ejecutaProcedimiento(procedimiento As String)
        Console.WriteLine("-->" & procedimiento.ToUpper)
        Select Case procedimiento.ToUpper
            Case "OPT_COBRAR"
                cobraVenta()
            Case "OPT_FACTURAR"
                tools.RunFromDatabase("LISTADEVENTASPORFACTURAR", ConnectionString, "", Uid, Estacion, AppPath, vbNullString, "")
            Case "OPT_CORTE"
                tools.RunFromDatabase("CORTE X", ConnectionString, "0", Uid, Estacion, AppPath, vbNullString, "")
            Case "OPT_CORTEZ"
                tools.RunFromDatabase("CORTE Z", ConnectionString, "0", Uid, Estacion, AppPath, vbNullString, "")
            Case "OPT_DESCUENTO"
                ' TOUCHDESCUENTO replies either CANCELADO or two ';'-separated parts. The second
                ' part is used as a percentage and stored in descuento, so lines added later carry
                ' it too.
                Dim x As Object = tools.RunFromDatabase("TOUCHDESCUENTO", ConnectionString, "0", Uid, Estacion, AppPath, vbNullString, "")
                If x = "CANCELADO" Then Exit Sub
                Dim y() As Object = x.Split(";")
                autorizaDescuento = y(0)
                descuento = y(1)

                For Each Row As DataGridViewRow In dgv.Rows
                    ' The grid price already includes tax, so the new importe is price × (1 −
                    ' percent / 100) × quantity. For example, 116 at 10 percent for 2 units gives
                    ' 208.8.
                    Row.Cells("importe").Value = ((gf.Val2(Row.Cells("precio").Value)) * (1 - (gf.Val2(y(1)) / 100))) * gf.Val2(Row.Cells("cantidad").Value)
                    Row.Cells("descuento").Value = gf.Val2(y(1))

                Next
                ' The same percentage is written to every stored line of the sale, keeping partvta
                ' in step with the grid.
                sql.SQLExec("UPDATE partvta SET descuento = " & descuento & " WHERE venta = " & Venta)
                calculaImporte()
            Case "OPT_CORTECIEGO"
                tools.RunFromDatabase("CORTECIEGO", ConnectionString, "0", Uid, Estacion, AppPath, vbNullString, "")
            Case "OPT_ALTAMODARTICULO"
                tools.RunFromDatabase("ALTAOMODIFICACIONDEARTICULOS", ConnectionString, "?FormatoDecimal=" & sFormatoDecimal & "?ArticulosConImpuesto=" & sArticulosConImpuesto, Uid, Estacion, AppPath, vbNullString, "")
            Case "OPT_VENTAPENDIENTE"
                If DejaVentaPendiente() = True Then
                    ReiniciaVenta()
                    txtProducto.Focus()
                End If
            Case "OPT_LISTAVPENDIENTES"
                ' The list routine returns Cancelado or a sale reference. The open sale is parked
                ' or discarded first, and only if that succeeds is the grid cleared and the chosen
                ' sale loaded.
                sResultado = tools.RunFromDatabase("LISTADEVENTASPENDIENTES", ConnectionString, "", Uid, Estacion, AppPath, vbNullString, "")
                If sResultado <> "Cancelado" Then
                    If DejaVentaPendiente() Then
                        ReiniciaVenta()
                        ' The "VPZ" text is removed and the rest converted to the sale number, so
                        ' "VPZ57" becomes 57; non-numeric text throws and Web1_Navigating logs it.
                        ' ReiniciaVenta must come first because it zeroes Venta.
                        Venta = Convert.ToInt32(Replace(sResultado, "VPZ", ""))
                        RecuperaVenta()
                    End If
                End If

            Case "OPT_INGRESO"
                tools.RunFromDatabase("INGRESODEDINERO", ConnectionString, "?Empresa=" & sEmpresa & "?PorPantalla=" & sPorPantalla & "?Impresora=" & sImpresora & "?FormatoDecimal=" & sFormatoDecimal, Uid, Estacion, AppPath, vbNullString, "")
            Case "OPT_EGRESO"
                tools.RunFromDatabase("EGRESODEDINERO", ConnectionString, "?Empresa=" & sEmpresa & "?PorPantalla=" & sPorPantalla & "?Impresora=" & sImpresora & "?FormatoDecimal=" & sFormatoDecimal, Uid, Estacion, AppPath, vbNullString, "")

        End Select
    End Sub

    ''' <summary>
    ''' Closes the current sale. It needs an estaciones row for this station and at least one grid
    ''' row, then asks COBROTOUCH for the payments; an empty reply aborts with nothing changed. The
    ''' ventas row is updated with Sucursal as series, its next consecutive, estado CO, tax, amount
    ''' without tax and the payments. One flujo row is written per payment, the ticket is printed,
    ''' the screen is reset and a final routine is run. Exceptions are logged to the console.
    ''' </summary>
    Public Sub cobraVenta()
        Dim tabla, tabla2
        Dim myEstacion, myEmpresa As DataRow
        Dim myComprobante As Object

        Dim pagos() As String, pago As String
        Dim opagos() As String
        Dim numPago As Integer

        Try
            tabla = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & Replace(Estacion, "'", "''") & "'", ConnectionString)
            tabla2 = sql.SQLTable("SELECT * FROM econfig", ConnectionString)
            If tabla.Rows.Count = 0 Then
                Console.WriteLine("No se han establecido datos para la estación: " & Estacion)
                Exit Sub
            End If

            If dgv.Rows.Count = 0 Then
                messages.showMessage("No se han capturado productos, es necesario tener al menos uno para cerrar la operación", "FenriBex POS")
                Exit Sub
            End If

            ' COBROTOUCH gets the total rounded to two decimals and formatted. It replies CREDITO
            ' or payments as "concept,amount" pairs separated by ';'.
            Dim cantidad As String = tools.RunFromDatabase("COBROTOUCH", ConnectionString, gf.FormatoDecimal(Math.Round(total, 2).ToString), Uid, Estacion, AppPath, vbNullString, "")

            Console.WriteLine(cantidad)
            If String.IsNullOrEmpty(cantidad) Then
                Exit Sub
            End If

            sql.Reset()
            ' The update is composed first and executed before the flujo inserts, because each
            ' insert begins with Reset and would discard these pending fields.
            sql.CreateUpdate("ventas", "venta = " & Me.Venta)
            sql.AddField("serieDocumento", Me.Sucursal)
            ' TraeSiguiente increments the consecutive for Sucursal as soon as it is called, even
            ' if the update later fails.
            sql.AddField("no_referen", Me.TraeSiguiente(Me.Sucursal))
            sql.AddField("estado", "CO")

            sql.AddField("impuesto", Me.impuesto)
            sql.AddField("importe", Me.total - Me.impuesto)


            'Cobrando la cantidad
            If cantidad.ToUpper <> "CREDITO" Then
                pagos = cantidad.Split(";")
                numPago = 0
                For Each pago In pagos
                    opagos = pago.Split(",")
                    numPago = numPago + 1
                    ' Payments fill pago1, pago2 … and concepto1, concepto2 … in reply order. For
                    ' example, "EFE,200;CAM,15" gives pago1 200 with concepto1 EFE and pago2 15
                    ' with concepto2 CAM. The header inserted by productoNuevo has four of each.
                    sql.AddField("pago" & numPago, Convert.ToDecimal(opagos(1)))
                    sql.AddField("concepto" & numPago, opagos(0))

                Next

                sql.CreateQuery()

                Console.WriteLine(sql.Exec)

                For Each pago In pagos
                    opagos = pago.Split(",")
                    numPago = numPago + 1

                    If opagos(0) <> "CAM" Then


                        sql.Reset()
                        sql.CreateInsert("flujo")

                        sql.AddField("abono", 0)
                        sql.AddField("modulo", "CXC")
                        sql.AddField("concepto", "CLIEN")
                        sql.AddField("ing_eg", "I")
                        sql.AddField("fecha", Now)
                        sql.AddField("hora", Now.ToString("HH:mm:ss"))
                        sql.AddField("moneda", "MXN")
                        sql.AddField("estacion", Estacion)
                        sql.AddField("usuario", Uid)
                        sql.AddField("usufecha", Now)
                        sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
                        sql.AddField("venta", Me.Venta)
                        sql.AddField("tipo_cam", 1)

                        sql.AddField("importe", Convert.ToDecimal(opagos(1)))
                        sql.AddField("concepto2", opagos(0))
                        sql.AddField("cheque", "")
                        sql.AddField("banco", "")
                        sql.Exec()
                    Else

                        sql.Reset()
                        sql.CreateInsert("flujo")
                        sql.AddField("abono", 0)
                        sql.AddField("modulo", "CXC")
                        sql.AddField("concepto", "CAM")
                        sql.AddField("ing_eg", "E")
                        sql.AddField("fecha", Now)
                        sql.AddField("hora", Now.ToString("HH:mm:ss"))
                        sql.AddField("moneda", "MXN")
                        sql.AddField("estacion", Estacion)
                        sql.AddField("usuario", Uid)
                        sql.AddField("usufecha", Now)
                        sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
                        sql.AddField("venta", Me.Venta)
                        sql.AddField("tipo_cam", 1)

                        sql.AddField("importe", Convert.ToDecimal(opagos(1)))
                        sql.AddField("concepto2", "CAM")
                        sql.AddField("cheque", "")
                        sql.AddField("banco", "")
                        sql.Exec()

                    End If


                Next
            Else
                ' A credit sale still gets its series, number, estado and totals, but records no
                ' payments and no flujo rows.
                sql.CreateQuery()
                Console.WriteLine(sql.Exec)
            End If

            myEstacion = tabla.Rows(0)
            myEmpresa = tabla2.Rows(0)

            ' Ticket parameters use the ?name=value form: empresa from the first econfig row,
            ' printer from the station's pticket column, and the sale number.
            myComprobante = "?Empresa=" & myEmpresa("empresa") & "?PorPantalla=0?Impresora=" & myEstacion("pticket") & "?Venta=" & Me.Venta & "?TotalConLetra=?DiseniandoMe=NO?DesglosarImpuesto=SI"
            Console.WriteLine("Printing Ticket... " & Me.tools.RunFromDatabase("TICKETTOUCH", ConnectionString, myComprobante, Uid, Estacion, AppPath, vbNullString, ""))

            ' State is cleared inline, with the same effect as ReiniciaVenta, so the next product
            ' opens a new sale.
            Me.Venta = 0
            Me.total = 0
            Me.impuesto = 0
            Me.descuento = 0
            txtTotal.Text = 0
            dgv.Rows.Clear()
            Console.WriteLine("Enviado venta: " & Me.tools.RunFromDatabase("SALVAVENTASAZURE", ConnectionString, "", Me.Uid, Me.Estacion, Me.AppPath, vbNullString, ""))
        Catch ex As Exception
            Console.WriteLine("Error al enviar a imprimir: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Runs BOTONESTOUCH with "unit,button,side,parent" as one comma-joined parameter; an empty
    ''' button name asks for a new button. The caller redraws the pane afterwards so the result
    ''' appears.
    ''' </summary>
    Public Sub modificaBoton(boton As String, izquierdaderecha As String, botonPadre As String)
        Dim tt As New SQLCloudV24.SQLCloudTools
        Console.WriteLine("------>" & tt.RunFromDatabase("BOTONESTOUCH", ConnectionString, unidadDeNegocio & "," & boton & "," & izquierdaderecha & "," & botonPadre, Uid, "", AppPath, vbNullString, ""))

    End Sub

    ''' <summary>
    ''' Intercepts clicks in the right-hand page and routes them by URL prefix, as Web1_Navigating
    ''' does. BOTONES opens a subcategory and PRODUCTO adds the button's article. OPCIONES opens an
    ''' option selection and OPCIONDETALLE edits one option. OPCIONCOMMAND_DISPARAROPCIONES checks
    ''' the chosen quantities and adds the product with its options. MODIFICAR and
    ''' NUEVO_BOTON_DERECHO edit buttons under the current category. Clicks that reach the end
    ''' return focus to the product box.
    ''' </summary>
    Private Sub Web2_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles Web2.Navigating
        Dim url As String = ""
        url = e.Url.OriginalString.ToUpper.Replace(AppPath.ToUpper & "\INTERFACE\", "").Trim

        If url.StartsWith("BOTONES") Then
            Try
                e.Cancel = True
                Dim boton As String = url.Substring(8)
                lastBotton = boton
                navigation += ">" & boton
                creaInterfasDerecha(boton)

            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        If url.StartsWith("PRODUCTO") Then
            Try
                e.Cancel = True
                ' The button's parametro column holds the article code, which is added with
                ' quantity 1 at catalog price. The status text, "Ok." or an error, is shown in the
                ' message label.
                Dim boton As String = url.Substring(9)
                Dim t As Object = sql.SQLTable("SELECT * FROM touchscreen WHERE unidadDeNegocio = '" & unidadDeNegocio & "' AND boton = '" & Replace(boton, "'", "''") & "'", ConnectionString)
                Console.WriteLine(t.Rows.Count.ToString)
                If t.Rows.Count = 0 Then
                    lblMensajes.Text = "Botón no localizado"
                    Exit Sub
                End If
                Dim x As Object = productoNuevo(t.Rows(0)("parametro"), 1, -1)
                lblMensajes.Text = x
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        If url.StartsWith("OPCIONES") Then
            Try
                e.Cancel = True
                Dim boton As String = url.Substring(9)
                ' Clearing the list makes creaInterfasOpciones load the options fresh from the
                ' database instead of reusing earlier quantities.
                opcionesButton.Clear()
                creaInterfasOpciones(boton)

            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        If url.StartsWith("OPCIONDETALLE") Then

            Try
                e.Cancel = True
                Dim myButton As touchScreen.Button = Nothing

                For Each opcion As touchScreen.Button In opcionesButton
                    ' ButtonName holds the touchopcionesdetalle id, the same text that follows the
                    ' thirteen-letter OPCIONDETALLE prefix and its separator.
                    If opcion.ButtonName = url.Substring(14) Then
                        myButton = opcion
                        Exit For
                    End If
                Next


                Dim id As String = url.Substring(14)
                Console.WriteLine("Boton-->" & id)

                Dim idOpcion As Long
                ' The id must parse as a number before it is placed in the query.
                If Not Long.TryParse(id, idOpcion) Then
                    messages.showMessage("No se encontro la opción seleccionada: " & id, "FenriBex POS")
                    Exit Sub
                End If

                Dim t As Object = sql.SQLTable("SELECT * FROM touchopcionesdetalle WHERE id = " & idOpcion.ToString(), ConnectionString)
                If t.Rows.Count = 0 Then
                    messages.showMessage("No se encontro la opción seleccionada: " & id, "FenriBex POS")
                    Exit Sub
                End If
                Dim t2 As Object = sql.SQLTable("SELECT * FROM touchopciones WHERE id = " & t.Rows(0)("id_opcion"), ConnectionString)

                If t2.Rows.Count = 0 Then
                    messages.showMessage("los datos de la opcion seleccionada han sido borrados: " & t.Rows(0)("id_opcion"), "FenriBex POS")
                    Exit Sub
                End If
                If myButton Is Nothing Then
                    Exit Sub
                End If
                ' The dialog receives the clicked option's quantity, price and text, the quantity
                ' required by its touchopciones row, and the shared opcionesButton list. The page
                ' is then redrawn from that list, so the list's state after the dialog is what
                ' appears.
                Dim forma As New frmDetalleOpciones(url, myButton.cantidad, myButton.precio, myButton.ButtonText, t2.Rows(0)("cantidad"), opcionesButton, ConnectionString, AppPath)
                forma.ShowDialog()
                creaInterfasOpciones(t.Rows(0)("boton"))

            Catch ex As Exception
                Console.WriteLine("OPCIONDETALLE " & ex.ToString)
            End Try
        End If

        If url.StartsWith("OPCIONCOMMAND_DISPARAROPCIONES") Then
            Try
                e.Cancel = True

                ' The text after the prefix and underscore is the parent touchscreen button, the
                ' same name creaInterfasOpciones put after DISPARAROPCIONES_.
                Dim t As Object = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & url.Replace("OPCIONCOMMAND_DISPARAROPCIONES_", "").Replace("'", "''") & "'", ConnectionString)
                If t.Rows.Count = 0 Then
                    messages.showMessage("El boton buscado no se pudo localizar: " & url.Replace("OPCIONCOMMAND_DISPARAROPCIONES_", ""), "FenriBex POS")
                    Exit Sub
                End If
                Dim t2 As Object = sql.SQLTable("SELECT * FROM touchopciones WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & url.Replace("OPCIONCOMMAND_DISPARAROPCIONES_", "").Replace("'", "''") & "'", ConnectionString)
                If t2.Rows.Count = 0 Then
                    messages.showMessage("El boton buscado no se pudo localizar (opciones): " & url.Replace("OPCIONCOMMAND_DISPARAROPCIONES_", ""), "FenriBex POS")
                    Exit Sub
                End If

                Dim cantidadOpciones As Decimal = 0
                Dim cantidadEquivalente As Decimal = 0

                ' The required quantity comes from the first touchopciones row for the button. The
                ' captured quantity is the sum, over options with quantity above zero, of quantity
                ' × cantidadbase, and the two must match exactly. Example: required 3, with one
                ' option at quantity 1 base 1 and another at quantity 1 base 2, gives 3 and
                ' passes; 2 or 4 shows a message and adds nothing.
                cantidadOpciones = t2.Rows(0)("cantidad")
                For Each myButton As touchScreen.Button In opcionesButton
                    Dim t3 As Object = sql.SQLTable("SELECT * FROM touchopcionesdetalle WHERE id = " & myButton.ButtonName, ConnectionString)
                    If t3.Rows.Count > 0 Then
                        If myButton.cantidad > 0 Then
                            cantidadEquivalente += myButton.cantidad * gf.Val2(t3.Rows(0)("cantidadbase"))
                        End If
                    End If
                Next



                If cantidadEquivalente > cantidadOpciones Then
                    messages.showMessage("La cantidad capturada es mayor a la requerida: " & cantidadEquivalente & " requerida: " & cantidadOpciones, "FenriBex POS")
                    Exit Sub
                ElseIf cantidadEquivalente < cantidadOpciones Then
                    messages.showMessage("La cantidad capturada es menor a la requerida: " & cantidadEquivalente & " requerida: " & cantidadOpciones, "FenriBex POS")
                    Exit Sub
                End If

                ' The parent product goes in first at catalog price, creating the sale if none is
                ' open. Each chosen option's article follows with its quantity and the option's
                ' price, which productoNuevo stores as the price without tax.
                productoNuevo(t.Rows(0)("parametro"), 1, -1)

                For Each myButton As touchScreen.Button In opcionesButton
                    Dim t3 As Object = sql.SQLTable("SELECT * FROM touchopcionesdetalle WHERE id = " & myButton.ButtonName, ConnectionString)
                    If t3.Rows.Count > 0 Then
                        If myButton.cantidad > 0 Then
                            productoNuevo(t3.Rows(0)("articulo"), myButton.cantidad, myButton.precio)
                        End If
                    End If
                Next

                ' Clearing the list ends the selection, and the last category page is shown again.
                opcionesButton.Clear()
                creaInterfasDerecha(lastBotton)


            Catch ex As Exception
                Console.WriteLine("OPCIONCOMMAND_DISPARAROPCIONES: " & ex.ToString)
            End Try
        End If

        If url.StartsWith("MODIFICAR") Then
            e.Cancel = True
            Dim boton As String = url.Substring(10)
            Console.WriteLine("-->" & boton)
            modificaBoton(boton, "DERECHA", "")
            creaInterfasDerecha(lastBotton)

        End If
        If url.StartsWith("NUEVO_BOTON_DERECHO") Then
            e.Cancel = True

            ' A new right-hand button is created as a child of the category currently shown.
            modificaBoton("", "DERECHA", lastBotton)
            Console.WriteLine(lastBotton)
            creaInterfasDerecha(lastBotton)

        End If

        Console.WriteLine(url)
        ' Returning focus to the entry box lets typing or scanning continue after a touch.
        txtProducto.Focus()
    End Sub

    ''' <summary>
    ''' Creates the eight grid columns in a fixed order: AddRow passes values by position, and
    ''' dgv_MouseClick reads cells 1 to 5 and 7 by index. calculaImporte and the discount procedure
    ''' read cells by the names given here. Price and importe use the current culture's currency
    ''' format.
    ''' </summary>
    Public Sub formateaGrid()
        Dim i As Integer
        i = dgv.Columns.Add("sku", "SKU")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        i = dgv.Columns.Add("descripcion", "DESCRIPCIÓN")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        i = dgv.Columns.Add("cantidad", "Cantidad")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        i = dgv.Columns.Add("precio", "Precio")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        dgv.Columns(i).DefaultCellStyle.Format = "c"
        dgv.Columns(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        i = dgv.Columns.Add("importe", "Importe")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        dgv.Columns(i).DefaultCellStyle.Format = "c"
        dgv.Columns(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        i = dgv.Columns.Add("descuento", "Descuento")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        ' The tax percentage and the partvta id_salida are kept in every row but hidden.
        i = dgv.Columns.Add("impuesto", "impuesto")
        dgv.Columns(i).Visible = False
        i = dgv.Columns.Add("id", "id")
        dgv.Columns(i).Visible = False
        dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
    End Sub

    ''' <summary>
    ''' Values must come in column order: code, description, quantity, tax-inclusive price, importe,
    ''' discount percent, tax percent, id_salida.
    ''' </summary>
    Sub AddRow(sku As String, descripcion As String, cantidad As Decimal, precio As Decimal, importe As Decimal, descuento As Decimal, impuesto As Decimal, id As Integer)

        dgv.Rows.Add(sku, descripcion, cantidad, precio, importe, descuento, impuesto, id)

    End Sub

    ''' <summary>
    ''' Rebuilds the left menu page in Web1 from this business unit's izquierda buttons in orden
    ''' sequence. Each button carries its code, description, image path and action, and the
    ''' supervisor flag goes to the page builder.
    ''' </summary>
    Private Sub creaInterfasIzquierda()
        Dim myInterface As Object = New touchScreen.interfaceWeb(esSupervisor)

        ' Espacio para los botones
        Dim t As Object = sql.SQLTable("SELECT * FROM touchscreen WHERE unidadDeNegocio = '" & unidadDeNegocio & "' AND izquierdaderecha = 'izquierda' ORDER BY orden", ConnectionString)
        For Each Row As DataRow In t.Rows
            myInterface.AddLeftButton(Row("boton"), Row("descripcion"), AppPath & "\interface\imagenes\" & Row("imagen"), Row("accion"))
        Next

        myInterface.createLeft(AppPath, "MENU GENERAL", Web1)
        txtProducto.Focus()
    End Sub

    ''' <summary>
    ''' Shows the option page for a product button in Web2, with a confirm button named
    ''' DISPARAROPCIONES_ plus the button name placed first. When opcionesButton is empty, every
    ''' touchopcionesdetalle row of every touchopciones group for the button is loaded into both the
    ''' list and the page. Otherwise the page is drawn from the list, so quantities set so far
    ''' survive a redraw.
    ''' </summary>
    Private Sub creaInterfasOpciones(botonName As String)
        Dim myInterface As Object = New touchScreen.interfaceWeb(esSupervisor)
        ' Espacio para los botones
        myInterface.backGroundImage = AppPath & "\interface\imagenes\logo.jpg"

        Dim tOpcion As DataTable = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & Replace(botonName, "'", "''") & "'", ConnectionString)
        ' Rows(0) assumes the button exists. If it does not, the exception reaches the caller's
        ' Catch.
        myInterface.AddRightButton("DISPARAROPCIONES_" & botonName, "CONFIRMAR :" & tOpcion.Rows(0).Item("descripcion"), AppPath & "\interface\imagenes\execute.png", "OPCIONCOMMAND")

        If opcionesButton.Count = 0 Then
            Dim t As DataTable = sql.SQLTable("SELECT * FROM touchopciones WHERE unidaddenegocio = '" & unidadDeNegocio & "' AND boton = '" & Replace(botonName, "'", "''") & "'", ConnectionString)

            For Each Row As DataRow In t.Rows
                Dim t2 As DataTable = sql.SQLTable("SELECT * FROM touchopcionesdetalle WHERE id_opcion = " & Row.Item("id"), ConnectionString)
                For Each Row2 As DataRow In t2.Rows
                    Dim valor As Decimal = Row2.Item("precio")
                    ' Each option is recorded twice: as a touchScreen.Button in the shared list,
                    ' later read by the confirm step, and as a button on the page.
                    AddButtonOpciones("" & Row2.Item("id"), Row2.Item("Observaciones"), AppPath & "\interface\imagenes\comandas.png", "OPCIONDETALLE", valor, Row2.Item("Cantidad"), Row2.Item("forzoso"))
                    ' The caption stacks text, quantity, price and the forced flag on separate
                    ' lines with HTML line breaks. The price uses two-decimal currency formatting.
                    myInterface.AddOptionsButton("" & Row2.Item("id"), Row2.Item("Observaciones") & "<br/>Cantidad " & Row2.Item("Cantidad") & "<br/> Precio:" & valor.ToString("c2") & "<br/> Forzoso: " & Row2.Item("forzoso"), AppPath & "\interface\imagenes\comandas.png", "OPCIONDETALLE", Row2.Item("precio"), Row2.Item("cantidad"), Row2.Item("forzoso"))
                Next
            Next
        Else
            For Each boton As touchScreen.Button In opcionesButton
                myInterface.AddOptionsButton(boton.ButtonName, boton.ButtonText & "<br/>Cantidad " & boton.cantidad & "<br/> Precio:" & boton.precio.ToString("c2") & "<br/> Forzoso: " & boton.forzoso, AppPath & "\interface\imagenes\comandas.png", "OPCIONDETALLE", boton.precio, boton.cantidad, boton.forzoso)
            Next
        End If


        myInterface.createRight(AppPath, navigation, Web2)
        txtProducto.Focus()

    End Sub

    ''' <summary>
    ''' Appends an option to opcionesButton, the list shared by the option page, the detail dialog
    ''' and the confirm step; ButtonName is the touchopcionesdetalle id as text.
    ''' </summary>
    Public Sub AddButtonOpciones(name As String, Text As String, image As String, action As String, precio As Decimal, cantidad As Decimal, forzoso As Boolean)
        Dim bNew As New touchScreen.Button
        bNew.ButtonName = name
        bNew.ButtonText = Text
        bNew.ButtonImage = image
        bNew.actionType = action
        bNew.precio = precio
        bNew.cantidad = cantidad
        bNew.forzoso = forzoso
        opcionesButton.Add(bNew)
    End Sub

    ''' <summary>
    ''' Shows in Web2 the derecha buttons whose botonpadre is the given name, in orden sequence,
    ''' with the current breadcrumb. A name with no children gives a page without buttons.
    ''' </summary>
    Private Sub creaInterfasDerecha(botonName As String)
        Dim myInterface As Object = New touchScreen.interfaceWeb(esSupervisor)
        ' Espacio para los botones
        myInterface.backGroundImage = AppPath & "\interface\imagenes\logo.jpg"

        Dim t As DataTable = sql.SQLTable("SELECT * FROM touchscreen WHERE izquierdaderecha = 'derecha' AND botonpadre = '" & Replace(botonName, "'", "''") & "' ORDER BY orden", ConnectionString)
        For Each Row As DataRow In t.Rows
            myInterface.AddRightButton(Row("boton"), Row("descripcion"), AppPath & "\interface\imagenes\" & Row("imagen"), Row("accion"))
        Next


        ' Creando la pagina Web Html
        myInterface.createRight(AppPath, navigation, Web2)
        txtProducto.Focus()

    End Sub

    ''' <summary>
    ''' Adds one line to the open sale and returns "Ok." or an error text; exceptions are also
    ''' returned as text. The code is looked up in prods, then as a clavesadd code. If Venta has no
    ''' ventas row, a new header is inserted and its id becomes Venta. The line goes into partvta
    ''' with the impuestos percentage and current discount, then into the grid, and totals are
    ''' refreshed. A precio below zero means catalog precio1; zero or more is used as the price
    ''' without tax.
    ''' </summary>
    Public Function productoNuevo(sProducto As String, cantidad As Decimal, precio As Decimal) As String
        Try
            Dim myState As String

            Dim tl As New SQLCloudV24.SQLCloudTools
            Dim mtable, mtable2, mtable3, mtable4
            Dim myid_salida As Integer
            Dim precioClave As Decimal
            Dim clave As String = ""
            Dim prcantidad2 As Integer = 1
            Dim prdescrip2 As String = ""
            mtable = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & Replace(sProducto, "'", "''") & "'", ConnectionString)

            If mtable.Rows.Count = 0 Then

                ' A clavesadd code maps to its article. The code and that row's cantidad and
                ' prCantidad values are saved on the line.
                mtable3 = sql.SQLTable("SELECT * FROM clavesadd WHERE clave = '" & Replace(sProducto, "'", "''") & "'", ConnectionString)
                If mtable3.Rows.Count > 0 Then
                    sProducto = mtable3.Rows(0)("articulo")
                    clave = mtable3.Rows(0)("clave")
                    prcantidad2 = mtable3.Rows(0)("cantidad")
                    prdescrip2 = mtable3.Rows(0)("prCantidad")
                    mtable = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & Replace(sProducto, "'", "''") & "'", ConnectionString)
                End If

                If mtable.Rows.Count = 0 Then
                    Return "Error: Producto no encontrado"
                End If
            End If
            ' Validando el envio de datos
            mtable2 = sql.SQLTable("SELECT * FROM ventas WHERE venta = " & Venta, ConnectionString)

            ' A missing header, for example while Venta is still zero, leads to creation of a new
            ' sale.
            If mtable2.Rows.Count = 0 Then

                sql.Reset()
                sql.CreateInsert("ventas")

                sql.AddField("ocupado", 1)
                sql.AddField("tipo_doc", "REM")
                ' New sales are numbered in the TEMPSERIE consec series with estado PE. cobraVenta
                ' later sets the series to Sucursal with its own number.
                sql.AddField("serieDocumento", "TEMPSERIE")

                sql.AddField("no_referen", TraeSiguiente("TEMPSERIE"))


                sql.AddField("f_emision", Now)
                sql.AddField("f_venc", Now)
                sql.AddField("cliente", "SYS")
                sql.AddField("vend", "SYS")
                sql.AddField("importe", 0)
                sql.AddField("descuento", Me.descuento)
                sql.AddField("impuesto", 0)
                sql.AddField("precio", 1)
                sql.AddField("costo", 0)
                sql.AddField("almacen", 1)
                sql.AddField("estado", "PE")
                sql.AddField("observ", "")

                sql.AddField("tipo_cam", 1)
                sql.AddField("moneda", "MXN")
                sql.AddField("desc1", 0)
                sql.AddField("desc2", 0)
                sql.AddField("desc3", 0)
                sql.AddField("desc4", 0)
                sql.AddField("desc5", 0)
                sql.AddField("datos", "")
                sql.AddField("enfac", 0)
                sql.AddField("ventaref", 0)
                sql.AddField("cierre", 0)
                sql.AddField("cierretienda", 0)
                sql.AddField("desglose", 1)
                sql.AddField("cobranza", 1)
                sql.AddField("usuario", Uid)
                sql.AddField("usufecha", Now.ToString("yyyy-MM-dd"))
                sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
                sql.AddField("auto", 0)
                sql.AddField("relacion", 0)
                sql.AddField("pedcli", 0)
                sql.AddField("pemb", 0)
                sql.AddField("datemb", 0)
                sql.AddField("aplicardes", 1)
                sql.AddField("tipoVenta", "")
                sql.AddField("exportado", 0)
                sql.AddField("sucursal", Me.Sucursal)
                sql.AddField("ventasuc", 0)

                sql.AddField("pago1", 0)
                sql.AddField("pago2", 0)
                sql.AddField("pago3", 0)
                sql.AddField("pago4", 0)
                sql.AddField("concepto1", "")
                sql.AddField("concepto2", "")
                sql.AddField("concepto3", "")
                sql.AddField("concepto4", "")

                sql.AddField("comision", 0)
                sql.AddField("ventaorigen", 0)
                sql.AddField("diario", 0)
                sql.AddField("caja", Estacion)
                sql.AddField("OrigenDev", 0)
                sql.AddField("corte", "N")
                sql.AddField("impreso", 0)
                sql.AddField("estacion", Estacion)
                sql.AddField("interes", 0)
                sql.AddField("redondeo", 0)
                sql.AddField("ticket", 1)
                sql.AddField("importar", 0)
                sql.AddField("sucremota", "Local")
                sql.AddField("ventaremota", 0)
                sql.AddField("comodin", "")
                sql.AddField("iespecial", 0)

                sql.AddField("nodesglosedetalle", 0)
                sql.AddField("transporte", "")
                sql.AddField("repartidor", "")
                sql.AddField("horasalida", "")

                sql.AddField("horaregreso", "")
                sql.AddField("comisiontel", 0) ' Comision de servicios
                sql.AddField("verificado", 0)
                sql.AddField("donativo", 0)
                sql.AddField("pagado", 0)

                sql.AddField("comodin1", 0)
                sql.AddField("comodin2", 0)
                sql.AddField("comodin3", 0)
                sql.AddField("comodin4", 0)

                sql.AddField("pregunta1", "")
                sql.AddField("pregunta2", "")
                sql.AddField("pregunta3", "")
                sql.AddField("pregunta4", "")
                sql.AddField("pregunta5", "")
                sql.AddField("paraconcentrador", 0)

                sql.AddField("archivoFE", "")
                sql.AddField("tocken", "")
                sql.AddField("noAprobacion", "")
                sql.AddField("importeLetra", "")
                sql.AddField("foliocaducidad", "")
                sql.AddField("pedimentos", "")

                sql.AddField("UUID", "")
                sql.AddField("comprobanteXML", "")
                ' SQLExec_id is expected to reply "Ok." followed by the new row's id; anything
                ' else aborts before a line is written. A reply shorter than three characters
                ' throws, and the Catch below returns it as an error.
                myState = sql.SQLExec_id(sql.CreateQuery())

                Console.WriteLine("Salva venta:" & myState)

                If myState.Substring(0, 3) <> "Ok." Then
                    Return "Error al salvar la venta, por favor intentelo de nuevo, no se realizo ninguna operación: " & myState

                End If

                'Si la venta se genero con normalidad ahora capturando el identificador
                Me.Venta = Convert.ToInt32(mainFunctions.Val2(myState.Substring(3)))


            End If

            ' The product's impuesto code must exist in the impuestos catalog. Its valor is the
            ' tax percentage used for the line.
            mtable4 = sql.SQLTable("SELECT * FROM impuestos WHERE impuesto = '" & mtable.Rows(0)("impuesto") & "'", ConnectionString)
            If mtable4.Rows.Count = 0 Then
                Return "Error al salvar la venta, el impuesto indicado en el producto no existe en el catálogo de impuestos"
            End If

            sql.Reset()
            sql.CreateInsert("partvta")
            sql.AddField("venta", Venta)
            sql.AddField("tipo_doc", "REM")
            sql.AddField("serieDocumento", "")
            sql.AddField("articulo", sProducto)
            sql.AddField("cantidad", cantidad)
            If precio >= 0 Then
                sql.AddField("precio", precio)
                ' partvta stores the unit price without tax in precio and the tax-inclusive unit
                ' price in importe. For example, 50 at 16 percent gives importe 58, whatever the
                ' quantity.
                sql.AddField("importe", precio * (1 + (mtable4.Rows(0)("valor") / 100)))
            Else
                sql.AddField("precio", mtable.Rows(0)("precio1"))
                sql.AddField("importe", mtable.Rows(0)("precio1") * (1 + (mtable4.Rows(0)("valor") / 100)))
            End If

            sql.AddField("costo", mtable.Rows(0)("costo"))
            ' The sale-wide discount percentage is applied to each new line.
            sql.AddField("descuento", Me.descuento)
            sql.AddField("impuesto", mtable4.Rows(0)("valor"))

            sql.AddField("observ", mtable.Rows(0)("descrip"))
            sql.AddField("partida", 0)
            sql.AddField("usuario", Uid)
            sql.AddField("usufecha", Now.ToString("yyyy-MM-dd"))
            sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
            sql.AddField("almacen", 1)
            sql.AddField("lista", 1)
            sql.AddField("clave", clave)

            sql.AddField("prCantidad", prcantidad2)
            sql.AddField("prDescrip", prdescrip2)

            sql.AddField("caja", Estacion)
            sql.AddField("devolucion", 0)
            sql.AddField("devconf", 0)
            sql.AddField("id_entrada", 0)

            sql.AddField("invent", 1)
            sql.AddField("kit", mtable.Rows(0)("kit"))


            sql.AddField("costo_u", mtable.Rows(0)("costo_u"))
            sql.AddField("iespecial", 0)
            sql.AddField("puntadas", 0)
            sql.AddField("colores", 0)
            sql.AddField("verificado", 0)
            sql.AddField("donativo", 0)
            sql.AddField("a01", 0)  'Código que nos indica que el producto pesa
            sql.AddField("peso", 0)
            sql.AddField("lote", "")
            sql.AddField("iepslitro", 0)
            sql.AddField("guid", "")

            myState = sql.SQLExec_id(sql.CreateQuery)
            If myState.Substring(0, 3) <> "Ok." Then
                Return "Error al salvar el producto, por favor intentelo de nuevo, no se realizo ninguna operación: " & myState

            End If

            ' The id after "Ok." becomes the line's id_salida. It is stored in the hidden grid
            ' column so the line can later be edited.
            myid_salida = Convert.ToInt32(mainFunctions.Val2(myState.Substring(3)))
            If myState.Substring(0, 3) <> "Ok." Then
                Return "Error al salvar la partida de la venta, por favor intentelo de nuevo, no se realizo ninguna operación: " & myState

            End If

            'Calculando el precio de la partida
            Dim mprice As Decimal = 0
            If precio >= 0 Then
                mprice = precio
            Else
                mprice = mtable.Rows(0)("precio1")
            End If

            'Calculando el impuesto de la partida
            precioClave = mprice * (1 + (mtable4.Rows(0)("valor") / 100))


            ' Grid values are the price with tax and importe = price × quantity × (1 − discount /
            ' 100). For example, precio1 50, tax 16, quantity 3 and no discount give 58 and 174.
            AddRow(mtable.Rows(0)("articulo"), mtable.Rows(0)("descrip"), cantidad, precioClave, (precioClave * cantidad) * (1 - (descuento / 100)), Me.descuento, mtable4.Rows(0)("valor"), myid_salida)

            ' Recuperando el importe
            calculaImporte()

            Return "Ok."

        Catch ex As Exception
            Return "Error al salvar la operación de venta: " & ex.ToString
        End Try

    End Function
    ''' <summary>
    ''' Returns the next number for a consec series and stores it. A missing series is inserted with
    ''' 1 and returns 1; otherwise the stored value plus one is written back and returned, so 41
    ''' becomes 42. Any reply other than "Ok." throws, and callers abort through their own Catch.
    ''' </summary>
    Function TraeSiguiente(ByVal Campo As String) As Long
        Dim rw2, ldato
        rw2 = sql.SQLTable("SELECT dato,consec FROM consec WHERE dato = '" & Campo & "'", ConnectionString)
        If rw2.Rows.Count = 0 Then
            ldato = sql.SQLExec("INSERT INTO  consec  ( consec, dato) VALUES (1, '" & Campo & "')")

            Console.WriteLine(ldato)

            If ldato <> "Ok." Then
                Throw New Exception("Ocurrio un error al actualizar los consecutivos: " & ldato)
            End If
            Return 1
        Else
            ldato = sql.SQLExec("UPDATE consec SET consec = " & rw2.Rows(0)("Consec") + 1 & " WHERE dato = '" & Campo & "'")
            If ldato <> "Ok." Then
                Throw New Exception("Ocurrio un error al actualizar los consecutivos.")
            End If

            Return rw2.Rows(0)("Consec") + 1
        End If
    End Function

    ''' <summary>
    ''' Totals the grid. importe already includes tax and discount, so total is their sum, and each
    ''' row's tax share is importe / (1 + rate) × rate. Example: importe 116 at 16 percent
    ''' contributes 116 / 1.16 × 0.16 = 16. Both results go into the fields used when parking and
    ''' charging the sale, and the total is shown with two-decimal currency formatting.
    ''' </summary>
    Public Sub calculaImporte()
        Dim ltotal As Decimal = 0
        Dim limpuesto As Decimal = 0

        For Each row As DataGridViewRow In dgv.Rows
            ltotal += row.Cells("importe").Value
            limpuesto += row.Cells("importe").Value / (1 + (row.Cells("impuesto").Value / 100)) * (row.Cells("impuesto").Value / 100)
        Next

        Me.total = ltotal
        Me.impuesto = limpuesto
        txtTotal.Text = ltotal.ToString("c2")
        Console.WriteLine(impuesto.ToString)
    End Sub

    ''' <summary>
    ''' Totals the grid differently: each row's importe is reduced by its discount percentage, and
    ''' tax is taken as importe × rate. For example, importe 100 with discount 10 and tax 16 adds 90
    ''' to the total and 16 to the tax. A message box shows the running values after every row.
    ''' </summary>
    Public Sub calculaImporte2()
        Dim ltotal As Decimal = 0
        Dim limpuesto As Decimal = 0

        For Each row As DataGridViewRow In dgv.Rows
            ltotal += row.Cells("importe").Value * (1 - (row.Cells("descuento").Value / 100))
            limpuesto += row.Cells("importe").Value * (row.Cells("impuesto").Value / 100)
            MsgBox(ltotal.ToString & vbCrLf & limpuesto.ToString)

        Next

        Me.total = ltotal
        Me.impuesto = limpuesto
        txtTotal.Text = ltotal.ToString("c2")
        Console.WriteLine(impuesto.ToString)
    End Sub

End Class
