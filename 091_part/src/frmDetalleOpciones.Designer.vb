Partial Class frmDetalleOpciones
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If disposing AndAlso buttonTeclado IsNot Nothing AndAlso buttonTeclado.Image IsNot Nothing Then
                Dim img As System.Drawing.Image = buttonTeclado.Image
                buttonTeclado.Image = Nothing
                img.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtProducto = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtPrecio = New System.Windows.Forms.TextBox
        Me.txtCantidad = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.buttonAceptar = New System.Windows.Forms.Button
        Me.buttonCancelar = New System.Windows.Forms.Button
        Me.buttonTeclado = New System.Windows.Forms.Button
        Me.buttonMas = New System.Windows.Forms.Button
        Me.buttonMenos = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(31, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(107, 27)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Producto"
        '
        'txtProducto
        '
        Me.txtProducto.Location = New System.Drawing.Point(166, 20)
        Me.txtProducto.Name = "txtProducto"
        Me.txtProducto.Size = New System.Drawing.Size(686, 33)
        Me.txtProducto.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(31, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(98, 27)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Precio $"
        '
        'txtPrecio
        '
        Me.txtPrecio.Location = New System.Drawing.Point(166, 76)
        Me.txtPrecio.Name = "txtPrecio"
        Me.txtPrecio.Size = New System.Drawing.Size(686, 33)
        Me.txtPrecio.TabIndex = 1
        '
        'txtCantidad
        '
        Me.txtCantidad.Location = New System.Drawing.Point(166, 133)
        Me.txtCantidad.Name = "txtCantidad"
        Me.txtCantidad.Size = New System.Drawing.Size(386, 33)
        Me.txtCantidad.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(31, 136)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 27)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Cantidad"
        '
        'buttonAceptar
        '
        Me.buttonAceptar.Location = New System.Drawing.Point(36, 204)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.Size = New System.Drawing.Size(294, 107)
        Me.buttonAceptar.TabIndex = 3
        Me.buttonAceptar.Text = "&Aceptar"
        Me.buttonAceptar.UseVisualStyleBackColor = True
        '
        'buttonCancelar
        '
        Me.buttonCancelar.Location = New System.Drawing.Point(354, 204)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.Size = New System.Drawing.Size(294, 107)
        Me.buttonCancelar.TabIndex = 4
        Me.buttonCancelar.Text = "&Cancelar"
        Me.buttonCancelar.UseVisualStyleBackColor = True
        '
        'buttonTeclado
        '
        Me.buttonTeclado.Font = New System.Drawing.Font("Arial Black", 9.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonTeclado.Image = Global.System.Drawing.Image.FromFile(AppPath + "/interface/imagenes/tecladonumericoc.jpg")
        Me.buttonTeclado.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.buttonTeclado.Location = New System.Drawing.Point(710, 204)
        Me.buttonTeclado.Name = "buttonTeclado"
        Me.buttonTeclado.Size = New System.Drawing.Size(140, 107)
        Me.buttonTeclado.TabIndex = 7
        Me.buttonTeclado.Text = "&Teclado numérico"
        Me.buttonTeclado.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.buttonTeclado.UseVisualStyleBackColor = True
        '
        'buttonMas
        '
        Me.buttonMas.Location = New System.Drawing.Point(566, 130)
        Me.buttonMas.Name = "buttonMas"
        Me.buttonMas.Size = New System.Drawing.Size(140, 60)
        Me.buttonMas.TabIndex = 5
        Me.buttonMas.Text = "&Mas"
        Me.buttonMas.UseVisualStyleBackColor = True
        '
        'buttonMenos
        '
        Me.buttonMenos.Location = New System.Drawing.Point(710, 130)
        Me.buttonMenos.Name = "buttonMenos"
        Me.buttonMenos.Size = New System.Drawing.Size(140, 60)
        Me.buttonMenos.TabIndex = 6
        Me.buttonMenos.Text = "&Menos"
        Me.buttonMenos.UseVisualStyleBackColor = True
        '
        'frmDetalleOpciones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 26.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(889, 338)
        Me.Controls.Add(Me.buttonCancelar)
        Me.Controls.Add(Me.buttonAceptar)
        Me.Controls.Add(Me.buttonTeclado)
        Me.Controls.Add(Me.txtCantidad)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtPrecio)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtProducto)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.buttonMas)
        Me.Controls.Add(Me.buttonMenos)
        Me.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "Form9"
        Me.Text = "Form9"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtProducto As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPrecio As System.Windows.Forms.TextBox
    Friend WithEvents txtCantidad As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents buttonAceptar As System.Windows.Forms.Button
    Friend WithEvents buttonCancelar As System.Windows.Forms.Button
    Friend WithEvents buttonMas As System.Windows.Forms.Button
    Friend WithEvents buttonMenos As System.Windows.Forms.Button
    Friend WithEvents buttonTeclado As System.Windows.Forms.Button
End Class
