Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtAccount = New System.Windows.Forms.TextBox()
        Me.txtAccountKey = New System.Windows.Forms.TextBox()
        Me.txtAppKey = New System.Windows.Forms.TextBox()
        Me.txtCommerceName = New System.Windows.Forms.TextBox()
        Me.txtTransacciones = New System.Windows.Forms.TextBox()
        Me.txtTelefono = New System.Windows.Forms.TextBox()
        Me.cmdGuardar = New System.Windows.Forms.Button()
        Me.cmdConsultar = New System.Windows.Forms.Button()
        Me.cmdCerrar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 26)
        Me.Label1.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Cuenta"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 69)
        Me.Label2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(114, 20)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Llave Cuenta"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(20, 112)
        Me.Label3.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(138, 20)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Llave Aplicación"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(20, 155)
        Me.Label4.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(180, 20)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Nombre del Comercio"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(20, 198)
        Me.Label5.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(125, 20)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Telefono por Defecto"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(20, 241)
        Me.Label6.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(125, 20)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Transacciones"
        '
        'txtAccount
        '
        Me.txtAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAccount.Location = New System.Drawing.Point(210, 18)
        Me.txtAccount.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.txtAccount.MaxLength = 20
        Me.txtAccount.Name = "txtAccount"
        Me.txtAccount.Size = New System.Drawing.Size(439, 26)
        Me.txtAccount.TabIndex = 6
        '
        'txtAccountKey
        '
        Me.txtAccountKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAccountKey.Location = New System.Drawing.Point(210, 62)
        Me.txtAccountKey.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.txtAccountKey.MaxLength = 36
        Me.txtAccountKey.Name = "txtAccountKey"
        Me.txtAccountKey.Size = New System.Drawing.Size(439, 26)
        Me.txtAccountKey.TabIndex = 7
        '
        'txtAppKey
        '
        Me.txtAppKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAppKey.Location = New System.Drawing.Point(210, 105)
        Me.txtAppKey.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.txtAppKey.MaxLength = 36
        Me.txtAppKey.Name = "txtAppKey"
        Me.txtAppKey.Size = New System.Drawing.Size(439, 26)
        Me.txtAppKey.TabIndex = 8
        '
        'txtCommerceName
        '
        Me.txtCommerceName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCommerceName.Location = New System.Drawing.Point(210, 148)
        Me.txtCommerceName.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.txtCommerceName.MaxLength = 40
        Me.txtCommerceName.Name = "txtCommerceName"
        Me.txtCommerceName.Size = New System.Drawing.Size(439, 26)
        Me.txtCommerceName.TabIndex = 9
        '
        'txtTransacciones
        '
        Me.txtTransacciones.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTransacciones.Location = New System.Drawing.Point(210, 234)
        Me.txtTransacciones.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.txtTransacciones.Name = "txtTransacciones"
        Me.txtTransacciones.ReadOnly = True
        Me.txtTransacciones.Size = New System.Drawing.Size(439, 26)
        Me.txtTransacciones.TabIndex = 10
        '
        'txtTelefono
        '
        Me.txtTelefono.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTelefono.Location = New System.Drawing.Point(210, 191)
        Me.txtTelefono.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.txtTelefono.Name = "txtTelefono"
        Me.txtTelefono.Size = New System.Drawing.Size(439, 26)
        Me.txtTelefono.TabIndex = 10
        Me.txtTelefono.MaxLength = 10
        '
        'cmdGuardar
        '
        Me.cmdGuardar.BackColor = System.Drawing.Color.FromArgb(CType(CType(22, Byte), Integer), CType(CType(160, Byte), Integer), CType(CType(134, Byte), Integer))
        Me.cmdGuardar.ForeColor = System.Drawing.Color.White
        Me.cmdGuardar.Location = New System.Drawing.Point(24, 270)
        Me.cmdGuardar.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.cmdGuardar.Name = "cmdGuardar"
        Me.cmdGuardar.Size = New System.Drawing.Size(200, 64)
        Me.cmdGuardar.TabIndex = 11
        Me.cmdGuardar.Text = "Guarda Configuración"
        Me.cmdGuardar.UseVisualStyleBackColor = False
        '
        'cmdConsultar
        '
        Me.cmdConsultar.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(146, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdConsultar.ForeColor = System.Drawing.Color.White
        Me.cmdConsultar.Location = New System.Drawing.Point(234, 270)
        Me.cmdConsultar.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.cmdConsultar.Name = "cmdConsultar"
        Me.cmdConsultar.Size = New System.Drawing.Size(200, 64)
        Me.cmdConsultar.TabIndex = 12
        Me.cmdConsultar.Text = "Consulta Transacciones"
        Me.cmdConsultar.UseVisualStyleBackColor = False
        '
        'cmdCerrar
        '
        Me.cmdCerrar.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(85, Byte), Integer))
        Me.cmdCerrar.ForeColor = System.Drawing.Color.White
        Me.cmdCerrar.Location = New System.Drawing.Point(449, 270)
        Me.cmdCerrar.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.cmdCerrar.Name = "cmdCerrar"
        Me.cmdCerrar.Size = New System.Drawing.Size(200, 64)
        Me.cmdCerrar.TabIndex = 13
        Me.cmdCerrar.Text = "Salir"
        Me.cmdCerrar.UseVisualStyleBackColor = False
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(661, 341)
        Me.Controls.Add(Me.cmdCerrar)
        Me.Controls.Add(Me.cmdConsultar)
        Me.Controls.Add(Me.cmdGuardar)
        Me.Controls.Add(Me.txtTransacciones)
        Me.Controls.Add(Me.txtCommerceName)
        Me.Controls.Add(Me.txtAppKey)
        Me.Controls.Add(Me.txtAccountKey)
        Me.Controls.Add(Me.txtAccount)
        Me.Controls.Add(Me.txtTelefono)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.Name = "frmConfigWS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuración"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents txtAccount As TextBox
    Friend WithEvents txtAccountKey As TextBox
    Friend WithEvents txtAppKey As TextBox
    Friend WithEvents txtCommerceName As TextBox
    Friend WithEvents txtTransacciones As TextBox
    Friend WithEvents txtTelefono As TextBox
    Friend WithEvents cmdGuardar As Button
    Friend WithEvents cmdConsultar As Button
    Friend WithEvents cmdCerrar As Button
End Class
