Partial Class MainClass
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Do not modify the procedure using the Windows Form Designer.  
    'Make changes to it using the Windows Form Designer.  
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'frmAyudaPuntoDeVenta
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(703, 380)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAyudaPuntoDeVenta"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ayuda del punto de venta"
        Me.ResumeLayout(False)

    End Sub
End Class
