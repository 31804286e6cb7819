' Runs a Windows Forms data-entry window that, before it shows itself, brings the local sucursal
' table up to date from a cloud store. Main creates the controls, adds the azuretable table and
' the extra sucursal columns, reads cloud credentials from cfd_datos, pulls branch records page by
' page in iniciaImportacionSucursales and writes each one through sucursalesDB, and only then
' opens the dialog. The Load handler connects to the cloud again, reads the run parameters, and
' either reopens an existing salida or starts a new one dated now. Two resize handlers scale child
' controls in proportion to each size change, and logFile keeps a daily text log.
Imports System.IO
Imports System.Data.SqlClient
Imports SQLCloudV24
Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    Public scriptsConnectionString As String
    Public gf As New GlobalFunctions
    Public ConnectionString As String
    Public MyParameters As String = ""
    Public AppPath As String = ""
    Public strSQL As String = ""
    Public sValue As String = ""
    Public iOpcionSeleccionada As Integer = 0
    ''' <summary>
    ''' Filled in Load from uid and Estacion and passed to every EjecutaNetScript message call;
    ''' while Main runs they are still empty because Load has not run yet.
    ''' </summary>
    Public sUsuario As String = ""
    Public sEstacion As String = ""
    Public sOperacion As String = ""
    ''' <summary>
    ''' Id of the salida being edited, read from the Salida parameter when the operation is not
    ''' ALTA.
    ''' </summary>
    Public iSalida As Integer = 0
    ''' <summary>
    ''' Default warehouse; Load replaces it from the Almacen parameter or resets it to 1.
    ''' </summary>
    Public iAlmacen As Integer = 1
    ''' <summary>
    ''' Shared cloud session, started in Main and again in Load; the sucursales objects in the
    ''' import receive it.
    ''' </summary>
    Public sc As New SQLCloud
    ''' <summary>
    ''' Thousands separators and two decimals, e.g. 1234567.5 is shown as 1,234,567.50.
    ''' </summary>
    Public strFormatoDecimal As String = "#,###,##0.00"
    Public dUnidades, dImporte, dImpuesto, dTotal As Decimal

    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtArticulo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCantidad As System.Windows.Forms.TextBox
    Friend WithEvents txtPrecio As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtImpPartida As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnAddPartida As System.Windows.Forms.Button
    Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents txtPresentacion As System.Windows.Forms.TextBox
    Friend WithEvents txtPRDescrip As System.Windows.Forms.TextBox
    Friend WithEvents txtCant2 As System.Windows.Forms.TextBox
    Friend WithEvents btnBuscarP As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtConcepto As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtUnidades As System.Windows.Forms.TextBox
    Friend WithEvents txtTotal As System.Windows.Forms.TextBox
    Friend WithEvents txtDescrConcepto As System.Windows.Forms.TextBox
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblAlmacen As System.Windows.Forms.Label
    Friend WithEvents txtSucursal As System.Windows.Forms.TextBox
    Friend WithEvents lblsucursal As System.Windows.Forms.Label
    Friend WithEvents txtObservaciones As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chkImprimir As System.Windows.Forms.CheckBox
    Friend WithEvents chkPendiente As System.Windows.Forms.CheckBox
    Friend WithEvents btnBuscarConcepto As System.Windows.Forms.Button
    Friend WithEvents btnBuscarSucursal As System.Windows.Forms.Button
    Friend WithEvents txtDescrSucursal As System.Windows.Forms.TextBox
    Friend WithEvents btnBuscarArticulo As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtImporte As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As Windows.Forms.Label
    Friend WithEvents txtImpuesto As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents dgvDatos As System.Windows.Forms.DataGridView
    Friend WithEvents btnAlmacen As System.Windows.Forms.Button
    Friend WithEvents txtAlmacenO As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Cantidad As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Artículo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Descripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Precio As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Impuesto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IdSalida As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ClaveAdd As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PrCantidad As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PrDescrip As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PrCant As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents eliminar As System.Windows.Forms.DataGridViewButtonColumn

    ''' <summary>
    ''' Builds no controls; Main calls InitializeComponent, so Main must run before the form is
    ''' shown.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Entry point: prepares the schema, checks cloud registration, imports branches, then shows
    ''' the form modally.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        Try
            ' Uses the form-level sql field; the import methods create their own separate
            ' SQLServerTools instances.
            sql.SetConnection(ConnectionString)
            sql.Execute("CREATE TABLE azuretable (tablename NVARCHAR(50), fecha NVARCHAR(50) )")
            sql.Execute("CREATE INDEX azuretable_tablename_fecha ON azuretable (tablename, fecha)")
            ' These columns match fields that sucursalesDB writes (latitud, longitud, marca,
            ' region, formato, timestampAzure, cerrado), so the insert or update can set them.
            sql.Execute("ALTER TABLE sucursal ADD latitud FLOAT")
            sql.Execute("ALTER TABLE sucursal ADD longitud FLOAT")
            sql.Execute("ALTER TABLE sucursal ADD marca NVARCHAR(50)")
            sql.Execute("ALTER TABLE sucursal ADD region NVARCHAR(50)")
            sql.Execute("ALTER TABLE sucursal ADD formato NVARCHAR(50)")
            sql.SQLExec("ALTER TABLE sucursal ADD timestampAzure nvarchar(50)")
            sql.SQLExec("ALTER TABLE sucursal ADD cerrado INT")

            ' Row 0 of cfd_datos holds the cloud credentials; an empty table ends the run with a
            ' message before any import and before the form opens.
            Dim oData As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

            If oData.Rows.Count = 0 Then
                ' Message parameters are packed as ?Key=Value segments: text, image number and
                ' window title.
                EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Error: Debe registrarse para el manejo de los servicios en la nube, la operación no puede continuar?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            Else
                sc.StartSQLCloud(oData.Rows(0)("usuarioAzure").ToString.Trim, oData.Rows(0)("passwordazure").ToString)
                If (sc.authorizedAccess() = False) Then
                End If
                sql.SetConnection(ConnectionString)

                ' The import finishes before ShowDialog, so the table is current when Load runs;
                ' ShowDialog blocks until the form closes.
                iniciaImportacionSucursales()
                ShowDialog()
            End If
        Catch ex As Exception
            ' Any exception here, including one from the import, is logged, and the form is not
            ' shown if it came before ShowDialog.
            logErrorFile("Error main: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Downloads branch records changed since the newest local timestampAzure and upserts them, one
    ''' page per loop pass.
    ''' </summary>
    Sub iniciaImportacionSucursales()
        logFile("Inicia proceso de importación...")

        Dim sql As New SQLServerTools
        sql.SetConnection(ConnectionString)
        Dim data As DataTable
        Dim azureDB As New sucursales(sc, "", "")
        Dim contador As Integer = 0

        ' Elementos del proceso'
        data = sql.SQLTable("SELECT MAX(timestampAzure) As timestamp FROM sucursal", sql.ConnectionString)
        Dim dt As List(Of sucursales)
        Do
            ' Null when the table is empty or no row has a timestamp yet, which requests a full
            ' download with an empty filter.
            If IsDBNull(data.Rows(0).Item("timestamp")) Then
                dt = azureDB.obtenersucursales(sc, "")
            Else
                ' The timestamp is read once before the loop and passed unchanged on every pass,
                ' so moving to the next page depends on state azureDB keeps, checked through
                ' ContinuationTocken.
                dt = azureDB.obtenersucursales(sc, data.Rows(0).Item("timestamp"))
            End If

            ' Counts pages; a second page of 150 records logs "Registros encontrados SUCURSAL:
            ' 2--150".
            contador += 1
            logFile("Registros encontrados SUCURSAL: " & contador & "--" & dt.Count.ToString)
            Dim azDB As String
            For Each r As sucursales In dt
                ' Aqui van los métodos para migrar las tablas
                azDB = sucursalesDB(r)

                ' The first failed record logs and returns, skipping the rest of this page and all
                ' later pages; rows already written stay, and the next run starts from their MAX
                ' timestamp.
                If azDB <> "Ok." Then
                    logErrorFile("Error al salvar SUCURSAL: " + azDB)
                    Return
                End If
            Next
            ' Fin de elementos del proceso'
            Application.DoEvents()
            ' A missing continuation token means the last page has been read.
            If azureDB.ContinuationTocken Is Nothing Then
                Exit Do
            End If
        Loop
    End Sub


    Public sSucursalOrigen As String = ""
    Public iddispositivoOrigen As String = ""
    Public iddispositivoDestino As String = ""


    Private Sub GroupBox1_Resize(sender As Object, e As EventArgs) Handles GroupBox1.Resize
        ' Static locals keep the previous size between Resize events.
        Static AltInicialGroupBox1, AncInicialGroupBox1, AltMinGroupBox1, AncMinGroupBox1 As Single
        ' Detecta los valores iniciales para ajustar el tamaño del formulario
        If AncInicialGroupBox1 = 0 Then
            AncInicialGroupBox1 = GroupBox1.Width
            ' Minimum is 80% of the first width seen, e.g. 500 wide gives a 400 minimum.
            AncMinGroupBox1 = GroupBox1.Width * 0.8
        End If
        If AltInicialGroupBox1 = 0 Then
            ' The baseline is stored 20 below the real height, so on the first call a height of
            ' 300 gives (300-280)*100/280 ≈ 7.14% vertical growth.
            AltInicialGroupBox1 = GroupBox1.Height - 20
            AltMinGroupBox1 = GroupBox1.Height * 0.8
        End If
        ' Setting Height or Width inside this handler raises Resize again.
        If GroupBox1.Height < AltMinGroupBox1 Then GroupBox1.Height = AltMinGroupBox1
        If GroupBox1.Width < AncMinGroupBox1 Then GroupBox1.Width = AncMinGroupBox1
        ' Ajusta el tamaño del formulario al usuario
        AjustaControlesFormGroupBox1(GroupBox1, AltInicialGroupBox1, AncInicialGroupBox1)

        ' The current size becomes the baseline, so each event scales by the change since the
        ' previous event only.
        AltInicialGroupBox1 = GroupBox1.Height
        AncInicialGroupBox1 = GroupBox1.Width
    End Sub
    ''' <summary>
    ''' Scales each direct child of the group box by the percentage change from the previous size;
    ''' the parameter hides the field of the same name.
    ''' </summary>
    Public Sub AjustaControlesFormGroupBox1(GroupBox1 As GroupBox, AntHeight As Single, AntWidth As Single)
        ' Atributtes form controls in Windows Forms
        ' - Left 
        ' - Top 
        ' - Width 
        ' - Height 
        ' - Font.Size 

        ' Si cambió la dimensión del formualrio
        If Not GroupBox1.Height = AntHeight Or Not GroupBox1.Width = AntWidth Then
            ' Obtiene el aumento porcentual del tamaño del formulario
            Dim PorcentajeAltura As Double = ((GroupBox1.Height - AntHeight) * 100) / AntHeight
            Dim PorcentajeAncho As Double = ((GroupBox1.Width - AntWidth) * 100) / AntWidth

            ' Ajustar el tamaño de la fuente de los objetos según el cambio del tamaño del formulario
            For Each Control As Control In GroupBox1.Controls
                ' Each value grows by its own percentage: going from 500 to 600 wide is 20%, so
                ' Left 50 becomes 60 and Width 100 becomes 120, while a control at Top 0 stays at
                ' 0; results round to whole pixels, so repeated resizes add up rounding.
                Control.Top = Control.Top + ((PorcentajeAltura * Control.Top) / 100)
                Control.Left = Control.Left + ((PorcentajeAncho * Control.Left) / 100)
                Control.Width = Control.Width + ((PorcentajeAncho * Control.Width) / 100)
                Control.Height = Control.Height + ((PorcentajeAltura * Control.Height) / 100)

                ' Font follows 80% of the width change only: a 10 pt font at +20% width becomes 10
                ' + 20*0.8*10/100 = 11.6 pt.
                Dim currentFontSize As Single = Control.Font.Size + (PorcentajeAncho * 0.8 * Control.Font.Size / 100)
                Control.Font = New Font(Control.Font.FontFamily, currentFontSize, Control.Font.Style)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same baseline and minimum scheme as GroupBox1_Resize, applied to the whole form.
    ''' </summary>
    Private Sub MainClass_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Static AltInicial, AncInicial, AltMinimo, AncMinimo As Single
        ' Detecta los valores iniciales para ajustar el tamaño del formulario
        If AncInicial = 0 Then
            AncInicial = Me.Width
            AncMinimo = Me.Width * 0.8
        End If
        If AltInicial = 0 Then
            AltInicial = Me.Height - 20
            AltMinimo = Me.Height * 0.8
        End If
        If Me.Height < AltMinimo Then Me.Height = AltMinimo
        If Me.Width < AncMinimo Then Me.Width = AncMinimo
        If Me.WindowState <> FormWindowState.Maximized Then
            If Me.Height < AltMinimo Then Me.Height = AltMinimo - 100
            If Me.Width < AncMinimo Then Me.Width = AncMinimo - 100
        End If
        ' Ajusta el tamaño del formulario al usuario
        AjustaControlesForm(Me, AltInicial, AncInicial)

        ' Stores the new size as the baseline for the next Resize.
        AltInicial = Me.Height
        AncInicial = Me.Width
    End Sub

    ''' <summary>
    ''' Only direct children of the form are scaled; resizing GroupBox1 here raises its own Resize,
    ''' which scales the controls inside it.
    ''' </summary>
    Public Sub AjustaControlesForm(Formulario As Form, AntHeight As Single, AntWidth As Single)
        ' Atributtes form controls in Windows Forms
        ' - Left 
        ' - Top 
        ' - Width 
        ' - Height 
        ' - Font.Size 

        ' Si cambió la dimensión del formualrio
        If Not Formulario.Height = AntHeight Or Not Formulario.Width = AntWidth Then
            ' Obtiene el aumento porcentual del tamaño del formulario
            Dim PorcentajeAltura As Double = ((Formulario.Height - AntHeight) * 100) / AntHeight
            Dim PorcentajeAncho As Double = ((Formulario.Width - AntWidth) * 100) / AntWidth

            ' Ajustar el tamaño de la fuente de los objetos según el cambio del tamaño del formulario
            For Each Control As Control In Formulario.Controls
                Control.Top = Control.Top + ((PorcentajeAltura * Control.Top) / 100)
                Control.Left = Control.Left + ((PorcentajeAncho * Control.Left) / 100)
                Control.Width = Control.Width + ((PorcentajeAncho * Control.Width) / 100)
                Control.Height = Control.Height + ((PorcentajeAltura * Control.Height) / 100)

                ' Grids get wider columns instead of a larger font.
                If TypeOf Control Is DataGridView Then
                    AdjustDataGridViewCellFontAndWidth(DirectCast(Control, DataGridView), PorcentajeAncho)
                Else
                    Dim currentFontSize As Single = Control.Font.Size + (PorcentajeAncho * 0.8 * Control.Font.Size / 100)
                    Control.Font = New Font(Control.Font.FontFamily, currentFontSize, Control.Font.Style)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Widens each column by the given percentage, e.g. 100 px at 20% becomes 120; the grid's font
    ''' is left unchanged.
    ''' </summary>
    Public Sub AdjustDataGridViewCellFontAndWidth(dataGridView As DataGridView, WidthPercentage As Double)
        For Each column As DataGridViewColumn In dataGridView.Columns
            Dim newWidth As Integer = column.Width + (WidthPercentage * column.Width / 100)
            column.Width = newWidth
        Next
    End Sub
    ''' <summary>
    ''' Upserts one cloud branch record into sucursal keyed by RowKey and returns "Ok." or "Error: "
    ''' followed by the result and the SQL text.
    ''' </summary>
    Public Function sucursalesDB(r As sucursales) As String
        Console.WriteLine(r.RowKey)
        Application.DoEvents()
        Dim contador As Integer = 0
        Dim gf As New GlobalFunctions
        Dim sql As New SQLServerTools
        sql.SetConnection(ConnectionString)
        ' Apostrophes are doubled so the key can sit inside a SQL literal, e.g. A'B becomes A''B;
        ' a Nothing key becomes an empty string.
        Dim sClave As String = If(r.RowKey, "").Replace("'", "''")
        Dim dt As Object = sql.SQLTable("SELECT sucursal FROM sucursal WHERE sucursal = '" + sClave + "'", sql.ConnectionString)
        sql.Reset()
        ' No matching row means insert; otherwise update the row with the same key.
        If dt.Rows.Count = 0 Then
            sql.CreateInsert("sucursal")
        Else
            sql.CreateUpdate("sucursal", "sucursal = '" + sClave + "'")
        End If
        sql.AddField("sucursal", r.RowKey)
        ' Fixed-width, zero-padded format so string comparison in the import's MAX query orders by
        ' time.
        sql.AddField("timestampAzure", r.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ"))

        sql.AddField("descrip", r.descripcion)
        ' The same field list is used for insert and update, so on update these constants and
        ' empty strings also replace the existing values.
        sql.AddField("usuario", "USR")
        sql.AddField("usufecha", Now())
        sql.AddField("usuhora", Now().ToString("HH:mm:ss"))
        sql.AddField("direccion", "")
        sql.AddField("ip", r.ip)
        sql.AddField("basedatos", r.basedatos)
        sql.AddField("passworddb", r.passworddb)
        sql.AddField("usuariodb", r.usuariodb)
        sql.AddField("driver", r.driver)
        sql.AddField("puerto", r.puerto)
        sql.AddField("precios", "")
        sql.AddField("ventas", "")
        sql.AddField("proveedor", "")
        sql.AddField("email", "")
        sql.AddField("cliente", "")
        sql.AddField("pais", "")
        sql.AddField("calle", "")
        sql.AddField("numeroexterior", "")
        sql.AddField("numerointerior", "")
        sql.AddField("colonia", "")
        sql.AddField("localidad", "")
        sql.AddField("municipio", "")
        sql.AddField("cp", "")
        sql.AddField("serie", "")
        sql.AddField("almacen", "1")
        sql.AddField("estado", "")
        sql.AddField("version", 0)
        sql.AddField("dispositivo", r.dispositivo)
        sql.AddField("latitud", r.latitud)
        sql.AddField("longitud", r.longitud)
        sql.AddField("marca", r.marca)
        sql.AddField("region", r.region)
        sql.AddField("formato", r.formato)
        sql.AddField("cerrado", r.cerrado)
        Dim resultsql As String = sql.SQLExec(sql.CreateQuery)
        Console.WriteLine(resultsql)
        ' The result must start with "Ok."; otherwise the failing statement goes back to the
        ' caller, which logs it and stops the import.
        If resultsql.Substring(0, 3) <> "Ok." Then
            Return "Error: " + resultsql + "-->" + sql.SQL
        End If
        Return "Ok."
    End Function
    ''' <summary>
    ''' Appends a time-stamped line to a daily file under AppPath\Temp; a failed write is ignored,
    ''' and the line still goes to the console.
    ''' </summary>
    Public Sub logFile(sData As String)
        sData = sData & vbCrLf
        Dim sArchivo As Object = String.Format("{0}\Temp\Log{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            File.AppendAllText(sArchivo, Now().ToString + " --- " + sData)
        Catch
        End Try
        Console.Write(Now().ToString + " --- " + sData)
    End Sub
    ''' <summary>
    ''' An empty text box leaves iAlmacen unchanged; non-numeric text such as A1 shows an error and
    ''' falls back to 1.
    ''' </summary>
    Private Sub AsignarAlmacen()
        If Not String.IsNullOrEmpty(txtAlmacenO.Text) Then
            Try
                iAlmacen = Convert.ToInt32(txtAlmacenO.Text)
            Catch ex As Exception
                MessageBox.Show("El valor en txtAlmacenO no es un número válido.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' O puedes asignar un valor predeterminado:
                iAlmacen = 1
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Default count of 1 for the presentation quantity.
    ''' </summary>
    Public prCant2 As Decimal = 1
    Private originalValue As Object
    Public uid As String = ""
    ''' <summary>
    ''' Shared database helper used by Main; the import methods create their own instances.
    ''' </summary>
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Sets the totals to zero, reads the run parameters, checks cloud access and database updates,
    ''' then loads an existing salida or starts a new one.
    ''' </summary>
    Private Sub frmTraspasos_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        txtUnidades.Text = "0"
        txtImporte.Text = "0.00"
        txtImpuesto.Text = "0.00"
        txtTotal.Text = "0.00"
        ' Default "1" makes AsignarAlmacen set warehouse 1 before the parameter is checked.
        txtAlmacenO.Text = "1"


        Console.WriteLine(Estacion)

        AsignarAlmacen()
        sUsuario = uid
        sEstacion = Estacion

        sOperacion = ObtieneParametro("Operacion")
        ' No Operacion parameter means a new entry (ALTA).
        If String.IsNullOrEmpty(sOperacion) Then
            sOperacion = "ALTA"
        End If

        ' The Almacen parameter replaces the value from the text box; without it the warehouse
        ' goes back to 1.
        If Not String.IsNullOrEmpty(ObtieneParametro("Almacen")) Then
            iAlmacen = Convert.ToInt32(ObtieneParametro("Almacen"))
        Else
            iAlmacen = 1
        End If

        ' Credentials come from cfd_datos again; row 0 of econfig gives this site's branch code.
        Dim cfd As Object = gf.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        Dim dt As Object = gf.SQLTable("SELECT sucursal FROM econfig", ConnectionString)
        If cfd.Rows.Count = 0 Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Error: Debe registrarse para el manejo de los servicios en la nube, la operación no puede continuar?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            Me.Close()
        Else
            ' Trimmed and upper-cased so the origin branch code compares the same way each time.
            sSucursalOrigen = dt.Rows(0)("sucursal").ToString.Trim.ToUpper
            sc.StartSQLCloud(cfd.Rows(0)("usuarioAzure").ToString.Trim, cfd.Rows(0)("passwordazure").ToString)
            ' A non-empty errorMensaje after StartSQLCloud means the cloud session could not
            ' start, so the form closes.
            If Not String.IsNullOrEmpty(sc.errorMensaje) Then
                EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Error: " & sc.errorMensaje & "?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
                Me.Close()
            Else
                iddispositivoOrigen = cfd.Rows(0)("iddispositivo").ToString.Trim
                ' Database updates must succeed before any salida is loaded or created.
                If Not (ActualizaBasesDeDatos()) Then
                    EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Error: No se pudo actualizar la base de datos, vea el log para obtener más detalles?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
                    Me.Close()
                Else
                    If sOperacion <> "ALTA" Then

                        ' Edit mode: the salida named by the Salida parameter has its ocupado flag
                        ' set to 0 before RecuperaSalida loads it.
                        iSalida = Convert.ToInt32(ObtieneParametro("Salida"))
                        ExecSQL("UPDATE salidas SET ocupado = 0 WHERE salida = " & iSalida, ConnectionString, True)
                        RecuperaSalida()
                    Else
                        ' New entries start dated now.
                        dtpFecha.Value = Now

                    End If
                End If
            End If
        End If
    End Sub
End Class
