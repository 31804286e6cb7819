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
        Me.btnSeccion1 = New System.Windows.Forms.Button()
        Me.btnSeccion4 = New System.Windows.Forms.Button()
        Me.btnSeccion7 = New System.Windows.Forms.Button()
        Me.btnSeccion8 = New System.Windows.Forms.Button()
        Me.btnSeccion5 = New System.Windows.Forms.Button()
        Me.btnSeccion2 = New System.Windows.Forms.Button()
        Me.btnSeccion9 = New System.Windows.Forms.Button()
        Me.btnSeccion6 = New System.Windows.Forms.Button()
        Me.btnSeccion3 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnSeccion1
        '
        Me.btnSeccion1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeccion1.Location = New System.Drawing.Point(4, 3)
        Me.btnSeccion1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSeccion1.Name = "btnSeccion1"
        Me.btnSeccion1.Size = New System.Drawing.Size(223, 93)
        Me.btnSeccion1.TabIndex = 0
        Me.btnSeccion1.Text = "1"
        Me.btnSeccion1.UseVisualStyleBackColor = True
        '
        'btnSeccion4
        '
        Me.btnSeccion4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeccion4.Location = New System.Drawing.Point(4, 104)
        Me.btnSeccion4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSeccion4.Name = "btnSeccion4"
        Me.btnSeccion4.Size = New System.Drawing.Size(223, 93)
        Me.btnSeccion4.TabIndex = 3
        Me.btnSeccion4.Text = "4"
        Me.btnSeccion4.UseVisualStyleBackColor = True
        '
        'btnSeccion7
        '
        Me.btnSeccion7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeccion7.Location = New System.Drawing.Point(4, 204)
        Me.btnSeccion7.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSeccion7.Name = "btnSeccion7"
        Me.btnSeccion7.Size = New System.Drawing.Size(223, 93)
        Me.btnSeccion7.TabIndex = 6
        Me.btnSeccion7.Text = "7"
        Me.btnSeccion7.UseVisualStyleBackColor = True
        '
        'btnSeccion8
        '
        Me.btnSeccion8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeccion8.Location = New System.Drawing.Point(236, 204)
        Me.btnSeccion8.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSeccion8.Name = "btnSeccion8"
        Me.btnSeccion8.Size = New System.Drawing.Size(223, 93)
        Me.btnSeccion8.TabIndex = 7
        Me.btnSeccion8.Text = "8"
        Me.btnSeccion8.UseVisualStyleBackColor = True
        '
        'btnSeccion5
        '
        Me.btnSeccion5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeccion5.Location = New System.Drawing.Point(236, 104)
        Me.btnSeccion5.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSeccion5.Name = "btnSeccion5"
        Me.btnSeccion5.Size = New System.Drawing.Size(223, 93)
        Me.btnSeccion5.TabIndex = 4
        Me.btnSeccion5.Text = "5"
        Me.btnSeccion5.UseVisualStyleBackColor = True
        '
        'btnSeccion2
        '
        Me.btnSeccion2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeccion2.Location = New System.Drawing.Point(236, 3)
        Me.btnSeccion2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSeccion2.Name = "btnSeccion2"
        Me.btnSeccion2.Size = New System.Drawing.Size(223, 93)
        Me.btnSeccion2.TabIndex = 1
        Me.btnSeccion2.Text = "2"
        Me.btnSeccion2.UseVisualStyleBackColor = True
        '
        'btnSeccion9
        '
        Me.btnSeccion9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeccion9.Location = New System.Drawing.Point(467, 204)
        Me.btnSeccion9.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSeccion9.Name = "btnSeccion9"
        Me.btnSeccion9.Size = New System.Drawing.Size(223, 93)
        Me.btnSeccion9.TabIndex = 8
        Me.btnSeccion9.Text = "9"
        Me.btnSeccion9.UseVisualStyleBackColor = True
        '
        'btnSeccion6
        '
        Me.btnSeccion6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeccion6.Location = New System.Drawing.Point(467, 104)
        Me.btnSeccion6.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSeccion6.Name = "btnSeccion6"
        Me.btnSeccion6.Size = New System.Drawing.Size(223, 93)
        Me.btnSeccion6.TabIndex = 5
        Me.btnSeccion6.Text = "6"
        Me.btnSeccion6.UseVisualStyleBackColor = True
        '
        'btnSeccion3
        '
        Me.btnSeccion3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeccion3.Location = New System.Drawing.Point(467, 3)
        Me.btnSeccion3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSeccion3.Name = "btnSeccion3"
        Me.btnSeccion3.Size = New System.Drawing.Size(223, 93)
        Me.btnSeccion3.TabIndex = 2
        Me.btnSeccion3.Text = "3"
        Me.btnSeccion3.UseVisualStyleBackColor = True
        '
        'SECCIONES
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(697, 305)
        Me.Controls.Add(Me.btnSeccion9)
        Me.Controls.Add(Me.btnSeccion6)
        Me.Controls.Add(Me.btnSeccion3)
        Me.Controls.Add(Me.btnSeccion8)
        Me.Controls.Add(Me.btnSeccion5)
        Me.Controls.Add(Me.btnSeccion2)
        Me.Controls.Add(Me.btnSeccion7)
        Me.Controls.Add(Me.btnSeccion4)
        Me.Controls.Add(Me.btnSeccion1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "SECCIONES"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SECCIONES"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSeccion1 As System.Windows.Forms.Button
    Friend WithEvents btnSeccion4 As System.Windows.Forms.Button
    Friend WithEvents btnSeccion7 As System.Windows.Forms.Button
    Friend WithEvents btnSeccion8 As System.Windows.Forms.Button
    Friend WithEvents btnSeccion5 As System.Windows.Forms.Button
    Friend WithEvents btnSeccion2 As System.Windows.Forms.Button
    Friend WithEvents btnSeccion9 As System.Windows.Forms.Button
    Friend WithEvents btnSeccion6 As System.Windows.Forms.Button
    Friend WithEvents btnSeccion3 As System.Windows.Forms.Button

End Class
