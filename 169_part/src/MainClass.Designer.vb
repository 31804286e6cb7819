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
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtLlaveA = New System.Windows.Forms.TextBox()
        Me.txtLlaveC = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtCorcheteC = New System.Windows.Forms.TextBox()
        Me.txtCorcheteA = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDosPuntos = New System.Windows.Forms.TextBox()
        Me.txtComillaD = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnSalir
        '
        Me.btnSalir.BackColor = System.Drawing.SystemColors.Control
        Me.btnSalir.Location = New System.Drawing.Point(146, 263)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(124, 43)
        Me.btnSalir.TabIndex = 7
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.UseVisualStyleBackColor = False
        Me.btnSalir.BackColor = Color.FromArgb(205, 97, 85)
        Me.btnSalir.ForeColor = Color.FromArgb(236, 240, 241)
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Location = New System.Drawing.Point(12, 263)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(124, 43)
        Me.btnAceptar.TabIndex = 6
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = False
        Me.btnAceptar.BackColor = Color.FromArgb(22, 160, 134)
        Me.btnAceptar.ForeColor = Color.FromArgb(236, 240, 241)
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 20)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Llave {"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 73)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(62, 20)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Llave }"
        '
        'txtLlaveA
        '
        Me.txtLlaveA.BackColor = System.Drawing.Color.White
        Me.txtLlaveA.Enabled = True
        Me.txtLlaveA.Location = New System.Drawing.Point(150, 31)
        Me.txtLlaveA.MaxLength = 2
        Me.txtLlaveA.Name = "txtLlaveA"
        Me.txtLlaveA.Size = New System.Drawing.Size(121, 26)
        Me.txtLlaveA.TabIndex = 0
        '
        'txtLlaveC
        '
        Me.txtLlaveC.BackColor = System.Drawing.Color.White
        Me.txtLlaveC.Enabled = True
        Me.txtLlaveC.Location = New System.Drawing.Point(150, 70)
        Me.txtLlaveC.MaxLength = 2
        Me.txtLlaveC.Name = "txtLlaveC"
        Me.txtLlaveC.Size = New System.Drawing.Size(121, 26)
        Me.txtLlaveC.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(85, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 20)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Caracteres"
        '
        'txtCorcheteC
        '
        Me.txtCorcheteC.BackColor = System.Drawing.Color.White
        Me.txtCorcheteC.Enabled = True
        Me.txtCorcheteC.Location = New System.Drawing.Point(146, 147)
        Me.txtCorcheteC.MaxLength = 2
        Me.txtCorcheteC.Name = "txtCorcheteC"
        Me.txtCorcheteC.Size = New System.Drawing.Size(121, 26)
        Me.txtCorcheteC.TabIndex = 3
        '
        'txtCorcheteA
        '
        Me.txtCorcheteA.BackColor = System.Drawing.Color.White
        Me.txtCorcheteA.Enabled = True
        Me.txtCorcheteA.Location = New System.Drawing.Point(146, 108)
        Me.txtCorcheteA.MaxLength = 2
        Me.txtCorcheteA.Name = "txtCorcheteA"
        Me.txtCorcheteA.Size = New System.Drawing.Size(121, 26)
        Me.txtCorcheteA.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 150)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(92, 20)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Corchete ]"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 114)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(92, 20)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Corchete ["
        '
        'txtDosPuntos
        '
        Me.txtDosPuntos.BackColor = System.Drawing.Color.White
        Me.txtDosPuntos.Enabled = True
        Me.txtDosPuntos.Location = New System.Drawing.Point(146, 223)
        Me.txtDosPuntos.MaxLength = 2
        Me.txtDosPuntos.Name = "txtDosPuntos"
        Me.txtDosPuntos.Size = New System.Drawing.Size(121, 26)
        Me.txtDosPuntos.TabIndex = 5
        '
        'txtComillaD
        '
        Me.txtComillaD.BackColor = System.Drawing.Color.White
        Me.txtComillaD.Enabled = True
        Me.txtComillaD.Location = New System.Drawing.Point(146, 184)
        Me.txtComillaD.MaxLength = 2
        Me.txtComillaD.Name = "txtComillaD"
        Me.txtComillaD.Size = New System.Drawing.Size(121, 26)
        Me.txtComillaD.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 226)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(112, 20)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Dos Puntos :"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 190)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(131, 20)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Comilla Doble """
        '
        'frmReemplazo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(297, 318)
        Me.MinimumSize = New System.Drawing.Size(297, 318)
        Me.Controls.Add(Me.txtDosPuntos)
        Me.Controls.Add(Me.txtComillaD)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtCorcheteC)
        Me.Controls.Add(Me.txtCorcheteA)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtLlaveC)
        Me.Controls.Add(Me.txtLlaveA)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.btnAceptar)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5)
        Me.Name = "frmReemplazo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Reemplazo JSON"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtLlaveA As System.Windows.Forms.TextBox
    Friend WithEvents txtLlaveC As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtCorcheteC As System.Windows.Forms.TextBox
    Friend WithEvents txtCorcheteA As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtDosPuntos As System.Windows.Forms.TextBox
    Friend WithEvents txtComillaD As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label

End Class
