Partial Class MainClass
    Inherits System.Windows.Forms.Form

    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents btnAceptar As Button
    Friend WithEvents btnCancelar As Button
    Sub inicializaComponentes()
        'DataGridView1
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        DirectCast(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Dim ControlStyle As New DataGridViewCellStyle()
        ControlStyle.BackColor = SystemColors.ButtonFace
        Me.DataGridView1.AlternatingRowsDefaultCellStyle = ControlStyle

        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(33, 32)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowTemplate.Height = 60
        Me.DataGridView1.Size = New System.Drawing.Size(797, 457)
        Me.DataGridView1.TabIndex = 0
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Top
        Me.DataGridView1.EditMode = DataGridViewEditMode.EditProgrammatically
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.Controls.Add(Me.DataGridView1)

        'btnAceptar

        Me.btnAceptar = New System.Windows.Forms.Button
        Me.btnAceptar.Location = New System.Drawing.Point(15, 465)
        Me.btnAceptar.Name = "btnBuscar"
        Me.btnAceptar.Size = New System.Drawing.Size(250, 96)
        Me.btnAceptar.TabIndex = 7
        Me.btnAceptar.Text = ""
        Me.btnAceptar.UseVisualStyleBackColor = True
        Me.btnAceptar.Image = Image.FromFile(AppPath + "/interface/imagenes/oksmall.jpg")
        Me.Controls.Add(Me.btnAceptar)

        ' btnCancelar

        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnCancelar.Location = New System.Drawing.Point(280, 465)
        Me.btnCancelar.Name = "btnBuscar"
        Me.btnCancelar.Size = New System.Drawing.Size(250, 96)
        Me.btnCancelar.TabIndex = 8
        Me.btnCancelar.Text = ""
        Me.btnCancelar.UseVisualStyleBackColor = True
        Me.btnCancelar.Image = Image.FromFile(AppPath + "/interface/imagenes/salir.jpg")
        Me.Controls.Add(Me.btnCancelar)

        'frmLogin
        Me.AutoScaleDimensions = New System.Drawing.SizeF(11.0!, 21.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(600, 576)
        Me.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Importar Bitacora"
        DirectCast(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
