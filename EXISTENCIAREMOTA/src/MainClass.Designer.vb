Partial Class MainClass
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblArticulo As System.Windows.Forms.Label
    Friend WithEvents dgvExistencias As System.Windows.Forms.DataGridView
    Friend WithEvents colTerminal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDescripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colExistencia As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnSalir As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.lblArticulo = New System.Windows.Forms.Label
        Me.dgvExistencias = New System.Windows.Forms.DataGridView
        Me.colTerminal = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colExistencia = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.btnSalir = New System.Windows.Forms.Button
        CType(Me.dgvExistencias, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblArticulo
        '
        Me.lblArticulo.AutoSize = True
        Me.lblArticulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblArticulo.Location = New System.Drawing.Point(12, 9)
        Me.lblArticulo.Name = "lblArticulo"
        Me.lblArticulo.Text = "Artículo:"
        '
        'colTerminal
        '
        Me.colTerminal.HeaderText = "Terminal"
        Me.colTerminal.Name = "colTerminal"
        Me.colTerminal.Width = 120
        '
        'colDescripcion
        '
        Me.colDescripcion.HeaderText = "Descripción"
        Me.colDescripcion.Name = "colDescripcion"
        Me.colDescripcion.Width = 250
        '
        'colExistencia
        '
        Me.colExistencia.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.colExistencia.HeaderText = "Existencia"
        Me.colExistencia.Name = "colExistencia"
        Me.colExistencia.Width = 230
        '
        'dgvExistencias
        '
        Me.dgvExistencias.AllowUserToAddRows = False
        Me.dgvExistencias.AllowUserToDeleteRows = False
        Me.dgvExistencias.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colTerminal, Me.colDescripcion, Me.colExistencia})
        Me.dgvExistencias.Location = New System.Drawing.Point(12, 40)
        Me.dgvExistencias.Name = "dgvExistencias"
        Me.dgvExistencias.ReadOnly = True
        Me.dgvExistencias.RowHeadersVisible = False
        Me.dgvExistencias.Size = New System.Drawing.Size(620, 300)
        Me.dgvExistencias.TabIndex = 0
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.Color.White
        Me.btnSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btnSalir.Location = New System.Drawing.Point(512, 350)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(120, 40)
        Me.btnSalir.TabIndex = 1
        Me.btnSalir.Text = "&Salir"
        Me.btnSalir.UseVisualStyleBackColor = False
        '
        'frmExistenciaRemota
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(644, 400)
        Me.Controls.Add(Me.lblArticulo)
        Me.Controls.Add(Me.dgvExistencias)
        Me.Controls.Add(Me.btnSalir)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExistenciaRemota"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Existencia en terminales"
        CType(Me.dgvExistencias, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
