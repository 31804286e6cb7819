Partial Class MainClass
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtImporte As System.Windows.Forms.TextBox
    Friend WithEvents dgvPagos As System.Windows.Forms.DataGridView
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCambio As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents gpbMP As System.Windows.Forms.GroupBox
    Friend WithEvents txtMPago As System.Windows.Forms.TextBox
    Friend WithEvents lblTipoC As System.Windows.Forms.Label
    Friend WithEvents lblMensaje As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPagado As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtComision As System.Windows.Forms.TextBox
    Friend WithEvents btnSig As Button
    Friend WithEvents btnCobranza As Button
    Friend WithEvents pnlbtn As Panel
    Friend WithEvents flpbtn As FlowLayoutPanel
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents rdbFactura As RadioButton
    Friend WithEvents rdbRemision As RadioButton
    Friend WithEvents rdbTicket As RadioButton
    Friend WithEvents btnAgregar As Button
    Friend WithEvents btnTeclado As Button
    Friend WithEvents chkEnviarWS As CheckBox
    Friend WithEvents btnAtras As Button
    Friend WithEvents FormaPago As DataGridViewTextBoxColumn
    Friend WithEvents Monto As DataGridViewTextBoxColumn
    Friend WithEvents Banco As DataGridViewTextBoxColumn
    Friend WithEvents Tarjeta As DataGridViewTextBoxColumn
    Friend WithEvents Folio As DataGridViewTextBoxColumn
    Friend WithEvents Moneda As DataGridViewTextBoxColumn
    Friend WithEvents clMoneda As DataGridViewTextBoxColumn
    Friend WithEvents tipoCam As DataGridViewTextBoxColumn
    Friend WithEvents ImporteMXN As DataGridViewTextBoxColumn
    Friend WithEvents GuidPago As DataGridViewTextBoxColumn
    Friend WithEvents redondeoPago As DataGridViewTextBoxColumn
    Friend WithEvents cFlujo As DataGridViewTextBoxColumn
    Friend WithEvents pComision As DataGridViewTextBoxColumn
    Friend WithEvents cVale As DataGridViewTextBoxColumn
    Friend WithEvents btnEliminar As DataGridViewButtonColumn

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.txtTotal = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtImporte = New System.Windows.Forms.TextBox()
        Me.dgvPagos = New System.Windows.Forms.DataGridView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCambio = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.gpbMP = New System.Windows.Forms.GroupBox()
        Me.btnSig = New System.Windows.Forms.Button()
        Me.btnAtras = New System.Windows.Forms.Button()
        Me.pnlbtn = New System.Windows.Forms.Panel()
        Me.flpbtn = New System.Windows.Forms.FlowLayoutPanel()
        Me.txtMPago = New System.Windows.Forms.TextBox()
        Me.lblTipoC = New System.Windows.Forms.Label()
        Me.lblMensaje = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtPagado = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtComision = New System.Windows.Forms.TextBox()
        Me.btnCobranza = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rdbFactura = New System.Windows.Forms.RadioButton()
        Me.rdbRemision = New System.Windows.Forms.RadioButton()
        Me.rdbTicket = New System.Windows.Forms.RadioButton()
        Me.btnAgregar = New System.Windows.Forms.Button()
        Me.btnTeclado = New System.Windows.Forms.Button()
        Me.chkEnviarWS = New System.Windows.Forms.CheckBox()
        Me.FormaPago = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Monto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Banco = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Tarjeta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Folio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Moneda = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clMoneda = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tipoCam = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImporteMXN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GuidPago = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.redondeoPago = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cFlujo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pComision = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cVale = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnEliminar = New System.Windows.Forms.DataGridViewButtonColumn()
        CType(Me.dgvPagos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gpbMP.SuspendLayout()
        Me.pnlbtn.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtTotal
        '
        Me.txtTotal.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTotal.Font = New System.Drawing.Font("Lucida Sans Typewriter", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTotal.Location = New System.Drawing.Point(137, 5)
        Me.txtTotal.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.ReadOnly = True
        Me.txtTotal.Size = New System.Drawing.Size(252, 39)
        Me.txtTotal.TabIndex = 30
        Me.txtTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Lucida Sans Typewriter", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 17)
        Me.Label1.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 23)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Total"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Lucida Sans Typewriter", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(2, 103)
        Me.Label2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(101, 23)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Importe"
        '
        'txtImporte
        '
        Me.txtImporte.Font = New System.Drawing.Font("Lucida Sans Typewriter", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtImporte.Location = New System.Drawing.Point(137, 94)
        Me.txtImporte.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtImporte.Name = "txtImporte"
        Me.txtImporte.Size = New System.Drawing.Size(128, 39)
        Me.txtImporte.TabIndex = 0
        Me.txtImporte.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'dgvPagos
        '
        Me.dgvPagos.AllowUserToAddRows = False
        Me.dgvPagos.AllowUserToDeleteRows = False
        Me.dgvPagos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPagos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FormaPago, Me.Monto, Me.Banco, Me.Tarjeta, Me.Folio, Me.Moneda, Me.clMoneda, Me.tipoCam, Me.ImporteMXN, Me.GuidPago, Me.redondeoPago, Me.cFlujo, Me.pComision, Me.cVale, Me.btnEliminar})
        Me.dgvPagos.Location = New System.Drawing.Point(8, 364)
        Me.dgvPagos.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.dgvPagos.MultiSelect = False
        Me.dgvPagos.Name = "dgvPagos"
        ' Rows as tall as their font needs: Mono draws no text in a cell shorter than that.
        Me.dgvPagos.RowTemplate.Height = 37
        Me.dgvPagos.ReadOnly = True
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Lucida Sans Typewriter", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvPagos.RowsDefaultCellStyle = DataGridViewCellStyle7
        Me.dgvPagos.Size = New System.Drawing.Size(387, 114)
        Me.dgvPagos.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Lucida Sans Typewriter", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(4, 58)
        Me.Label4.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 22)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "M. de Pago"
        '
        'txtCambio
        '
        Me.txtCambio.Font = New System.Drawing.Font("Lucida Sans Typewriter", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCambio.Location = New System.Drawing.Point(137, 212)
        Me.txtCambio.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtCambio.Name = "txtCambio"
        Me.txtCambio.ReadOnly = True
        Me.txtCambio.Size = New System.Drawing.Size(252, 39)
        Me.txtCambio.TabIndex = 11
        Me.txtCambio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Lucida Sans Typewriter", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(4, 221)
        Me.Label5.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 23)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Cambio"
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Lucida Sans Typewriter", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Location = New System.Drawing.Point(8, 486)
        Me.btnAceptar.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(383, 70)
        Me.btnAceptar.TabIndex = 2
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Font = New System.Drawing.Font("Lucida Sans Typewriter", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Location = New System.Drawing.Point(399, 486)
        Me.btnCancelar.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(170, 70)
        Me.btnCancelar.TabIndex = 3
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'gpbMP
        '
        Me.gpbMP.Controls.Add(Me.btnSig)
        Me.gpbMP.Controls.Add(Me.btnAtras)
        Me.gpbMP.Controls.Add(Me.pnlbtn)
        Me.gpbMP.Font = New System.Drawing.Font("Lucida Sans Typewriter", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gpbMP.Location = New System.Drawing.Point(403, 5)
        Me.gpbMP.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.gpbMP.Name = "gpbMP"
        Me.gpbMP.Padding = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.gpbMP.Size = New System.Drawing.Size(351, 473)
        Me.gpbMP.TabIndex = 31
        Me.gpbMP.TabStop = False
        Me.gpbMP.Text = "Métodos de Pago"
        '
        'btnSig
        '
        Me.btnSig.Font = New System.Drawing.Font("Lucida Sans Typewriter", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSig.Location = New System.Drawing.Point(191, 393)
        Me.btnSig.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnSig.Name = "btnSig"
        Me.btnSig.Size = New System.Drawing.Size(150, 70)
        Me.btnSig.TabIndex = 15
        Me.btnSig.UseVisualStyleBackColor = True
        '
        'btnAtras
        '
        Me.btnAtras.Font = New System.Drawing.Font("Lucida Sans Typewriter", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAtras.Location = New System.Drawing.Point(16, 393)
        Me.btnAtras.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnAtras.Name = "btnAtras"
        Me.btnAtras.Size = New System.Drawing.Size(150, 70)
        Me.btnAtras.TabIndex = 14
        Me.btnAtras.UseVisualStyleBackColor = True
        '
        'pnlbtn
        '
        Me.pnlbtn.Controls.Add(Me.flpbtn)
        Me.pnlbtn.Location = New System.Drawing.Point(8, 25)
        Me.pnlbtn.Name = "pnlbtn"
        Me.pnlbtn.Size = New System.Drawing.Size(335, 361)
        Me.pnlbtn.TabIndex = 16
        '
        'flpbtn
        '
        Me.flpbtn.AutoScroll = True
        Me.flpbtn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpbtn.Location = New System.Drawing.Point(0, 0)
        Me.flpbtn.Name = "flpbtn"
        Me.flpbtn.Size = New System.Drawing.Size(335, 361)
        Me.flpbtn.TabIndex = 0
        '
        'txtMPago
        '
        Me.txtMPago.Font = New System.Drawing.Font("Lucida Sans Typewriter", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMPago.Location = New System.Drawing.Point(137, 51)
        Me.txtMPago.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtMPago.Name = "txtMPago"
        Me.txtMPago.ReadOnly = True
        Me.txtMPago.Size = New System.Drawing.Size(252, 36)
        Me.txtMPago.TabIndex = 32
        '
        'lblTipoC
        '
        Me.lblTipoC.AutoSize = True
        Me.lblTipoC.Font = New System.Drawing.Font("Lucida Sans Typewriter", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipoC.Location = New System.Drawing.Point(5, 262)
        Me.lblTipoC.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblTipoC.Name = "lblTipoC"
        Me.lblTipoC.Size = New System.Drawing.Size(228, 18)
        Me.lblTipoC.TabIndex = 33
        Me.lblTipoC.Text = "Tipo de Cambio a $16.8"
        '
        'lblMensaje
        '
        Me.lblMensaje.AutoSize = True
        Me.lblMensaje.Font = New System.Drawing.Font("Lucida Sans Typewriter", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMensaje.Location = New System.Drawing.Point(3, 290)
        Me.lblMensaje.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblMensaje.Name = "lblMensaje"
        Me.lblMensaje.Size = New System.Drawing.Size(278, 18)
        Me.lblMensaje.TabIndex = 34
        Me.lblMensaje.Text = "Faltan x dato para terminar"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Lucida Sans Typewriter", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(4, 145)
        Me.Label7.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(88, 23)
        Me.Label7.TabIndex = 36
        Me.Label7.Text = "Pagado"
        '
        'txtPagado
        '
        Me.txtPagado.Font = New System.Drawing.Font("Lucida Sans Typewriter", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPagado.Location = New System.Drawing.Point(137, 136)
        Me.txtPagado.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtPagado.Name = "txtPagado"
        Me.txtPagado.ReadOnly = True
        Me.txtPagado.Size = New System.Drawing.Size(252, 39)
        Me.txtPagado.TabIndex = 35
        Me.txtPagado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Lucida Sans Typewriter", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(4, 180)
        Me.Label8.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(114, 23)
        Me.Label8.TabIndex = 38
        Me.Label8.Text = "Comisión"
        '
        'txtComision
        '
        Me.txtComision.Font = New System.Drawing.Font("Lucida Sans Typewriter", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComision.Location = New System.Drawing.Point(137, 178)
        Me.txtComision.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtComision.Name = "txtComision"
        Me.txtComision.ReadOnly = True
        Me.txtComision.Size = New System.Drawing.Size(252, 30)
        Me.txtComision.TabIndex = 37
        Me.txtComision.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnCobranza
        '
        Me.btnCobranza.Font = New System.Drawing.Font("Lucida Sans Typewriter", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCobranza.Location = New System.Drawing.Point(582, 486)
        Me.btnCobranza.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnCobranza.Name = "btnCobranza"
        Me.btnCobranza.Size = New System.Drawing.Size(170, 70)
        Me.btnCobranza.TabIndex = 39
        Me.btnCobranza.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdbFactura)
        Me.GroupBox1.Controls.Add(Me.rdbRemision)
        Me.GroupBox1.Controls.Add(Me.rdbTicket)
        Me.GroupBox1.Font = New System.Drawing.Font("Lucida Sans Typewriter", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(6, 311)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(389, 46)
        Me.GroupBox1.TabIndex = 40
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Formato"
        '
        'rdbFactura
        '
        Me.rdbFactura.AutoSize = True
        Me.rdbFactura.Font = New System.Drawing.Font("Lucida Sans Typewriter", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbFactura.Location = New System.Drawing.Point(256, 17)
        Me.rdbFactura.Name = "rdbFactura"
        Me.rdbFactura.Size = New System.Drawing.Size(113, 19)
        Me.rdbFactura.TabIndex = 2
        Me.rdbFactura.TabStop = True
        Me.rdbFactura.Text = "Factura(F4)"
        Me.rdbFactura.UseVisualStyleBackColor = True
        '
        'rdbRemision
        '
        Me.rdbRemision.AutoSize = True
        Me.rdbRemision.Font = New System.Drawing.Font("Lucida Sans Typewriter", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbRemision.Location = New System.Drawing.Point(129, 17)
        Me.rdbRemision.Name = "rdbRemision"
        Me.rdbRemision.Size = New System.Drawing.Size(121, 19)
        Me.rdbRemision.TabIndex = 1
        Me.rdbRemision.TabStop = True
        Me.rdbRemision.Text = "Remisión(F3)"
        Me.rdbRemision.UseVisualStyleBackColor = True
        '
        'rdbTicket
        '
        Me.rdbTicket.AutoSize = True
        Me.rdbTicket.Font = New System.Drawing.Font("Lucida Sans Typewriter", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbTicket.Location = New System.Drawing.Point(13, 17)
        Me.rdbTicket.Name = "rdbTicket"
        Me.rdbTicket.Size = New System.Drawing.Size(105, 19)
        Me.rdbTicket.TabIndex = 0
        Me.rdbTicket.TabStop = True
        Me.rdbTicket.Text = "Ticket(F2)"
        Me.rdbTicket.UseVisualStyleBackColor = True
        '
        'btnAgregar
        '
        Me.btnAgregar.Font = New System.Drawing.Font("Lucida Sans Typewriter", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAgregar.Location = New System.Drawing.Point(275, 89)
        Me.btnAgregar.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(55, 44)
        Me.btnAgregar.TabIndex = 41
        Me.btnAgregar.UseVisualStyleBackColor = True
        '
        'btnTeclado
        '
        Me.btnTeclado.Font = New System.Drawing.Font("Lucida Sans Typewriter", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTeclado.Location = New System.Drawing.Point(334, 89)
        Me.btnTeclado.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnTeclado.Name = "btnTeclado"
        Me.btnTeclado.Size = New System.Drawing.Size(55, 44)
        Me.btnTeclado.TabIndex = 42
        Me.btnTeclado.UseVisualStyleBackColor = True
        '
        'chkEnviarWS
        '
        Me.chkEnviarWS.AutoSize = True
        Me.chkEnviarWS.Font = New System.Drawing.Font("Lucida Sans Typewriter", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEnviarWS.Location = New System.Drawing.Point(281, 281)
        Me.chkEnviarWS.Name = "chkEnviarWS"
        Me.chkEnviarWS.Size = New System.Drawing.Size(114, 34)
        Me.chkEnviarWS.TabIndex = 43
        Me.chkEnviarWS.Text = "Enviar a" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "WhatsApp(W)"
        Me.chkEnviarWS.UseVisualStyleBackColor = True
        '
        'FormaPago
        '
        Me.FormaPago.HeaderText = "F. Pago"
        Me.FormaPago.Name = "FormaPago"
        Me.FormaPago.ReadOnly = True
        Me.FormaPago.Width = 120
        '
        'Monto
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.Monto.DefaultCellStyle = DataGridViewCellStyle5
        Me.Monto.HeaderText = "Monto"
        Me.Monto.Name = "Monto"
        Me.Monto.ReadOnly = True
        Me.Monto.Width = 130
        '
        'Banco
        '
        Me.Banco.HeaderText = "Banco/Referencia"
        Me.Banco.Name = "Banco"
        Me.Banco.ReadOnly = True
        Me.Banco.Visible = False
        Me.Banco.Width = 50
        '
        'Tarjeta
        '
        Me.Tarjeta.HeaderText = "Tarjeta/Cuenta"
        Me.Tarjeta.Name = "Tarjeta"
        Me.Tarjeta.ReadOnly = True
        Me.Tarjeta.Visible = False
        Me.Tarjeta.Width = 65
        '
        'Folio
        '
        Me.Folio.HeaderText = "Folio"
        Me.Folio.Name = "Folio"
        Me.Folio.ReadOnly = True
        Me.Folio.Visible = False
        Me.Folio.Width = 50
        '
        'Moneda
        '
        Me.Moneda.HeaderText = "CashBack"
        Me.Moneda.Name = "Moneda"
        Me.Moneda.ReadOnly = True
        Me.Moneda.Visible = False
        '
        'clMoneda
        '
        Me.clMoneda.HeaderText = "Moneda"
        Me.clMoneda.Name = "clMoneda"
        Me.clMoneda.ReadOnly = True
        Me.clMoneda.Visible = False
        '
        'tipoCam
        '
        Me.tipoCam.HeaderText = "T.C."
        Me.tipoCam.Name = "tipoCam"
        Me.tipoCam.ReadOnly = True
        Me.tipoCam.Visible = False
        '
        'ImporteMXN
        '
        Me.ImporteMXN.HeaderText = "ImporteMXN"
        Me.ImporteMXN.Name = "ImporteMXN"
        Me.ImporteMXN.ReadOnly = True
        Me.ImporteMXN.Visible = False
        '
        'GuidPago
        '
        Me.GuidPago.HeaderText = "GuidPago"
        Me.GuidPago.Name = "GuidPago"
        Me.GuidPago.ReadOnly = True
        Me.GuidPago.Visible = False
        '
        'redondeoPago
        '
        Me.redondeoPago.HeaderText = "redondeo"
        Me.redondeoPago.Name = "redondeoPago"
        Me.redondeoPago.ReadOnly = True
        Me.redondeoPago.Visible = False
        '
        'cFlujo
        '
        Me.cFlujo.HeaderText = "cFlujo"
        Me.cFlujo.Name = "cFlujo"
        Me.cFlujo.ReadOnly = True
        Me.cFlujo.Visible = False
        '
        'pComision
        '
        Me.pComision.HeaderText = "pComision"
        Me.pComision.Name = "pComision"
        Me.pComision.ReadOnly = True
        Me.pComision.Visible = False
        '
        'cVale
        '
        Me.cVale.HeaderText = "cVale"
        Me.cVale.Name = "cVale"
        Me.cVale.ReadOnly = True
        Me.cVale.Visible = False
        '
        'btnEliminar
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.Red
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 3.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.White
        Me.btnEliminar.DefaultCellStyle = DataGridViewCellStyle6
        Me.btnEliminar.HeaderText = "Eliminar"
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.ReadOnly = True
        Me.btnEliminar.Text = "-"
        Me.btnEliminar.UseColumnTextForButtonValue = True
        Me.btnEliminar.Width = 90
        '
        'frmCobroV24
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(758, 581)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkEnviarWS)
        Me.Controls.Add(Me.btnTeclado)
        Me.Controls.Add(Me.btnAgregar)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCobranza)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtComision)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtPagado)
        Me.Controls.Add(Me.lblMensaje)
        Me.Controls.Add(Me.lblTipoC)
        Me.Controls.Add(Me.txtMPago)
        Me.Controls.Add(Me.gpbMP)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtCambio)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.dgvPagos)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtImporte)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtTotal)
        Me.Font = New System.Drawing.Font("Lucida Sans Typewriter", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.MinimumSize = New System.Drawing.Size(774, 597)
        Me.Name = "frmCobroV24"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cobro rápido"
        CType(Me.dgvPagos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gpbMP.ResumeLayout(False)
        Me.pnlbtn.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
