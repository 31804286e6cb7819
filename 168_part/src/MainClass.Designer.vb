Partial Class MainClass
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.dtpHora = New System.Windows.Forms.DateTimePicker()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkDomingo = New System.Windows.Forms.CheckBox()
        Me.chkSabado = New System.Windows.Forms.CheckBox()
        Me.chkViernes = New System.Windows.Forms.CheckBox()
        Me.chkJueves = New System.Windows.Forms.CheckBox()
        Me.chkMiercoles = New System.Windows.Forms.CheckBox()
        Me.chkMartes = New System.Windows.Forms.CheckBox()
        Me.chkLunes = New System.Windows.Forms.CheckBox()
        Me.rdbLosDias = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.rdbUnaPorDia = New System.Windows.Forms.RadioButton()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.btnSeleccionarRuta = New System.Windows.Forms.Button()
        Me.txtRutaDestino = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'dtpHora
        '
        Me.dtpHora.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpHora.CustomFormat = "hh:mm tt"
        Me.dtpHora.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpHora.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpHora.Location = New System.Drawing.Point(137, 182)
        Me.dtpHora.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.dtpHora.Name = "dtpHora"
        Me.dtpHora.ShowUpDown = True
        Me.dtpHora.Size = New System.Drawing.Size(149, 26)
        Me.dtpHora.TabIndex = 19
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(31, 189)
        Me.Label7.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(46, 19)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Hora"
        '
        'chkDomingo
        '
        Me.chkDomingo.AutoSize = True
        Me.chkDomingo.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDomingo.Location = New System.Drawing.Point(35, 156)
        Me.chkDomingo.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.chkDomingo.Name = "chkDomingo"
        Me.chkDomingo.Size = New System.Drawing.Size(98, 23)
        Me.chkDomingo.TabIndex = 16
        Me.chkDomingo.Text = "&Domingo"
        Me.chkDomingo.UseVisualStyleBackColor = True
        '
        'chkSabado
        '
        Me.chkSabado.AutoSize = True
        Me.chkSabado.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSabado.Location = New System.Drawing.Point(250, 127)
        Me.chkSabado.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.chkSabado.Name = "chkSabado"
        Me.chkSabado.Size = New System.Drawing.Size(87, 23)
        Me.chkSabado.TabIndex = 15
        Me.chkSabado.Text = "&Sábado"
        Me.chkSabado.UseVisualStyleBackColor = True
        '
        'chkViernes
        '
        Me.chkViernes.AutoSize = True
        Me.chkViernes.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkViernes.Location = New System.Drawing.Point(137, 127)
        Me.chkViernes.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.chkViernes.Name = "chkViernes"
        Me.chkViernes.Size = New System.Drawing.Size(86, 23)
        Me.chkViernes.TabIndex = 14
        Me.chkViernes.Text = "&Viernes"
        Me.chkViernes.UseVisualStyleBackColor = True
        '
        'chkJueves
        '
        Me.chkJueves.AutoSize = True
        Me.chkJueves.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkJueves.Location = New System.Drawing.Point(35, 125)
        Me.chkJueves.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.chkJueves.Name = "chkJueves"
        Me.chkJueves.Size = New System.Drawing.Size(83, 23)
        Me.chkJueves.TabIndex = 13
        Me.chkJueves.Text = "&Jueves"
        Me.chkJueves.UseVisualStyleBackColor = True
        '
        'chkMiercoles
        '
        Me.chkMiercoles.AutoSize = True
        Me.chkMiercoles.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMiercoles.Location = New System.Drawing.Point(250, 96)
        Me.chkMiercoles.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.chkMiercoles.Name = "chkMiercoles"
        Me.chkMiercoles.Size = New System.Drawing.Size(101, 23)
        Me.chkMiercoles.TabIndex = 12
        Me.chkMiercoles.Text = "M&iércoles"
        Me.chkMiercoles.UseVisualStyleBackColor = True
        '
        'chkMartes
        '
        Me.chkMartes.AutoSize = True
        Me.chkMartes.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMartes.Location = New System.Drawing.Point(137, 96)
        Me.chkMartes.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.chkMartes.Name = "chkMartes"
        Me.chkMartes.Size = New System.Drawing.Size(79, 23)
        Me.chkMartes.TabIndex = 11
        Me.chkMartes.Text = "&Martes"
        Me.chkMartes.UseVisualStyleBackColor = True
        '
        'chkLunes
        '
        Me.chkLunes.AutoSize = True
        Me.chkLunes.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLunes.Location = New System.Drawing.Point(35, 94)
        Me.chkLunes.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.chkLunes.Name = "chkLunes"
        Me.chkLunes.Size = New System.Drawing.Size(76, 23)
        Me.chkLunes.TabIndex = 10
        Me.chkLunes.Text = "&Lunes"
        Me.chkLunes.UseVisualStyleBackColor = True
        '
        'rdbLosDias
        '
        Me.rdbLosDias.AutoSize = True
        Me.rdbLosDias.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbLosDias.Location = New System.Drawing.Point(35, 63)
        Me.rdbLosDias.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.rdbLosDias.Name = "rdbLosDias"
        Me.rdbLosDias.Size = New System.Drawing.Size(92, 23)
        Me.rdbLosDias.TabIndex = 9
        Me.rdbLosDias.TabStop = True
        Me.rdbLosDias.Text = "Los días"
        Me.rdbLosDias.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(14, 9)
        Me.Label6.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(143, 19)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Tipo de respaldo:"
        '
        'rdbUnaPorDia
        '
        Me.rdbUnaPorDia.AutoSize = True
        Me.rdbUnaPorDia.Checked = True
        Me.rdbUnaPorDia.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbUnaPorDia.Location = New System.Drawing.Point(35, 32)
        Me.rdbUnaPorDia.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.rdbUnaPorDia.Name = "rdbUnaPorDia"
        Me.rdbUnaPorDia.Size = New System.Drawing.Size(133, 23)
        Me.rdbUnaPorDia.TabIndex = 8
        Me.rdbUnaPorDia.TabStop = True
        Me.rdbUnaPorDia.Text = "Una vez al día"
        Me.rdbUnaPorDia.UseVisualStyleBackColor = True
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(85, Byte), Integer))
        Me.btnSalir.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnSalir.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.btnSalir.Location = New System.Drawing.Point(146, 253)
        Me.btnSalir.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(100, 60)
        Me.btnSalir.TabIndex = 24
        Me.btnSalir.Text = "&Salir"
        Me.btnSalir.UseVisualStyleBackColor = False
        '
        'btnGuardar
        '
        Me.btnGuardar.BackColor = System.Drawing.Color.FromArgb(CType(CType(22, Byte), Integer), CType(CType(160, Byte), Integer), CType(CType(134, Byte), Integer))
        Me.btnGuardar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnGuardar.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGuardar.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnGuardar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardar.Location = New System.Drawing.Point(18, 253)
        Me.btnGuardar.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(100, 60)
        Me.btnGuardar.TabIndex = 22
        Me.btnGuardar.Text = "&Guardar"
        Me.btnGuardar.UseVisualStyleBackColor = False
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
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(14, 317)
        Me.Label12.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(368, 35)
        Me.Label12.TabIndex = 32
        Me.Label12.Text = "Nota: Recuerde usarse en el servidor donde se encuentra la base de datos"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(123, Byte), Integer), CType(CType(191, Byte), Integer))
        Me.Button1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Button1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Button1.Location = New System.Drawing.Point(270, 253)
        Me.Button1.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 60)
        Me.Button1.TabIndex = 34
        Me.Button1.Text = "&Respaldo"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'btnSeleccionarRuta
        '
        Me.btnSeleccionarRuta.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.btnSeleccionarRuta.Location = New System.Drawing.Point(18, 222)
        Me.btnSeleccionarRuta.Name = "btnSeleccionarRuta"
        Me.btnSeleccionarRuta.Size = New System.Drawing.Size(68, 26)
        Me.btnSeleccionarRuta.TabIndex = 35
        Me.btnSeleccionarRuta.Text = "Ruta"
        Me.btnSeleccionarRuta.UseVisualStyleBackColor = False
        '
        'txtRutaDestino
        '
        Me.txtRutaDestino.Location = New System.Drawing.Point(92, 222)
        Me.txtRutaDestino.Name = "txtRutaDestino"
        Me.txtRutaDestino.Size = New System.Drawing.Size(278, 26)
        Me.txtRutaDestino.TabIndex = 36
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClientSize = New System.Drawing.Size(384, 361)
        Me.Controls.Add(Me.txtRutaDestino)
        Me.Controls.Add(Me.btnSeleccionarRuta)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.dtpHora)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.chkDomingo)
        Me.Controls.Add(Me.chkSabado)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.chkViernes)
        Me.Controls.Add(Me.chkJueves)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.chkMiercoles)
        Me.Controls.Add(Me.rdbUnaPorDia)
        Me.Controls.Add(Me.chkMartes)
        Me.Controls.Add(Me.rdbLosDias)
        Me.Controls.Add(Me.chkLunes)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.MinimumSize = New System.Drawing.Size(400, 400)
        Me.Name = "respaldos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Confirguración de respaldos"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rdbLosDias As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents rdbUnaPorDia As System.Windows.Forms.RadioButton
    Friend WithEvents dtpHora As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkDomingo As System.Windows.Forms.CheckBox
    Friend WithEvents chkSabado As System.Windows.Forms.CheckBox
    Friend WithEvents chkViernes As System.Windows.Forms.CheckBox
    Friend WithEvents chkJueves As System.Windows.Forms.CheckBox
    Friend WithEvents chkMiercoles As System.Windows.Forms.CheckBox
    Friend WithEvents chkMartes As System.Windows.Forms.CheckBox
    Friend WithEvents chkLunes As System.Windows.Forms.CheckBox
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnSeleccionarRuta As System.Windows.Forms.Button
    Friend WithEvents txtRutaDestino As System.Windows.Forms.TextBox

End Class
