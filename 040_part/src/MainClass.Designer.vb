Partial Class MainClass
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.lblInicial = New System.Windows.Forms.Label()
        Me.dteInicial = New System.Windows.Forms.DateTimePicker()
        Me.dteFinal = New System.Windows.Forms.DateTimePicker()
        Me.lblFinal = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.btnActualizar = New System.Windows.Forms.Button()
        Me.btnExportar = New System.Windows.Forms.Button()
        Me.Terminal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Estado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FechaConexion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NTicketsServidor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NTicketsTerminal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VentasServidor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VentasTerminal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DiferenciaVentas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NFlujoServidor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NFlujoTerminal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TotalFlujoServidor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TotalFlujoTerminal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DiferenciaFlujo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblInicial
        '
        Me.lblInicial.AutoSize = True
        Me.lblInicial.Location = New System.Drawing.Point(10, 9)
        Me.lblInicial.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblInicial.Name = "lblInicial"
        Me.lblInicial.Size = New System.Drawing.Size(98, 20)
        Me.lblInicial.TabIndex = 0
        Me.lblInicial.Text = "Fecha Inicial"
        '
        'dteInicial
        '
        Me.dteInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dteInicial.Location = New System.Drawing.Point(12, 32)
        Me.dteInicial.Name = "dteInicial"
        Me.dteInicial.Size = New System.Drawing.Size(118, 26)
        Me.dteInicial.TabIndex = 1
        '
        'dteFinal
        '
        Me.dteFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dteFinal.Location = New System.Drawing.Point(136, 32)
        Me.dteFinal.Name = "dteFinal"
        Me.dteFinal.Size = New System.Drawing.Size(118, 26)
        Me.dteFinal.TabIndex = 3
        '
        'lblFinal
        '
        Me.lblFinal.AutoSize = True
        Me.lblFinal.Location = New System.Drawing.Point(134, 9)
        Me.lblFinal.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFinal.Name = "lblFinal"
        Me.lblFinal.Size = New System.Drawing.Size(92, 20)
        Me.lblFinal.TabIndex = 2
        Me.lblFinal.Text = "Fecha Final"
        '
        'DataGridView1
        '
        Me.DataGridView1.ColumnHeadersHeight = 60
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Terminal, Me.Descripcion, Me.Estado, Me.FechaConexion, Me.NTicketsServidor, Me.NTicketsTerminal, Me.VentasServidor, Me.VentasTerminal, Me.DiferenciaVentas, Me.NFlujoServidor, Me.NFlujoTerminal, Me.TotalFlujoServidor, Me.TotalFlujoTerminal, Me.DiferenciaFlujo})
        Me.DataGridView1.Location = New System.Drawing.Point(12, 64)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersWidth = 30
        Me.DataGridView1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DataGridView1.Size = New System.Drawing.Size(984, 365)
        Me.DataGridView1.TabIndex = 4
        Me.DataGridView1.AllowUserToAddRows = False
        '
        'btnActualizar
        '
        Me.btnActualizar.Location = New System.Drawing.Point(260, 12)
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(142, 46)
        Me.btnActualizar.TabIndex = 5
        Me.btnActualizar.Text = "Actualizar"
        Me.btnActualizar.UseVisualStyleBackColor = True
        Me.btnActualizar.BackColor = Color.FromArgb(22, 160, 134)
        Me.btnActualizar.ForeColor = Color.White
        '
        'btnExportar
        '
        Me.btnExportar.Location = New System.Drawing.Point(408, 12)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(142, 46)
        Me.btnExportar.TabIndex = 6
        Me.btnExportar.Text = "Exportar"
        Me.btnExportar.UseVisualStyleBackColor = True
        Me.btnExportar.BackColor = Color.FromArgb(34, 146, 164)
        Me.btnExportar.ForeColor = Color.White
        '
        'Terminal
        '
        Me.Terminal.HeaderText = "Terminal"
        Me.Terminal.Name = "Terminal"
        Me.Terminal.ReadOnly = True
        '
        'Descripcion
        '
        Me.Descripcion.HeaderText = "Descripción"
        Me.Descripcion.Name = "Descripcion"
        Me.Descripcion.ReadOnly = True
        Me.Descripcion.Width = 150
        '
        'Estado
        '
        Me.Estado.HeaderText = "Estado"
        Me.Estado.Name = "Estado"
        Me.Estado.ReadOnly = True
        '
        'FechaConexion
        '
        DataGridViewCellStyle1.Format = "d"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.FechaConexion.DefaultCellStyle = DataGridViewCellStyle1
        Me.FechaConexion.HeaderText = "Fecha"
        Me.FechaConexion.Name = "FechaConexion"
        Me.FechaConexion.ReadOnly = True
        Me.FechaConexion.Width = 150
        '
        'NTicketsServidor
        '
        Me.NTicketsServidor.HeaderText = "No. Tickets Servidor"
        Me.NTicketsServidor.Name = "NTicketsServidor"
        Me.NTicketsServidor.ReadOnly = True
        Me.NTicketsServidor.Width = 130
        '
        'NTicketsTerminal
        '
        Me.NTicketsTerminal.HeaderText = "No. Tickets Terminal"
        Me.NTicketsTerminal.Name = "NTicketsTerminal"
        Me.NTicketsTerminal.ReadOnly = True
        Me.NTicketsTerminal.Width = 130
        '
        'VentasServidor
        '
        DataGridViewCellStyle2.Format = "C2"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.VentasServidor.DefaultCellStyle = DataGridViewCellStyle2
        Me.VentasServidor.HeaderText = "Ventas Servidor"
        Me.VentasServidor.Name = "VentasServidor"
        Me.VentasServidor.ReadOnly = True
        '
        'VentasTerminal
        '
        DataGridViewCellStyle3.Format = "C2"
        DataGridViewCellStyle3.NullValue = Nothing
        Me.VentasTerminal.DefaultCellStyle = DataGridViewCellStyle3
        Me.VentasTerminal.HeaderText = "Ventas Terminal"
        Me.VentasTerminal.Name = "VentasTerminal"
        Me.VentasTerminal.ReadOnly = True
        '
        'DiferenciaVentas
        '
        DataGridViewCellStyle4.Format = "C2"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.DiferenciaVentas.DefaultCellStyle = DataGridViewCellStyle4
        Me.DiferenciaVentas.HeaderText = "Diferencia Ventas"
        Me.DiferenciaVentas.Name = "DiferenciaVentas"
        Me.DiferenciaVentas.ReadOnly = True
        Me.DiferenciaVentas.Width = 110
        '
        'NFlujoServidor
        '
        Me.NFlujoServidor.HeaderText = "No. Flujo Servidor"
        Me.NFlujoServidor.Name = "NFlujoServidor"
        Me.NFlujoServidor.ReadOnly = True
        Me.NFlujoServidor.Width = 110
        '
        'NFlujoTerminal
        '
        Me.NFlujoTerminal.HeaderText = "No. Flujo Terminal"
        Me.NFlujoTerminal.Name = "NFlujoTerminal"
        Me.NFlujoTerminal.ReadOnly = True
        Me.NFlujoTerminal.Width = 110
        '
        'TotalFlujoServidor
        '
        DataGridViewCellStyle5.Format = "C2"
        DataGridViewCellStyle5.NullValue = Nothing
        Me.TotalFlujoServidor.DefaultCellStyle = DataGridViewCellStyle5
        Me.TotalFlujoServidor.HeaderText = "Total Flujo S"
        Me.TotalFlujoServidor.Name = "TotalFlujoServidor"
        Me.TotalFlujoServidor.ReadOnly = True
        '
        'TotalFlujoTerminal
        '
        DataGridViewCellStyle6.Format = "C2"
        DataGridViewCellStyle6.NullValue = Nothing
        Me.TotalFlujoTerminal.DefaultCellStyle = DataGridViewCellStyle6
        Me.TotalFlujoTerminal.HeaderText = "Total Flujo T"
        Me.TotalFlujoTerminal.Name = "TotalFlujoTerminal"
        Me.TotalFlujoTerminal.ReadOnly = True
        '
        'DiferenciaFlujo
        '
        DataGridViewCellStyle7.Format = "C2"
        DataGridViewCellStyle7.NullValue = Nothing
        Me.DiferenciaFlujo.DefaultCellStyle = DataGridViewCellStyle7
        Me.DiferenciaFlujo.HeaderText = "Diferencia Flujo"
        Me.DiferenciaFlujo.Name = "DiferenciaFlujo"
        Me.DiferenciaFlujo.ReadOnly = True
        Me.DiferenciaFlujo.Width = 110
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New System.Drawing.Size(1008, 441)
        Me.MinimumSize = New System.Drawing.Size(850, 350)
        Me.Controls.Add(Me.btnExportar)
        Me.Controls.Add(Me.btnActualizar)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.dteFinal)
        Me.Controls.Add(Me.lblFinal)
        Me.Controls.Add(Me.dteInicial)
        Me.Controls.Add(Me.lblInicial)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "Form1"
        Me.Text = "Monitor Terminales"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInicial As System.Windows.Forms.Label
    Friend WithEvents dteInicial As System.Windows.Forms.DateTimePicker
    Friend WithEvents dteFinal As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblFinal As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents btnActualizar As System.Windows.Forms.Button
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents Terminal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Descripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Estado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FechaConexion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NTicketsServidor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NTicketsTerminal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VentasServidor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VentasTerminal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DiferenciaVentas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NFlujoServidor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NFlujoTerminal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TotalFlujoServidor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TotalFlujoTerminal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DiferenciaFlujo As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
