Partial Class MainClass
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnArriba = New System.Windows.Forms.Button()
        Me.btnAbajo = New System.Windows.Forms.Button()
        Me.btnDesc1 = New System.Windows.Forms.Button()
        Me.btnVenta1 = New System.Windows.Forms.Button()
        Me.btnVenta5 = New System.Windows.Forms.Button()
        Me.btnVenta6 = New System.Windows.Forms.Button()
        Me.btnVenta2 = New System.Windows.Forms.Button()
        Me.btnDesc2 = New System.Windows.Forms.Button()
        Me.btnVenta7 = New System.Windows.Forms.Button()
        Me.btnVenta3 = New System.Windows.Forms.Button()
        Me.btnDesc3 = New System.Windows.Forms.Button()
        Me.btnVenta8 = New System.Windows.Forms.Button()
        Me.btnVenta4 = New System.Windows.Forms.Button()
        Me.btnDesc4 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(359, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Seleccione el descuento y cuenta que se imprimirá"
        '
        'btnArriba
        '
        Me.btnArriba.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnArriba.Location = New System.Drawing.Point(12, 165)
        Me.btnArriba.Name = "btnArriba"
        Me.btnArriba.Size = New System.Drawing.Size(112, 48)
        Me.btnArriba.TabIndex = 13
        Me.btnArriba.Text = "Arriba"
        Me.btnArriba.UseVisualStyleBackColor = True
        '
        'btnAbajo
        '
        Me.btnAbajo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAbajo.Location = New System.Drawing.Point(12, 358)
        Me.btnAbajo.Name = "btnAbajo"
        Me.btnAbajo.Size = New System.Drawing.Size(112, 48)
        Me.btnAbajo.TabIndex = 14
        Me.btnAbajo.Text = "Abajo"
        Me.btnAbajo.UseVisualStyleBackColor = True
        '
        'btnDesc1
        '
        Me.btnDesc1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDesc1.Location = New System.Drawing.Point(133, 40)
        Me.btnDesc1.Name = "btnDesc1"
        Me.btnDesc1.Size = New System.Drawing.Size(188, 119)
        Me.btnDesc1.TabIndex = 0
        Me.btnDesc1.Text = "Descuento 1"
        Me.btnDesc1.UseVisualStyleBackColor = True
        '
        'btnVenta1
        '
        Me.btnVenta1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVenta1.Location = New System.Drawing.Point(133, 165)
        Me.btnVenta1.Name = "btnVenta1"
        Me.btnVenta1.Size = New System.Drawing.Size(188, 119)
        Me.btnVenta1.TabIndex = 5
        Me.btnVenta1.Text = "1"
        Me.btnVenta1.UseVisualStyleBackColor = True
        '
        'btnVenta5
        '
        Me.btnVenta5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVenta5.Location = New System.Drawing.Point(133, 290)
        Me.btnVenta5.Name = "btnVenta5"
        Me.btnVenta5.Size = New System.Drawing.Size(188, 119)
        Me.btnVenta5.TabIndex = 9
        Me.btnVenta5.Text = "5"
        Me.btnVenta5.UseVisualStyleBackColor = True
        '
        'btnVenta6
        '
        Me.btnVenta6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVenta6.Location = New System.Drawing.Point(327, 290)
        Me.btnVenta6.Name = "btnVenta6"
        Me.btnVenta6.Size = New System.Drawing.Size(188, 119)
        Me.btnVenta6.TabIndex = 10
        Me.btnVenta6.Text = "6"
        Me.btnVenta6.UseVisualStyleBackColor = True
        '
        'btnVenta2
        '
        Me.btnVenta2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVenta2.Location = New System.Drawing.Point(327, 165)
        Me.btnVenta2.Name = "btnVenta2"
        Me.btnVenta2.Size = New System.Drawing.Size(188, 119)
        Me.btnVenta2.TabIndex = 6
        Me.btnVenta2.Text = "2"
        Me.btnVenta2.UseVisualStyleBackColor = True
        '
        'btnDesc2
        '
        Me.btnDesc2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDesc2.Location = New System.Drawing.Point(327, 40)
        Me.btnDesc2.Name = "btnDesc2"
        Me.btnDesc2.Size = New System.Drawing.Size(188, 119)
        Me.btnDesc2.TabIndex = 1
        Me.btnDesc2.Text = "Descuento 2"
        Me.btnDesc2.UseVisualStyleBackColor = True
        '
        'btnVenta7
        '
        Me.btnVenta7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVenta7.Location = New System.Drawing.Point(521, 290)
        Me.btnVenta7.Name = "btnVenta7"
        Me.btnVenta7.Size = New System.Drawing.Size(188, 119)
        Me.btnVenta7.TabIndex = 11
        Me.btnVenta7.Text = "7"
        Me.btnVenta7.UseVisualStyleBackColor = True
        '
        'btnVenta3
        '
        Me.btnVenta3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVenta3.Location = New System.Drawing.Point(521, 165)
        Me.btnVenta3.Name = "btnVenta3"
        Me.btnVenta3.Size = New System.Drawing.Size(188, 119)
        Me.btnVenta3.TabIndex = 7
        Me.btnVenta3.Text = "3"
        Me.btnVenta3.UseVisualStyleBackColor = True
        '
        'btnDesc3
        '
        Me.btnDesc3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDesc3.Location = New System.Drawing.Point(521, 40)
        Me.btnDesc3.Name = "btnDesc3"
        Me.btnDesc3.Size = New System.Drawing.Size(188, 119)
        Me.btnDesc3.TabIndex = 2
        Me.btnDesc3.Text = "Descuento 3"
        Me.btnDesc3.UseVisualStyleBackColor = True
        '
        'btnVenta8
        '
        Me.btnVenta8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVenta8.Location = New System.Drawing.Point(715, 290)
        Me.btnVenta8.Name = "btnVenta8"
        Me.btnVenta8.Size = New System.Drawing.Size(188, 119)
        Me.btnVenta8.TabIndex = 12
        Me.btnVenta8.Text = "8"
        Me.btnVenta8.UseVisualStyleBackColor = True
        '
        'btnVenta4
        '
        Me.btnVenta4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVenta4.Location = New System.Drawing.Point(715, 165)
        Me.btnVenta4.Name = "btnVenta4"
        Me.btnVenta4.Size = New System.Drawing.Size(188, 119)
        Me.btnVenta4.TabIndex = 8
        Me.btnVenta4.Text = "4"
        Me.btnVenta4.UseVisualStyleBackColor = True
        '
        'btnDesc4
        '
        Me.btnDesc4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDesc4.Location = New System.Drawing.Point(715, 40)
        Me.btnDesc4.Name = "btnDesc4"
        Me.btnDesc4.Size = New System.Drawing.Size(188, 119)
        Me.btnDesc4.TabIndex = 3
        Me.btnDesc4.Text = "Descuento 4"
        Me.btnDesc4.UseVisualStyleBackColor = True
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(913, 418)
        Me.Controls.Add(Me.btnVenta8)
        Me.Controls.Add(Me.btnVenta4)
        Me.Controls.Add(Me.btnDesc4)
        Me.Controls.Add(Me.btnVenta7)
        Me.Controls.Add(Me.btnVenta3)
        Me.Controls.Add(Me.btnDesc3)
        Me.Controls.Add(Me.btnVenta6)
        Me.Controls.Add(Me.btnVenta2)
        Me.Controls.Add(Me.btnDesc2)
        Me.Controls.Add(Me.btnVenta5)
        Me.Controls.Add(Me.btnVenta1)
        Me.Controls.Add(Me.btnDesc1)
        Me.Controls.Add(Me.btnAbajo)
        Me.Controls.Add(Me.btnArriba)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "SELECCTARESTAURANT"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SELECCTARESTAURANT"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents btnArriba As Button
    Friend WithEvents btnAbajo As Button
    Friend WithEvents btnDesc1 As Button
    Friend WithEvents btnVenta1 As Button
    Friend WithEvents btnVenta5 As Button
    Friend WithEvents btnVenta6 As Button
    Friend WithEvents btnVenta2 As Button
    Friend WithEvents btnDesc2 As Button
    Friend WithEvents btnVenta7 As Button
    Friend WithEvents btnVenta3 As Button
    Friend WithEvents btnDesc3 As Button
    Friend WithEvents btnVenta8 As Button
    Friend WithEvents btnVenta4 As Button
    Friend WithEvents btnDesc4 As Button
End Class
