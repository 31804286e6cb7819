Partial Class MainClass
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtProveedor As System.Windows.Forms.TextBox
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents btnSemanal As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnOtro As System.Windows.Forms.Button
    Friend WithEvents txtNota As System.Windows.Forms.TextBox
    Friend WithEvents btnInforme As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtProveedor = New System.Windows.Forms.TextBox()
        Me.txtNombre = New System.Windows.Forms.TextBox()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.btnSemanal = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnOtro = New System.Windows.Forms.Button()
        Me.txtNota = New System.Windows.Forms.TextBox()
        Me.btnInforme = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Proveedor"
        '
        'txtProveedor
        '
        Me.txtProveedor.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProveedor.Location = New System.Drawing.Point(108, 11)
        Me.txtProveedor.Name = "txtProveedor"
        Me.txtProveedor.Size = New System.Drawing.Size(154, 26)
        Me.txtProveedor.TabIndex = 1
        '
        'txtNombre
        '
        Me.txtNombre.ReadOnly = True
        Me.txtNombre.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNombre.Location = New System.Drawing.Point(300, 12)
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(323, 26)
        Me.txtNombre.TabIndex = 0
        Me.txtNombre.TabStop = False
        '
        'btnBuscar
        '
        Me.btnBuscar.BackColor = System.Drawing.Color.Yellow
        Me.btnBuscar.BackgroundImage = Global.System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/buscar.jpg")
        Me.btnBuscar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBuscar.Location = New System.Drawing.Point(268, 11)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(26, 26)
        Me.btnBuscar.TabIndex = 2
        Me.btnBuscar.UseVisualStyleBackColor = False
        '
        'btnSemanal
        '
        Me.btnSemanal.BackColor = System.Drawing.Color.White
        Me.btnSemanal.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSemanal.Image = Global.System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/semanal.jpg")
        Me.btnSemanal.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSemanal.Location = New System.Drawing.Point(16, 150)
        Me.btnSemanal.Name = "btnSemanal"
        Me.btnSemanal.Size = New System.Drawing.Size(144, 92)
        Me.btnSemanal.TabIndex = 4
        Me.btnSemanal.Text = "&Semanal"
        Me.btnSemanal.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnSemanal.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 101)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(178, 20)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Periodicidad de visita"
        '
        'btnOtro
        '
        Me.btnOtro.BackColor = System.Drawing.Color.White
        Me.btnOtro.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOtro.Image = Global.System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/quincenal.jpg")
        Me.btnOtro.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnOtro.Location = New System.Drawing.Point(166, 150)
        Me.btnOtro.Name = "btnOtro"
        Me.btnOtro.Size = New System.Drawing.Size(144, 92)
        Me.btnOtro.TabIndex = 5
        Me.btnOtro.Text = "&Otro"
        Me.btnOtro.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnOtro.UseVisualStyleBackColor = False
        '
        'txtNota
        '
        Me.txtNota.ReadOnly = True
        Me.txtNota.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNota.Location = New System.Drawing.Point(16, 43)
        Me.txtNota.Multiline = True
        Me.txtNota.Name = "txtNota"
        Me.txtNota.Size = New System.Drawing.Size(607, 46)
        Me.txtNota.TabIndex = 3
        Me.txtNota.TabStop = False
        '
        'btnInforme
        '
        Me.btnInforme.BackColor = System.Drawing.Color.White
        Me.btnInforme.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInforme.Image = Global.System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/informe.jpg")
        Me.btnInforme.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnInforme.Location = New System.Drawing.Point(316, 150)
        Me.btnInforme.Name = "btnInforme"
        Me.btnInforme.Size = New System.Drawing.Size(144, 92)
        Me.btnInforme.TabIndex = 7
        Me.btnInforme.Text = "&Informe"
        Me.btnInforme.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnInforme.UseVisualStyleBackColor = False
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.Color.White
        Me.btnSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = Global.System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/cancelar.jpg")
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSalir.Location = New System.Drawing.Point(479, 150)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(144, 92)
        Me.btnSalir.TabIndex = 8
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnSalir.UseVisualStyleBackColor = False
        '
        'frmRolProveedor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(641, 267)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.btnInforme)
        Me.Controls.Add(Me.txtNota)
        Me.Controls.Add(Me.btnOtro)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnSemanal)
        Me.Controls.Add(Me.btnBuscar)
        Me.Controls.Add(Me.txtNombre)
        Me.Controls.Add(Me.txtProveedor)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(657, 306)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(657, 306)
        Me.Name = "frmRolProveedor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Rol del proveedor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
