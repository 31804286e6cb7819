Partial Class MainClass
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'Windows Form Designer requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Form.  
    'No lo modifique utilizando el editor de código.
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle4 = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgvDatos = New System.Windows.Forms.DataGridView()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dtpFechaInicial = New System.Windows.Forms.DateTimePicker()
        Me.Id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Operacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Clave = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Proveedor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Hora = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MontoEstimado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MontoCompra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Visita = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtProveedorInicial = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtProveedorFinal = New System.Windows.Forms.TextBox()
        Me.chkTodosProveedores = New System.Windows.Forms.CheckBox()
        Me.btnBuscarIni = New System.Windows.Forms.Button()
        Me.btnBuscarFin = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpFechaFinal = New System.Windows.Forms.DateTimePicker()
        Me.chkTodasLasFechas = New System.Windows.Forms.CheckBox()
        Me.lblRegistros = New System.Windows.Forms.Label()
        CType(Me.dgvDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvDatos
        '
        Me.dgvDatos.AllowUserToAddRows = False
        Me.dgvDatos.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.Khaki
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black
        Me.dgvDatos.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvDatos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvDatos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvDatos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDatos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Id, Me.Operacion, Me.Clave, Me.Proveedor, Me.Hora, Me.MontoEstimado, Me.MontoCompra, Me.Visita})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvDatos.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgvDatos.Location = New System.Drawing.Point(1, 60)
        Me.dgvDatos.Name = "dgvDatos"
        ' Rows as tall as their font needs: Mono draws no text in a cell shorter than that.
        Me.dgvDatos.RowTemplate.Height = 28
        Me.dgvDatos.Size = New System.Drawing.Size(910, 323)
        Me.dgvDatos.TabIndex = 0
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.Color.White
        Me.btnSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/cancelar.jpg")
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSalir.Location = New System.Drawing.Point(497, 393)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(144, 92)
        Me.btnSalir.TabIndex = 9
        Me.btnSalir.Text = "&Salir"
        Me.btnSalir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnSalir.UseVisualStyleBackColor = False
        '
        'btnAceptar
        '
        Me.btnAceptar.BackColor = System.Drawing.Color.White
        Me.btnAceptar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/aceptar.jpg")
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnAceptar.Location = New System.Drawing.Point(257, 393)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(144, 92)
        Me.btnAceptar.TabIndex = 10
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(214, 16)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Visita de proveedores del día"
        '
        'dtpFechaInicial
        '
        Me.dtpFechaInicial.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaInicial.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaInicial.Location = New System.Drawing.Point(210, 4)
        Me.dtpFechaInicial.Name = "dtpFechaInicial"
        Me.dtpFechaInicial.Size = New System.Drawing.Size(250, 22)
        Me.dtpFechaInicial.TabIndex = 12
        '
        'Id
        '
        Me.Id.HeaderText = "Id"
        Me.Id.Name = "Id"
        Me.Id.ReadOnly = True
        Me.Id.Width = 50
        '
        'Operacion
        '
        Me.Operacion.HeaderText = "Operacion"
        Me.Operacion.Name = "Operacion"
        Me.Operacion.ReadOnly = True
        Me.Operacion.Visible = False
        '
        'Clave
        '
        Me.Clave.HeaderText = "Clave"
        Me.Clave.Name = "Clave"
        Me.Clave.ReadOnly = True
        Me.Clave.Visible = False
        '
        'Proveedor
        '
        Me.Proveedor.HeaderText = "Proveedor"
        Me.Proveedor.Name = "Proveedor"
        Me.Proveedor.ReadOnly = True
        Me.Proveedor.Width = 400
        '
        'Hora
        '
        Me.Hora.HeaderText = "Hora"
        Me.Hora.Name = "Hora"
        Me.Hora.ReadOnly = False
        '
        'MontoEstimado
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.MontoEstimado.DefaultCellStyle = DataGridViewCellStyle4
        Me.MontoEstimado.HeaderText = "Monto estimado"
        Me.MontoEstimado.Name = "MontoEstimado"
        '
        'MontoCompra
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.MontoCompra.DefaultCellStyle = DataGridViewCellStyle4
        Me.MontoCompra.HeaderText = "Monto compra"
        Me.MontoCompra.Name = "MontoCompra"
        '
        'Visita
        '
        Me.Visita.HeaderText = "Ya visitó el negocio"
        Me.Visita.Name = "Visita"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 35)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(108, 16)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Del proveedor"
        '
        'txtProveedorInicial
        '
        Me.txtProveedorInicial.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProveedorInicial.Location = New System.Drawing.Point(126, 32)
        Me.txtProveedorInicial.Name = "txtProveedorInicial"
        Me.txtProveedorInicial.Size = New System.Drawing.Size(201, 22)
        Me.txtProveedorInicial.TabIndex = 18
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(366, 33)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(21, 16)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "al"
        '
        'txtProveedorFinal
        '
        Me.txtProveedorFinal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProveedorFinal.Location = New System.Drawing.Point(393, 32)
        Me.txtProveedorFinal.Name = "txtProveedorFinal"
        Me.txtProveedorFinal.Size = New System.Drawing.Size(201, 22)
        Me.txtProveedorFinal.TabIndex = 20
        '
        'chkTodosProveedores
        '
        Me.chkTodosProveedores.AutoSize = True
        Me.chkTodosProveedores.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTodosProveedores.Location = New System.Drawing.Point(652, 31)
        Me.chkTodosProveedores.Name = "chkTodosProveedores"
        Me.chkTodosProveedores.Size = New System.Drawing.Size(131, 20)
        Me.chkTodosProveedores.TabIndex = 21
        Me.chkTodosProveedores.Text = "Todos los proveedores"
        Me.chkTodosProveedores.UseVisualStyleBackColor = True
        '
        'btnBuscarIni
        '
        Me.btnBuscarIni.BackColor = System.Drawing.Color.Yellow
        Me.btnBuscarIni.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/buscar.jpg")
        Me.btnBuscarIni.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBuscarIni.Location = New System.Drawing.Point(333, 31)
        Me.btnBuscarIni.Name = "btnBuscarIni"
        Me.btnBuscarIni.Size = New System.Drawing.Size(26, 23)
        Me.btnBuscarIni.TabIndex = 22
        Me.btnBuscarIni.UseVisualStyleBackColor = False
        '
        'btnBuscarFin
        '
        Me.btnBuscarFin.BackColor = System.Drawing.Color.Yellow
        Me.btnBuscarFin.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/buscar.jpg")
        Me.btnBuscarFin.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBuscarFin.Location = New System.Drawing.Point(600, 31)
        Me.btnBuscarFin.Name = "btnBuscarFin"
        Me.btnBuscarFin.Size = New System.Drawing.Size(26, 23)
        Me.btnBuscarFin.TabIndex = 23
        Me.btnBuscarFin.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(470, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(21, 16)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "al"
        '
        'dtpFechaFinal
        '
        Me.dtpFechaFinal.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaFinal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaFinal.Location = New System.Drawing.Point(500, 5)
        Me.dtpFechaFinal.Name = "dtpFechaFinal"
        Me.dtpFechaFinal.Size = New System.Drawing.Size(250, 22)
        Me.dtpFechaFinal.TabIndex = 14
        '
        'chkTodasLasFechas
        '
        Me.chkTodasLasFechas.AutoSize = True
        Me.chkTodasLasFechas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTodasLasFechas.Location = New System.Drawing.Point(764, 6)
        Me.chkTodasLasFechas.Name = "chkTodasLasFechas"
        Me.chkTodasLasFechas.Size = New System.Drawing.Size(131, 20)
        Me.chkTodasLasFechas.TabIndex = 15
        Me.chkTodasLasFechas.Text = "Todas las fechas"
        Me.chkTodasLasFechas.UseVisualStyleBackColor = True
        '
        'lblRegistros
        '
        Me.lblRegistros.AutoSize = True
        Me.lblRegistros.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegistros.Location = New System.Drawing.Point(12, 386)
        Me.lblRegistros.Name = "lblRegistros"
        Me.lblRegistros.Size = New System.Drawing.Size(131, 16)
        Me.lblRegistros.TabIndex = 16
        Me.lblRegistros.Text = "Total de registros"
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(898, 493)
        Me.Controls.Add(Me.btnBuscarFin)
        Me.Controls.Add(Me.btnBuscarIni)
        Me.Controls.Add(Me.chkTodosProveedores)
        Me.Controls.Add(Me.txtProveedorFinal)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtProveedorInicial)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblRegistros)
        Me.Controls.Add(Me.chkTodasLasFechas)
        Me.Controls.Add(Me.dtpFechaFinal)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dtpFechaInicial)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.dgvDatos)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(918, 532)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(918, 532)
        Me.Name = "frmVisitaDeProveedores"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Visita de proveedores"
        CType(Me.dgvDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvDatos As System.Windows.Forms.DataGridView
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaInicial As System.Windows.Forms.DateTimePicker
    Friend WithEvents Id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Operacion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Clave As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Proveedor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Hora As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MontoEstimado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MontoCompra As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Visita As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtProveedorInicial As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtProveedorFinal As System.Windows.Forms.TextBox
    Friend WithEvents chkTodosProveedores As System.Windows.Forms.CheckBox
    Friend WithEvents btnBuscarIni As System.Windows.Forms.Button
    Friend WithEvents btnBuscarFin As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaFinal As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkTodasLasFechas As System.Windows.Forms.CheckBox
    Friend WithEvents lblRegistros As System.Windows.Forms.Label

End Class
