Partial Class MainClass
    Inherits System.Windows.Forms.Form

    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents btnAceptar As Button
    Friend WithEvents btnCancelar As Button

End Class
