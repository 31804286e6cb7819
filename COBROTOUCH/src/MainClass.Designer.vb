Partial Class MainClass
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents dgvPagos As System.Windows.Forms.DataGridView
    Friend WithEvents lblCambio As System.Windows.Forms.Label
    Friend WithEvents btnCobrar As System.Windows.Forms.Button
    Friend WithEvents btnCredito As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.lblTotal = New System.Windows.Forms.Label
        Me.dgvPagos = New System.Windows.Forms.DataGridView
        Me.lblCambio = New System.Windows.Forms.Label
        Me.btnCobrar = New System.Windows.Forms.Button
        Me.btnCredito = New System.Windows.Forms.Button
        Me.btnCancelar = New System.Windows.Forms.Button
        CType(Me.dgvPagos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTotal
        '
        Me.lblTotal.Font = New System.Drawing.Font("Arial Black", 20.0!, System.Drawing.FontStyle.Bold)
        Me.lblTotal.Location = New System.Drawing.Point(12, 10)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(560, 45)
        '
        'dgvPagos: la forma de pago y su importe, que el cajero captura
        '
        Me.dgvPagos.AllowUserToAddRows = False
        Me.dgvPagos.AllowUserToDeleteRows = False
        Me.dgvPagos.Columns.Add("clave", "Clave")
        Me.dgvPagos.Columns.Add("descrip", "Forma de pago")
        Me.dgvPagos.Columns.Add("importe", "Importe")
        Me.dgvPagos.Columns(0).ReadOnly = True
        Me.dgvPagos.Columns(1).ReadOnly = True
        Me.dgvPagos.Columns(1).Width = 250
        Me.dgvPagos.Location = New System.Drawing.Point(12, 60)
        Me.dgvPagos.Name = "dgvPagos"
        Me.dgvPagos.RowTemplate.Height = 40
        Me.dgvPagos.Size = New System.Drawing.Size(560, 250)
        Me.dgvPagos.TabIndex = 0
        '
        'lblCambio
        '
        Me.lblCambio.Location = New System.Drawing.Point(12, 320)
        Me.lblCambio.Name = "lblCambio"
        Me.lblCambio.Size = New System.Drawing.Size(560, 30)
        '
        'btnCobrar
        '
        Me.btnCobrar.Location = New System.Drawing.Point(12, 360)
        Me.btnCobrar.Name = "btnCobrar"
        Me.btnCobrar.Size = New System.Drawing.Size(170, 70)
        Me.btnCobrar.TabIndex = 1
        Me.btnCobrar.Text = "C&obrar"
        '
        'btnCredito
        '
        Me.btnCredito.Location = New System.Drawing.Point(207, 360)
        Me.btnCredito.Name = "btnCredito"
        Me.btnCredito.Size = New System.Drawing.Size(170, 70)
        Me.btnCredito.TabIndex = 2
        Me.btnCredito.Text = "C&rédito"
        '
        'btnCancelar
        '
        Me.btnCancelar.Location = New System.Drawing.Point(402, 360)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(170, 70)
        Me.btnCancelar.TabIndex = 3
        Me.btnCancelar.Text = "&Cancelar"
        '
        'frmCobro
        '
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(584, 445)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.dgvPagos)
        Me.Controls.Add(Me.lblCambio)
        Me.Controls.Add(Me.btnCobrar)
        Me.Controls.Add(Me.btnCredito)
        Me.Controls.Add(Me.btnCancelar)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmCobro"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cobro"
        CType(Me.dgvPagos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
