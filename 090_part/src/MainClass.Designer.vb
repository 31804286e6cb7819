Partial Class MainClass
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        Me.txtClave = New System.Windows.Forms.TextBox()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.txtFormato = New System.Windows.Forms.TextBox()
        Me.txtComision = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rdbAbono = New System.Windows.Forms.RadioButton()
        Me.rdbCargo = New System.Windows.Forms.RadioButton()
        Me.chkCajon = New System.Windows.Forms.CheckBox()
        Me.chkInterno = New System.Windows.Forms.CheckBox()
        Me.chkNumCuenta = New System.Windows.Forms.CheckBox()
        Me.ptbImagen = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.ofdArchivo = New System.Windows.Forms.OpenFileDialog()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.chkVista = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOrden = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtOpcion = New System.Windows.Forms.TextBox()
        Me.txtControl = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        CType(Me.ptbImagen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 18)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Clave"
        '
        'txtClave
        '
        Me.txtClave.Location = New System.Drawing.Point(121, 11)
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(137, 24)
        Me.txtClave.TabIndex = 0
        Me.txtClave.MaxLength = 3
        '
        'txtDescripcion
        '
        Me.txtDescripcion.Location = New System.Drawing.Point(121, 41)
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(307, 24)
        Me.txtDescripcion.TabIndex = 1
        '
        'txtFormato
        '
        Me.txtFormato.Location = New System.Drawing.Point(121, 71)
        Me.txtFormato.Name = "txtFormato"
        Me.txtFormato.Size = New System.Drawing.Size(307, 24)
        Me.txtFormato.TabIndex = 2
        '
        'txtComision
        '
        Me.txtComision.Location = New System.Drawing.Point(121, 143)
        Me.txtComision.Name = "txtComision"
        Me.txtComision.Size = New System.Drawing.Size(137, 24)
        Me.txtComision.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(98, 18)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Descripción"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 146)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(99, 18)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Comisión %"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 74)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 18)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Formato"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdbAbono)
        Me.GroupBox1.Controls.Add(Me.rdbCargo)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 212)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(432, 62)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Tipo"
        '
        'rdbAbono
        '
        Me.rdbAbono.AutoSize = True
        Me.rdbAbono.Location = New System.Drawing.Point(240, 23)
        Me.rdbAbono.Name = "rdbAbono"
        Me.rdbAbono.Size = New System.Drawing.Size(74, 22)
        Me.rdbAbono.TabIndex = 10
        Me.rdbAbono.TabStop = True
        Me.rdbAbono.Text = "Abono"
        Me.rdbAbono.UseVisualStyleBackColor = True
        '
        'rdbCargo
        '
        Me.rdbCargo.AutoSize = True
        Me.rdbCargo.Location = New System.Drawing.Point(88, 23)
        Me.rdbCargo.Name = "rdbCargo"
        Me.rdbCargo.Size = New System.Drawing.Size(72, 22)
        Me.rdbCargo.TabIndex = 9
        Me.rdbCargo.TabStop = True
        Me.rdbCargo.Text = "Cargo"
        Me.rdbCargo.UseVisualStyleBackColor = True
        '
        'chkCajon
        '
        Me.chkCajon.AutoSize = True
        Me.chkCajon.Location = New System.Drawing.Point(15, 290)
        Me.chkCajon.Name = "chkCajon"
        Me.chkCajon.Size = New System.Drawing.Size(227, 22)
        Me.chkCajon.TabIndex = 11
        Me.chkCajon.Text = "Control en cajón de dinero"
        Me.chkCajon.UseVisualStyleBackColor = True
        '
        'chkInterno
        '
        Me.chkInterno.AutoSize = True
        Me.chkInterno.Location = New System.Drawing.Point(255, 290)
        Me.chkInterno.Name = "chkInterno"
        Me.chkInterno.Size = New System.Drawing.Size(229, 22)
        Me.chkInterno.TabIndex = 12
        Me.chkInterno.Text = "De uso interno del sistema"
        Me.chkInterno.UseVisualStyleBackColor = True
        '
        'chkNumCuenta
        '
        Me.chkNumCuenta.AutoSize = True
        Me.chkNumCuenta.Location = New System.Drawing.Point(15, 318)
        Me.chkNumCuenta.Name = "chkNumCuenta"
        Me.chkNumCuenta.Size = New System.Drawing.Size(367, 22)
        Me.chkNumCuenta.TabIndex = 13
        Me.chkNumCuenta.Text = "Solicitar número de cuenta en punto de venta"
        Me.chkNumCuenta.UseVisualStyleBackColor = True
        '
        'ptbImagen
        '
        Me.ptbImagen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ptbImagen.Location = New System.Drawing.Point(453, 12)
        Me.ptbImagen.Name = "ptbImagen"
        Me.ptbImagen.Size = New System.Drawing.Size(255, 200)
        Me.ptbImagen.TabIndex = 12
        Me.ptbImagen.TabStop = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 110)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 18)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Imagen"
        '
        'btnAceptar
        '
        Me.btnAceptar.Location = New System.Drawing.Point(15, 369)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(206, 52)
        Me.btnAceptar.TabIndex = 14
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.BackColor = System.Drawing.Color.FromArgb(22, 160, 134)
        Me.btnAceptar.ForeColor = System.Drawing.Color.FromArgb(236, 240, 241)
        '
        'btnCancelar
        '
        Me.btnCancelar.Location = New System.Drawing.Point(255, 369)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(206, 52)
        Me.btnCancelar.TabIndex = 15
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        Me.btnCancelar.BackColor = System.Drawing.Color.FromArgb(205, 97, 85)
        Me.btnCancelar.ForeColor = System.Drawing.Color.FromArgb(236, 240, 241)
        '
        'ofdArchivo
        '
        Me.ofdArchivo.FileName = "OpenFileDialog1"
        '
        'btnBuscar
        '
        Me.btnBuscar.Location = New System.Drawing.Point(121, 101)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(307, 36)
        Me.btnBuscar.TabIndex = 4
        Me.btnBuscar.Text = "Agregar Imagen"
        Me.btnBuscar.UseVisualStyleBackColor = True
        Me.btnBuscar.BackColor = System.Drawing.Color.FromArgb(34, 146, 164)
        Me.btnBuscar.ForeColor = System.Drawing.Color.FromArgb(236, 240, 241)
        '
        'chkVista
        '
        Me.chkVista.AutoSize = True
        Me.chkVista.Location = New System.Drawing.Point(264, 145)
        Me.chkVista.Name = "chkVista"
        Me.chkVista.Size = New System.Drawing.Size(169, 22)
        Me.chkVista.TabIndex = 6
        Me.chkVista.Text = "Visualiza en Cobro"
        Me.chkVista.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(264, 179)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(54, 18)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Orden"
        '
        'txtOrden
        '
        Me.txtOrden.Location = New System.Drawing.Point(328, 179)
        Me.txtOrden.Name = "txtOrden"
        Me.txtOrden.Size = New System.Drawing.Size(100, 24)
        Me.txtOrden.TabIndex = 8
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 176)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 18)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Control"
        '
        'txtOpcion
        '
        Me.txtOpcion.Location = New System.Drawing.Point(121, 176)
        Me.txtOpcion.Name = "txtOpcion"
        Me.txtOpcion.Size = New System.Drawing.Size(54, 24)
        Me.txtOpcion.TabIndex = 7
        '
        'txtControl
        '
        Me.txtControl.Location = New System.Drawing.Point(193, 176)
        Me.txtControl.Name = "txtControl"
        Me.txtControl.ReadOnly = True
        Me.txtControl.Size = New System.Drawing.Size(65, 24)
        Me.txtControl.TabIndex = 19
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(730, 434)
        Me.MinimumSize = New System.Drawing.Size(530, 380)
        Me.Controls.Add(Me.txtControl)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtOpcion)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtOrden)
        Me.Controls.Add(Me.chkVista)
        Me.Controls.Add(Me.btnBuscar)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.ptbImagen)
        Me.Controls.Add(Me.chkNumCuenta)
        Me.Controls.Add(Me.chkInterno)
        Me.Controls.Add(Me.chkCajon)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtComision)
        Me.Controls.Add(Me.txtFormato)
        Me.Controls.Add(Me.txtDescripcion)
        Me.Controls.Add(Me.txtClave)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "frmConceptosCobro"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Conceptos de cuentas por cobrar"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.ptbImagen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents txtFormato As System.Windows.Forms.TextBox
    Friend WithEvents txtComision As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdbAbono As System.Windows.Forms.RadioButton
    Friend WithEvents rdbCargo As System.Windows.Forms.RadioButton
    Friend WithEvents chkCajon As System.Windows.Forms.CheckBox
    Friend WithEvents chkInterno As System.Windows.Forms.CheckBox
    Friend WithEvents chkNumCuenta As System.Windows.Forms.CheckBox
    Friend WithEvents ptbImagen As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents ofdArchivo As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents chkVista As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtOrden As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtOpcion As TextBox
    Friend WithEvents txtControl As TextBox
End Class
