Partial Class MainClass
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer
    Friend WithEvents buttonAceptar As System.Windows.Forms.Button
    Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPrecio As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCantidad As System.Windows.Forms.TextBox
    Friend WithEvents txtDescuento As System.Windows.Forms.TextBox
    Friend WithEvents buttonPlus As System.Windows.Forms.Button
    Friend WithEvents buttonLess As System.Windows.Forms.Button
    Friend WithEvents buttonDelete As System.Windows.Forms.Button
    Friend WithEvents buttonTeclado As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If (Not (Me.components) Is Nothing) Then
                    Me.components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Private Sub InitializeComponent()
        Me.buttonAceptar = New System.Windows.Forms.Button()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtPrecio = New System.Windows.Forms.TextBox()
        Me.txtDescuento = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCantidad = New System.Windows.Forms.TextBox()
        Me.buttonPlus = New System.Windows.Forms.Button()
        Me.buttonLess = New System.Windows.Forms.Button()
        Me.buttonDelete = New System.Windows.Forms.Button()
        Me.buttonTeclado = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 22)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Producto"
        '
        'txtDescripcion
        '
        Me.txtDescripcion.Location = New System.Drawing.Point(141, 22)
        Me.txtDescripcion.Multiline = True
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(491, 80)
        Me.txtDescripcion.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 113)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 22)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Cantidad"
        '
        'txtCantidad
        '
        Me.txtCantidad.Location = New System.Drawing.Point(141, 110)
        Me.txtCantidad.Multiline = False
        Me.txtCantidad.Name = "txtCantidad"
        Me.txtCantidad.Size = New System.Drawing.Size(273, 33)
        Me.txtCantidad.TabIndex = 1
        '
        'buttonPlus
        '
        Me.buttonPlus.Location = New System.Drawing.Point(420, 109)
        Me.buttonPlus.Name = "buttonPlus"
        Me.buttonPlus.Size = New System.Drawing.Size(103, 31)
        Me.buttonPlus.TabIndex = 2
        Me.buttonPlus.Text = "&Aumentar"
        Me.buttonPlus.UseVisualStyleBackColor = True
        '
        'buttonLess
        '
        Me.buttonLess.Location = New System.Drawing.Point(529, 109)
        Me.buttonLess.Name = "buttonLess"
        Me.buttonLess.Size = New System.Drawing.Size(103, 31)
        Me.buttonLess.TabIndex = 3
        Me.buttonLess.Text = "&Disminuir"
        Me.buttonLess.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 150)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 22)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Precio $"
        '
        'txtPrecio
        '
        Me.txtPrecio.Location = New System.Drawing.Point(141, 147)
        Me.txtPrecio.Multiline = False
        Me.txtPrecio.Name = "txtPrecio"
        Me.txtPrecio.Size = New System.Drawing.Size(273, 33)
        Me.txtPrecio.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 187)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 22)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Descuento"
        '
        'txtDescuento
        '
        Me.txtDescuento.Location = New System.Drawing.Point(141, 184)
        Me.txtDescuento.Multiline = False
        Me.txtDescuento.Name = "txtDescuento"
        Me.txtDescuento.Size = New System.Drawing.Size(273, 33)
        Me.txtDescuento.TabIndex = 5
        '
        'buttonAceptar
        '
        Me.buttonAceptar.Location = New System.Drawing.Point(16, 239)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.Size = New System.Drawing.Size(150, 87)
        Me.buttonAceptar.TabIndex = 6
        Me.buttonAceptar.Text = "&Aceptar"
        Me.buttonAceptar.UseVisualStyleBackColor = True
        '
        'buttonCancel
        '
        Me.buttonCancel.Location = New System.Drawing.Point(172, 239)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(150, 87)
        Me.buttonCancel.TabIndex = 7
        Me.buttonCancel.Text = "&Cancelar"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'buttonDelete
        '
        Me.buttonDelete.Location = New System.Drawing.Point(350, 239)
        Me.buttonDelete.Name = "buttonDelete"
        Me.buttonDelete.Size = New System.Drawing.Size(150, 87)
        Me.buttonDelete.TabIndex = 8
        Me.buttonDelete.Text = "&Eliminar"
        Me.buttonDelete.UseVisualStyleBackColor = True
        '
        'buttonTeclado
        '
        Me.buttonTeclado.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonTeclado.Image = System.Drawing.Image.FromFile(Me.AppPath + "/interface/imagenes/tecladonumericoc.jpg")
        Me.buttonTeclado.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.buttonTeclado.Location = New System.Drawing.Point(512, 239)
        Me.buttonTeclado.Name = "buttonTeclado"
        Me.buttonTeclado.Size = New System.Drawing.Size(120, 87)
        Me.buttonTeclado.TabIndex = 9
        Me.buttonTeclado.Text = "&Teclado numérico"
        Me.buttonTeclado.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.buttonTeclado.UseVisualStyleBackColor = True
        '
        'Form5
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 22.0!)
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(654, 341)
        Me.Controls.Add(Me.buttonDelete)
        Me.Controls.Add(Me.buttonTeclado)
        Me.Controls.Add(Me.buttonLess)
        Me.Controls.Add(Me.buttonPlus)
        Me.Controls.Add(Me.txtDescripcion)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtPrecio)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonAceptar)
        Me.Controls.Add(Me.txtCantidad)
        Me.Controls.Add(Me.txtDescuento)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label4)
        Me.Font = New System.Drawing.Font("Arial Black", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.Name = "Form5"
        Me.Text = "Modificación de partida"
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class
