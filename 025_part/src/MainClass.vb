' Runs a point-of-sale payment dialog that collects one or more payments against a sale total
' passed in as a "?Name=Value" parameter string. It then either closes the sale as paid or puts
' the unpaid balance on the customer's credit. Payment concepts come from the concxc table and are
' picked by function key, letter key or paged buttons. Each accepted payment is written to
' VentasPagos and mirrored as a row in dgvPagos, whose columns the totals, the cash-flow writer
' and the delete handler all read by index. Closing runs SalvaVenta (numbering, ventas row,
' inventory), then the partvta status and Afectaflujo, and leaves a pipe-separated result in
' ReturnValue. Most user actions are routed through txtImporte_KeyDown by synthesizing a key.
Imports System.IO
Imports SQLCloudV24
Imports SQLCloudV24.GlobalFunctions
Imports SQLCloudV24.SQLServerTools
Imports SQLCloudV24.INIFile

Partial Public Class MainClass
    ''' <summary>
    ''' Connection used only by EjecutaNetScript to look up scripts in formatosdelta; it can differ
    ''' from ConnectionString.
    ''' </summary>
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Set as the default connection of sql in Main, so it must be assigned before Main runs; it is
    ''' also passed explicitly to HabilitaWS, TraeSiguiente, the script runner and Inventario.
    ''' </summary>
    Public ConnectionString As String
    Public AppPath As String = ""
    ''' <summary>
    ''' Uid and Estacion are what MyMessage, Pregunta, MyInputBox, the keypad, the online note and
    ''' the credit records use, while the account lookup and the cash-flow rows use sUsuario and
    ''' sEstacion from the parameters.
    ''' </summary>
    Public Uid As String = ""
    Public Estacion As String = ""
    Public sValue As String = ""
    ''' <summary>
    ''' Parameter string in the form "?Venta=15?Importe=100.00?...", read through ObtieneParametro,
    ''' which is called from llenaDatos.
    ''' </summary>
    Public MyParameters As String = ""
    Private observacionesVentas As String = ""
    ''' <summary>
    ''' Stays "" when the dialog is cancelled; on success it holds
    ''' "Ok.|change|document|tipoDoc|sendFlag", which the caller reads after ShowDialog returns.
    ''' </summary>
    Public ReturnValue As String = ""
    ''' <summary>
    ''' dImporte, dRedondeo and dImpuesto add up to the amount due shown in txtTotal and are written
    ''' unchanged to the ventas row.
    ''' </summary>
    Public dImporte As Decimal = 0
    Public dRedondeo As Decimal = 0
    Public dImpuesto As Decimal = 0
    Public sMoneda As String = ""
    Public sUsuario As String = ""
    Public sEstacion As String = ""
    Public sSucursal As String = ""
    ''' <summary>
    ''' Sale id; 0 makes SalvaVenta insert a new ventas row and then replaces this value with the
    ''' new identity.
    ''' </summary>
    Public iVenta As Decimal = 0
    ''' <summary>
    ''' dTipCam comes from the "Tipo" parameter and is stored on ventas, cobranza and the change
    ''' entry, while tcD is the USD rate read from monedas and used to convert EFU payments.
    ''' </summary>
    Public dTipCam As Decimal = 0
    Public tcD As Decimal = 0
    Private dPago As Decimal = 0
    Private sLetra As String = ""
    Private vend As String = ""
    Private cClient As String = ""
    ''' <summary>
    ''' First row offset of the payment buttons; it moves in steps of tBotonesMostrar, and
    ''' LimiteBotones, the count of concepts with vista = 1, stops btnSig from paging past the end.
    ''' </summary>
    Private inicioBoton As Decimal = 0
    Private tBotonesMostrar As Decimal = 8
    Private LimiteBotones As Decimal = 0
    ''' <summary>
    ''' 1 ticket, 2 remision, 3 factura; set by the radio buttons and by F2 to F4, and any other
    ''' value is handled as a ticket.
    ''' </summary>
    Private tipoDoc As Decimal = 0
    ''' <summary>
    ''' Held as text converted from a Decimal, so it is "0" when the "cobranza" parameter is
    ''' missing; llenaDatos compares it numerically with 0.
    ''' </summary>
    Private HabilitaCobranza As String = ""
    Private SerieDocT As String = ""
    Private SerieDocR As String = ""
    Private SerieDocF As String = ""
    ''' <summary>
    ''' UltimoDocumento and cTicket are filled by SalvaVenta; Cobranza reads cTicket afterwards to
    ''' stamp the credit record with the document number.
    ''' </summary>
    Private UltimoDocumento As String = ""
    Private cTicket As String = ""
    ''' <summary>
    ''' Nonzero opens the numeric keypad each time a payment concept is chosen.
    ''' </summary>
    Private nTeclado As Decimal = 0
    Public sql As New SQLServerTools
    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Voucher number and amount captured when a "DEV" concept is chosen; llenaMetodoPago checks
    ''' them and clears both once the payment row is saved.
    ''' </summary>
    Public sVale As String = ""
    Public impVale As Decimal = 0
    ''' <summary>
    ''' Nonzero makes llenaDatos prefill txtImporte with the full outstanding amount.
    ''' </summary>
    Private preferentementeefectivo As Decimal = 0


    ''' <summary>
    ''' The connection has to be set before InitializeComponent, because the Load handler queries
    ''' the database; ShowDialog blocks until Close, after which the caller reads ReturnValue.
    ''' </summary>
    Public Sub Main()
        sql.SetConnection(ConnectionString)
        InitializeComponent()
        ShowDialog()
    End Sub

    Private Function FormatoDecimal(ByVal s As Decimal) As String
        ' Always uses a dot as decimal separator whatever the machine culture, e.g. 1234.5 becomes
        ' "1234.5".
        Return String.Format(New System.Globalization.CultureInfo("en-US"), "{0}", s)
    End Function

    Private Function SqlTexto(ByVal dato As String) As String
        ' Doubles single quotes so the value can sit inside a quoted SQL literal, e.g. a'b becomes
        ' a''b.
        Return Replace(dato, "'", "''")
    End Function

    ''' <summary>
    ''' The first Resize only records a baseline and a floor of 80% of the size; every later call
    ''' clamps to that floor, scales the form's controls by the change since the previous call and
    ''' then stores the new size as the next baseline.
    ''' </summary>
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' si el ancho inicial era = 0 entonces inicializa las variables
        If Width_Inicial = 0 Then
            Width_Inicial = Width
            MinimumWidthForm = Width * 0.8
        End If

        ' Si el alto del formulario era = 0 entonces inicializar las variables
        If Height_Inicial = 0 Then
            ' The baseline height is 20 below the real one, so the first pass already scales
            ' vertically: with Height 520 the baseline is 500 and controls grow by 4%.
            Height_Inicial = Height - 20
            MinimumHeightForm = Height * 0.8
        End If

        ' si se está redimensionando con un alto menor al mínimo
        If Height < MinimumHeightForm Then Height = MinimumHeightForm
        'se está redimensionando con un ancho menor al mínimo
        If Width < MinimumWidthForm Then Width = MinimumWidthForm

        ' se esta desmaximizando
        If Me.WindowState <> FormWindowState.Maximized Then
            ' si se está redimensionando con un alto menor al mínimo
            If Height < MinimumHeightForm Then Height = MinimumHeightForm - 100
            'se está redimensionando con un ancho menor al mínimo
            If Width < MinimumWidthForm Then Width = MinimumWidthForm - 100
        End If

        ' Only top-level controls are scaled here; when this loop resizes gpbMP, flpbtn or
        ' GroupBox1, their own Resize handlers scale the controls inside them.
        AjustaControlesForm(Me, Height_Inicial, Width_Inicial)

        Height_Inicial = Height
        Width_Inicial = Width
    End Sub

    ''' <summary>
    ''' Works with percentages of change: going from width 1000 to 1200 gives relacionW = 20, so a
    ''' control at Left 100 moves to 120 and a 10-point font becomes 10 + 20 * 0.8 * 10 / 100 =
    ''' 11.6; fonts follow the width only, at 80% of its change.
    ''' </summary>
    Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        ' evita que genere error cuando está minimizando
        If Formulario.Height <> AntHeight Or Formulario.Width <> AntWidth Then
            Dim selcontrol As Windows.Forms.Control
            Dim relacionH As Double = (Formulario.Height - AntHeight) * 100 / AntHeight
            Dim relacionW As Double = (Formulario.Width - AntWidth) * 100 / AntWidth
            For Each selcontrol In Formulario.Controls
                selcontrol.Top = selcontrol.Top + (relacionH * selcontrol.Top / 100)
                selcontrol.Left = selcontrol.Left + (relacionW * selcontrol.Left / 100)
                selcontrol.Width = selcontrol.Width + (relacionW * selcontrol.Width / 100)
                selcontrol.Height = selcontrol.Height + (relacionH * selcontrol.Height / 100)
                Dim newfontsize As Single = selcontrol.Font.Size + (relacionW * 0.8 * selcontrol.Font.Size / 100)
                selcontrol.Font = New System.Drawing.Font(selcontrol.Font.FontFamily, newfontsize, selcontrol.Font.Style)

                ' A grid's columns are not child controls, so their widths are scaled separately.
                If TypeOf selcontrol Is DataGridView Then
                    AdjustDataGridViewCellFontAndWidth(CType(selcontrol, DataGridView), relacionW)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each column grows by the same percentage as the form width, e.g. at +20% a 150-pixel column
    ''' becomes 180.
    ''' </summary>
    Sub AdjustDataGridViewCellFontAndWidth(ByVal dataGridView As DataGridView, ByVal WidthPercentage As Double)
        Dim newWidth As Integer
        For Each column As DataGridViewColumn In dataGridView.Columns
            newWidth = column.Width + (WidthPercentage * column.Width / 100)
            column.Width = newWidth
        Next
    End Sub

    ''' <summary>
    ''' Same scaling as AjustaControlesForm for the children of a GroupBox, except that the new font
    ''' is built without the previous style and grid columns are not adjusted.
    ''' </summary>
    Sub AjustaControlesFormGroupBox(ByVal GroupBox As GroupBox, ByVal AntHeight As Single, ByVal AntWidth As Single)
        ' evita que genere error cuando está minimizando
        If GroupBox.Height <> AntHeight Or GroupBox.Width <> AntWidth Then
            Dim selcontrol As Windows.Forms.Control
            Dim relacionH As Double = (GroupBox.Height - AntHeight) * 100 / AntHeight
            Dim relacionW As Double = (GroupBox.Width - AntWidth) * 100 / AntWidth
            For Each selcontrol In GroupBox.Controls
                selcontrol.Top = selcontrol.Top + (relacionH * selcontrol.Top / 100)
                selcontrol.Left = selcontrol.Left + (relacionW * selcontrol.Left / 100)
                selcontrol.Width = selcontrol.Width + (relacionW * selcontrol.Width / 100)
                selcontrol.Height = selcontrol.Height + (relacionH * selcontrol.Height / 100)
                Dim newfontsize As Single = selcontrol.Font.Size + (relacionW * 0.8 * selcontrol.Font.Size / 100)
                selcontrol.Font = New System.Drawing.Font(selcontrol.Font.FontFamily, newfontsize)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same scaling for the children of a FlowLayoutPanel, used here for the payment concept
    ''' buttons in flpbtn.
    ''' </summary>
    Sub AjustaControlesFormGroupBox2(ByVal GroupBox As FlowLayoutPanel, ByVal AntHeight As Single, ByVal AntWidth As Single)
        ' evita que genere error cuando está minimizando
        If GroupBox.Height <> AntHeight Or GroupBox.Width <> AntWidth Then
            Dim selcontrol As Windows.Forms.Control
            Dim relacionH As Double = (GroupBox.Height - AntHeight) * 100 / AntHeight
            Dim relacionW As Double = (GroupBox.Width - AntWidth) * 100 / AntWidth
            For Each selcontrol In GroupBox.Controls
                selcontrol.Top = selcontrol.Top + (relacionH * selcontrol.Top / 100)
                selcontrol.Left = selcontrol.Left + (relacionW * selcontrol.Left / 100)
                selcontrol.Width = selcontrol.Width + (relacionW * selcontrol.Width / 100)
                selcontrol.Height = selcontrol.Height + (relacionH * selcontrol.Height / 100)
                Dim newfontsize As Single = selcontrol.Font.Size + (relacionW * 0.8 * selcontrol.Font.Size / 100)
                selcontrol.Font = New System.Drawing.Font(selcontrol.Font.FontFamily, newfontsize)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Baseline size from the previous form resize and its 80% floor; all are zero until the first
    ''' Resize event.
    ''' </summary>
    Dim Height_Inicial As Single
    Dim Width_Inicial As Single
    Dim MinimumHeightForm As Single
    Dim MinimumWidthForm As Single

    ''' <summary>
    ''' Same baseline, floor and scaling sequence as Form_Resize, applied to the children of gpbMP.
    ''' </summary>
    Private Sub gpbMP_Resize(sender As Object, e As EventArgs) Handles gpbMP.Resize
        ' si el ancho inicial era = 0 entonces inicializa las variables
        If CE_Width_Inicial = 0 Then
            CE_Width_Inicial = gpbMP.Width
            CMinimumWidthForm = gpbMP.Width * 0.8
        End If

        ' Si el alto del formulario era = 0 entonces inicializar las variables
        If CE_Height_Inicial = 0 Then
            CE_Height_Inicial = gpbMP.Height - 20
            CMinimumHeightForm = gpbMP.Height * 0.8
        End If

        ' si se está redimensionando con un alto menor al mínimo
        If gpbMP.Height < CMinimumHeightForm Then gpbMP.Height = CMinimumHeightForm
        'se está redimensionando con un ancho menor al mínimo
        If gpbMP.Width < CMinimumWidthForm Then gpbMP.Width = CMinimumWidthForm

        AjustaControlesFormGroupBox(gpbMP, CE_Height_Inicial, CE_Width_Inicial)

        CE_Height_Inicial = gpbMP.Height
        CE_Width_Inicial = gpbMP.Width
    End Sub

    ''' <summary>
    ''' Baseline and floor for gpbMP, kept apart from the form's so each container scales from its
    ''' own previous size.
    ''' </summary>
    Dim CE_Height_Inicial As Single
    Dim CE_Width_Inicial As Single
    Dim CMinimumHeightForm As Single
    Dim CMinimumWidthForm As Single

    ''' <summary>
    ''' Baseline and floor for flpbtn.
    ''' </summary>
    Dim btn_Height_Inicial As Single
    Dim btn_Width_Inicial As Single
    Dim btnMinimumHeightForm As Single
    Dim btnMinimumWidthForm As Single

    ''' <summary>
    ''' Buttons rebuilt by CargaBotones are created at btnAtras's current size and are scaled here
    ''' only on a later resize of flpbtn.
    ''' </summary>
    Private Sub flpbtn_Resize(sender As Object, e As EventArgs) Handles flpbtn.Resize

        ' si el ancho inicial era = 0 entonces inicializa las variables
        If btn_Width_Inicial = 0 Then
            btn_Width_Inicial = flpbtn.Width
            btnMinimumWidthForm = flpbtn.Width * 0.8
        End If

        ' Si el alto del formulario era = 0 entonces inicializar las variables
        If btn_Height_Inicial = 0 Then
            btn_Height_Inicial = flpbtn.Height - 20
            btnMinimumHeightForm = flpbtn.Height * 0.8
        End If

        ' si se está redimensionando con un alto menor al mínimo
        If flpbtn.Height < btnMinimumHeightForm Then flpbtn.Height = btnMinimumHeightForm
        'se está redimensionando con un ancho menor al mínimo
        If flpbtn.Width < btnMinimumWidthForm Then flpbtn.Width = btnMinimumWidthForm

        AjustaControlesFormGroupBox2(flpbtn, btn_Height_Inicial, btn_Width_Inicial)

        btn_Height_Inicial = flpbtn.Height
        btn_Width_Inicial = flpbtn.Width
    End Sub

    ''' <summary>
    ''' Baseline and floor for GroupBox1.
    ''' </summary>
    Dim GBX_Height_Inicial As Single
    Dim GBX_Width_Inicial As Single
    Dim GBXMinimumHeightForm As Single
    Dim GBXMinimumWidthForm As Single

    ''' <summary>
    ''' Same sequence as Form_Resize for the children of GroupBox1.
    ''' </summary>
    Private Sub GroupBox1_Resize(sender As Object, e As EventArgs) Handles GroupBox1.Resize
        ' si el ancho inicial era = 0 entonces inicializa las variables
        If GBX_Width_Inicial = 0 Then
            GBX_Width_Inicial = GroupBox1.Width
            GBXMinimumWidthForm = GroupBox1.Width * 0.8
        End If

        ' Si el alto del formulario era = 0 entonces inicializar las variables
        If GBX_Height_Inicial = 0 Then
            GBX_Height_Inicial = GroupBox1.Height - 20
            GBXMinimumHeightForm = GroupBox1.Height * 0.8
        End If

        ' si se está redimensionando con un alto menor al mínimo
        If GroupBox1.Height < GBXMinimumHeightForm Then GroupBox1.Height = GBXMinimumHeightForm
        'se está redimensionando con un ancho menor al mínimo
        If GroupBox1.Width < GBXMinimumWidthForm Then GroupBox1.Width = GBXMinimumWidthForm

        AjustaControlesFormGroupBox(GroupBox1, GBX_Height_Inicial, GBX_Width_Inicial)

        GBX_Height_Inicial = GroupBox1.Height
        GBX_Width_Inicial = GroupBox1.Width
    End Sub

    ''' <summary>
    ''' Set to 1 by llenaDatos when credit is allowed; F12 opens the credit flow only when it is 1.
    ''' </summary>
    Private existeCobranza As Integer = 0
    ''' <summary>
    ''' Order matters: CargaBotones builds the concept buttons, the synthetic F1 preselects the
    ''' concept bound to F1 while nTeclado is still 0, so this first selection never opens the
    ''' keypad, and llenaDatos then loads the totals and saved payments.
    ''' </summary>
    Private Sub frmCobro_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        ' Each missing image file falls back to the text given as third argument.
        EstableceImagen("ACEPTAR_XL.png", Me.btnAceptar, "ACEPTAR")
        EstableceImagen("SALIR_XL.png", Me.btnCancelar, "CANCELAR")
        EstableceImagen("Anterior.png", Me.btnAtras, "ANTERIOR (F10)")
        EstableceImagen("Siguiente.png", Me.btnSig, "SIGUIENTE (F11)")
        EstableceImagen("Cobranza.png", Me.btnCobranza, "M. COBRANZA (F12)")
        EstableceImagen("SUM.png", Me.btnAgregar, "+")
        EstableceImagen("TECLADO.png", Me.btnTeclado, "Teclado")

        CargaBotones()

        Dim s As New KeyEventArgs(Keys.F1)
        txtImporte_KeyDown(txtImporte, s)
        llenaDatos()
        HabilitaWS()
    End Sub

    ''' <summary>
    ''' Enables the send check box only when DCConfiguracion has at least one row; the W key toggles
    ''' it only while it is enabled.
    ''' </summary>
    Private Sub HabilitaWS()
        Try
            Dim row As DataTable = sql.SQLTable("SELECT * FROM DCConfiguracion", ConnectionString)
            chkEnviarWS.Enabled = False
            If row.Rows.Count > 0 Then
                chkEnviarWS.Enabled = True
            End If

            row.Dispose()
        Catch ex As Exception
            logErrorFile("Error al habilitar: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the paging count, the USD rate and the sale values from MyParameters, selects the
    ''' document type, decides whether credit is offered, then loads the payments already stored for
    ''' this sale and recalculates, so they count toward the total.
    ''' </summary>
    Private Sub llenaDatos()
        Try

            ' The date shown falls back to today when no USD row exists.
            Dim dia As Date = Now
            Dim rowc As DataTable = sql.SQLTable("SELECT COUNT(*) As nTotal FROM concxc WHERE vista = 1")
            If rowc.Rows.Count > 0 Then
                LimiteBotones = gf.Val2(rowc.Rows(0)("nTotal"))
            End If

            rowc.Dispose()

            Dim rowM As DataTable = sql.SQLTable("SELECT tc, usufecha FROM monedas WHERE moneda = 'USD'")
            If rowM.Rows.Count > 0 Then
                ' tcD stays 0 when there is no USD row, and CalculaPagos then skips the dollar balance.
                tcD = Val2(rowM.Rows(0)("tc"))
                dia = DateTime.Parse(rowM.Rows(0)("usufecha"))
            End If
            ' Formatted with the current culture's currency pattern.
            lblTipoC.Text = "Tipo de Cambio al día " & dia.ToString("dd/MM/yyyy") & ": " & tcD.ToString("C")

            ' Missing parameters come back as "", which Val2 turns into 0 and cNull keeps as "".
            iVenta = Val2(ObtieneParametro("Venta"))
            dImporte = Val2(ObtieneParametro("Importe"))
            dImpuesto = Val2(ObtieneParametro("Impuesto"))
            dTipCam = Val2(ObtieneParametro("Tipo"))
            sMoneda = ObtieneParametro("Moneda")
            sUsuario = ObtieneParametro("Usuario")
            sEstacion = ObtieneParametro("Estacion")
            sSucursal = ObtieneParametro("Sucursal")
            dRedondeo = Val2(ObtieneParametro("redondeo"))
            sLetra = cNull(ObtieneParametro("TotalLetra"))
            vend = cNull(ObtieneParametro("vend"))
            tipoDoc = Val2(ObtieneParametro("tipoDoc"))
            HabilitaCobranza = Val2(ObtieneParametro("cobranza"))

            SerieDocT = cNull(ObtieneParametro("SerieDocT"))
            SerieDocR = cNull(ObtieneParametro("SerieDocR"))
            SerieDocF = cNull(ObtieneParametro("SerieDocF"))
            observacionesVentas = cNull(ObtieneParametro("observacionesVentas"))

            nTeclado = Val2(ObtieneParametro("nTeclado"))

            preferentementeefectivo = Val2(ObtieneParametro("preferentementeefectivo"))
            ' An empty seller, like an empty client below, becomes the generic "SYS".
            If vend = "" Then
                vend = "SYS"
            End If

            Select Case tipoDoc
                Case 1
                    rdbTicket.Checked = True
                Case 2
                    rdbRemision.Checked = True
                Case 3
                    rdbFactura.Checked = True
                Case Else
                    rdbTicket.Checked = True
            End Select

            cClient = cNull(ObtieneParametro("cliente"))
            If cClient = "" Then
                cClient = "SYS"
            End If
            btnCobranza.Enabled = False
            ' Credit needs a real client and a nonzero "cobranza" parameter; the generic client
            ' never gets it.
            If cClient <> "SYS" And HabilitaCobranza <> 0 Then
                btnCobranza.Enabled = True
                existeCobranza = 1
            End If
            ' Adds the three parts, e.g. 100 + 16 + 0.5 gives "116.50" after the reformat below;
            ' later code re-reads this text through Val2.
            txtTotal.Text = dImporte + dImpuesto + dRedondeo
            txtTotal.Text = Val2(txtTotal.Text).ToString("###,##0.00")

            ' Stored payments must be in the grid before CalculaPagos runs, because it sums the
            ' grid.
            CargaPagosRealizados()
            CalculaPagos()

            ' With the preference on and 116.50 still owed, txtCambio is -116.50, the F1 concept
            ' is reselected and txtImporte gets "116.50".
            If preferentementeefectivo <> 0 And Val2(txtCambio.Text) < 0 Then
                Dim s As New KeyEventArgs(Keys.F1)
                txtImporte_KeyDown(txtImporte, s)
                txtImporte.Text = Math.Abs(Val2(txtCambio.Text)).ToString("#####0.00")
            End If
        Catch ex As Exception
            logErrorFile("Error al llenar los datos: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps paid, commission and change current while the amount is typed.
    ''' </summary>
    Private Sub txtImporte_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImporte.TextChanged
        CalculaPagos()
    End Sub

    ''' <summary>
    ''' Rebuilds dgvPagos from VentasPagos for the current sale. Rows here and in llenaMetodoPago
    ''' share one 14-column layout: 0 concept, 1 amount as entered, 2 bank, 3 reference, 4 folio, 5
    ''' cash back, 6 currency, 7 rate, 8 amount in MXN, 9 guid, 10 ConceptoRedondeo order, 11
    ''' ingreso flag, 12 commission fraction, 13 voucher.
    ''' </summary>
    Private Sub CargaPagosRealizados()
        Try
            Dim sBanco As String = ""
            Dim sReferencia As String = ""
            Dim sFolio As String = ""
            Dim sCashBack As Decimal = 0
            Dim sMoneda As String = "MXN"
            Dim rate As Decimal = 1
            Dim sRedondeo As Integer
            Dim pComision As Decimal = 0


            Dim row As DataTable = sql.SQLTable("SELECT ventasPagos.*, CONCXC.ingreso, CONCXC.comision FROM ventasPagos INNER JOIN concxc ON concxc.clave_con = ventaspagos.concepto WHERE ventaspagos.venta = " & iVenta)
            dgvPagos.Rows.Clear()
            For Each dr As DataRow In row.Rows
                sBanco = cNull(dr("banco"))
                sReferencia = cNull(dr("referencia"))
                sFolio = cNull(dr("folio"))
                sMoneda = "MXN"
                rate = 1
                ' Stored as a percentage and kept as a fraction, e.g. 3 becomes 0.03, which
                ' CalculaPagos multiplies by column 8.
                pComision = gf.Val2(dr("comision")) / 100
                ' Dollar payments take the rate saved with the payment rather than today's tcD, so
                ' reloaded amounts keep their original MXN value.
                If cNull(dr("concepto")).ToString.ToUpper = "EFU" Then

                    sMoneda = "USD"
                    rate = Val2(dr("tc"))
                End If

                sRedondeo = ConceptoRedondeo(cNull(dr("concepto")).ToString.ToUpper)

                Dim row1 As String() = {cNull(dr("concepto")), Math.Round(Val2(dr("pago")), 2).ToString("###,##0.00"), sBanco, sReferencia, sFolio, sCashBack, sMoneda, rate, Math.Round(Val2(dr("pago")) * rate, 2), cNull(dr("guid")), sRedondeo, gf.Val2(dr("ingreso")), pComision, gf.Val2(dr("Vale"))}

                dgvPagos.Rows.Add(row1)
            Next
            row.Dispose()
        Catch ex As Exception
            logErrorFile("Error al cargar los metodos de pago: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the answer from the question script; the caller treats only "No" as a refusal.
    ''' </summary>
    Private Function Pregunta(ByVal mensaje As String) As String
        Return EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Boton=2?Titulo=FenriBex POS")
    End Function

    ''' <summary>
    ''' Parses with the current culture after trimming; any failure, such as "" or "abc", yields 0
    ''' instead of an exception.
    ''' </summary>
    Public Function Val2(ByVal dato As String) As Decimal
        Try
            Return Decimal.Parse(dato.ToString.Trim)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Runs only when the sale is fully paid: saves the sale and inventory, posts the online-order
    ''' note, marks the lines as CO and writes cash flow, stopping with a message at the first
    ''' failed step. On success ReturnValue looks like "Ok.|3.50|TICKET A15|1|0".
    ''' </summary>
    Public Sub FinalizaOperacion()
        Dim s As String
        If ValidaCobros() = False Then
            Exit Sub
        End If


        ' When called from txtImporte_KeyDown, the grid is re-enabled there after this returns,
        ' also on failure.
        dgvPagos.Enabled = False
        s = SalvaVenta(iVenta, 0)
        If s <> "Ok." Then
            MyMessage("Actualiza venta: " & s)
            Exit Sub
        End If

        ' Must follow SalvaVenta, because the note quotes the document type and number that
        ' SalvaVenta has just written to ventas.
        EnviaNotaEcommerce()

        s = sql.SQLExec("UPDATE partvta SET estado = 'CO' WHERE venta = " & iVenta)
        logErrorFile("Actualiza partidas: " & s)
        If s <> "Ok." Then
            MyMessage("Actualiza partidas: " & s)
            Exit Sub
        End If
        ' 0 means a cash close, so a positive change is recorded as an outgoing CAM entry.
        Afectaflujo(0)
        ReturnValue = "Ok." & "|" & Val2(txtCambio.Text) & "|" & UltimoDocumento & "|" & tipoDoc & "|" & ValB(chkEnviarWS.Checked)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Central dispatcher that buttons and other handlers call directly with a built KeyEventArgs.
    ''' Enter validates and saves the typed payment, Escape cancels, F1, F6 to F9 and letters pick a
    ''' concept, F10 and F11 page the buttons, F2 to F4 set the document type, F12 starts credit and
    ''' W toggles sending. The W test comes before the letter range, so W never selects a concept.
    ''' </summary>
    Private Sub txtImporte_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtImporte.KeyDown

        Try

            ' F5 behaves exactly like Enter.
            If e.KeyCode = Keys.F5 Then
                Dim x As New KeyEventArgs(Keys.Enter)
                txtImporte_KeyDown(txtImporte, x)
            ElseIf e.KeyCode = Keys.Escape Then 'Enter
                ReturnValue = ""
                Me.Close()
                Exit Sub
            ElseIf e.KeyCode = Keys.W Then
                If Not chkEnviarWS.Enabled Then Exit Sub
                If chkEnviarWS.Checked Then
                    chkEnviarWS.Checked = False
                Else
                    chkEnviarWS.Checked = True
                End If
            ElseIf e.KeyCode = Keys.Enter Then 'Enter
                Console.WriteLine("Enter")
                If cNull(txtMPago.Text) = "" Then
                    MyMessage("El concepto de pago y la descripción no son correctos!!!")
                    Exit Sub
                End If
                ' txtMPago holds "CLAVE - description"; without a dash there is no key to use.
                Dim MyStringSplit() As String = txtMPago.Text.Split("-")
                If MyStringSplit.Length = 1 Then
                    MyMessage("El concepto de pago y la descripción no son correctos!!!")
                    Exit Sub
                End If
                ' The key is the trimmed text before the first dash, e.g. "EFE - EFECTIVO" gives
                ' "EFE".
                Dim MPago As String = cNull(MyStringSplit(0))
                Console.WriteLine("metodo: " & MPago)
                Dim ncambio As Integer = 0 'redondeo.value

                If Not ValidaPago(MPago) Then Exit Sub

                ' A USD rate of exactly 1 is refused for dollar payments.
                If MPago = "EFU" And tcD = 1 Then
                    MyMessage("Revise su tipo de cambio para la moneda Dolar")
                    Exit Sub
                End If

                ' Input stays locked while the payment is processed, since the loops below call
                ' Application.DoEvents and could otherwise accept another click or key.
                txtImporte.Enabled = False
                btnAgregar.Enabled = False
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                dgvPagos.Enabled = False
                flpbtn.Enabled = False

                ' Total already paid in MXN from column 8 plus the new amount; dollars are
                ' converted with tcD, e.g. 20 USD at 17.50 adds 350.
                Dim dpagado As Decimal = 0
                Dim dcomision As Decimal = 0
                For Each dr As DataGridViewRow In dgvPagos.Rows
                    dpagado += gf.Val2(dr.Cells(8).Value)
                    Application.DoEvents()
                Next

                If MPago = "EFU" Then
                    dpagado += gf.Val2(txtImporte.Text) * tcD
                Else
                    dpagado += gf.Val2(txtImporte.Text)
                End If

                Dim cambio As Decimal = dImporte + dImpuesto + dRedondeo - dpagado

                ' Overpayment limit: the payment is refused when the amount paid exceeds the total
                ' by 10000 or more, e.g. total 116.50 and paid 10200 give -10083.50.
                ncambio = -10000

                Console.WriteLine("ncambio: " & ncambio)

                If cambio <= ncambio Then
                    MyMessage("Revise los importes de los pagos capturados!!!")
                    txtImporte.Enabled = True
                    btnAgregar.Enabled = True
                    btnAceptar.Enabled = True
                    btnCancelar.Enabled = True
                    dgvPagos.Enabled = True
                    flpbtn.Enabled = True
                    txtImporte.Focus()
                    Exit Sub
                End If


                ' A zero amount is not stored, but the flow still goes on to the completeness
                ' check.
                If Math.Round(Val2(txtImporte.Text), 2) > 0 Then
                    llenaMetodoPago(MPago)
                End If

                ' This recalculation still counts the typed amount on top of the new grid row;
                ' clearing txtImporte below raises TextChanged, which recalculates from the grid
                ' alone, so the next check sees only stored payments.
                CalculaPagos()
                txtMPago.Text = ""
                txtImporte.Text = ""
                ' A change of zero or more means the sale is covered, so it closes; otherwise the
                ' F1 concept is preselected for the next payment.
                If Val2(txtCambio.Text) >= 0 Then
                    FinalizaOperacion()
                Else
                    Dim s As New KeyEventArgs(Keys.F1)
                    txtImporte_KeyDown(txtImporte, s)
                End If

                ' Restores input whether the sale was closed or more payment is needed.
                txtImporte.Enabled = True
                btnAgregar.Enabled = True
                btnAceptar.Enabled = True
                btnCancelar.Enabled = True
                dgvPagos.Enabled = True
                flpbtn.Enabled = True
            ElseIf e.KeyCode = Keys.F1 Or (e.KeyCode >= Keys.F6 And e.KeyCode <= Keys.F9) Or (e.KeyCode >= Keys.A And e.KeyCode <= Keys.Z) Then
                ' KeyValue is the numeric key code, e.g. 65 for A or 112 for F1, matched against
                ' concxc.nControl.
                txtMPago.Text = LlenaMetodoPagoD(e.KeyValue)

                ' Voucher concepts need a valid unpaid voucher; ValidaVale then puts its amount
                ' into txtImporte.
                If txtMPago.Text.StartsWith("DEV - ") Then
                    sVale = MyInputBox("Vales", "Capture su vale", "", "Si", "1")
                    Console.WriteLine(sVale)
                    If gf.Val2(sVale) = 0 Then
                        txtMPago.Text = ""
                        Exit Sub
                    End If

                    If ValidaVale(sVale) = False Then
                        txtMPago.Text = ""
                        Exit Sub
                    End If
                End If

                ' nTeclado is 0 until llenaDatos reads it.
                If nTeclado <> 0 Then
                    btnTeclado.PerformClick()
                End If

            ElseIf e.KeyCode = Keys.F10 Then
                btnAtras.PerformClick()
            ElseIf e.KeyCode = Keys.F11 Then
                btnSig.PerformClick()
            ElseIf e.KeyCode = Keys.F2 Then
                rdbTicket.Checked = True
            ElseIf e.KeyCode = Keys.F3 Then
                rdbRemision.Checked = True
            ElseIf e.KeyCode = Keys.F4 Then
                rdbFactura.Checked = True
            ElseIf e.KeyCode = Keys.F12 And existeCobranza = 1 Then
                btnCobranza.PerformClick()
            End If

            txtImporte.Focus()
        Catch ex As Exception
            logErrorFile("Error al obtener la validar datos: " & ex.ToString)
        End Try

    End Sub

    Private Sub btnTeclado_Click(sender As Object, e As EventArgs) Handles btnTeclado.Click
        ' The keypad script's result replaces whatever was typed, including "" when no keypad
        ' script is found.
        txtImporte.Text = EjecutaNetScript("TECLADONUMERICO", "", Uid, Estacion, True, "")
        txtImporte.Focus()
    End Sub

    Private Sub btnAgregar_Click(sender As Object, e As EventArgs) Handles btnAgregar.Click
        Dim x As New KeyEventArgs(Keys.Enter)
        txtImporte_KeyDown(txtImporte, x)
    End Sub

    ''' <summary>
    ''' Only sales flagged online get a customer note in NotasWC and have their order status set to
    ''' completed with sincwc reset to 0; other sales return without writing anything.
    ''' </summary>
    Private Sub EnviaNotaEcommerce()
        Try
            Dim tableOrder As DataTable = sql.SQLTable("SELECT venta, orden, tipo_doc, no_referen FROM ventas WHERE venta = " & iVenta & " AND online = 1 ")

            If tableOrder.Rows.Count = 0 Then
                Exit Sub
            End If

            logErrorFile("Venta: " & iVenta)
            sql.Reset()
            sql.CreateInsert("NotasWC")
            sql.AddField("Orden", Val2(tableOrder.Rows(0)("orden")))
            ' The document text joins type and number, e.g. "REM" and 15 give "REM15", followed by
            ' the current time.
            sql.AddField("nota", "Su pedido ha sido confirmado " & vbCrLf & "Documento: " & cNull(tableOrder.Rows(0)("tipo_doc")) & Val2(tableOrder.Rows(0)("no_referen")) & " - " & Now.ToString("dd-MM-yyyy - HH:mm:ss"))
            sql.AddField("ParaCliente", 1)
            sql.AddField("usuario", Uid)
            sql.AddField("usufecha", Now.ToString("yyyyMMdd"))
            sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
            sql.AddField("estacion", Estacion)

            logErrorFile("Crea Nota: " & sql.Exec)

            sql.Reset()
            sql.CreateUpdate("Ventas", "venta = " & iVenta)
            sql.AddField("EstatusWC", "completed")
            sql.AddField("sincwc", 0)

            logErrorFile("Crea Nota: " & sql.Exec)
        Catch ex As Exception
            logErrorFile("Error al llenar las notas del freeCommerce: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' CalculaPagos inside Cobranza pumps messages, so disabling the button keeps a second click
    ''' from starting another credit run meanwhile.
    ''' </summary>
    Private Sub btnCobranza_Click(sender As Object, e As EventArgs) Handles btnCobranza.Click
        btnCobranza.Enabled = False
        Cobranza()
        btnCobranza.Enabled = True
    End Sub

    ''' <summary>
    ''' Puts the unpaid balance on the client's account: checks the balance, the client and its
    ''' limits, writes the cobranza header and detail, saves the sale with the new cobranza id,
    ''' stamps the document number, marks the lines CO, writes income flow without a change entry,
    ''' raises the client's saldo and returns a change of 0.
    ''' </summary>
    Private Sub Cobranza()
        Try
            Dim idCobranza As Integer
            Dim cError As String = ""
            If cClient.ToUpper = "SYS" Then
                MyMessage("Error el cliente generico no permite manejo de cobranza")
                Exit Sub
            End If

            ' Only payments already saved count toward the balance put on credit.
            txtImporte.Text = ""
            CalculaPagos()
            If Val2(txtCambio.Text) >= 0 Then
                MyMessage("La cuenta está completada")
                Exit Sub
            End If

            Dim saldo As Decimal = 0
            ' Online sales are never put on credit here.
            Dim table As DataTable = sql.SQLTable("SELECT venta, orden, tipo_doc, no_referen FROM ventas WHERE venta = " & iVenta & " AND online = 1 ")

            If table.Rows.Count > 0 Then
                MyMessage("La venta es por FreeCommerce")
                table.Dispose()
                Exit Sub
            End If
            table.Dispose()

            Dim rowC As DataTable = sql.SQLTable("SELECT credito As limite, saldo, Dias, cobrador FROM clients WHERE cliente = '" & SqlTexto(cClient) & "'")

            If rowC.Rows.Count = 0 Then
                MyMessage("El cliente no existe")
                Exit Sub
            End If

            If gf.Val2(rowC.Rows(0)("limite")) <= 0 Then
                MyMessage("No se configuró limite de credito")
                Exit Sub
            End If

            If gf.Val2(rowC.Rows(0)("Dias")) <= 0 Then
                MyMessage("No se configuró limite de días de credito")
                Exit Sub
            End If

            ' The new balance is the current one plus what is still owed, e.g. saldo 500 and
            ' txtCambio -116.50 give 616.50, which a limit of 600 refuses.
            saldo = gf.Val2(rowC.Rows(0)("saldo")) + (Val2(txtCambio.Text) * -1)

            If saldo > gf.Val2(rowC.Rows(0)("limite")) Then
                MyMessage("El cliente ha superado su límite de crédito")
                Exit Sub
            End If

            cError = InsertaCobranza(iVenta, gf.Val2(rowC.Rows(0)("Dias")), cNull(rowC.Rows(0)("cobrador")))
            If cError.StartsWith("Error") Then
                MyMessage("Cobranza: " & cError)
                Exit Sub
            End If
            ' InsertaCobranza returns "Ok." followed by the new id.
            idCobranza = Integer.Parse(cError.Replace("Ok.", ""))

            cError = SalvaVenta(iVenta, idCobranza)
            If cError <> "Ok." Then
                MyMessage("Actualiza venta: " & cError)
                Exit Sub
            End If

            ' cTicket is only assigned inside SalvaVenta, after InsertaCobranza has written the
            ' header, so the document number is filled in here.
            cError = sql.SQLExec("UPDATE cobranza SET no_referen = '" & cTicket & "' WHERE Cobranza = " & idCobranza)
            If cError <> "Ok." Then
                MyMessage("Actualiza ticket: " & cError)
                Exit Sub
            End If

            cError = sql.SQLExec("UPDATE partvta SET estado = 'CO' WHERE venta = " & iVenta)
            logErrorFile("Actualiza partidas: " & cError)
            If cError <> "Ok." Then
                MyMessage("Actualiza partidas: " & cError)
                Exit Sub
            End If
            Afectaflujo(1)
            ' Adds the owed amount, e.g. 116.50, to the stored balance.
            logErrorFile("Actualizar saldo: " & sql.SQLExec("UPDATE clients SET saldo = (saldo + " & Val2(txtCambio.Text) * -1 & ") WHERE cliente = '" & SqlTexto(cClient) & "'"))
            ReturnValue = "Ok." & "|" & 0 & "|" & UltimoDocumento & "|" & tipoDoc & "|" & ValB(chkEnviarWS.Checked)
            rowC.Dispose()
            Me.Close()
        Catch ex As Exception
            logErrorFile("Error, iniciar cobranza: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the check box state into the 1 or 0 placed in ReturnValue.
    ''' </summary>
    Function ValB(ByVal dato As Boolean) As Integer
        If dato Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' Inserts the credit header and its charge detail ("C") for the owed amount, which is the
    ''' negated change, e.g. txtCambio -116.50 gives 116.50. The due date is today plus nDias.
    ''' Returns "Ok." plus the header id, the failing SQLExec_id text, or a message starting with
    ''' "Error".
    ''' </summary>
    Private Function InsertaCobranza(venta As Decimal, nDias As Decimal, ByVal cobrador As String) As String
        Try
            Dim cReturn As String = ""
            Dim idCobranza As Integer = 0

            sql.Reset()
            sql.CreateInsert("cobranza")
            sql.AddField("cliente", cClient)
            sql.AddField("fecha", Now.ToString("yyyyMMdd"))
            Select Case tipoDoc
                Case 1
                    sql.AddField("tipo_doc", "TK")
                Case 2
                    sql.AddField("tipo_doc", "REM")
                Case 3
                    sql.AddField("tipo_doc", "FAC")
                Case Else
                    sql.AddField("tipo_doc", "TK")
            End Select
            sql.AddField("no_referen", cTicket)
            sql.AddField("fecha_venc", Now.AddDays(nDias))
            sql.AddField("importe", Val2(txtCambio.Text) * -1)
            sql.AddField("saldo", Val2(txtCambio.Text) * -1)
            sql.AddField("moneda", sMoneda)
            sql.AddField("tip_cam", dTipCam)
            sql.AddField("venta", venta)
            sql.AddField("cobrador", cobrador)
            sql.AddField("estado", "P")
            sql.AddField("usuario", Uid)
            sql.AddField("usufecha", Now.ToString("yyyyMMdd"))
            sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
            sql.CreateQuery()
            cReturn = sql.SQLExec_id(sql.SQL)

            If Not cReturn.StartsWith("Ok.") Then
                Return cReturn
            End If

            ' The id follows the three characters "Ok.".
            idCobranza = Integer.Parse(cReturn.Substring(3))

            sql.Reset()
            sql.CreateInsert("cobdet")
            sql.AddField("cobranza", idCobranza)
            sql.AddField("cliente", cClient)
            sql.AddField("fecha", Now.ToString("yyyyMMdd"))
            Select Case tipoDoc
                Case 1
                    sql.AddField("tipo_doc", "TK")
                Case 2
                    sql.AddField("tipo_doc", "REM")
                Case 3
                    sql.AddField("tipo_doc", "FAC")
                Case Else
                    sql.AddField("tipo_doc", "TK")
            End Select
            sql.AddField("no_referen", cTicket)
            sql.AddField("importe", Val2(txtCambio.Text) * -1)
            sql.AddField("moneda", sMoneda)
            sql.AddField("tip_cam", dTipCam)
            sql.AddField("venta", venta)
            sql.AddField("cobrador", cobrador)
            sql.AddField("Cargo_ab", "C")
            sql.AddField("usuario", Uid)
            sql.AddField("usufecha", Now.ToString("yyyyMMdd"))
            sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
            cReturn = sql.Exec

            If cReturn <> "Ok." Then
                Return "Error: Cobdet " & cReturn
            End If
            Return "Ok." & idCobranza
        Catch ex As Exception
            Return "Error: Insertar cobranza: " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Looks up the visible concept whose nControl equals the key code and returns it as "CLAVE -
    ''' description"; when several match, the lowest clave_con wins, and no match or an error gives
    ''' "".
    ''' </summary>
    Private Function LlenaMetodoPagoD(ByVal opcion As Integer) As String
        Try
            Dim sKey As String = ""
            Dim row As DataTable = sql.SQLTable("SELECT * FROM concxc WHERE vista <> 0 AND  nControl = '" & opcion & "' ORDER BY clave_con")

            If row.Rows.Count = 0 Then
                Return ""
            End If

            sKey = cNull(row.Rows(0)("clave_con")) & " - " & cNull(row.Rows(0)("descrip"))

            row.Dispose()

            Return sKey
        Catch ex As Exception
            logErrorFile("Error al llenar la opción: " & ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Setting txtImporte raises TextChanged and the explicit call recalculates again; with nothing
    ''' typed, the change must not be negative.
    ''' </summary>
    Private Function ValidaCobros() As Boolean
        txtImporte.Text = 0
        CalculaPagos()
        If Val2(txtCambio.Text) < 0 Then
            MyMessage("Es necesario liquidar la cuenta completa.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Rejects non-positive numbers, unknown vouchers and vouchers already marked pagado; on
    ''' success keeps the amount in impVale and copies it into txtImporte, which llenaMetodoPago
    ''' later requires to match.
    ''' </summary>
    Private Function ValidaVale(ByVal Vale As Integer) As Boolean
        Try
            If (Vale <= 0) Then
                MyMessage("Error el vale está vacío")
                Return False
            End If

            Dim tb As DataTable = sql.SQLTable("SELECT * FROM vales WHERE vale = " & Vale)
            If tb.Rows.Count = 0 Then
                MyMessage("Error, el vale no existe")
                Return False
            End If

            If gf.Val2(tb.Rows(0)("pagado")) <> 0 Then
                MyMessage("Error, vale pagado en su totalidad")
                Return False
            End If

            tb.Dispose()
            impVale = gf.Val2(tb.Rows(0)("importe"))
            txtImporte.Text = gf.Val2(tb.Rows(0)("importe")).ToString("#####0.00")
            Return True
        Catch ex As Exception
            logErrorFile("Error al obtener el vale: " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves the typed amount as a new payment: reads the concept flags, may ask for bank data,
    ''' converts dollars, marks a voucher as used, then writes VentasPagos and adds the grid row
    ''' only if that write succeeded.
    ''' </summary>
    Private Sub llenaMetodoPago(ByVal MPago As String)
        Try
            Dim cReturn As String = ""
            Dim sBanco As String = ""
            Dim sReferencia As String = ""
            Dim sFolio As String = ""
            Dim sCashBack As Decimal = 0
            Dim sMoneda As String = "MXN"
            Dim rate As Decimal = 1
            Dim sGuid As String = Guid.NewGuid.ToString.ToUpper
            ' Stays 1 when the concept is not found in concxc, so the payment still counts as
            ' income in Afectaflujo.
            Dim sRedondeo As Decimal = 1
            Dim pComision As Decimal = 0

            Dim row As DataTable = sql.SQLTable("SELECT solicitarcuenta, ingreso, comision FROM concxc WHERE  clave_con = '" & SqlTexto(MPago) & "'")
            If row.Rows.Count > 0 Then
                sRedondeo = gf.Val2(row.Rows(0)("ingreso"))
                pComision = gf.Val2(row.Rows(0)("comision")) / 100
                If gf.Val2(row.Rows(0)("solicitarcuenta")) <> 0 Then
                    ' The account script answers "Ok.|bank|folio|reference"; anything else cancels
                    ' the payment.
                    cReturn = EjecutaNetScript("NETNUMCUENTA", "", sUsuario, sEstacion, True, "")
                    If cReturn.StartsWith("Ok.") Then
                        Dim stringSplit() As String = cReturn.Split("|")
                        sBanco = stringSplit(1)
                        sReferencia = stringSplit(3)
                        sFolio = stringSplit(2)
                    Else
                        MyMessage("Debe seleccionar los datos adicionales del método de pago " & MPago)
                        Exit Sub
                    End If
                End If
            End If


            If MPago = "EFU" Then
                sMoneda = "USD"
                ' EFU amounts are stored in dollars with tcD as rate, e.g. 20 at 17.50 gives
                ' pagoMXN 350.
                rate = tcD
            End If

            If MPago = "DEV" Then
                If gf.Val2(sVale) = 0 Then
                    MyMessage("Capture el vale")
                    Exit Sub
                End If

                ' The amount has to equal the voucher exactly, e.g. a 150.00 voucher accepts only
                ' 150.00.
                If impVale <> gf.Val2(txtImporte.Text) Then
                    MyMessage("El importe del vale no coincide")
                    Exit Sub
                End If

                ' The voucher is marked paid before the payment is written; if the write fails it
                ' is set back to 0 below.
                sql.Reset()
                sql.CreateUpdate("Vales", "vale = " & CInt(sVale))
                sql.AddField("pagado", 1)
                logErrorFile("vale: " & sVale & " --> " & sql.Exec)
            End If
            Dim sVentasPagosTable As DataTable
            Dim NoRedondeo As Integer = ConceptoRedondeo(MPago)
            sql.Reset()
            ' sGuid is created fresh on each call, so this lookup normally finds nothing and the
            ' insert branch runs.
            sVentasPagosTable = sql.SQLTable("SELECT * FROM VentasPagos WHERE  venta = " & iVenta & " AND GUID = '" & sGuid & "'")
            If sVentasPagosTable.Rows.Count = 0 Then
                sql.CreateInsert("VentasPagos")
                sql.AddField("venta", iVenta)
            Else
                sql.CreateUpdate("VentasPagos", "venta = " & iVenta & " AND GUID = '" & sGuid & "'")
            End If
            sql.AddField("concepto", MPago)
            sql.AddField("pago", Val2(txtImporte.Text))
            sql.AddField("pagoMXN", Val2(txtImporte.Text) * rate)
            sql.AddField("tc", rate)
            sql.AddField("moneda", sMoneda)
            sql.AddField("banco", sBanco)
            sql.AddField("referencia", sReferencia)
            sql.AddField("folio", sFolio)
            sql.AddField("guid", sGuid)
            sql.AddField("vale", sVale)
            cReturn = sql.Exec
            sVentasPagosTable.Dispose()

            If cReturn <> "Ok." Then
                MyMessage("Error al guardar el pago: " & cReturn)
                If MPago = "DEV" Then
                    sql.Reset()
                    sql.CreateUpdate("Vales", "vale = " & CInt(sVale))
                    sql.AddField("pagado", 0)
                    logErrorFile("elimina vale: " & sVale & " --> " & sql.Exec)
                End If
                Exit Sub
            End If

            ' Same 14-column layout as CargaPagosRealizados; column 10 gets the ConceptoRedondeo
            ' order and column 11 the concept's ingreso flag.
            Dim row1 As String() = {MPago, Math.Round(Val2(txtImporte.Text), 2).ToString("###,##0.00"), sBanco, sReferencia, sFolio, sCashBack, sMoneda, rate, Val2(txtImporte.Text) * rate, sGuid, NoRedondeo, sRedondeo, pComision, sVale}

            dgvPagos.Rows.Add(row1)
            ' Clears the voucher so the next payment does not reuse it.
            sVale = ""
            impVale = 0
        Catch ex As Exception
            logErrorFile("Error al llenar el metodo de pago: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' tipoDoc follows the checked radio button and decides the numbering and document type in
    ''' SalvaVenta.
    ''' </summary>
    Private Sub rdbTicket_CheckedChanged(sender As Object, e As EventArgs) Handles rdbTicket.CheckedChanged
        txtImporte.Focus()
        tipoDoc = 1
    End Sub

    Private Sub rdbRemision_CheckedChanged(sender As Object, e As EventArgs) Handles rdbRemision.CheckedChanged
        txtImporte.Focus()
        tipoDoc = 2
    End Sub

    Private Sub rdbFactura_CheckedChanged(sender As Object, e As EventArgs) Handles rdbFactura.CheckedChanged
        txtImporte.Focus()
        tipoDoc = 3

    End Sub

    ''' <summary>
    ''' Returns the trimmed text of any value; Nothing gives "" through the exception and DBNull
    ''' gives "" through its ToString.
    ''' </summary>
    Private Function cNull(ByVal dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds the input script's parameters in the same "?Name=Value" form that ObtieneParametro
    ''' reads.
    ''' </summary>
    Private Function MyInputBox(Titulo As String, mensaje As String, texto As String, Optional Valida As String = "No", Optional Teclado As String = "0") As String
        Return EjecutaNetScript("NETINPUTBOX", "", Uid, Estacion, True, "?Titulo=" & Titulo & "?Mensaje=" & mensaje & "?Texto=" & texto & "?Valida=" & Valida & "?Teclado=" & Teclado)
    End Function

    ''' <summary>
    ''' Needs a key and a positive amount while something is still owed, and allows an amount above
    ''' the total only for a concept present in concxc, e.g. 200 against a total of 116.50 passes
    ''' for EFE when EFE exists.
    ''' </summary>
    Private Function ValidaPago(ByVal MPago As String) As Boolean
        If cNull(MPago) = "" Then
            MyMessage("El concepto de pago no es correcto!!!")
            Return False
        End If

        If Val2(txtImporte.Text) <= 0 And Val2(txtCambio.Text) < 0 Then
            MyMessage("El monto pagado por concepto " & MPago & " no es correcto!!!")
            Return False
        End If

        If Val2(txtImporte.Text) > Val2(txtTotal.Text) And ConceptoExiste("concxc", "clave_con", MPago) = False Then
            MyMessage("El monto pagado por concepto " & MPago & " no es correcto!!!")
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' Keeps only characters that parse as an Integer one at a time, e.g. "a1-2b" gives "12".
    ''' </summary>
    Public Function QuitarNoNumericos(ByVal cadena) As String
        Dim tmp As String = ""

        For i = 1 To Len(cadena)
            If IsNumeric(Mid(cadena, i, 1)) Then
                tmp = tmp & Mid(cadena, i, 1)
            End If
        Next

        Return tmp
    End Function
    ''' <summary>
    ''' Hides the Visual Basic IsNumeric inside this class; only whole integers count, so "1.5" is
    ''' False, and Nothing is False through the exception.
    ''' </summary>
    Private Function IsNumeric(ByVal dato As Object) As Boolean
        Try
            Dim n As Integer = 0
            If Integer.TryParse(dato.ToString.Trim, n) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shifts every character code down by nLlave / 256 * 4 converted to Long, e.g. nLlave 512
    ''' gives a shift of 8.
    ''' </summary>
    Public Function Decrypta(ByVal cTexto As String, nLlave As Integer) As String
        Dim cCaracter As String
        Dim nIndice As Long
        Dim nLen As Long = Len(Trim(cTexto))
        Dim cDesEncripEsp As String = ""
        Dim nLlaveEsp As Long = nLlave / 256 * 4

        For nIndice = 1 To nLen
            cCaracter = Chr(Asc(Mid(cTexto, nIndice, 1)) - nLlaveEsp)
            cDesEncripEsp = cDesEncripEsp & cCaracter
        Next

        Return cDesEncripEsp 'Devuelve la cadena desencriptada
    End Function
    ''' <summary>
    ''' Builds the query from the table and column names as given and quotes only the value.
    ''' </summary>
    Public Function ConceptoExiste(ByVal tabla As String, ByVal columna As String, ByVal dato As String) As Boolean
        Try
            Dim row As DataTable = sql.SQLTable("SELECT * FROM " & tabla & " WHERE " & columna & " = '" & SqlTexto(dato) & "'")

            If row.Rows.Count = 0 Then
                Return False
            End If

            row.Clear()
            row.Dispose()
            Return True
        Catch ex As Exception
            logErrorFile("Error al validar si existe el metodo de pago: " & ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Gives cash 1, dollars 100 and everything else 3; Afectaflujo sorts on this value, so cash
    ''' rows come first and dollar rows last.
    ''' </summary>
    Public Function ConceptoRedondeo(ByVal MPago As String) As Integer
        Select Case MPago
            Case "EFE"
                Return 1
            Case "EFU"
                Return 100
            Case Else
                Return 3
        End Select
    End Function

    ''' <summary>
    ''' Blocks every printable character except digits and the dot; KeyDown has already run for
    ''' letters and function keys, so they still select concepts.
    ''' </summary>
    Private Sub txtImporte_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtImporte.KeyPress
        If Char.IsControl(e.KeyChar) = False AndAlso Char.IsDigit(e.KeyChar) = False AndAlso e.KeyChar <> "." Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Sends typing back to txtImporte, since these fields only show calculated values.
    ''' </summary>
    Private Sub txtTotal_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPagado.KeyDown, txtTotal.KeyDown, txtCambio.KeyDown, txtMPago.KeyDown, txtComision.KeyDown
        txtImporte.Focus()
    End Sub

    ''' <summary>
    ''' Deleting a payment first frees its voucher (column 13), then removes the VentasPagos row by
    ''' the guid in column 9, and only then the grid row, because both values are read from that
    ''' row.
    ''' </summary>
    Private Sub dgvPagos_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPagos.CellClick
        If e.ColumnIndex = dgvPagos.Columns("btnEliminar").Index AndAlso e.RowIndex >= 0 Then
            If cNull(dgvPagos.Rows(e.RowIndex).Cells(0).Value) = "" Then
                MyMessage("No ha seleccionado un método de pago")
                Exit Sub
            End If

            Dim s As String = Pregunta("Está seguro de eliminar el método de Pago: " & cNull(dgvPagos.Rows(e.RowIndex).Cells(0).Value))

            If s = "No" Then Exit Sub
            If gf.Val2(dgvPagos.Rows(e.RowIndex).Cells(13).Value) <> 0 Then
                sql.Reset()
                sql.CreateUpdate("Vales", "vale = " & gf.Val2(dgvPagos.Rows(e.RowIndex).Cells(13).Value))
                sql.AddField("pagado", 0)
                logErrorFile("elimina vale: " & gf.Val2(dgvPagos.Rows(e.RowIndex).Cells(13).Value) & " --> " & sql.Exec)
            End If

            ' The guid is the only link between a grid row and its stored payment.
            logErrorFile("EliminaPago: " & sql.SQLExec("DELETE ventasPagos WHERE venta = " & iVenta & " AND guid = '" & SqlTexto(cNull(dgvPagos.Rows(e.RowIndex).Cells(9).Value)) & "'"))
            dgvPagos.Rows.RemoveAt(e.RowIndex)
            txtImporte.Focus()
            CalculaPagos()
        End If
    End Sub

    ''' <summary>
    ''' Accept is the same as pressing Enter in the amount field.
    ''' </summary>
    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Console.WriteLine("Enter")
        Dim x As New KeyEventArgs(Keys.Enter)
        txtImporte_KeyDown(txtImporte, x)
    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Dim x As New KeyEventArgs(Keys.Escape)
        txtImporte_KeyDown(txtImporte, x)
    End Sub

    ''' <summary>
    ''' Paid is the typed amount (converted with tcD when the selected concept is EFU) plus column 8
    ''' of every row; commission is the sum of column 12 times column 8. For a 116.50 card payment
    ''' at 3%, commission is 3.4950 and change is Round(116.50 - 116.50 - 3.495, 2) = -3.50.
    ''' </summary>
    Private Sub CalculaPagos()

        Dim rate As Decimal = 1
        If cNull(txtMPago.Text) <> "" Then
            Dim stringSplit() As String = txtMPago.Text.Split("-")
            If stringSplit.Length > 1 Then
                Dim MPago As String = cNull(stringSplit(0))
                If MPago = "EFU" Then
                    rate = tcD
                End If
            End If
        End If

        Dim pago As Decimal = Val2(txtImporte.Text) * rate
        Dim comision As Decimal = 0

        For Each dr As DataGridViewRow In dgvPagos.Rows

            pago += Val2(dr.Cells(8).Value) 'Pagos mas redondeo
            comision += Val2(dr.Cells(12).Value) * Val2(dr.Cells(8).Value)
            Application.DoEvents()
        Next

        ' These text fields are read back through Val2 in the following lines, so they must be set
        ' in this order.
        txtComision.Text = Math.Round(comision, 4)

        txtPagado.Text = Math.Round(pago, 2)

        txtCambio.Text = Math.Round(Math.Round(pago, 2) - Val2(txtTotal.Text) - Val2(txtComision.Text), 2)

        Console.WriteLine(txtCambio.Text)

        ' Dollars still missing, rounded up to the cent: 6.652 rounds to 6.65, which is below it,
        ' so it becomes 6.66; when fully paid the value is negative, e.g. "-0.20".
        Dim faltantePuro As Decimal = 0
        ' This divides by tcD, so it is skipped when tcD is zero, since this method has no Try of
        ' its own.
        If tcD <> 0 Then faltantePuro = (Val2(txtTotal.Text) + Val2(txtComision.Text) - Val2(txtPagado.Text)) / tcD

        Dim faltante = Math.Round(faltantePuro, 2)
        If faltante < faltantePuro Then faltante += 0.01
        lblMensaje.Text = "Restan $" & faltante.ToString("###,##0.00") & " USD"

        ' The final formats have no thousands separator, so later Val2 calls read them back
        ' unchanged.
        txtComision.Text = Val2(txtComision.Text).ToString("#####0.00")
        txtPagado.Text = Val2(txtPagado.Text).ToString("#####0.00")
        txtCambio.Text = Val2(txtCambio.Text).ToString("#####0.00")
    End Sub

    ''' <summary>
    ''' Steps back one page; at offset 0 nothing happens.
    ''' </summary>
    Private Sub btnAtras_Click(sender As Object, e As EventArgs) Handles btnAtras.Click
        If inicioBoton = 0 Then
            Exit Sub
        End If

        inicioBoton -= tBotonesMostrar
        CargaBotones()
        txtImporte.Focus()
    End Sub

    ''' <summary>
    ''' Stops when the current page already holds the rest: with 20 concepts the offset goes 0, 8,
    ''' 16 and stays there, since 20 - 16 = 4.
    ''' </summary>
    Private Sub btnSig_Click(sender As Object, e As EventArgs) Handles btnSig.Click
        If LimiteBotones - inicioBoton <= tBotonesMostrar Then
            Exit Sub
        End If
        inicioBoton += tBotonesMostrar
        CargaBotones()
        txtImporte.Focus()
    End Sub

    ''' <summary>
    ''' Replaces the payment buttons with the current page of concepts having vista = 1, ordered by
    ''' orden descending, then description. Each button's Name holds "CLAVE - description", which
    ''' clicMetodoPago copies into txtMPago for the Enter branch to split.
    ''' </summary>
    Private Sub CargaBotones()
        Try
            ' The controls are copied out before clearing, so each one and its image can be
            ' disposed after leaving the collection.
            Dim anteriores(flpbtn.Controls.Count - 1) As Control
            flpbtn.Controls.CopyTo(anteriores, 0)
            flpbtn.Controls.Clear()
            For Each c As Control In anteriores
                If c.BackgroundImage IsNot Nothing Then c.BackgroundImage.Dispose()
                c.Dispose()
            Next
            ' SQL Server OFFSET/FETCH returns at most tBotonesMostrar rows, starting at
            ' inicioBoton.
            Dim row As DataTable = sql.SQLTable("SELECT * FROM concxc WHERE vista = 1 ORDER BY orden DESC, descrip OFFSET " & inicioBoton & " ROWS FETCH NEXT " & tBotonesMostrar & " ROWS ONLY ")
            Dim btn As Button
            For Each dr As DataRow In row.Rows
                btn = New Button
                If cNull(dr("imagen")) = "" Then
                    ' The label starts with the bound key from tecla, e.g. "(F1) - " or "(A) - ".
                    btn.Text = tecla(cNull(dr("nControl"))) & cNull(dr("descrip"))
                Else
                    EstableceImagenB64(cNull(dr("imagen")), btn, tecla(cNull(dr("nControl"))) & cNull(dr("descrip")))
                End If
                btn.Name = UCase(cNull(dr("clave_con"))) & " - " & cNull(dr("descrip"))
                btn.Size = New Size(btnAtras.Width, btnAtras.Height)
                btn.BackColor = Color.FromArgb(230, 230, 230)
                btn.Font = New Drawing.Font("Lucida Sans Typewriter", 12, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                btn.Location = New Point(0, 0)
                btn.TextAlign = ContentAlignment.MiddleCenter
                flpbtn.Controls.Add(btn)
                AddHandler btn.Click, AddressOf clicMetodoPago
            Next

            row.Dispose()
        Catch ex As Exception
            logErrorFile("Error al llenar los botones: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same selection steps as the key path in txtImporte_KeyDown, except that the input box is
    ''' asked with Teclado "0".
    ''' </summary>
    Private Sub clicMetodoPago(sender As Object, e As EventArgs)
        Dim clave As String = sender.Name
        txtMPago.Text = clave
        If txtMPago.Text.StartsWith("DEV - ") Then
            sVale = MyInputBox("Vales", "Capture su vale", "", "Si", "0")
            Console.WriteLine(sVale)
            If gf.Val2(sVale) = 0 Then
                txtMPago.Text = ""
                Exit Sub
            End If

            If ValidaVale(sVale) = False Then
                txtMPago.Text = ""
                Exit Sub
            End If
        End If

        If nTeclado <> 0 Then
            btnTeclado.PerformClick()
        End If
        txtImporte.Focus()
    End Sub

    ''' <summary>
    ''' Turns a stored key code into a label prefix: 65 to 90 become letters, e.g. 65 gives "(A) -
    ''' ", 112 to 123 become F1 to F12, e.g. 112 gives "(F1) - ", and anything else gives "".
    ''' </summary>
    Private Function tecla(ByVal dato As String) As String
        Try
            If gf.Val2(dato) >= 65 And gf.Val2(dato) <= 90 Then
                Return "(" & Chr(gf.Val2(dato)) & ") - "
            ElseIf gf.Val2(dato) >= 112 And gf.Val2(dato) <= 123 Then
                Return "(F" & (gf.Val2(dato) - 111) & ") - "
            Else
                Return ""
            End If
        Catch ex As Exception
            logErrorFile("Error al convertir numero a tecla: " & ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The image comes from base64 text in concxc.imagen; if decoding or loading fails, the button
    ''' shows its label text instead.
    ''' </summary>
    Private Sub EstableceImagenB64(ByVal Imagen As String, ByRef btn As Button, ByVal texto As String)
        Try
            Dim imagenBytes As Byte() = Convert.FromBase64String(Imagen)
            Using ms As New MemoryStream(imagenBytes)
                btn.BackgroundImage = System.Drawing.Image.FromStream(ms)
                btn.BackgroundImageLayout = ImageLayout.Stretch
            End Using
        Catch ex As Exception
            logErrorFile("Error al cargar el boton : " & ex.ToString)
            btn.Text = texto
        End Try
    End Sub

    ''' <summary>
    ''' Loads from AppPath\imagenes; a missing file or a load error shows the text instead.
    ''' </summary>
    Private Sub EstableceImagen(ByVal Imagen As String, ByRef btn As Button, ByVal texto As String)
        Try
            Dim sFile As String = AppPath & "\imagenes\" & Imagen
            If Not (File.Exists(sFile)) Then
                btn.Text = texto
                Exit Sub
            End If

            btn.BackgroundImage = Drawing.Image.FromFile(sFile)
            btn.BackgroundImageLayout = ImageLayout.Stretch
        Catch ex As Exception
            logErrorFile("Error al cargar el boton " & Imagen & ": " & ex.ToString)
            btn.Text = texto
        End Try
    End Sub
    ''' <summary>
    ''' Shows the message through the message script.
    ''' </summary>
    Private Sub MyMessage(mensaje As String)
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub

    ''' <summary>
    ''' Finds a parameter by name in "?Name=Value?Name2=Value2", ignoring case, and returns its
    ''' value, or "" when absent. For "?Venta=5?Importe=10" and "Importe": "Venta" does not match,
    ''' the text is cut to "5?Importe=10" and then to "?Importe=10", the name matches, and the value
    ''' is read up to the next "?", giving "10".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim MyStringParameters As String
        Dim PosInicioParametro As Integer
        Dim PosFinParametro As Integer
        Dim existe As Boolean
        Dim sValor As String
        MyStringParameters = MyParameters
        existe = True

        If MyParameters = "" Then
            Return ""
        End If
        Do While existe
            PosInicioParametro = MyStringParameters.IndexOf("?")
            PosFinParametro = MyStringParameters.IndexOf("=")

            If PosInicioParametro >= 0 And PosFinParametro >= 0 Then
                ' The name lies between the "?" and the first "="; the length PosFinParametro - 1
                ' only fits because the text starts with "?" here, which MyParameters must also
                ' do.
                sValor = Mid(MyStringParameters, PosInicioParametro + 2, PosFinParametro - 1)
                If UCase(sValor) = UCase(strParametro) Then
                    existe = False
                    PosInicioParametro = PosFinParametro + 2
                    MyStringParameters = Mid(MyStringParameters, PosInicioParametro)
                    PosFinParametro = MyStringParameters.IndexOf("?")
                    If PosFinParametro >= 0 Then
                        MyStringParameters = Mid(MyStringParameters, 1, PosFinParametro)
                    End If
                Else
                    MyStringParameters = Mid(MyStringParameters, PosFinParametro + 2)
                    PosInicioParametro = MyStringParameters.IndexOf("?")
                    PosFinParametro = MyStringParameters.IndexOf("=")
                    If PosInicioParametro >= 0 And PosFinParametro >= 0 Then
                        MyStringParameters = Mid(MyStringParameters, PosInicioParametro + 1)
                    Else
                        existe = False
                        MyStringParameters = ""
                    End If
                End If
            Else
                existe = False
                MyStringParameters = ""
            End If
        Loop

        ObtieneParametro = MyStringParameters
    End Function

    ''' <summary>
    ''' Loads the script named by Procedimiento from formatosdelta, joins its references with any
    ''' given ones (replacing {app} with AppPath) and runs it; returns the script's return value, ""
    ''' when no script exists, or an "Error:" text on exception. The Uid, Estacion and MyParameters
    ''' arguments hide the fields of the same names.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Dim dtScript As DataTable
        Dim SQLCloudTools As New SQLCloudTools
        Try
            dtScript = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & SqlTexto(Procedimiento) & "'", scriptsConnectionString)

            If dtScript Is Nothing Or dtScript.Rows.Count = 0 Then
                Return ""
            End If

            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(dtScript.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dtScript.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If
            Console.WriteLine(SQLCloudTools.RunAssembly(dtScript.Rows(0)("codigo").ToString, Procedimiento, dtScript.Rows(0)("usufecha").ToString, Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return SQLCloudTools.getReturnValue
        Catch ex As Exception
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function


    ''' <summary>
    ''' Appends to AppPath\Temp\LogCobroRapido followed by the date as yyyyMMdd; each call deletes
    ''' the file named for ten days earlier, and write failures are ignored apart from the console
    ''' echo.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)
        Dim appName As String = "LogCobroRapido"
        sData = sData & vbCrLf
        Dim deleteLogPathSpec As Object = String.Format("{0}\Temp\{1}{2:yyyyMMdd}.txt", AppPath, appName, Now.AddDays(-10))
        If File.Exists(deleteLogPathSpec) Then File.Delete(deleteLogPathSpec)
        Dim logPathSpec As Object = String.Format("{0}\Temp\{1}{2:yyyyMMdd}.txt", AppPath, appName, Now)
        Try
            File.AppendAllText(logPathSpec, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

    ''' <summary>
    ''' Takes the next number for the chosen document type, writes the ventas row with totals,
    ''' payment summary, credit id and token, then discharges inventory for every line. Each call
    ''' consumes a counter value through TraeSiguiente. Returns "Ok." or a text starting with "Error
    ''' al salvar la venta" or "Error al afectar el inventario".
    ''' </summary>
    Public Function SalvaVenta(ByVal nTicket As Integer, ByVal nCobranza As Integer) As String
        Dim inventario As New Inventario(ConnectionString)
        Dim UltimoConsecutivo As Long
        Dim cNoVenta As String
        Dim nTicketF As Integer = 1
        Dim sTipoDocumento As String = "REM"
        Dim cSerieDocumento As String = sEstacion
        Try

            ' Counter keys are the series plus a type word, e.g. series "A" with a ticket gives
            ' the key "ATicket" and UltimoDocumento "TICKET A15"; tickets and remisiones are both
            ' stored as "REM" and told apart by the ticket flag.
            Select Case tipoDoc
                Case 1
                    nTicketF = 1
                    sTipoDocumento = "REM"
                    cSerieDocumento = SerieDocT
                    cNoVenta = SerieDocT & "Ticket"
                    UltimoConsecutivo = TraeSiguiente(cNoVenta)
                    UltimoDocumento = "TICKET " & cSerieDocumento & UltimoConsecutivo
                Case 2
                    cSerieDocumento = SerieDocR
                    cNoVenta = SerieDocR & "Remision"
                    UltimoConsecutivo = TraeSiguiente(cNoVenta)
                    UltimoDocumento = "REMISION " & cSerieDocumento & UltimoConsecutivo
                    nTicketF = 0
                    sTipoDocumento = "REM"
                Case 3
                    nTicketF = 0
                    sTipoDocumento = "FAC"
                    cSerieDocumento = SerieDocF
                    cNoVenta = SerieDocF & "Factura"
                    UltimoConsecutivo = TraeSiguiente(cNoVenta)
                    UltimoDocumento = "FACTURA " & cSerieDocumento & UltimoConsecutivo
                Case Else
                    nTicketF = 1
                    sTipoDocumento = "REM"
                    cSerieDocumento = SerieDocT
                    cNoVenta = SerieDocT & "Ticket"
                    UltimoConsecutivo = TraeSiguiente(cNoVenta)
                    UltimoDocumento = "TICKET " & cSerieDocumento & UltimoConsecutivo
            End Select

            sql.Reset()
            cTicket = UltimoConsecutivo.ToString
            ' 0 inserts a new ventas row whose id is read back below; otherwise the existing row
            ' is updated.
            If iVenta = 0 Then
                sql.CreateInsert("ventas")
            Else
                sql.CreateUpdate("ventas", "venta = '" & iVenta & "'")
            End If
            sql.AddField("serieDocumento", cSerieDocumento)
            sql.AddField("Tipo_doc", sTipoDocumento)
            sql.AddField("no_referen", UltimoConsecutivo)
            sql.AddField("Ocupado", 1)
            sql.AddField("F_venc", Now.Date)
            sql.AddField("F_Emision", Now.Date)
            sql.AddField("Cliente", cClient)
            sql.AddField("Vend", vend)
            sql.AddField("precio", 1)
            sql.AddField("Almacen", 1)
            sql.AddField("Relacion", "(Al mismo)")
            sql.AddField("TipoVenta", "")
            sql.AddField("ESTADO", "CO")
            sql.AddField("Importe", dImporte)
            sql.AddField("Descuento", 0)
            sql.AddField("Impuesto", dImpuesto)
            sql.AddField("Iespecial", 0)
            sql.AddField("Redondeo", dRedondeo)
            sql.AddField("costo", 0)
            sql.AddField("AplicarDes", 1)
            sql.AddField("Tipo_cam", dTipCam)
            sql.AddField("Moneda", sMoneda)
            sql.AddField("Desc1", 0)
            sql.AddField("Desc2", 0)
            sql.AddField("Desc3", 0)
            sql.AddField("Desc4", 0)
            sql.AddField("Desc5", 0)
            sql.AddField("Exportado", 0)
            sql.AddField("Sucursal", sSucursal)
            sql.AddField("Usuario", sUsuario)
            sql.AddField("Usufecha", Now.Date)
            sql.AddField("UsuHora", Now.ToString("HH:mm:ss"))
            'Agregue los pagos hechos al momento de guardar en ventas
            Dim rowPagos As DataTable = sql.SQLTable("SELECT ISNULL(SUM(pagomxn), 0) As importe, concepto FROM ventaspagos WHERE venta = " & iVenta & " AND concepto <> 'EFU' GROUP BY concepto ORDER by importe DESC, concepto")
            ' Only the three largest non-dollar concepts go to Pago1 to Pago3 and unused slots get
            ' 0 and "", e.g. EFE 100 and TDC 16.50 fill slots 1 and 2 and leave Pago3 at 0; a
            ' fourth concept is left out.
            Dim iPag As Integer = 1
            For Each drPagos As DataRow In rowPagos.Rows
                If iPag = 4 Then
                    Exit For
                End If
                sql.AddField("Pago" & iPag, gf.Val2(drPagos("importe")))
                sql.AddField("Concepto" & iPag, cNull(drPagos("concepto")))
                iPag += 1
            Next

            ' iPag is one more than the number of slots filled.
            Select Case iPag
                Case 1
                    sql.AddField("Pago1", 0)
                    sql.AddField("Pago2", 0)
                    sql.AddField("Pago3", 0)
                    sql.AddField("Concepto1", "")
                    sql.AddField("Concepto2", "")
                    sql.AddField("Concepto3", "")
                Case 2
                    sql.AddField("Pago2", 0)
                    sql.AddField("Pago3", 0)
                    sql.AddField("Concepto2", "")
                    sql.AddField("Concepto3", "")
                Case 3
                    sql.AddField("Pago3", 0)
                    sql.AddField("Concepto3", "")
            End Select

            rowPagos.Dispose()
            'Termina

            Dim rowDolares As DataTable = sql.SQLTable("SELECT ISNULL(SUM(pagomxn), 0) As 'importe' FROM ventaspagos WHERE venta = " & iVenta & " AND concepto = 'EFU'")
            ' An aggregate without GROUP BY always returns one row, so Concepto4 and Pago4 get
            ' EFU only when the dollar total in MXN is positive and are cleared otherwise.
            If rowDolares.Rows.Count > 0 AndAlso gf.Val2(rowDolares.Rows(0)("importe")) > 0 Then
                sql.AddField("Concepto4", "EFU")
                sql.AddField("Pago4", gf.Val2(rowDolares.Rows(0)("importe")))
            Else
                sql.AddField("Concepto4", "")
                sql.AddField("Pago4", 0)
            End If

            rowDolares.Dispose()

            ' The commission as last computed by CalculaPagos.
            sql.AddField("Comision", gf.Val2(txtComision.Text))
            sql.AddField("caja", sEstacion)
            sql.AddField("Corte", "N")
            sql.AddField("estacion", sEstacion)
            sql.AddField("interes", 0)
            sql.AddField("ticket", nTicketF)
            sql.AddField("donativo", 0)
            sql.AddField("observ", observacionesVentas)
            sql.AddField("horaregreso", Now)
            sql.AddField("comodin", "")
            sql.AddField("fechacierre", Now.Date)
            sql.AddField("businessintelligence", "")
            sql.AddField("cobranza", nCobranza)
            ' The token joins the branch, the next "VentaTocken" counter and a random number in
            ' hexadecimal.
            sql.AddField("tocken", Trim(sSucursal) & TraeSiguiente("VentaTocken") & Hex(numeroAleatorio(1000000, 9000000)))

            sql.CreateQuery()
            ' SQLExec_id returns "Ok." followed by the new identity.
            If iVenta = 0 Then
                Dim cVentaId As String = sql.SQLExec_id(sql.SQL)
                If cVentaId.Substring(0, 3) = "Ok." Then
                    iVenta = Integer.Parse(cVentaId.Substring(3))
                Else
                    Return ("Error al salvar la venta: " & cVentaId)
                End If
            Else
                Dim sError As String = sql.Exec
                If sError <> "Ok." Then
                    Return ("Error al salvar la venta: " & sError)
                End If
            End If


            'Ajusta el inventario
            Dim dtVentas As DataTable = sql.SQLTable("SELECT * FROM ventas WHERE venta = " & iVenta)
            Dim dtPartidas As DataTable
            Dim s As String
            ' For each line of the sale, discharges stock as a "VE" movement numbered with the new
            ' document number and stops at the first failure; a result containing "(guid)" after
            ' its first character is not treated as a failure.
            For Each drVenta As DataRow In dtVentas.Rows
                dtPartidas = sql.SQLTable("SELECT * FROM partvta WHERE venta = " & iVenta)
                For Each dr As DataRow In dtPartidas.Rows
                    inventario.EntradaSalida = "S"
                    inventario.id_entrada = CInt(gf.Val2(dr("id_Entrada")))
                    inventario.id_salida = dr("id_salida")
                    inventario.TipoOperacion = "VE"
                    inventario.FechaMov = drVenta("f_emision")
                    inventario.Hora = cNull(drVenta("usuhora"))
                    If tipoDoc = 1 Then
                        inventario.TipoMovim = "TK"
                    ElseIf tipoDoc = 2 Then
                        inventario.TipoMovim = "REM"
                    ElseIf tipoDoc = 3 Then
                        inventario.TipoMovim = "FAC"
                    End If

                    inventario.NoMovim = UltimoConsecutivo
                    inventario.nMovimiento = iVenta
                    inventario.cArticulo = cNull(dr("articulo"))
                    If gf.Val2(dr("almacen")) > 0 Then
                        inventario.nAlmacen = dr("almacen")
                    Else
                        inventario.nAlmacen = 1
                    End If
                    ' Net price after the line discount, e.g. 200 with 10 gives 180.
                    inventario.nPrecio = dr("precio") * (1 - (gf.Val2(dr("descuento")) / 100))
                    inventario.nCantidad = gf.Val2(dr("cantidad"))
                    inventario.Donativo = gf.Val2(dr("Donativo"))
                    inventario.cClaveAdd = cNull(dr("clave"))
                    inventario.PrCantidad = gf.Val2(dr("prCantidad"))
                    inventario.guid = cNull(dr("puid"))
                    inventario.uid = cNull(dr("usuario"))
                    inventario.usuhora = cNull(dr("usuhora"))
                    inventario.usufecha = CDate(dr("usufecha"))

                    s = inventario.AfectaInventario
                    Console.WriteLine(cNull(dr("articulo")) & " --> " & s)
                    If s <> "Ok." And s.IndexOf("(guid)") <= 0 Then
                        Return "Error al afectar el inventario: " & s
                    End If
                    ' Lines with partida above 0 also lower por_surt by their quantity.
                    If gf.Val2(dr("partida")) > 0 Then
                        sql.SQLExec("UPDATE prods SET por_surt = por_surt - " & gf.Val2(dr("cantidad")) & " WHERE articulo = '" & SqlTexto(cNull(dr("articulo"))) & "'")
                    End If
                Next
                dtPartidas.Dispose()
            Next
            dtVentas.Dispose()
            Return "Ok."
        Catch ex As Exception
            logErrorFile("Error al salvar la venta: " & ex.ToString)
            Return "Error al salvar la venta: " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Writes one income "CLIEN" row for each payment whose ingreso flag (column 11) is nonzero,
    ''' with the amount as entered and its own rate; then, for a cash close (cobranza = 0) with
    ''' positive change, one outgoing "CAM" row for that change. Failures are logged, not returned.
    ''' </summary>
    Public Sub Afectaflujo(ByVal cobranza As Integer)
        Try
            Dim sError As String
            ' Sorting on column 10 writes cash first, then other concepts, then dollars.
            dgvPagos.Sort(Me.dgvPagos.Columns(10), System.ComponentModel.ListSortDirection.Ascending)
            For Each dr As DataGridViewRow In dgvPagos.Rows

                If gf.Val2(dr.Cells(11).Value) = 0 Then
                    Continue For
                End If
                sql.Reset()
                sql.CreateInsert("flujo")
                sql.AddField("abono", 0)
                sql.AddField("modulo", "CXC")
                sql.AddField("concepto", "CLIEN")
                sql.AddField("ing_eg", "I")
                sql.AddField("fecha", Now.ToString("yyyyMMdd"))
                sql.AddField("hora", Now.ToString("HH:mm:ss"))
                sql.AddField("moneda", cNull(dr.Cells(6).Value))
                sql.AddField("estacion", sEstacion)
                sql.AddField("usuario", sUsuario)
                sql.AddField("usufecha", Now.ToString("yyyyMMdd"))
                sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
                sql.AddField("venta", iVenta)
                sql.AddField("tipo_cam", Val2(dr.Cells(7).Value))
                sql.AddField("importe", Val2(dr.Cells(1).Value))
                sql.AddField("concepto2", cNull(dr.Cells(0).Value))
                sql.AddField("cheque", "")
                sql.AddField("banco", "")
                sql.CreateQuery()
                sError = sql.Exec
                logErrorFile("Creando flujo: " & cNull(dr.Cells(0).Value) & ": " & sError)
            Next

            If Val2(txtCambio.Text) > 0 And cobranza = 0 Then
                sql.Reset()
                sql.CreateInsert("flujo")
                sql.AddField("abono", 0)
                sql.AddField("modulo", "CXP")
                sql.AddField("concepto", "CAM")
                sql.AddField("ing_eg", "E")
                sql.AddField("fecha", Now.ToString("yyyyMMdd"))
                sql.AddField("hora", Now.ToString("HH:mm:ss"))
                sql.AddField("moneda", sMoneda)
                sql.AddField("estacion", sEstacion)
                sql.AddField("usuario", sUsuario)
                sql.AddField("usufecha", Now.ToString("yyyyMMdd"))
                sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
                sql.AddField("venta", iVenta)
                sql.AddField("tipo_cam", dTipCam)
                sql.AddField("importe", Val2(txtCambio.Text))
                sql.AddField("concepto2", "CAM")
                sql.CreateQuery()
                sError = sql.Exec
                logErrorFile("Creando cambio: : " & sError)
            End If
        Catch ex As Exception
            logErrorFile("Error al guardar el flujo: " & ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Reads the counter for Campo; a missing counter is created at 1 and 1 is returned, otherwise
    ''' it is raised by one and the new value returned, e.g. 14 becomes 15. A failed write throws,
    ''' which SalvaVenta turns into its error text.
    ''' </summary>
    Public Function TraeSiguiente(ByVal Campo As String) As Long
        Dim table As Object, Consecutivo As Object

        table = sql.SQLTable("SELECT dato,consec FROM consec WHERE dato = '" & SqlTexto(Campo) & "'", ConnectionString)

        If table.Rows.Count = 0 Then
            Consecutivo = sql.SQLExec("INSERT INTO  consec  ( consec, dato) VALUES (1, '" & SqlTexto(Campo) & "')")
            Console.WriteLine(Consecutivo)
            If Consecutivo <> "Ok." Then Throw New Exception("Ocurrio un error al actualizar los consecutivos: " & Consecutivo)
            TraeSiguiente = 1
        Else
            Consecutivo = sql.SQLExec("UPDATE consec SET consec = " & table.Rows(0)("Consec") + 1 & " WHERE dato = '" & SqlTexto(Campo) & "'")
            If Consecutivo <> "Ok." Then Throw New Exception("Ocurrio un error al actualizar los consecutivos.")
            TraeSiguiente = table.Rows(0)("Consec") + 1
        End If

    End Function

    ''' <summary>
    ''' Randomize seeds from the timer; with Rnd in [0, 1) the result runs from maximo down toward
    ''' minimo + 1, e.g. 1000000 and 9000000 give values above 1000001 up to 9000000.
    ''' </summary>
    Public Shared Function numeroAleatorio(ByVal minimo As Long, ByVal maximo As Long) As Long
        Randomize()
        numeroAleatorio = (minimo - maximo + 1) * Rnd() + maximo
    End Function

End Class
