Partial Class MainClass
  Inherits System.Windows.Forms.Form

  'Form reemplaza a Dispose para limpiar la lista de componentes.
  <System.Diagnostics.DebuggerNonUserCode()>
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
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.btnAceptar = New System.Windows.Forms.Button()
    Me.btnCancelar = New System.Windows.Forms.Button()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.txtMesaFinal = New System.Windows.Forms.TextBox()
    Me.txtSeccion = New System.Windows.Forms.TextBox()
    Me.txtMesaInicial = New System.Windows.Forms.TextBox()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.chxFumar = New System.Windows.Forms.CheckBox()
    Me.SuspendLayout()
    '
    'btnAceptar
    '
    Me.btnAceptar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnAceptar.Location = New System.Drawing.Point(12, 226)
    Me.btnAceptar.Name = "btnAceptar"
    Me.btnAceptar.Size = New System.Drawing.Size(110, 37)
    Me.btnAceptar.TabIndex = 0
    Me.btnAceptar.Text = "Aceptar"
    Me.btnAceptar.UseVisualStyleBackColor = True
    '
    'btnCancelar
    '
    Me.btnCancelar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnCancelar.Location = New System.Drawing.Point(128, 226)
    Me.btnCancelar.Name = "btnCancelar"
    Me.btnCancelar.Size = New System.Drawing.Size(110, 37)
    Me.btnCancelar.TabIndex = 1
    Me.btnCancelar.Text = "Cancelar"
    Me.btnCancelar.UseVisualStyleBackColor = True
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label1.Location = New System.Drawing.Point(12, 30)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(67, 16)
    Me.Label1.TabIndex = 2
    Me.Label1.Text = "Sección:"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label2.Location = New System.Drawing.Point(12, 82)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(90, 16)
    Me.Label2.TabIndex = 3
    Me.Label2.Text = "Mesa Inicial"
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label3.Location = New System.Drawing.Point(12, 136)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(83, 16)
    Me.Label3.TabIndex = 4
    Me.Label3.Text = "Mesa Final"
    '
    'txtMesaFinal
    '
    Me.txtMesaFinal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtMesaFinal.Location = New System.Drawing.Point(134, 136)
    Me.txtMesaFinal.Name = "txtMesaFinal"
    Me.txtMesaFinal.Size = New System.Drawing.Size(166, 22)
    Me.txtMesaFinal.TabIndex = 5
    '
    'txtSeccion
    '
    Me.txtSeccion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtSeccion.Location = New System.Drawing.Point(134, 30)
    Me.txtSeccion.Name = "txtSeccion"
    Me.txtSeccion.Size = New System.Drawing.Size(166, 22)
    Me.txtSeccion.TabIndex = 6
    '
    'txtMesaInicial
    '
    Me.txtMesaInicial.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtMesaInicial.Location = New System.Drawing.Point(134, 82)
    Me.txtMesaInicial.Name = "txtMesaInicial"
    Me.txtMesaInicial.Size = New System.Drawing.Size(166, 22)
    Me.txtMesaInicial.TabIndex = 7
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label4.Location = New System.Drawing.Point(12, 191)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(116, 16)
    Me.Label4.TabIndex = 8
    Me.Label4.Text = "Se puede fumar"
    '
    'chxFumar
    '
    Me.chxFumar.AutoSize = True
    Me.chxFumar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chxFumar.Location = New System.Drawing.Point(134, 191)
    Me.chxFumar.Name = "chxFumar"
    Me.chxFumar.Size = New System.Drawing.Size(15, 14)
    Me.chxFumar.TabIndex = 9
    Me.chxFumar.UseVisualStyleBackColor = True
    '
    'Form2
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.White
    Me.ClientSize = New System.Drawing.Size(430, 275)
    Me.Controls.Add(Me.chxFumar)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.txtMesaInicial)
    Me.Controls.Add(Me.txtSeccion)
    Me.Controls.Add(Me.txtMesaFinal)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.btnCancelar)
    Me.Controls.Add(Me.btnAceptar)
    Me.MaximizeBox = False
    Me.Name = "Form2"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Nuevo"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents btnAceptar As System.Windows.Forms.Button
  Friend WithEvents btnCancelar As System.Windows.Forms.Button
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents txtMesaFinal As System.Windows.Forms.TextBox
  Friend WithEvents txtSeccion As System.Windows.Forms.TextBox
  Friend WithEvents txtMesaInicial As System.Windows.Forms.TextBox
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents chxFumar As System.Windows.Forms.CheckBox

End Class
