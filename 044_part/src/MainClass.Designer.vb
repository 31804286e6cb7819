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
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnDesc4 = New System.Windows.Forms.Button
        Me.btnDesc3 = New System.Windows.Forms.Button
        Me.btnDesc2 = New System.Windows.Forms.Button
        Me.btnDesc1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(359, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Seleccione el descuento y cuenta que se imprimirá"
        '
        'btnDesc4
        '
        Me.btnDesc4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDesc4.Location = New System.Drawing.Point(594, 43)
        Me.btnDesc4.Name = "btnDesc4"
        Me.btnDesc4.Size = New System.Drawing.Size(188, 119)
        Me.btnDesc4.TabIndex = 7
        Me.btnDesc4.Text = "Descuento 4"
        Me.btnDesc4.UseVisualStyleBackColor = True
        '
        'btnDesc3
        '
        Me.btnDesc3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDesc3.Location = New System.Drawing.Point(400, 43)
        Me.btnDesc3.Name = "btnDesc3"
        Me.btnDesc3.Size = New System.Drawing.Size(188, 119)
        Me.btnDesc3.TabIndex = 6
        Me.btnDesc3.Text = "Descuento 4"
        Me.btnDesc3.UseVisualStyleBackColor = True
        '
        'btnDesc2
        '
        Me.btnDesc2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDesc2.Location = New System.Drawing.Point(206, 43)
        Me.btnDesc2.Name = "btnDesc2"
        Me.btnDesc2.Size = New System.Drawing.Size(188, 119)
        Me.btnDesc2.TabIndex = 5
        Me.btnDesc2.Text = "Descuento 2"
        Me.btnDesc2.UseVisualStyleBackColor = True
        '
        'btnDesc1
        '
        Me.btnDesc1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDesc1.Location = New System.Drawing.Point(12, 43)
        Me.btnDesc1.Name = "btnDesc1"
        Me.btnDesc1.Size = New System.Drawing.Size(188, 119)
        Me.btnDesc1.TabIndex = 4
        Me.btnDesc1.Text = "Descuento 1"
        Me.btnDesc1.UseVisualStyleBackColor = True
        '
        'SELECDESC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(794, 173)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnDesc4)
        Me.Controls.Add(Me.btnDesc3)
        Me.Controls.Add(Me.btnDesc2)
        Me.Controls.Add(Me.btnDesc1)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.Name = "SELECDESC"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SELECDESC"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnDesc4 As System.Windows.Forms.Button
    Friend WithEvents btnDesc3 As System.Windows.Forms.Button
    Friend WithEvents btnDesc2 As System.Windows.Forms.Button
    Friend WithEvents btnDesc1 As System.Windows.Forms.Button

End Class
