Partial Class MainClass
    Inherits System.Windows.Forms.Form

    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnAgregar As System.Windows.Forms.Button
    Friend WithEvents lstFechas As System.Windows.Forms.ListBox
    Friend WithEvents btnQuitar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker
        Me.btnAgregar = New System.Windows.Forms.Button
        Me.lstFechas = New System.Windows.Forms.ListBox
        Me.btnQuitar = New System.Windows.Forms.Button
        Me.btnSalir = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'dtpFecha
        '
        Me.dtpFecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpFecha.Location = New System.Drawing.Point(12, 12)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(236, 26)
        Me.dtpFecha.TabIndex = 0
        '
        'btnAgregar
        '
        Me.btnAgregar.BackColor = System.Drawing.Color.White
        Me.btnAgregar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btnAgregar.Location = New System.Drawing.Point(12, 48)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(236, 40)
        Me.btnAgregar.TabIndex = 1
        Me.btnAgregar.Text = "Agregar fecha"
        Me.btnAgregar.UseVisualStyleBackColor = False
        '
        'lstFechas
        '
        Me.lstFechas.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.lstFechas.FormatString = "d"
        Me.lstFechas.FormattingEnabled = True
        Me.lstFechas.Location = New System.Drawing.Point(12, 98)
        Me.lstFechas.Name = "lstFechas"
        Me.lstFechas.Size = New System.Drawing.Size(236, 180)
        Me.lstFechas.TabIndex = 2
        '
        'btnQuitar
        '
        Me.btnQuitar.BackColor = System.Drawing.Color.White
        Me.btnQuitar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btnQuitar.Location = New System.Drawing.Point(12, 288)
        Me.btnQuitar.Name = "btnQuitar"
        Me.btnQuitar.Size = New System.Drawing.Size(112, 40)
        Me.btnQuitar.TabIndex = 3
        Me.btnQuitar.Text = "Quitar"
        Me.btnQuitar.UseVisualStyleBackColor = False
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.Color.White
        Me.btnSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btnSalir.Location = New System.Drawing.Point(136, 288)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(112, 40)
        Me.btnSalir.TabIndex = 4
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.UseVisualStyleBackColor = False
        '
        'frmRespaldoCalendario
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(260, 340)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.btnQuitar)
        Me.Controls.Add(Me.lstFechas)
        Me.Controls.Add(Me.btnAgregar)
        Me.Controls.Add(Me.dtpFecha)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRespaldoCalendario"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fechas de respaldo"
        Me.ResumeLayout(False)
    End Sub
End Class
