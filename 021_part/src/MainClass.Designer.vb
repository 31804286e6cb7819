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
        Me.btnArriba = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnAbajo = New System.Windows.Forms.Button()
        Me.btnCobrarEnUna = New System.Windows.Forms.Button()
        Me.btnVenta1 = New System.Windows.Forms.Button()
        Me.btnVenta5 = New System.Windows.Forms.Button()
        Me.btnVenta2 = New System.Windows.Forms.Button()
        Me.btnVenta6 = New System.Windows.Forms.Button()
        Me.btnVenta7 = New System.Windows.Forms.Button()
        Me.btnVenta4 = New System.Windows.Forms.Button()
        Me.btnVenta3 = New System.Windows.Forms.Button()
        Me.btnVenta8 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnArriba
        '
        Me.btnArriba.Location = New System.Drawing.Point(12, 58)
        Me.btnArriba.Name = "btnArriba"
        Me.btnArriba.Size = New System.Drawing.Size(98, 67)
        Me.btnArriba.TabIndex = 0
        Me.btnArriba.Text = "Arriba"
        Me.btnArriba.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(407, 32)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Seleccione la venta que desea cobrar"
        '
        'btnAbajo
        '
        Me.btnAbajo.Location = New System.Drawing.Point(12, 131)
        Me.btnAbajo.Name = "btnAbajo"
        Me.btnAbajo.Size = New System.Drawing.Size(98, 67)
        Me.btnAbajo.TabIndex = 2
        Me.btnAbajo.Text = "Abajo"
        Me.btnAbajo.UseVisualStyleBackColor = True
        '
        'btnCobrarEnUna
        '
        Me.btnCobrarEnUna.Location = New System.Drawing.Point(12, 245)
        Me.btnCobrarEnUna.Name = "btnCobrarEnUna"
        Me.btnCobrarEnUna.Size = New System.Drawing.Size(98, 99)
        Me.btnCobrarEnUna.TabIndex = 3
        Me.btnCobrarEnUna.Text = "Cobrar todo en una sola venta"
        Me.btnCobrarEnUna.UseVisualStyleBackColor = True
        '
        'btnVenta1
        '
        Me.btnVenta1.Location = New System.Drawing.Point(116, 58)
        Me.btnVenta1.Name = "btnVenta1"
        Me.btnVenta1.Size = New System.Drawing.Size(144, 140)
        Me.btnVenta1.TabIndex = 4
        Me.btnVenta1.Text = "1"
        Me.btnVenta1.UseVisualStyleBackColor = True
        '
        'btnVenta5
        '
        Me.btnVenta5.Location = New System.Drawing.Point(116, 204)
        Me.btnVenta5.Name = "btnVenta5"
        Me.btnVenta5.Size = New System.Drawing.Size(144, 140)
        Me.btnVenta5.TabIndex = 5
        Me.btnVenta5.Text = "5"
        Me.btnVenta5.UseVisualStyleBackColor = True
        '
        'btnVenta2
        '
        Me.btnVenta2.Location = New System.Drawing.Point(266, 58)
        Me.btnVenta2.Name = "btnVenta2"
        Me.btnVenta2.Size = New System.Drawing.Size(144, 140)
        Me.btnVenta2.TabIndex = 6
        Me.btnVenta2.Text = "2"
        Me.btnVenta2.UseVisualStyleBackColor = True
        '
        'btnVenta6
        '
        Me.btnVenta6.Location = New System.Drawing.Point(266, 204)
        Me.btnVenta6.Name = "btnVenta6"
        Me.btnVenta6.Size = New System.Drawing.Size(144, 140)
        Me.btnVenta6.TabIndex = 7
        Me.btnVenta6.Text = "6"
        Me.btnVenta6.UseVisualStyleBackColor = True
        '
        'btnVenta7
        '
        Me.btnVenta7.Location = New System.Drawing.Point(416, 204)
        Me.btnVenta7.Name = "btnVenta7"
        Me.btnVenta7.Size = New System.Drawing.Size(144, 140)
        Me.btnVenta7.TabIndex = 9
        Me.btnVenta7.Text = "7"
        Me.btnVenta7.UseVisualStyleBackColor = True
        '
        'btnVenta4
        '
        Me.btnVenta4.Location = New System.Drawing.Point(566, 58)
        Me.btnVenta4.Name = "btnVenta4"
        Me.btnVenta4.Size = New System.Drawing.Size(144, 140)
        Me.btnVenta4.TabIndex = 10
        Me.btnVenta4.Text = "4"
        Me.btnVenta4.UseVisualStyleBackColor = True
        '
        'btnVenta3
        '
        Me.btnVenta3.Location = New System.Drawing.Point(416, 58)
        Me.btnVenta3.Name = "btnVenta3"
        Me.btnVenta3.Size = New System.Drawing.Size(144, 140)
        Me.btnVenta3.TabIndex = 8
        Me.btnVenta3.Text = "3"
        Me.btnVenta3.UseVisualStyleBackColor = True
        '
        'btnVenta8
        '
        Me.btnVenta8.Location = New System.Drawing.Point(566, 204)
        Me.btnVenta8.Name = "btnVenta8"
        Me.btnVenta8.Size = New System.Drawing.Size(144, 140)
        Me.btnVenta8.TabIndex = 11
        Me.btnVenta8.Text = "8"
        Me.btnVenta8.UseVisualStyleBackColor = True
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(721, 356)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnVenta8)
        Me.Controls.Add(Me.btnVenta4)
        Me.Controls.Add(Me.btnVenta7)
        Me.Controls.Add(Me.btnVenta3)
        Me.Controls.Add(Me.btnVenta6)
        Me.Controls.Add(Me.btnVenta2)
        Me.Controls.Add(Me.btnVenta5)
        Me.Controls.Add(Me.btnVenta1)
        Me.Controls.Add(Me.btnCobrarEnUna)
        Me.Controls.Add(Me.btnAbajo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnArriba)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "SELECTVENTARESYAURANT"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cobrar Cuenta"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnArriba As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents btnAbajo As Button
    Friend WithEvents btnCobrarEnUna As Button
    Friend WithEvents btnVenta1 As Button
    Friend WithEvents btnVenta5 As Button
    Friend WithEvents btnVenta2 As Button
    Friend WithEvents btnVenta6 As Button
    Friend WithEvents btnVenta7 As Button
    Friend WithEvents btnVenta4 As Button
    Friend WithEvents btnVenta3 As Button
    Friend WithEvents btnVenta8 As Button
End Class
