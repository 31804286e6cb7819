Partial Class MainClass
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtNombre1 As System.Windows.Forms.TextBox
    Friend WithEvents btnBuscar1 As System.Windows.Forms.Button
    Friend WithEvents txtUsuario1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtNombre2 As System.Windows.Forms.TextBox
    Friend WithEvents btnBuscar2 As System.Windows.Forms.Button
    Friend WithEvents txtUsuario2 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents chkDerechosBarra As System.Windows.Forms.CheckBox
    Friend WithEvents chkDerechosBM As System.Windows.Forms.CheckBox
    Friend WithEvents chkDerechosVentas As System.Windows.Forms.CheckBox
    Friend WithEvents chkDerechosReportes As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    Private Sub InitializeComponent()
        Me.txtNombre1 = New System.Windows.Forms.TextBox
        Me.btnBuscar1 = New System.Windows.Forms.Button
        Me.txtUsuario1 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtNombre2 = New System.Windows.Forms.TextBox
        Me.btnBuscar2 = New System.Windows.Forms.Button
        Me.txtUsuario2 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnSalir = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.chkDerechosBarra = New System.Windows.Forms.CheckBox
        Me.chkDerechosBM = New System.Windows.Forms.CheckBox
        Me.chkDerechosVentas = New System.Windows.Forms.CheckBox
        Me.chkDerechosReportes = New System.Windows.Forms.CheckBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'txtNombre1
        '
        Me.txtNombre1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNombre1.Location = New System.Drawing.Point(521, 11)
        Me.txtNombre1.Name = "txtNombre1"
        Me.txtNombre1.ReadOnly = True
        Me.txtNombre1.Size = New System.Drawing.Size(395, 26)
        Me.txtNombre1.TabIndex = 35
        '
        'btnBuscar1
        '
        Me.btnBuscar1.BackColor = System.Drawing.Color.Yellow
        Me.btnBuscar1.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/buscar.jpg")
        Me.btnBuscar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBuscar1.Location = New System.Drawing.Point(489, 11)
        Me.btnBuscar1.Name = "btnBuscar1"
        Me.btnBuscar1.Size = New System.Drawing.Size(26, 26)
        Me.btnBuscar1.TabIndex = 1
        Me.btnBuscar1.UseVisualStyleBackColor = False
        '
        'txtUsuario1
        '
        Me.txtUsuario1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtUsuario1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUsuario1.Location = New System.Drawing.Point(333, 11)
        Me.txtUsuario1.Name = "txtUsuario1"
        Me.txtUsuario1.Size = New System.Drawing.Size(150, 26)
        Me.txtUsuario1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(225, 16)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "Usuario dueño de los derechos"
        '
        'txtNombre2
        '
        Me.txtNombre2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNombre2.Location = New System.Drawing.Point(521, 52)
        Me.txtNombre2.Name = "txtNombre2"
        Me.txtNombre2.ReadOnly = True
        Me.txtNombre2.Size = New System.Drawing.Size(395, 26)
        Me.txtNombre2.TabIndex = 39
        '
        'btnBuscar2
        '
        Me.btnBuscar2.BackColor = System.Drawing.Color.Yellow
        Me.btnBuscar2.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/buscar.jpg")
        Me.btnBuscar2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBuscar2.Location = New System.Drawing.Point(489, 52)
        Me.btnBuscar2.Name = "btnBuscar2"
        Me.btnBuscar2.Size = New System.Drawing.Size(26, 26)
        Me.btnBuscar2.TabIndex = 3
        Me.btnBuscar2.UseVisualStyleBackColor = False
        '
        'txtUsuario2
        '
        Me.txtUsuario2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtUsuario2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUsuario2.Location = New System.Drawing.Point(333, 52)
        Me.txtUsuario2.Name = "txtUsuario2"
        Me.txtUsuario2.Size = New System.Drawing.Size(150, 26)
        Me.txtUsuario2.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(4, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(314, 16)
        Me.Label2.TabIndex = 36
        Me.Label2.Text = "Usuario al que se le asignaran los derechos"
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.Color.White
        Me.btnSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/cancelar.jpg")
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSalir.Location = New System.Drawing.Point(557, 227)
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
        Me.btnAceptar.Location = New System.Drawing.Point(213, 227)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(144, 92)
        Me.btnAceptar.TabIndex = 8
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'chkDerechosBarra
        '
        Me.chkDerechosBarra.AutoSize = True
        Me.chkDerechosBarra.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDerechosBarra.Location = New System.Drawing.Point(333, 99)
        Me.chkDerechosBarra.Name = "chkDerechosBarra"
        Me.chkDerechosBarra.Size = New System.Drawing.Size(243, 20)
        Me.chkDerechosBarra.TabIndex = 4
        Me.chkDerechosBarra.Text = "Derechos en la barra de tareas"
        Me.chkDerechosBarra.UseVisualStyleBackColor = True
        '
        'chkDerechosBM
        '
        Me.chkDerechosBM.AutoSize = True
        Me.chkDerechosBM.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDerechosBM.Location = New System.Drawing.Point(333, 125)
        Me.chkDerechosBM.Name = "chkDerechosBM"
        Me.chkDerechosBM.Size = New System.Drawing.Size(252, 20)
        Me.chkDerechosBM.TabIndex = 5
        Me.chkDerechosBM.Text = "Derechos del Business Manager"
        Me.chkDerechosBM.UseVisualStyleBackColor = True
        '
        'chkDerechosVentas
        '
        Me.chkDerechosVentas.AutoSize = True
        Me.chkDerechosVentas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDerechosVentas.Location = New System.Drawing.Point(333, 151)
        Me.chkDerechosVentas.Name = "chkDerechosVentas"
        Me.chkDerechosVentas.Size = New System.Drawing.Size(166, 20)
        Me.chkDerechosVentas.TabIndex = 6
        Me.chkDerechosVentas.Text = "Derechos de ventas"
        Me.chkDerechosVentas.UseVisualStyleBackColor = True
        '
        'chkDerechosReportes
        '
        Me.chkDerechosReportes.AutoSize = True
        Me.chkDerechosReportes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDerechosReportes.Location = New System.Drawing.Point(333, 177)
        Me.chkDerechosReportes.Name = "chkDerechosReportes"
        Me.chkDerechosReportes.Size = New System.Drawing.Size(188, 20)
        Me.chkDerechosReportes.TabIndex = 7
        Me.chkDerechosReportes.Text = "Asignación de reportes"
        Me.chkDerechosReportes.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/proveedores.jpg")
        Me.PictureBox1.Location = New System.Drawing.Point(47, 99)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(129, 98)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 40
        Me.PictureBox1.TabStop = False
        '
        'frmCopiarDerechos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(929, 346)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.chkDerechosReportes)
        Me.Controls.Add(Me.chkDerechosVentas)
        Me.Controls.Add(Me.chkDerechosBM)
        Me.Controls.Add(Me.chkDerechosBarra)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.txtNombre2)
        Me.Controls.Add(Me.btnBuscar2)
        Me.Controls.Add(Me.txtUsuario2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtNombre1)
        Me.Controls.Add(Me.btnBuscar1)
        Me.Controls.Add(Me.txtUsuario1)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCopiarDerechos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Copiar derechos"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
