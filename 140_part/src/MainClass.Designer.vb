Partial Class MainClass
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Private Sub InitializeComponent()
        Me.txtNombre = New System.Windows.Forms.TextBox
        Me.gpbRespaldo = New System.Windows.Forms.GroupBox
        Me.btnUbicacionEnElServidor = New System.Windows.Forms.Button
        Me.txtUbicacionEnElServidor = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnUbicacionLocal2 = New System.Windows.Forms.Button
        Me.txtUbicacionLocal2 = New System.Windows.Forms.TextBox
        Me.cmbEstacion = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnUbicacionLocal1 = New System.Windows.Forms.Button
        Me.txtUbicacionLocal1 = New System.Windows.Forms.TextBox
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.gpbPeriodicidad = New System.Windows.Forms.GroupBox
        Me.dtpHora = New System.Windows.Forms.DateTimePicker
        Me.Label7 = New System.Windows.Forms.Label
        Me.btnFechas = New System.Windows.Forms.Button
        Me.chkDomingo = New System.Windows.Forms.CheckBox
        Me.chkSabado = New System.Windows.Forms.CheckBox
        Me.chkViernes = New System.Windows.Forms.CheckBox
        Me.chkJueves = New System.Windows.Forms.CheckBox
        Me.chkMiercoles = New System.Windows.Forms.CheckBox
        Me.chkMartes = New System.Windows.Forms.CheckBox
        Me.chkLunes = New System.Windows.Forms.CheckBox
        Me.rdbFechas = New System.Windows.Forms.RadioButton
        Me.rdbLosDias = New System.Windows.Forms.RadioButton
        Me.Label6 = New System.Windows.Forms.Label
        Me.rdbUnaPorDia = New System.Windows.Forms.RadioButton
        Me.cmbCada = New System.Windows.Forms.ComboBox
        Me.nudNumero = New System.Windows.Forms.NumericUpDown
        Me.rdbCada = New System.Windows.Forms.RadioButton
        Me.btnSalir = New System.Windows.Forms.Button
        Me.btnGuardar = New System.Windows.Forms.Button
        Me.gpbDatosDeLaEstacion = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnCrearRespaldo = New System.Windows.Forms.Button
        Me.btnEliminar = New System.Windows.Forms.Button
        Me.btnGuardarYSalir = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.gpbRespaldo.SuspendLayout()
        Me.gpbPeriodicidad.SuspendLayout()
        CType(Me.nudNumero, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gpbDatosDeLaEstacion.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtNombre
        '
        Me.txtNombre.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNombre.Location = New System.Drawing.Point(127, 17)
        Me.txtNombre.MaxLength = 100
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(274, 20)
        Me.txtNombre.TabIndex = 1
        Me.txtNombre.Text = "Respaldo"
        '
        'gpbRespaldo
        '
        Me.gpbRespaldo.Controls.Add(Me.btnUbicacionEnElServidor)
        Me.gpbRespaldo.Controls.Add(Me.txtUbicacionEnElServidor)
        Me.gpbRespaldo.Controls.Add(Me.Label4)
        Me.gpbRespaldo.Controls.Add(Me.Label3)
        Me.gpbRespaldo.Controls.Add(Me.txtNombre)
        Me.gpbRespaldo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gpbRespaldo.Location = New System.Drawing.Point(12, 48)
        Me.gpbRespaldo.Name = "gpbRespaldo"
        Me.gpbRespaldo.Size = New System.Drawing.Size(478, 74)
        Me.gpbRespaldo.TabIndex = 3
        Me.gpbRespaldo.TabStop = False
        Me.gpbRespaldo.Text = "Datos del respaldo en el servidor"
        '
        'btnUbicacionEnElServidor
        '
        Me.btnUbicacionEnElServidor.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnUbicacionEnElServidor.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUbicacionEnElServidor.Location = New System.Drawing.Point(407, 43)
        Me.btnUbicacionEnElServidor.Name = "btnUbicacionEnElServidor"
        Me.btnUbicacionEnElServidor.Size = New System.Drawing.Size(61, 20)
        Me.btnUbicacionEnElServidor.TabIndex = 3
        Me.btnUbicacionEnElServidor.Text = "-  -  -"
        Me.btnUbicacionEnElServidor.UseVisualStyleBackColor = False
        '
        'txtUbicacionEnElServidor
        '
        Me.txtUbicacionEnElServidor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUbicacionEnElServidor.Location = New System.Drawing.Point(127, 43)
        Me.txtUbicacionEnElServidor.Name = "txtUbicacionEnElServidor"
        Me.txtUbicacionEnElServidor.Size = New System.Drawing.Size(274, 20)
        Me.txtUbicacionEnElServidor.TabIndex = 2
        Me.txtUbicacionEnElServidor.Text = "C:\Respaldos"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 46)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(115, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Ubicación del respaldo"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Nombre del respaldo"
        '
        'btnUbicacionLocal2
        '
        Me.btnUbicacionLocal2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnUbicacionLocal2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUbicacionLocal2.Location = New System.Drawing.Point(407, 43)
        Me.btnUbicacionLocal2.Name = "btnUbicacionLocal2"
        Me.btnUbicacionLocal2.Size = New System.Drawing.Size(61, 20)
        Me.btnUbicacionLocal2.TabIndex = 7
        Me.btnUbicacionLocal2.Text = "-  -  -"
        Me.btnUbicacionLocal2.UseVisualStyleBackColor = False
        '
        'txtUbicacionLocal2
        '
        Me.txtUbicacionLocal2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUbicacionLocal2.Location = New System.Drawing.Point(127, 43)
        Me.txtUbicacionLocal2.Name = "txtUbicacionLocal2"
        Me.txtUbicacionLocal2.Size = New System.Drawing.Size(274, 20)
        Me.txtUbicacionLocal2.TabIndex = 6
        '
        'cmbEstacion
        '
        Me.cmbEstacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEstacion.FormattingEnabled = True
        Me.cmbEstacion.Location = New System.Drawing.Point(139, 12)
        Me.cmbEstacion.Name = "cmbEstacion"
        Me.cmbEstacion.Size = New System.Drawing.Size(274, 21)
        Me.cmbEstacion.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(18, 15)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Estación"
        '
        'btnUbicacionLocal1
        '
        Me.btnUbicacionLocal1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnUbicacionLocal1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUbicacionLocal1.Location = New System.Drawing.Point(407, 17)
        Me.btnUbicacionLocal1.Name = "btnUbicacionLocal1"
        Me.btnUbicacionLocal1.Size = New System.Drawing.Size(61, 20)
        Me.btnUbicacionLocal1.TabIndex = 5
        Me.btnUbicacionLocal1.Text = "-  -  -"
        Me.btnUbicacionLocal1.UseVisualStyleBackColor = False
        '
        'txtUbicacionLocal1
        '
        Me.txtUbicacionLocal1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUbicacionLocal1.Location = New System.Drawing.Point(127, 17)
        Me.txtUbicacionLocal1.Name = "txtUbicacionLocal1"
        Me.txtUbicacionLocal1.Size = New System.Drawing.Size(274, 20)
        Me.txtUbicacionLocal1.TabIndex = 4
        Me.txtUbicacionLocal1.Text = "C:\Respaldos"
        '
        'gpbPeriodicidad
        '
        Me.gpbPeriodicidad.Controls.Add(Me.dtpHora)
        Me.gpbPeriodicidad.Controls.Add(Me.Label7)
        Me.gpbPeriodicidad.Controls.Add(Me.btnFechas)
        Me.gpbPeriodicidad.Controls.Add(Me.chkDomingo)
        Me.gpbPeriodicidad.Controls.Add(Me.chkSabado)
        Me.gpbPeriodicidad.Controls.Add(Me.chkViernes)
        Me.gpbPeriodicidad.Controls.Add(Me.chkJueves)
        Me.gpbPeriodicidad.Controls.Add(Me.chkMiercoles)
        Me.gpbPeriodicidad.Controls.Add(Me.chkMartes)
        Me.gpbPeriodicidad.Controls.Add(Me.chkLunes)
        Me.gpbPeriodicidad.Controls.Add(Me.rdbFechas)
        Me.gpbPeriodicidad.Controls.Add(Me.rdbLosDias)
        Me.gpbPeriodicidad.Controls.Add(Me.Label6)
        Me.gpbPeriodicidad.Controls.Add(Me.rdbUnaPorDia)
        Me.gpbPeriodicidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gpbPeriodicidad.Location = New System.Drawing.Point(12, 209)
        Me.gpbPeriodicidad.Name = "gpbPeriodicidad"
        Me.gpbPeriodicidad.Size = New System.Drawing.Size(478, 156)
        Me.gpbPeriodicidad.TabIndex = 4
        Me.gpbPeriodicidad.TabStop = False
        Me.gpbPeriodicidad.Text = "Periodicidad"
        '
        'dtpHora
        '
        Me.dtpHora.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpHora.CustomFormat = "hh:mm tt"
        Me.dtpHora.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpHora.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpHora.Location = New System.Drawing.Point(154, 130)
        Me.dtpHora.Name = "dtpHora"
        Me.dtpHora.ShowUpDown = True
        Me.dtpHora.Size = New System.Drawing.Size(91, 20)
        Me.dtpHora.TabIndex = 19
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(24, 136)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(30, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Hora"
        '
        'btnFechas
        '
        Me.btnFechas.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnFechas.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFechas.Location = New System.Drawing.Point(154, 103)
        Me.btnFechas.Name = "btnFechas"
        Me.btnFechas.Size = New System.Drawing.Size(61, 20)
        Me.btnFechas.TabIndex = 18
        Me.btnFechas.Text = "-  -  -"
        Me.btnFechas.UseVisualStyleBackColor = False
        '
        'chkDomingo
        '
        Me.chkDomingo.AutoSize = True
        Me.chkDomingo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDomingo.Location = New System.Drawing.Point(407, 81)
        Me.chkDomingo.Name = "chkDomingo"
        Me.chkDomingo.Size = New System.Drawing.Size(68, 17)
        Me.chkDomingo.TabIndex = 16
        Me.chkDomingo.Text = "&Domingo"
        Me.chkDomingo.UseVisualStyleBackColor = True
        '
        'chkSabado
        '
        Me.chkSabado.AutoSize = True
        Me.chkSabado.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSabado.Location = New System.Drawing.Point(338, 81)
        Me.chkSabado.Name = "chkSabado"
        Me.chkSabado.Size = New System.Drawing.Size(63, 17)
        Me.chkSabado.TabIndex = 15
        Me.chkSabado.Text = "&Sábado"
        Me.chkSabado.UseVisualStyleBackColor = True
        '
        'chkViernes
        '
        Me.chkViernes.AutoSize = True
        Me.chkViernes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkViernes.Location = New System.Drawing.Point(277, 81)
        Me.chkViernes.Name = "chkViernes"
        Me.chkViernes.Size = New System.Drawing.Size(61, 17)
        Me.chkViernes.TabIndex = 14
        Me.chkViernes.Text = "&Viernes"
        Me.chkViernes.UseVisualStyleBackColor = True
        '
        'chkJueves
        '
        Me.chkJueves.AutoSize = True
        Me.chkJueves.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkJueves.Location = New System.Drawing.Point(211, 81)
        Me.chkJueves.Name = "chkJueves"
        Me.chkJueves.Size = New System.Drawing.Size(60, 17)
        Me.chkJueves.TabIndex = 13
        Me.chkJueves.Text = "&Jueves"
        Me.chkJueves.UseVisualStyleBackColor = True
        '
        'chkMiercoles
        '
        Me.chkMiercoles.AutoSize = True
        Me.chkMiercoles.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMiercoles.Location = New System.Drawing.Point(134, 81)
        Me.chkMiercoles.Name = "chkMiercoles"
        Me.chkMiercoles.Size = New System.Drawing.Size(71, 17)
        Me.chkMiercoles.TabIndex = 12
        Me.chkMiercoles.Text = "M&iercoles"
        Me.chkMiercoles.UseVisualStyleBackColor = True
        '
        'chkMartes
        '
        Me.chkMartes.AutoSize = True
        Me.chkMartes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMartes.Location = New System.Drawing.Point(70, 81)
        Me.chkMartes.Name = "chkMartes"
        Me.chkMartes.Size = New System.Drawing.Size(58, 17)
        Me.chkMartes.TabIndex = 11
        Me.chkMartes.Text = "&Martes"
        Me.chkMartes.UseVisualStyleBackColor = True
        '
        'chkLunes
        '
        Me.chkLunes.AutoSize = True
        Me.chkLunes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLunes.Location = New System.Drawing.Point(9, 81)
        Me.chkLunes.Name = "chkLunes"
        Me.chkLunes.Size = New System.Drawing.Size(55, 17)
        Me.chkLunes.TabIndex = 10
        Me.chkLunes.Text = "&Lunes"
        Me.chkLunes.UseVisualStyleBackColor = True
        '
        'rdbFechas
        '
        Me.rdbFechas.AutoSize = True
        Me.rdbFechas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbFechas.Location = New System.Drawing.Point(9, 104)
        Me.rdbFechas.Name = "rdbFechas"
        Me.rdbFechas.Size = New System.Drawing.Size(139, 17)
        Me.rdbFechas.TabIndex = 17
        Me.rdbFechas.TabStop = True
        Me.rdbFechas.Text = "En las siguientes fechas"
        Me.rdbFechas.UseVisualStyleBackColor = True
        '
        'rdbLosDias
        '
        Me.rdbLosDias.AutoSize = True
        Me.rdbLosDias.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbLosDias.Location = New System.Drawing.Point(9, 58)
        Me.rdbLosDias.Name = "rdbLosDias"
        Me.rdbLosDias.Size = New System.Drawing.Size(66, 17)
        Me.rdbLosDias.TabIndex = 9
        Me.rdbLosDias.TabStop = True
        Me.rdbLosDias.Text = "Los días"
        Me.rdbLosDias.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(102, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Realizar el respaldo:"
        '
        'rdbUnaPorDia
        '
        Me.rdbUnaPorDia.AutoSize = True
        Me.rdbUnaPorDia.Checked = True
        Me.rdbUnaPorDia.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbUnaPorDia.Location = New System.Drawing.Point(9, 35)
        Me.rdbUnaPorDia.Name = "rdbUnaPorDia"
        Me.rdbUnaPorDia.Size = New System.Drawing.Size(95, 17)
        Me.rdbUnaPorDia.TabIndex = 8
        Me.rdbUnaPorDia.TabStop = True
        Me.rdbUnaPorDia.Text = "Una vez al día"
        Me.rdbUnaPorDia.UseVisualStyleBackColor = True
        '
        'cmbCada
        '
        Me.cmbCada.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCada.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCada.FormattingEnabled = True
        Me.cmbCada.Items.AddRange(New Object() {"día(s)", "mes(es)", "año(s)"})
        Me.cmbCada.Location = New System.Drawing.Point(223, 365)
        Me.cmbCada.Name = "cmbCada"
        Me.cmbCada.Size = New System.Drawing.Size(121, 21)
        Me.cmbCada.TabIndex = 11
        Me.cmbCada.Visible = False
        '
        'nudNumero
        '
        Me.nudNumero.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudNumero.Location = New System.Drawing.Point(158, 366)
        Me.nudNumero.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudNumero.Name = "nudNumero"
        Me.nudNumero.Size = New System.Drawing.Size(59, 20)
        Me.nudNumero.TabIndex = 10
        Me.nudNumero.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudNumero.Visible = False
        '
        'rdbCada
        '
        Me.rdbCada.AutoSize = True
        Me.rdbCada.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbCada.Location = New System.Drawing.Point(13, 366)
        Me.rdbCada.Name = "rdbCada"
        Me.rdbCada.Size = New System.Drawing.Size(50, 17)
        Me.rdbCada.TabIndex = 9
        Me.rdbCada.TabStop = True
        Me.rdbCada.Text = "Cada"
        Me.rdbCada.UseVisualStyleBackColor = True
        Me.rdbCada.Visible = False
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.Color.White
        Me.btnSalir.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/salir.jpg")
        Me.btnSalir.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.btnSalir.Location = New System.Drawing.Point(413, 387)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(77, 45)
        Me.btnSalir.TabIndex = 24
        Me.btnSalir.Text = "&S"
        Me.btnSalir.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.btnSalir.UseVisualStyleBackColor = False
        '
        'btnGuardar
        '
        Me.btnGuardar.BackColor = System.Drawing.Color.White
        Me.btnGuardar.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/aceptar.jpg")
        Me.btnGuardar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnGuardar.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGuardar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardar.Location = New System.Drawing.Point(223, 387)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(77, 45)
        Me.btnGuardar.TabIndex = 22
        Me.btnGuardar.Text = "&G"
        Me.btnGuardar.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.btnGuardar.UseVisualStyleBackColor = False
        '
        'gpbDatosDeLaEstacion
        '
        Me.gpbDatosDeLaEstacion.Controls.Add(Me.Label2)
        Me.gpbDatosDeLaEstacion.Controls.Add(Me.Label1)
        Me.gpbDatosDeLaEstacion.Controls.Add(Me.btnUbicacionLocal2)
        Me.gpbDatosDeLaEstacion.Controls.Add(Me.txtUbicacionLocal2)
        Me.gpbDatosDeLaEstacion.Controls.Add(Me.btnUbicacionLocal1)
        Me.gpbDatosDeLaEstacion.Controls.Add(Me.txtUbicacionLocal1)
        Me.gpbDatosDeLaEstacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gpbDatosDeLaEstacion.Location = New System.Drawing.Point(12, 128)
        Me.gpbDatosDeLaEstacion.Name = "gpbDatosDeLaEstacion"
        Me.gpbDatosDeLaEstacion.Size = New System.Drawing.Size(478, 75)
        Me.gpbDatosDeLaEstacion.TabIndex = 20
        Me.gpbDatosDeLaEstacion.TabStop = False
        Me.gpbDatosDeLaEstacion.Text = "Ubicación de la copia del respaldo en la estación de trabajo"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Ubicación 2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Ubicación 1"
        '
        'btnCrearRespaldo
        '
        Me.btnCrearRespaldo.BackColor = System.Drawing.Color.White
        Me.btnCrearRespaldo.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/conexiones.png")
        Me.btnCrearRespaldo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnCrearRespaldo.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCrearRespaldo.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnCrearRespaldo.Location = New System.Drawing.Point(12, 387)
        Me.btnCrearRespaldo.Name = "btnCrearRespaldo"
        Me.btnCrearRespaldo.Size = New System.Drawing.Size(77, 45)
        Me.btnCrearRespaldo.TabIndex = 20
        Me.btnCrearRespaldo.Text = "&R"
        Me.btnCrearRespaldo.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.btnCrearRespaldo.UseVisualStyleBackColor = False
        '
        'btnEliminar
        '
        Me.btnEliminar.BackColor = System.Drawing.Color.White
        Me.btnEliminar.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/eliminar.jpg")
        Me.btnEliminar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnEliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEliminar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEliminar.Location = New System.Drawing.Point(95, 387)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(77, 45)
        Me.btnEliminar.TabIndex = 21
        Me.btnEliminar.Text = "&E"
        Me.btnEliminar.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.btnEliminar.UseVisualStyleBackColor = False
        '
        'btnGuardarYSalir
        '
        Me.btnGuardarYSalir.BackColor = System.Drawing.Color.White
        Me.btnGuardarYSalir.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/oksmall.jpg")
        Me.btnGuardarYSalir.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnGuardarYSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGuardarYSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardarYSalir.Location = New System.Drawing.Point(306, 387)
        Me.btnGuardarYSalir.Name = "btnGuardarYSalir"
        Me.btnGuardarYSalir.Size = New System.Drawing.Size(77, 45)
        Me.btnGuardarYSalir.TabIndex = 23
        Me.btnGuardarYSalir.Text = "&Y"
        Me.btnGuardarYSalir.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.btnGuardarYSalir.UseVisualStyleBackColor = False
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(9, 429)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(80, 24)
        Me.Label8.TabIndex = 28
        Me.Label8.Text = "Respaldo"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(92, 429)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(80, 24)
        Me.Label9.TabIndex = 29
        Me.Label9.Text = "Eliminar"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(220, 429)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(80, 24)
        Me.Label10.TabIndex = 30
        Me.Label10.Text = "Guardar"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(303, 429)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(80, 24)
        Me.Label11.TabIndex = 31
        Me.Label11.Text = "Guardar y salir"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(410, 429)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(80, 24)
        Me.Label12.TabIndex = 32
        Me.Label12.Text = "Salir"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmRespaldo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(498, 462)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.gpbDatosDeLaEstacion)
        Me.Controls.Add(Me.cmbEstacion)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.gpbPeriodicidad)
        Me.Controls.Add(Me.gpbRespaldo)
        Me.Controls.Add(Me.btnCrearRespaldo)
        Me.Controls.Add(Me.btnGuardarYSalir)
        Me.Controls.Add(Me.cmbCada)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.nudNumero)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.rdbCada)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.MaximumSize = New System.Drawing.Size(514, 501)
        Me.MinimumSize = New System.Drawing.Size(514, 501)
        Me.Name = "frmRespaldo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Confirguración de respaldos"
        Me.gpbRespaldo.ResumeLayout(False)
        Me.gpbRespaldo.PerformLayout()
        Me.gpbPeriodicidad.ResumeLayout(False)
        Me.gpbPeriodicidad.PerformLayout()
        CType(Me.nudNumero, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gpbDatosDeLaEstacion.ResumeLayout(False)
        Me.gpbDatosDeLaEstacion.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents gpbRespaldo As System.Windows.Forms.GroupBox
    Friend WithEvents btnUbicacionEnElServidor As System.Windows.Forms.Button
    Friend WithEvents txtUbicacionEnElServidor As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnUbicacionLocal2 As System.Windows.Forms.Button
    Friend WithEvents txtUbicacionLocal2 As System.Windows.Forms.TextBox
    Friend WithEvents btnUbicacionLocal1 As System.Windows.Forms.Button
    Friend WithEvents txtUbicacionLocal1 As System.Windows.Forms.TextBox
    Friend WithEvents cmbEstacion As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents gpbPeriodicidad As System.Windows.Forms.GroupBox
    Friend WithEvents rdbFechas As System.Windows.Forms.RadioButton
    Friend WithEvents rdbLosDias As System.Windows.Forms.RadioButton
    Friend WithEvents rdbCada As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents rdbUnaPorDia As System.Windows.Forms.RadioButton
    Friend WithEvents cmbCada As System.Windows.Forms.ComboBox
    Friend WithEvents nudNumero As System.Windows.Forms.NumericUpDown
    Friend WithEvents dtpHora As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btnFechas As System.Windows.Forms.Button
    Friend WithEvents chkDomingo As System.Windows.Forms.CheckBox
    Friend WithEvents chkSabado As System.Windows.Forms.CheckBox
    Friend WithEvents chkViernes As System.Windows.Forms.CheckBox
    Friend WithEvents chkJueves As System.Windows.Forms.CheckBox
    Friend WithEvents chkMiercoles As System.Windows.Forms.CheckBox
    Friend WithEvents chkMartes As System.Windows.Forms.CheckBox
    Friend WithEvents chkLunes As System.Windows.Forms.CheckBox
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents gpbDatosDeLaEstacion As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCrearRespaldo As System.Windows.Forms.Button
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents btnGuardarYSalir As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label

End Class
