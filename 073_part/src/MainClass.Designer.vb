Partial Class MainClass
    Inherits System.Windows.Forms.Form

#Region " Windows Controls "
    Friend WithEvents txtAutoridad As New System.Windows.Forms.TextBox
    Friend WithEvents lblAutoridad As New System.Windows.Forms.Label
    Friend WithEvents lblRecurso As New System.Windows.Forms.Label
    Friend WithEvents txtRecurso As New System.Windows.Forms.TextBox
    Friend WithEvents lblClientId As New System.Windows.Forms.Label
    Friend WithEvents txtClientId As New System.Windows.Forms.TextBox
    Friend WithEvents lblUrlDeRedireccion As New System.Windows.Forms.Label
    Friend WithEvents txtUrlDeRedireccion As New System.Windows.Forms.TextBox
    Friend WithEvents chkUsarLogin As New System.Windows.Forms.CheckBox
    Friend WithEvents btnAceptar As New System.Windows.Forms.Button
    Friend WithEvents btnSalir As New System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As New System.Windows.Forms.PictureBox
#End Region

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.lblAutoridad.AutoSize = True
        Me.lblAutoridad.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAutoridad.Location = New System.Drawing.Point(20, 16)
        Me.lblAutoridad.Name = "lblAutoridad"
        Me.lblAutoridad.Size = New System.Drawing.Size(225, 36)
        Me.lblAutoridad.TabIndex = 32
        Me.lblAutoridad.Text = "Autoridad"
        '
        'txtAutoridad
        '
        Me.txtAutoridad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAutoridad.Location = New System.Drawing.Point(150, 16)
        Me.txtAutoridad.Name = "txtAutoridad"
        Me.txtAutoridad.ReadOnly = False
        Me.txtAutoridad.Size = New System.Drawing.Size(750, 36)
        Me.txtAutoridad.TabIndex = 35

        '
        'lblRecurso
        '
        Me.lblRecurso.AutoSize = True
        Me.lblRecurso.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecurso.Location = New System.Drawing.Point(20, 50)
        Me.lblRecurso.Name = "lblRecurso"
        Me.lblRecurso.Size = New System.Drawing.Size(225, 36)
        Me.lblRecurso.TabIndex = 32
        Me.lblRecurso.Text = "Recurso"
        '
        'txtRecurso
        '
        Me.txtRecurso.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRecurso.Location = New System.Drawing.Point(150, 50)
        Me.txtRecurso.Name = "txtAutoridad"
        Me.txtRecurso.ReadOnly = False
        Me.txtRecurso.Size = New System.Drawing.Size(750, 36)
        Me.txtRecurso.TabIndex = 35

        '
        'lblClientId
        '
        Me.lblClientId.AutoSize = True
        Me.lblClientId.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClientId.Location = New System.Drawing.Point(20, 84)
        Me.lblClientId.Name = "lblClientId"
        Me.lblClientId.Size = New System.Drawing.Size(225, 36)
        Me.lblClientId.TabIndex = 32
        Me.lblClientId.Text = "Client ID"
        '
        'txtClientId
        '
        Me.txtClientId.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClientId.Location = New System.Drawing.Point(150, 84)
        Me.txtClientId.Name = "txtClientId"
        Me.txtClientId.ReadOnly = False
        Me.txtClientId.Size = New System.Drawing.Size(750, 36)
        Me.txtClientId.TabIndex = 35

        '
        'lblUrlDeRedireccion
        '
        Me.lblUrlDeRedireccion.AutoSize = True
        Me.lblUrlDeRedireccion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUrlDeRedireccion.Location = New System.Drawing.Point(20, 118)
        Me.lblUrlDeRedireccion.Name = "lblClientId"
        Me.lblUrlDeRedireccion.Size = New System.Drawing.Size(225, 36)
        Me.lblUrlDeRedireccion.TabIndex = 32
        Me.lblUrlDeRedireccion.Text = "Url de redirección"
        '
        'txtUrlDeRedireccion
        '
        Me.txtUrlDeRedireccion.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUrlDeRedireccion.Location = New System.Drawing.Point(150, 118)
        Me.txtUrlDeRedireccion.Name = "txtUrlDeRedireccion"
        Me.txtUrlDeRedireccion.ReadOnly = False
        Me.txtUrlDeRedireccion.Size = New System.Drawing.Size(750, 36)
        Me.txtUrlDeRedireccion.TabIndex = 35
        '
        'chkDerechosBarra
        '
        Me.chkUsarLogin.AutoSize = True
        Me.chkUsarLogin.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUsarLogin.Location = New System.Drawing.Point(20, 152)
        Me.chkUsarLogin.Name = "chkDerechosBarra"
        Me.chkUsarLogin.Size = New System.Drawing.Size(243, 20)
        Me.chkUsarLogin.TabIndex = 4
        Me.chkUsarLogin.Text = "Logearse con Azure AD"
        Me.chkUsarLogin.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.BackColor = System.Drawing.Color.White
        Me.btnAceptar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/aceptar.jpg")
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnAceptar.Location = New System.Drawing.Point(50, 227)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(144, 92)
        Me.btnAceptar.TabIndex = 8
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.Color.White
        Me.btnSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/cancelar.jpg")
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSalir.Location = New System.Drawing.Point(250, 227)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(144, 92)
        Me.btnSalir.TabIndex = 9
        Me.btnSalir.Text = "&Salir"
        Me.btnSalir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnSalir.UseVisualStyleBackColor = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = System.Drawing.Image.FromFile(AppPath & "/interface/imagenes/azuread.png")
        Me.PictureBox1.Location = New System.Drawing.Point(600, 150)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(250, 180)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 40
        Me.PictureBox1.TabStop = False
        '
        'frmParametrosAzure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(929, 346)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.chkUsarLogin)
        Me.Controls.Add(Me.lblAutoridad)
        Me.Controls.Add(Me.lblClientId)
        Me.Controls.Add(Me.lblRecurso)
        Me.Controls.Add(Me.lblUrlDeRedireccion)
        Me.Controls.Add(Me.txtAutoridad)
        Me.Controls.Add(Me.txtClientId)
        Me.Controls.Add(Me.txtRecurso)
        Me.Controls.Add(Me.txtUrlDeRedireccion)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnSalir)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmParametrosAzure"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Parametros de Azure AD"
        Me.PerformLayout()
    End Sub

#End Region

End Class
