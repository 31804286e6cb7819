Partial Class MainClass
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescripcionOpcion As System.Windows.Forms.TextBox
    Friend WithEvents txtBarra As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnBuscarBarra As System.Windows.Forms.Button
    Friend WithEvents txtDescripcionBarra As System.Windows.Forms.TextBox
    Friend WithEvents btnBuscarOpcion As System.Windows.Forms.Button
    Friend WithEvents txtOpcion As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtImagen As System.Windows.Forms.TextBox
    Friend WithEvents btnImagen As System.Windows.Forms.Button
    Friend WithEvents chkActiva As System.Windows.Forms.CheckBox
    Friend WithEvents chkModal As System.Windows.Forms.CheckBox
    Friend WithEvents btnBuscarTipo As System.Windows.Forms.Button
    Friend WithEvents txtTipoObjeto As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtDescripcionObjeto As System.Windows.Forms.TextBox
    Friend WithEvents btnBuscarObjeto As System.Windows.Forms.Button
    Friend WithEvents txtObjeto As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ptbImagen As System.Windows.Forms.PictureBox

    Private Sub InitializeComponent()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescripcionOpcion = New System.Windows.Forms.TextBox()
        Me.txtBarra = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnBuscarBarra = New System.Windows.Forms.Button()
        Me.txtDescripcionBarra = New System.Windows.Forms.TextBox()
        Me.btnBuscarOpcion = New System.Windows.Forms.Button()
        Me.txtOpcion = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtImagen = New System.Windows.Forms.TextBox()
        Me.btnImagen = New System.Windows.Forms.Button()
        Me.ptbImagen = New System.Windows.Forms.PictureBox()
        Me.chkActiva = New System.Windows.Forms.CheckBox()
        Me.chkModal = New System.Windows.Forms.CheckBox()
        Me.btnBuscarTipo = New System.Windows.Forms.Button()
        Me.txtTipoObjeto = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDescripcionObjeto = New System.Windows.Forms.TextBox()
        Me.btnBuscarObjeto = New System.Windows.Forms.Button()
        Me.txtObjeto = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.Color.White
        Me.btnSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/cancelar.jpg")
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSalir.Location = New System.Drawing.Point(431, 293)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(144, 92)
        Me.btnSalir.TabIndex = 13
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
        Me.btnAceptar.Location = New System.Drawing.Point(158, 293)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(144, 92)
        Me.btnAceptar.TabIndex = 12
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 20)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Descripción"
        '
        'txtDescripcionOpcion
        '
        Me.txtDescripcionOpcion.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcionOpcion.Location = New System.Drawing.Point(132, 76)
        Me.txtDescripcionOpcion.MaxLength = 100
        Me.txtDescripcionOpcion.Name = "txtDescripcionOpcion"
        Me.txtDescripcionOpcion.Size = New System.Drawing.Size(364, 26)
        Me.txtDescripcionOpcion.TabIndex = 4
        '
        'txtBarra
        '
        Me.txtBarra.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBarra.Location = New System.Drawing.Point(132, 12)
        Me.txtBarra.MaxLength = 50
        Me.txtBarra.Name = "txtBarra"
        Me.txtBarra.Size = New System.Drawing.Size(186, 26)
        Me.txtBarra.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 20)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Barra"
        '
        'btnBuscarBarra
        '
        Me.btnBuscarBarra.BackColor = System.Drawing.Color.Yellow
        Me.btnBuscarBarra.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/buscar.jpg")
        Me.btnBuscarBarra.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBuscarBarra.Location = New System.Drawing.Point(324, 12)
        Me.btnBuscarBarra.Name = "btnBuscarBarra"
        Me.btnBuscarBarra.Size = New System.Drawing.Size(26, 26)
        Me.btnBuscarBarra.TabIndex = 1
        Me.btnBuscarBarra.UseVisualStyleBackColor = False
        '
        'txtDescripcionBarra
        '
        Me.txtDescripcionBarra.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcionBarra.Location = New System.Drawing.Point(356, 12)
        Me.txtDescripcionBarra.MaxLength = 100
        Me.txtDescripcionBarra.Name = "txtDescripcionBarra"
        Me.txtDescripcionBarra.ReadOnly = True
        Me.txtDescripcionBarra.Size = New System.Drawing.Size(364, 26)
        Me.txtDescripcionBarra.TabIndex = 32
        Me.txtDescripcionBarra.TabStop = False
        '
        'btnBuscarOpcion
        '
        Me.btnBuscarOpcion.BackColor = System.Drawing.Color.Yellow
        Me.btnBuscarOpcion.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/buscar.jpg")
        Me.btnBuscarOpcion.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBuscarOpcion.Location = New System.Drawing.Point(324, 44)
        Me.btnBuscarOpcion.Name = "btnBuscarOpcion"
        Me.btnBuscarOpcion.Size = New System.Drawing.Size(26, 26)
        Me.btnBuscarOpcion.TabIndex = 3
        Me.btnBuscarOpcion.UseVisualStyleBackColor = False
        '
        'txtOpcion
        '
        Me.txtOpcion.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOpcion.Location = New System.Drawing.Point(132, 44)
        Me.txtOpcion.MaxLength = 50
        Me.txtOpcion.Name = "txtOpcion"
        Me.txtOpcion.Size = New System.Drawing.Size(186, 26)
        Me.txtOpcion.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 20)
        Me.Label3.TabIndex = 34
        Me.Label3.Text = "Opción"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 111)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 20)
        Me.Label4.TabIndex = 37
        Me.Label4.Text = "Imagen"
        '
        'txtImagen
        '
        Me.txtImagen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtImagen.Location = New System.Drawing.Point(132, 108)
        Me.txtImagen.Name = "txtImagen"
        Me.txtImagen.ReadOnly = True
        Me.txtImagen.Size = New System.Drawing.Size(543, 26)
        Me.txtImagen.TabIndex = 5
        Me.txtImagen.TabStop = False
        '
        'btnImagen
        '
        Me.btnImagen.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnImagen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnImagen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImagen.Location = New System.Drawing.Point(681, 108)
        Me.btnImagen.Name = "btnImagen"
        Me.btnImagen.Size = New System.Drawing.Size(39, 26)
        Me.btnImagen.TabIndex = 5
        Me.btnImagen.Text = "- - -"
        Me.btnImagen.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnImagen.UseVisualStyleBackColor = False
        '
        'ptbImagen
        '
        Me.ptbImagen.Location = New System.Drawing.Point(575, 140)
        Me.ptbImagen.Name = "ptbImagen"
        Me.ptbImagen.Size = New System.Drawing.Size(100, 50)
        Me.ptbImagen.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ptbImagen.TabIndex = 47
        Me.ptbImagen.TabStop = False
        '
        'chkActiva
        '
        Me.chkActiva.AutoSize = True
        Me.chkActiva.BackColor = System.Drawing.Color.White
        Me.chkActiva.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkActiva.Location = New System.Drawing.Point(16, 149)
        Me.chkActiva.Name = "chkActiva"
        Me.chkActiva.Size = New System.Drawing.Size(136, 24)
        Me.chkActiva.TabIndex = 6
        Me.chkActiva.Text = "Opción activa"
        Me.chkActiva.UseVisualStyleBackColor = False
        '
        'chkModal
        '
        Me.chkModal.AutoSize = True
        Me.chkModal.BackColor = System.Drawing.Color.White
        Me.chkModal.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkModal.Location = New System.Drawing.Point(16, 254)
        Me.chkModal.Name = "chkModal"
        Me.chkModal.Size = New System.Drawing.Size(136, 24)
        Me.chkModal.TabIndex = 11
        Me.chkModal.Text = "Modal"
        Me.chkModal.UseVisualStyleBackColor = False
        Me.chkModal.Visible = False
        '
        'btnBuscarTipo
        '
        Me.btnBuscarTipo.BackColor = System.Drawing.Color.Yellow
        Me.btnBuscarTipo.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/buscar.jpg")
        Me.btnBuscarTipo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBuscarTipo.Location = New System.Drawing.Point(324, 190)
        Me.btnBuscarTipo.Name = "btnBuscarTipo"
        Me.btnBuscarTipo.Size = New System.Drawing.Size(26, 26)
        Me.btnBuscarTipo.TabIndex = 8
        Me.btnBuscarTipo.UseVisualStyleBackColor = False
        '
        'txtTipoObjeto
        '
        Me.txtTipoObjeto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTipoObjeto.Location = New System.Drawing.Point(132, 190)
        Me.txtTipoObjeto.MaxLength = 50
        Me.txtTipoObjeto.Name = "txtTipoObjeto"
        Me.txtTipoObjeto.Size = New System.Drawing.Size(186, 26)
        Me.txtTipoObjeto.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(12, 181)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(121, 36)
        Me.Label5.TabIndex = 41
        Me.Label5.Text = "Tipo de objeto " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "que ejecuta"
        '
        'txtDescripcionObjeto
        '
        Me.txtDescripcionObjeto.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcionObjeto.Location = New System.Drawing.Point(356, 222)
        Me.txtDescripcionObjeto.MaxLength = 100
        Me.txtDescripcionObjeto.Name = "txtDescripcionObjeto"
        Me.txtDescripcionObjeto.ReadOnly = True
        Me.txtDescripcionObjeto.Size = New System.Drawing.Size(364, 26)
        Me.txtDescripcionObjeto.TabIndex = 46
        Me.txtDescripcionObjeto.TabStop = False
        '
        'btnBuscarObjeto
        '
        Me.btnBuscarObjeto.BackColor = System.Drawing.Color.Yellow
        Me.btnBuscarObjeto.BackgroundImage = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/buscar.jpg")
        Me.btnBuscarObjeto.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBuscarObjeto.Location = New System.Drawing.Point(324, 222)
        Me.btnBuscarObjeto.Name = "btnBuscarObjeto"
        Me.btnBuscarObjeto.Size = New System.Drawing.Size(26, 26)
        Me.btnBuscarObjeto.TabIndex = 10
        Me.btnBuscarObjeto.UseVisualStyleBackColor = False
        '
        'txtObjeto
        '
        Me.txtObjeto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtObjeto.Location = New System.Drawing.Point(132, 222)
        Me.txtObjeto.MaxLength = 50
        Me.txtObjeto.Name = "txtObjeto"
        Me.txtObjeto.Size = New System.Drawing.Size(186, 26)
        Me.txtObjeto.TabIndex = 9
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(12, 225)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 20)
        Me.Label6.TabIndex = 44
        Me.Label6.Text = "Objeto"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(733, 406)
        Me.Controls.Add(Me.txtDescripcionObjeto)
        Me.Controls.Add(Me.btnBuscarObjeto)
        Me.Controls.Add(Me.txtObjeto)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnBuscarTipo)
        Me.Controls.Add(Me.txtTipoObjeto)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chkActiva)
        Me.Controls.Add(Me.chkModal)
        Me.Controls.Add(Me.btnImagen)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtImagen)
        Me.Controls.Add(Me.btnBuscarOpcion)
        Me.Controls.Add(Me.txtOpcion)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtDescripcionBarra)
        Me.Controls.Add(Me.btnBuscarBarra)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDescripcionOpcion)
        Me.Controls.Add(Me.txtBarra)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ptbImagen)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(749, 445)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(749, 445)
        Me.Name = "frmOpcionBarra"
        Me.Text = "Opción de barra"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
