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
        Me.btnCambiar = New System.Windows.Forms.Button()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.Editor = New System.Windows.Forms.TextBox()
        Me.txtFields0 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'btnCambiar
        '
        Me.btnCambiar.Location = New System.Drawing.Point(12, 12)
        Me.btnCambiar.Name = "btnCambiar"
        Me.btnCambiar.Size = New System.Drawing.Size(128, 54)
        Me.btnCambiar.TabIndex = 0
        Me.btnCambiar.Text = "Cambiar Orden"
        Me.btnCambiar.UseVisualStyleBackColor = True
        '
        'btnEliminar
        '
        Me.btnEliminar.Location = New System.Drawing.Point(146, 12)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(128, 54)
        Me.btnEliminar.TabIndex = 1
        Me.btnEliminar.Text = "Eliminar de la orden"
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'btnSalir
        '
        Me.btnSalir.Location = New System.Drawing.Point(444, 12)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(128, 54)
        Me.btnSalir.TabIndex = 2
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.UseVisualStyleBackColor = True
        '
        'Editor
        '
        Me.Editor.Location = New System.Drawing.Point(13, 72)
        Me.Editor.Multiline = True
        Me.Editor.Name = "Editor"
        Me.Editor.Size = New System.Drawing.Size(559, 260)
        Me.Editor.TabIndex = 3
        '
        'txtFields0
        '
        Me.txtFields0.Location = New System.Drawing.Point(12, 344)
        Me.txtFields0.Name = "txtFields0"
        Me.txtFields0.Size = New System.Drawing.Size(100, 20)
        Me.txtFields0.TabIndex = 4
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 376)
        Me.Controls.Add(Me.txtFields0)
        Me.Controls.Add(Me.Editor)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.btnCambiar)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "R_OPCIONESPLATILLO"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "R_OPCIONESPLATILLO"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCambiar As System.Windows.Forms.Button
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents Editor As System.Windows.Forms.TextBox
    Friend WithEvents txtFields0 As System.Windows.Forms.TextBox
End Class
