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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDescripcion1 = New System.Windows.Forms.TextBox()
        Me.txtDescripcion2 = New System.Windows.Forms.TextBox()
        Me.txtDescripcion3 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtClasificacion = New System.Windows.Forms.TextBox()
        Me.txtSubclasificacion = New System.Windows.Forms.TextBox()
        Me.btnClasificacion = New System.Windows.Forms.Button()
        Me.txtImpresora = New System.Windows.Forms.TextBox()
        Me.btnSeleccionarImpresora = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPrecio = New System.Windows.Forms.TextBox()
        Me.btnComponente1 = New System.Windows.Forms.Button()
        Me.btnComponente2 = New System.Windows.Forms.Button()
        Me.btnComponente3 = New System.Windows.Forms.Button()
        Me.btnComponente4 = New System.Windows.Forms.Button()
        Me.btnComponente5 = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnC101 = New System.Windows.Forms.Button()
        Me.btnC102 = New System.Windows.Forms.Button()
        Me.btnC103 = New System.Windows.Forms.Button()
        Me.btnC201 = New System.Windows.Forms.Button()
        Me.btnC202 = New System.Windows.Forms.Button()
        Me.btnC203 = New System.Windows.Forms.Button()
        Me.btnC301 = New System.Windows.Forms.Button()
        Me.btnC302 = New System.Windows.Forms.Button()
        Me.btnC303 = New System.Windows.Forms.Button()
        Me.btnC401 = New System.Windows.Forms.Button()
        Me.btnC402 = New System.Windows.Forms.Button()
        Me.btnC403 = New System.Windows.Forms.Button()
        Me.btnC501 = New System.Windows.Forms.Button()
        Me.btnC502 = New System.Windows.Forms.Button()
        Me.btnC503 = New System.Windows.Forms.Button()
        Me.chkIncluirEnCarta = New System.Windows.Forms.CheckBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.txtImageFile = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(156, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Descripción del Platillo"
        '
        'txtDescripcion1
        '
        Me.txtDescripcion1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcion1.Location = New System.Drawing.Point(15, 27)
        Me.txtDescripcion1.Name = "txtDescripcion1"
        Me.txtDescripcion1.Size = New System.Drawing.Size(382, 21)
        Me.txtDescripcion1.TabIndex = 1
        '
        'txtDescripcion2
        '
        Me.txtDescripcion2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcion2.Location = New System.Drawing.Point(15, 54)
        Me.txtDescripcion2.Name = "txtDescripcion2"
        Me.txtDescripcion2.Size = New System.Drawing.Size(382, 21)
        Me.txtDescripcion2.TabIndex = 2
        '
        'txtDescripcion3
        '
        Me.txtDescripcion3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcion3.Location = New System.Drawing.Point(15, 81)
        Me.txtDescripcion3.Name = "txtDescripcion3"
        Me.txtDescripcion3.Size = New System.Drawing.Size(382, 21)
        Me.txtDescripcion3.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 116)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Clasificación"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 141)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(112, 15)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Subclasificación"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 165)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(165, 15)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "El platillo se prepara en:"
        '
        'txtClasificacion
        '
        Me.txtClasificacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClasificacion.Location = New System.Drawing.Point(130, 116)
        Me.txtClasificacion.Name = "txtClasificacion"
        Me.txtClasificacion.Size = New System.Drawing.Size(146, 21)
        Me.txtClasificacion.TabIndex = 7
        '
        'txtSubclasificacion
        '
        Me.txtSubclasificacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSubclasificacion.Location = New System.Drawing.Point(130, 143)
        Me.txtSubclasificacion.Name = "txtSubclasificacion"
        Me.txtSubclasificacion.Size = New System.Drawing.Size(146, 21)
        Me.txtSubclasificacion.TabIndex = 8
        '
        'btnClasificacion
        '
        Me.btnClasificacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClasificacion.Location = New System.Drawing.Point(282, 116)
        Me.btnClasificacion.Name = "btnClasificacion"
        Me.btnClasificacion.Size = New System.Drawing.Size(115, 48)
        Me.btnClasificacion.TabIndex = 9
        Me.btnClasificacion.Text = "Clasificaciónes"
        Me.btnClasificacion.UseVisualStyleBackColor = True
        '
        'txtImpresora
        '
        Me.txtImpresora.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtImpresora.Location = New System.Drawing.Point(12, 183)
        Me.txtImpresora.Name = "txtImpresora"
        Me.txtImpresora.Size = New System.Drawing.Size(221, 21)
        Me.txtImpresora.TabIndex = 10
        '
        'btnSeleccionarImpresora
        '
        Me.btnSeleccionarImpresora.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccionarImpresora.Location = New System.Drawing.Point(239, 170)
        Me.btnSeleccionarImpresora.Name = "btnSeleccionarImpresora"
        Me.btnSeleccionarImpresora.Size = New System.Drawing.Size(115, 48)
        Me.btnSeleccionarImpresora.TabIndex = 11
        Me.btnSeleccionarImpresora.Text = "Seleccionar Impresora"
        Me.btnSeleccionarImpresora.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(12, 232)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 15)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Precio $"
        '
        'txtPrecio
        '
        Me.txtPrecio.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPrecio.Location = New System.Drawing.Point(133, 232)
        Me.txtPrecio.Name = "txtPrecio"
        Me.txtPrecio.Size = New System.Drawing.Size(221, 21)
        Me.txtPrecio.TabIndex = 13
        '
        'btnComponente1
        '
        Me.btnComponente1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnComponente1.Location = New System.Drawing.Point(12, 268)
        Me.btnComponente1.Name = "btnComponente1"
        Me.btnComponente1.Size = New System.Drawing.Size(221, 43)
        Me.btnComponente1.TabIndex = 14
        Me.btnComponente1.Text = "Componente1"
        Me.btnComponente1.UseVisualStyleBackColor = True
        '
        'btnComponente2
        '
        Me.btnComponente2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnComponente2.Location = New System.Drawing.Point(12, 317)
        Me.btnComponente2.Name = "btnComponente2"
        Me.btnComponente2.Size = New System.Drawing.Size(221, 43)
        Me.btnComponente2.TabIndex = 15
        Me.btnComponente2.Text = "Componente2"
        Me.btnComponente2.UseVisualStyleBackColor = True
        '
        'btnComponente3
        '
        Me.btnComponente3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnComponente3.Location = New System.Drawing.Point(12, 366)
        Me.btnComponente3.Name = "btnComponente3"
        Me.btnComponente3.Size = New System.Drawing.Size(221, 43)
        Me.btnComponente3.TabIndex = 16
        Me.btnComponente3.Text = "Componente3"
        Me.btnComponente3.UseVisualStyleBackColor = True
        '
        'btnComponente4
        '
        Me.btnComponente4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnComponente4.Location = New System.Drawing.Point(12, 415)
        Me.btnComponente4.Name = "btnComponente4"
        Me.btnComponente4.Size = New System.Drawing.Size(221, 43)
        Me.btnComponente4.TabIndex = 17
        Me.btnComponente4.Text = "Componente4"
        Me.btnComponente4.UseVisualStyleBackColor = True
        '
        'btnComponente5
        '
        Me.btnComponente5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnComponente5.Location = New System.Drawing.Point(12, 464)
        Me.btnComponente5.Name = "btnComponente5"
        Me.btnComponente5.Size = New System.Drawing.Size(221, 43)
        Me.btnComponente5.TabIndex = 18
        Me.btnComponente5.Text = "Componente5"
        Me.btnComponente5.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Location = New System.Drawing.Point(12, 524)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(115, 48)
        Me.btnAceptar.TabIndex = 20
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Location = New System.Drawing.Point(133, 524)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(115, 48)
        Me.btnCancelar.TabIndex = 21
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnC101
        '
        Me.btnC101.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC101.Location = New System.Drawing.Point(239, 268)
        Me.btnC101.Name = "btnC101"
        Me.btnC101.Size = New System.Drawing.Size(179, 43)
        Me.btnC101.TabIndex = 22
        Me.btnC101.Text = "Opción 1"
        Me.btnC101.UseVisualStyleBackColor = True
        '
        'btnC102
        '
        Me.btnC102.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC102.Location = New System.Drawing.Point(424, 268)
        Me.btnC102.Name = "btnC102"
        Me.btnC102.Size = New System.Drawing.Size(179, 43)
        Me.btnC102.TabIndex = 23
        Me.btnC102.Text = "Opción 1"
        Me.btnC102.UseVisualStyleBackColor = True
        '
        'btnC103
        '
        Me.btnC103.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC103.Location = New System.Drawing.Point(608, 268)
        Me.btnC103.Name = "btnC103"
        Me.btnC103.Size = New System.Drawing.Size(179, 43)
        Me.btnC103.TabIndex = 24
        Me.btnC103.Text = "Opción 1"
        Me.btnC103.UseVisualStyleBackColor = True
        '
        'btnC201
        '
        Me.btnC201.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC201.Location = New System.Drawing.Point(239, 317)
        Me.btnC201.Name = "btnC201"
        Me.btnC201.Size = New System.Drawing.Size(179, 43)
        Me.btnC201.TabIndex = 25
        Me.btnC201.Text = "Opción 2"
        Me.btnC201.UseVisualStyleBackColor = True
        '
        'btnC202
        '
        Me.btnC202.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC202.Location = New System.Drawing.Point(424, 317)
        Me.btnC202.Name = "btnC202"
        Me.btnC202.Size = New System.Drawing.Size(179, 43)
        Me.btnC202.TabIndex = 26
        Me.btnC202.Text = "Opción 2"
        Me.btnC202.UseVisualStyleBackColor = True
        '
        'btnC203
        '
        Me.btnC203.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC203.Location = New System.Drawing.Point(608, 317)
        Me.btnC203.Name = "btnC203"
        Me.btnC203.Size = New System.Drawing.Size(179, 43)
        Me.btnC203.TabIndex = 27
        Me.btnC203.Text = "Opción 2"
        Me.btnC203.UseVisualStyleBackColor = True
        '
        'btnC301
        '
        Me.btnC301.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC301.Location = New System.Drawing.Point(239, 366)
        Me.btnC301.Name = "btnC301"
        Me.btnC301.Size = New System.Drawing.Size(179, 43)
        Me.btnC301.TabIndex = 28
        Me.btnC301.Text = "Opción 3"
        Me.btnC301.UseVisualStyleBackColor = True
        '
        'btnC302
        '
        Me.btnC302.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC302.Location = New System.Drawing.Point(424, 366)
        Me.btnC302.Name = "btnC302"
        Me.btnC302.Size = New System.Drawing.Size(179, 43)
        Me.btnC302.TabIndex = 29
        Me.btnC302.Text = "Opción 3"
        Me.btnC302.UseVisualStyleBackColor = True
        '
        'btnC303
        '
        Me.btnC303.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC303.Location = New System.Drawing.Point(608, 366)
        Me.btnC303.Name = "btnC303"
        Me.btnC303.Size = New System.Drawing.Size(179, 43)
        Me.btnC303.TabIndex = 30
        Me.btnC303.Text = "Opción 3"
        Me.btnC303.UseVisualStyleBackColor = True
        '
        'btnC401
        '
        Me.btnC401.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC401.Location = New System.Drawing.Point(239, 415)
        Me.btnC401.Name = "btnC401"
        Me.btnC401.Size = New System.Drawing.Size(179, 43)
        Me.btnC401.TabIndex = 31
        Me.btnC401.Text = "Opción 4"
        Me.btnC401.UseVisualStyleBackColor = True
        '
        'btnC402
        '
        Me.btnC402.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC402.Location = New System.Drawing.Point(424, 415)
        Me.btnC402.Name = "btnC402"
        Me.btnC402.Size = New System.Drawing.Size(179, 43)
        Me.btnC402.TabIndex = 32
        Me.btnC402.Text = "Opción 4"
        Me.btnC402.UseVisualStyleBackColor = True
        '
        'btnC403
        '
        Me.btnC403.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC403.Location = New System.Drawing.Point(608, 415)
        Me.btnC403.Name = "btnC403"
        Me.btnC403.Size = New System.Drawing.Size(179, 43)
        Me.btnC403.TabIndex = 33
        Me.btnC403.Text = "Opción 4"
        Me.btnC403.UseVisualStyleBackColor = True
        '
        'btnC501
        '
        Me.btnC501.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC501.Location = New System.Drawing.Point(239, 464)
        Me.btnC501.Name = "btnC501"
        Me.btnC501.Size = New System.Drawing.Size(179, 43)
        Me.btnC501.TabIndex = 34
        Me.btnC501.Text = "Opción 5"
        Me.btnC501.UseVisualStyleBackColor = True
        '
        'btnC502
        '
        Me.btnC502.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC502.Location = New System.Drawing.Point(424, 464)
        Me.btnC502.Name = "btnC502"
        Me.btnC502.Size = New System.Drawing.Size(179, 43)
        Me.btnC502.TabIndex = 35
        Me.btnC502.Text = "Opción 5"
        Me.btnC502.UseVisualStyleBackColor = True
        '
        'btnC503
        '
        Me.btnC503.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC503.Location = New System.Drawing.Point(608, 464)
        Me.btnC503.Name = "btnC503"
        Me.btnC503.Size = New System.Drawing.Size(179, 43)
        Me.btnC503.TabIndex = 36
        Me.btnC503.Text = "Opción 5"
        Me.btnC503.UseVisualStyleBackColor = True
        '
        'chkIncluirEnCarta
        '
        Me.chkIncluirEnCarta.AutoSize = True
        Me.chkIncluirEnCarta.Location = New System.Drawing.Point(403, 236)
        Me.chkIncluirEnCarta.Name = "chkIncluirEnCarta"
        Me.chkIncluirEnCarta.Size = New System.Drawing.Size(96, 17)
        Me.chkIncluirEnCarta.TabIndex = 40
        Me.chkIncluirEnCarta.Text = "Incluir en carta"
        Me.chkIncluirEnCarta.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(403, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(384, 192)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 41
        Me.PictureBox1.TabStop = False
        '
        'txtImageFile
        '
        Me.txtImageFile.Location = New System.Drawing.Point(558, 232)
        Me.txtImageFile.Name = "txtImageFile"
        Me.txtImageFile.Size = New System.Drawing.Size(229, 20)
        Me.txtImageFile.TabIndex = 42
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(505, 235)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(47, 15)
        Me.Label6.TabIndex = 43
        Me.Label6.Text = "Image"
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(799, 580)
        Me.MinimumSize = New System.Drawing.Size(799, 580)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtImageFile)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.chkIncluirEnCarta)
        Me.Controls.Add(Me.btnC503)
        Me.Controls.Add(Me.btnC502)
        Me.Controls.Add(Me.btnC501)
        Me.Controls.Add(Me.btnC403)
        Me.Controls.Add(Me.btnC402)
        Me.Controls.Add(Me.btnC401)
        Me.Controls.Add(Me.btnC303)
        Me.Controls.Add(Me.btnC302)
        Me.Controls.Add(Me.btnC301)
        Me.Controls.Add(Me.btnC203)
        Me.Controls.Add(Me.btnC202)
        Me.Controls.Add(Me.btnC201)
        Me.Controls.Add(Me.btnC103)
        Me.Controls.Add(Me.btnC102)
        Me.Controls.Add(Me.btnC101)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnComponente5)
        Me.Controls.Add(Me.btnComponente4)
        Me.Controls.Add(Me.btnComponente3)
        Me.Controls.Add(Me.btnComponente2)
        Me.Controls.Add(Me.btnComponente1)
        Me.Controls.Add(Me.txtPrecio)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnSeleccionarImpresora)
        Me.Controls.Add(Me.txtImpresora)
        Me.Controls.Add(Me.btnClasificacion)
        Me.Controls.Add(Me.txtSubclasificacion)
        Me.Controls.Add(Me.txtClasificacion)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDescripcion3)
        Me.Controls.Add(Me.txtDescripcion2)
        Me.Controls.Add(Me.txtDescripcion1)
        Me.Controls.Add(Me.Label1)
        Me.Name = "Form3"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDescripcion1 As System.Windows.Forms.TextBox
    Friend WithEvents txtDescripcion2 As System.Windows.Forms.TextBox
    Friend WithEvents txtDescripcion3 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtClasificacion As System.Windows.Forms.TextBox
    Friend WithEvents txtSubclasificacion As System.Windows.Forms.TextBox
    Friend WithEvents btnClasificacion As System.Windows.Forms.Button
    Friend WithEvents txtImpresora As System.Windows.Forms.TextBox
    Friend WithEvents btnSeleccionarImpresora As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPrecio As System.Windows.Forms.TextBox
    Friend WithEvents btnComponente1 As System.Windows.Forms.Button
    Friend WithEvents btnComponente2 As System.Windows.Forms.Button
    Friend WithEvents btnComponente3 As System.Windows.Forms.Button
    Friend WithEvents btnComponente4 As System.Windows.Forms.Button
    Friend WithEvents btnComponente5 As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnC101 As System.Windows.Forms.Button
    Friend WithEvents btnC102 As System.Windows.Forms.Button
    Friend WithEvents btnC103 As System.Windows.Forms.Button
    Friend WithEvents btnC201 As System.Windows.Forms.Button
    Friend WithEvents btnC202 As System.Windows.Forms.Button
    Friend WithEvents btnC203 As System.Windows.Forms.Button
    Friend WithEvents btnC301 As System.Windows.Forms.Button
    Friend WithEvents btnC302 As System.Windows.Forms.Button
    Friend WithEvents btnC303 As System.Windows.Forms.Button
    Friend WithEvents btnC401 As System.Windows.Forms.Button
    Friend WithEvents btnC402 As System.Windows.Forms.Button
    Friend WithEvents btnC403 As System.Windows.Forms.Button
    Friend WithEvents btnC501 As System.Windows.Forms.Button
    Friend WithEvents btnC502 As System.Windows.Forms.Button
    Friend WithEvents btnC503 As System.Windows.Forms.Button
    Friend WithEvents chkIncluirEnCarta As System.Windows.Forms.CheckBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtImageFile As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
