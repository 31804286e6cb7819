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
        Me.btnNotas5 = New System.Windows.Forms.Button
        Me.btnNotas4 = New System.Windows.Forms.Button
        Me.btnNotas3 = New System.Windows.Forms.Button
        Me.btnNotas2 = New System.Windows.Forms.Button
        Me.btnNotas1 = New System.Windows.Forms.Button
        Me.txtOpcion5 = New System.Windows.Forms.TextBox
        Me.txtOpcion4 = New System.Windows.Forms.TextBox
        Me.txtOpcion3 = New System.Windows.Forms.TextBox
        Me.txtOpcion2 = New System.Windows.Forms.TextBox
        Me.txtOpcion1 = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOpcion53 = New System.Windows.Forms.Button
        Me.btnOpcion43 = New System.Windows.Forms.Button
        Me.btnOpcion33 = New System.Windows.Forms.Button
        Me.btnOpcion23 = New System.Windows.Forms.Button
        Me.btnOpcion13 = New System.Windows.Forms.Button
        Me.btnOpcion52 = New System.Windows.Forms.Button
        Me.btnOpcion42 = New System.Windows.Forms.Button
        Me.btnOpcion32 = New System.Windows.Forms.Button
        Me.btnOpcion22 = New System.Windows.Forms.Button
        Me.btnOpcion12 = New System.Windows.Forms.Button
        Me.btnOpcion51 = New System.Windows.Forms.Button
        Me.btnOpcion41 = New System.Windows.Forms.Button
        Me.btnOpcion31 = New System.Windows.Forms.Button
        Me.btnOpcion21 = New System.Windows.Forms.Button
        Me.btnOpcion11 = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.btnComponente5 = New System.Windows.Forms.Button
        Me.btnComponente4 = New System.Windows.Forms.Button
        Me.btnComponente3 = New System.Windows.Forms.Button
        Me.btnComponente2 = New System.Windows.Forms.Button
        Me.btnComponente1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnNotas5
        '
        Me.btnNotas5.Location = New System.Drawing.Point(958, 232)
        Me.btnNotas5.Name = "btnNotas5"
        Me.btnNotas5.Size = New System.Drawing.Size(122, 37)
        Me.btnNotas5.TabIndex = 71
        Me.btnNotas5.Text = "Notas"
        Me.btnNotas5.UseVisualStyleBackColor = True
        '
        'btnNotas4
        '
        Me.btnNotas4.Location = New System.Drawing.Point(958, 177)
        Me.btnNotas4.Name = "btnNotas4"
        Me.btnNotas4.Size = New System.Drawing.Size(122, 37)
        Me.btnNotas4.TabIndex = 70
        Me.btnNotas4.Text = "Notas"
        Me.btnNotas4.UseVisualStyleBackColor = True
        '
        'btnNotas3
        '
        Me.btnNotas3.Location = New System.Drawing.Point(958, 122)
        Me.btnNotas3.Name = "btnNotas3"
        Me.btnNotas3.Size = New System.Drawing.Size(122, 37)
        Me.btnNotas3.TabIndex = 69
        Me.btnNotas3.Text = "Notas"
        Me.btnNotas3.UseVisualStyleBackColor = True
        '
        'btnNotas2
        '
        Me.btnNotas2.Location = New System.Drawing.Point(958, 67)
        Me.btnNotas2.Name = "btnNotas2"
        Me.btnNotas2.Size = New System.Drawing.Size(122, 37)
        Me.btnNotas2.TabIndex = 68
        Me.btnNotas2.Text = "Notas"
        Me.btnNotas2.UseVisualStyleBackColor = True
        '
        'btnNotas1
        '
        Me.btnNotas1.Location = New System.Drawing.Point(958, 12)
        Me.btnNotas1.Name = "btnNotas1"
        Me.btnNotas1.Size = New System.Drawing.Size(122, 37)
        Me.btnNotas1.TabIndex = 67
        Me.btnNotas1.Text = "Notas"
        Me.btnNotas1.UseVisualStyleBackColor = True
        '
        'txtOpcion5
        '
        Me.txtOpcion5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.txtOpcion5.Location = New System.Drawing.Point(721, 247)
        Me.txtOpcion5.Name = "txtOpcion5"
        Me.txtOpcion5.Size = New System.Drawing.Size(231, 21)
        Me.txtOpcion5.TabIndex = 66
        '
        'txtOpcion4
        '
        Me.txtOpcion4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.txtOpcion4.Location = New System.Drawing.Point(721, 192)
        Me.txtOpcion4.Name = "txtOpcion4"
        Me.txtOpcion4.Size = New System.Drawing.Size(231, 21)
        Me.txtOpcion4.TabIndex = 65
        '
        'txtOpcion3
        '
        Me.txtOpcion3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.txtOpcion3.Location = New System.Drawing.Point(721, 137)
        Me.txtOpcion3.Name = "txtOpcion3"
        Me.txtOpcion3.Size = New System.Drawing.Size(231, 21)
        Me.txtOpcion3.TabIndex = 64
        '
        'txtOpcion2
        '
        Me.txtOpcion2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.txtOpcion2.Location = New System.Drawing.Point(721, 82)
        Me.txtOpcion2.Name = "txtOpcion2"
        Me.txtOpcion2.Size = New System.Drawing.Size(231, 21)
        Me.txtOpcion2.TabIndex = 63
        '
        'txtOpcion1
        '
        Me.txtOpcion1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.txtOpcion1.Location = New System.Drawing.Point(721, 27)
        Me.txtOpcion1.Name = "txtOpcion1"
        Me.txtOpcion1.Size = New System.Drawing.Size(231, 21)
        Me.txtOpcion1.TabIndex = 62
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(657, 250)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(58, 13)
        Me.Label5.TabIndex = 61
        Me.Label5.Text = "Opción 5"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(657, 195)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(58, 13)
        Me.Label4.TabIndex = 60
        Me.Label4.Text = "Opción 4"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(657, 140)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 13)
        Me.Label3.TabIndex = 59
        Me.Label3.Text = "Opción 3"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(657, 85)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 58
        Me.Label2.Text = "Opción 2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(657, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 13)
        Me.Label1.TabIndex = 57
        Me.Label1.Text = "Opción 1"
        '
        'btnOpcion53
        '
        Me.btnOpcion53.Location = New System.Drawing.Point(486, 232)
        Me.btnOpcion53.Name = "btnOpcion53"
        Me.btnOpcion53.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion53.TabIndex = 56
        Me.btnOpcion53.Text = "Button17"
        Me.btnOpcion53.UseVisualStyleBackColor = True
        '
        'btnOpcion43
        '
        Me.btnOpcion43.Location = New System.Drawing.Point(486, 177)
        Me.btnOpcion43.Name = "btnOpcion43"
        Me.btnOpcion43.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion43.TabIndex = 55
        Me.btnOpcion43.Text = "Button18"
        Me.btnOpcion43.UseVisualStyleBackColor = True
        '
        'btnOpcion33
        '
        Me.btnOpcion33.Location = New System.Drawing.Point(486, 122)
        Me.btnOpcion33.Name = "btnOpcion33"
        Me.btnOpcion33.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion33.TabIndex = 54
        Me.btnOpcion33.Text = "Button19"
        Me.btnOpcion33.UseVisualStyleBackColor = True
        '
        'btnOpcion23
        '
        Me.btnOpcion23.Location = New System.Drawing.Point(486, 67)
        Me.btnOpcion23.Name = "btnOpcion23"
        Me.btnOpcion23.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion23.TabIndex = 53
        Me.btnOpcion23.Text = "Button20"
        Me.btnOpcion23.UseVisualStyleBackColor = True
        '
        'btnOpcion13
        '
        Me.btnOpcion13.Location = New System.Drawing.Point(486, 12)
        Me.btnOpcion13.Name = "btnOpcion13"
        Me.btnOpcion13.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion13.TabIndex = 52
        Me.btnOpcion13.Text = "Button21"
        Me.btnOpcion13.UseVisualStyleBackColor = True
        '
        'btnOpcion52
        '
        Me.btnOpcion52.Location = New System.Drawing.Point(328, 232)
        Me.btnOpcion52.Name = "btnOpcion52"
        Me.btnOpcion52.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion52.TabIndex = 51
        Me.btnOpcion52.Text = "Button12"
        Me.btnOpcion52.UseVisualStyleBackColor = True
        '
        'btnOpcion42
        '
        Me.btnOpcion42.Location = New System.Drawing.Point(328, 177)
        Me.btnOpcion42.Name = "btnOpcion42"
        Me.btnOpcion42.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion42.TabIndex = 50
        Me.btnOpcion42.Text = "Button13"
        Me.btnOpcion42.UseVisualStyleBackColor = True
        '
        'btnOpcion32
        '
        Me.btnOpcion32.Location = New System.Drawing.Point(328, 122)
        Me.btnOpcion32.Name = "btnOpcion32"
        Me.btnOpcion32.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion32.TabIndex = 49
        Me.btnOpcion32.Text = "Button14"
        Me.btnOpcion32.UseVisualStyleBackColor = True
        '
        'btnOpcion22
        '
        Me.btnOpcion22.Location = New System.Drawing.Point(328, 67)
        Me.btnOpcion22.Name = "btnOpcion22"
        Me.btnOpcion22.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion22.TabIndex = 48
        Me.btnOpcion22.Text = "Button15"
        Me.btnOpcion22.UseVisualStyleBackColor = True
        '
        'btnOpcion12
        '
        Me.btnOpcion12.Location = New System.Drawing.Point(328, 12)
        Me.btnOpcion12.Name = "btnOpcion12"
        Me.btnOpcion12.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion12.TabIndex = 47
        Me.btnOpcion12.Text = "Button16"
        Me.btnOpcion12.UseVisualStyleBackColor = True
        '
        'btnOpcion51
        '
        Me.btnOpcion51.Location = New System.Drawing.Point(170, 232)
        Me.btnOpcion51.Name = "btnOpcion51"
        Me.btnOpcion51.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion51.TabIndex = 46
        Me.btnOpcion51.Text = "Button7"
        Me.btnOpcion51.UseVisualStyleBackColor = True
        '
        'btnOpcion41
        '
        Me.btnOpcion41.Location = New System.Drawing.Point(170, 177)
        Me.btnOpcion41.Name = "btnOpcion41"
        Me.btnOpcion41.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion41.TabIndex = 45
        Me.btnOpcion41.Text = "Button8"
        Me.btnOpcion41.UseVisualStyleBackColor = True
        '
        'btnOpcion31
        '
        Me.btnOpcion31.Location = New System.Drawing.Point(170, 122)
        Me.btnOpcion31.Name = "btnOpcion31"
        Me.btnOpcion31.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion31.TabIndex = 44
        Me.btnOpcion31.Text = "Button9"
        Me.btnOpcion31.UseVisualStyleBackColor = True
        '
        'btnOpcion21
        '
        Me.btnOpcion21.Location = New System.Drawing.Point(170, 67)
        Me.btnOpcion21.Name = "btnOpcion21"
        Me.btnOpcion21.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion21.TabIndex = 43
        Me.btnOpcion21.Text = "Button10"
        Me.btnOpcion21.UseVisualStyleBackColor = True
        '
        'btnOpcion11
        '
        Me.btnOpcion11.Location = New System.Drawing.Point(170, 12)
        Me.btnOpcion11.Name = "btnOpcion11"
        Me.btnOpcion11.Size = New System.Drawing.Size(152, 49)
        Me.btnOpcion11.TabIndex = 42
        Me.btnOpcion11.Text = "Button11"
        Me.btnOpcion11.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.Location = New System.Drawing.Point(12, 287)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(940, 98)
        Me.btnAceptar.TabIndex = 41
        Me.btnAceptar.Text = "Salvar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnComponente5
        '
        Me.btnComponente5.Location = New System.Drawing.Point(12, 232)
        Me.btnComponente5.Name = "btnComponente5"
        Me.btnComponente5.Size = New System.Drawing.Size(152, 49)
        Me.btnComponente5.TabIndex = 40
        Me.btnComponente5.Text = "Button5"
        Me.btnComponente5.UseVisualStyleBackColor = True
        '
        'btnComponente4
        '
        Me.btnComponente4.Location = New System.Drawing.Point(12, 177)
        Me.btnComponente4.Name = "btnComponente4"
        Me.btnComponente4.Size = New System.Drawing.Size(152, 49)
        Me.btnComponente4.TabIndex = 39
        Me.btnComponente4.Text = "Button4"
        Me.btnComponente4.UseVisualStyleBackColor = True
        '
        'btnComponente3
        '
        Me.btnComponente3.Location = New System.Drawing.Point(12, 122)
        Me.btnComponente3.Name = "btnComponente3"
        Me.btnComponente3.Size = New System.Drawing.Size(152, 49)
        Me.btnComponente3.TabIndex = 38
        Me.btnComponente3.Text = "Button3"
        Me.btnComponente3.UseVisualStyleBackColor = True
        '
        'btnComponente2
        '
        Me.btnComponente2.Location = New System.Drawing.Point(12, 67)
        Me.btnComponente2.Name = "btnComponente2"
        Me.btnComponente2.Size = New System.Drawing.Size(152, 49)
        Me.btnComponente2.TabIndex = 37
        Me.btnComponente2.Text = "Button2"
        Me.btnComponente2.UseVisualStyleBackColor = True
        '
        'btnComponente1
        '
        Me.btnComponente1.Location = New System.Drawing.Point(12, 12)
        Me.btnComponente1.Name = "btnComponente1"
        Me.btnComponente1.Size = New System.Drawing.Size(152, 49)
        Me.btnComponente1.TabIndex = 36
        Me.btnComponente1.Text = "Button1"
        Me.btnComponente1.UseVisualStyleBackColor = True
        '
        'RPREFERENCIAS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1092, 390)
        Me.Controls.Add(Me.btnNotas5)
        Me.Controls.Add(Me.btnNotas4)
        Me.Controls.Add(Me.btnNotas3)
        Me.Controls.Add(Me.btnNotas2)
        Me.Controls.Add(Me.btnNotas1)
        Me.Controls.Add(Me.txtOpcion5)
        Me.Controls.Add(Me.txtOpcion4)
        Me.Controls.Add(Me.txtOpcion3)
        Me.Controls.Add(Me.txtOpcion2)
        Me.Controls.Add(Me.txtOpcion1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnOpcion53)
        Me.Controls.Add(Me.btnOpcion43)
        Me.Controls.Add(Me.btnOpcion33)
        Me.Controls.Add(Me.btnOpcion23)
        Me.Controls.Add(Me.btnOpcion13)
        Me.Controls.Add(Me.btnOpcion52)
        Me.Controls.Add(Me.btnOpcion42)
        Me.Controls.Add(Me.btnOpcion32)
        Me.Controls.Add(Me.btnOpcion22)
        Me.Controls.Add(Me.btnOpcion12)
        Me.Controls.Add(Me.btnOpcion51)
        Me.Controls.Add(Me.btnOpcion41)
        Me.Controls.Add(Me.btnOpcion31)
        Me.Controls.Add(Me.btnOpcion21)
        Me.Controls.Add(Me.btnOpcion11)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnComponente5)
        Me.Controls.Add(Me.btnComponente4)
        Me.Controls.Add(Me.btnComponente3)
        Me.Controls.Add(Me.btnComponente2)
        Me.Controls.Add(Me.btnComponente1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "RPREFERENCIAS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Preferencias"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnNotas5 As System.Windows.Forms.Button
    Friend WithEvents btnNotas4 As System.Windows.Forms.Button
    Friend WithEvents btnNotas3 As System.Windows.Forms.Button
    Friend WithEvents btnNotas2 As System.Windows.Forms.Button
    Friend WithEvents btnNotas1 As System.Windows.Forms.Button
    Friend WithEvents txtOpcion5 As System.Windows.Forms.TextBox
    Friend WithEvents txtOpcion4 As System.Windows.Forms.TextBox
    Friend WithEvents txtOpcion3 As System.Windows.Forms.TextBox
    Friend WithEvents txtOpcion2 As System.Windows.Forms.TextBox
    Friend WithEvents txtOpcion1 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOpcion53 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion43 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion33 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion23 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion13 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion52 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion42 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion32 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion22 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion12 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion51 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion41 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion31 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion21 As System.Windows.Forms.Button
    Friend WithEvents btnOpcion11 As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnComponente5 As System.Windows.Forms.Button
    Friend WithEvents btnComponente4 As System.Windows.Forms.Button
    Friend WithEvents btnComponente3 As System.Windows.Forms.Button
    Friend WithEvents btnComponente2 As System.Windows.Forms.Button
    Friend WithEvents btnComponente1 As System.Windows.Forms.Button

End Class
