Partial Class newConnection
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
    Public Sub InitializeComponent()
        Me.topPanel = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.txtDataSource = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDataDatabase = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDataLogin = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDataPassword = New System.Windows.Forms.TextBox()
        Me.btnConfirm = New System.Windows.Forms.Button()
        Me.btnOut = New System.Windows.Forms.Button()
        Me.txtScriptsPassword = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtScriptsLogin = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtScriptsDataBase = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtScriptDataSource = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtNombreConexion = New System.Windows.Forms.TextBox()
        Me.txtMensajes = New System.Windows.Forms.RichTextBox()
        Me.btnProbar = New System.Windows.Forms.Button()
        Me.topPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'topPanel
        '
        Me.topPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.topPanel.Controls.Add(Me.Label4)
        Me.topPanel.Controls.Add(Me.lblTitle)
        Me.topPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.topPanel.Location = New System.Drawing.Point(0, 0)
        Me.topPanel.Name = "topPanel"
        Me.topPanel.Size = New System.Drawing.Size(1133, 91)
        Me.topPanel.TabIndex = 13
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(50, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(368, 22)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Agregando nueva conexión a base de datos"
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Yu Gothic", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(35, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(318, 38)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "FenriBex POS V24"
        '
        'txtDataSource
        '
        Me.txtDataSource.Location = New System.Drawing.Point(239, 186)
        Me.txtDataSource.Name = "txtDataSource"
        Me.txtDataSource.Size = New System.Drawing.Size(331, 28)
        Me.txtDataSource.TabIndex = 1
        Me.txtDataSource.Text = "tcp:localhost,53100"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 189)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(199, 22)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Data Source (Servidor)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 225)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(127, 22)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Base de datos"
        '
        'txtDataDatabase
        '
        Me.txtDataDatabase.Location = New System.Drawing.Point(239, 219)
        Me.txtDataDatabase.Name = "txtDataDatabase"
        Me.txtDataDatabase.Size = New System.Drawing.Size(331, 28)
        Me.txtDataDatabase.TabIndex = 2
        Me.txtDataDatabase.Text = "FenriBex20"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(20, 259)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 22)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Usuario"
        '
        'txtDataLogin
        '
        Me.txtDataLogin.Location = New System.Drawing.Point(239, 253)
        Me.txtDataLogin.Name = "txtDataLogin"
        Me.txtDataLogin.Size = New System.Drawing.Size(331, 28)
        Me.txtDataLogin.TabIndex = 3
        Me.txtDataLogin.Text = "sa"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(20, 292)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(90, 22)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "Password"
        '
        'txtDataPassword
        '
        Me.txtDataPassword.Location = New System.Drawing.Point(239, 289)
        Me.txtDataPassword.Name = "txtDataPassword"
        Me.txtDataPassword.Size = New System.Drawing.Size(331, 28)
        Me.txtDataPassword.TabIndex = 4
        Me.txtDataPassword.Text = "<password>"
        '
        'btnConfirm
        '
        Me.btnConfirm.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnConfirm.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConfirm.Location = New System.Drawing.Point(24, 439)
        Me.btnConfirm.Margin = New System.Windows.Forms.Padding(6)
        Me.btnConfirm.Name = "btnConfirm"
        Me.btnConfirm.Size = New System.Drawing.Size(352, 85)
        Me.btnConfirm.TabIndex = 9
        Me.btnConfirm.Text = "&Aceptar"
        Me.btnConfirm.UseVisualStyleBackColor = False
        '
        'btnOut
        '
        Me.btnOut.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnOut.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOut.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOut.Location = New System.Drawing.Point(382, 439)
        Me.btnOut.Margin = New System.Windows.Forms.Padding(6)
        Me.btnOut.Name = "btnOut"
        Me.btnOut.Size = New System.Drawing.Size(269, 85)
        Me.btnOut.TabIndex = 10
        Me.btnOut.Text = "&Cancelar"
        Me.btnOut.UseVisualStyleBackColor = False
        '
        'txtScriptsPassword
        '
        Me.txtScriptsPassword.Location = New System.Drawing.Point(796, 292)
        Me.txtScriptsPassword.Name = "txtScriptsPassword"
        Me.txtScriptsPassword.Size = New System.Drawing.Size(331, 28)
        Me.txtScriptsPassword.TabIndex = 8
        Me.txtScriptsPassword.Text = "<password>"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(577, 295)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(90, 22)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Password"
        '
        'txtScriptsLogin
        '
        Me.txtScriptsLogin.Location = New System.Drawing.Point(796, 256)
        Me.txtScriptsLogin.Name = "txtScriptsLogin"
        Me.txtScriptsLogin.Size = New System.Drawing.Size(331, 28)
        Me.txtScriptsLogin.TabIndex = 7
        Me.txtScriptsLogin.Text = "sa"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(577, 262)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(74, 22)
        Me.Label7.TabIndex = 31
        Me.Label7.Text = "Usuario"
        '
        'txtScriptsDataBase
        '
        Me.txtScriptsDataBase.Location = New System.Drawing.Point(796, 222)
        Me.txtScriptsDataBase.Name = "txtScriptsDataBase"
        Me.txtScriptsDataBase.Size = New System.Drawing.Size(331, 28)
        Me.txtScriptsDataBase.TabIndex = 6
        Me.txtScriptsDataBase.Text = "scriptsfenribex "
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(577, 228)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(127, 22)
        Me.Label8.TabIndex = 29
        Me.Label8.Text = "Base de datos"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(577, 192)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(199, 22)
        Me.Label9.TabIndex = 28
        Me.Label9.Text = "Data Source (Servidor)"
        '
        'txtScriptDataSource
        '
        Me.txtScriptDataSource.Location = New System.Drawing.Point(796, 189)
        Me.txtScriptDataSource.Name = "txtScriptDataSource"
        Me.txtScriptDataSource.Size = New System.Drawing.Size(331, 28)
        Me.txtScriptDataSource.TabIndex = 5
        Me.txtScriptDataSource.Text = "tcp:localhost,53100"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(20, 144)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(153, 22)
        Me.Label10.TabIndex = 35
        Me.Label10.Text = "Conexión a datos"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(577, 147)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(164, 22)
        Me.Label11.TabIndex = 36
        Me.Label11.Text = "Conexión a scripts"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(20, 104)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(200, 22)
        Me.Label12.TabIndex = 37
        Me.Label12.Text = "Nombre de la conexión"
        '
        'txtNombreConexion
        '
        Me.txtNombreConexion.Location = New System.Drawing.Point(239, 104)
        Me.txtNombreConexion.Name = "txtNombreConexion"
        Me.txtNombreConexion.Size = New System.Drawing.Size(888, 28)
        Me.txtNombreConexion.TabIndex = 0
        '
        'txtMensajes
        '
        Me.txtMensajes.BackColor = System.Drawing.Color.Black
        Me.txtMensajes.ForeColor = System.Drawing.Color.Lime
        Me.txtMensajes.Location = New System.Drawing.Point(24, 345)
        Me.txtMensajes.Name = "txtMensajes"
        Me.txtMensajes.Size = New System.Drawing.Size(1103, 85)
        Me.txtMensajes.TabIndex = 38
        Me.txtMensajes.Text = ""
        '
        'btnProbar
        '
        Me.btnProbar.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnProbar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnProbar.Location = New System.Drawing.Point(858, 439)
        Me.btnProbar.Margin = New System.Windows.Forms.Padding(6)
        Me.btnProbar.Name = "btnProbar"
        Me.btnProbar.Size = New System.Drawing.Size(269, 85)
        Me.btnProbar.TabIndex = 39
        Me.btnProbar.Text = "&Probar"
        Me.btnProbar.UseVisualStyleBackColor = False
        '
        'CONEXIONES
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1133, 539)
        Me.Controls.Add(Me.btnProbar)
        Me.Controls.Add(Me.txtMensajes)
        Me.Controls.Add(Me.txtNombreConexion)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtScriptsPassword)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtScriptsLogin)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtScriptsDataBase)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtScriptDataSource)
        Me.Controls.Add(Me.btnOut)
        Me.Controls.Add(Me.btnConfirm)
        Me.Controls.Add(Me.txtDataPassword)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtDataLogin)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtDataDatabase)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtDataSource)
        Me.Controls.Add(Me.topPanel)
        Me.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold)
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "CONEXIONES"
        Me.Text = "Nueva Conexión"
        Me.topPanel.ResumeLayout(False)
        Me.topPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents topPanel As System.Windows.Forms.Panel
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents lblTitle As System.Windows.Forms.Label
    Public WithEvents txtDataSource As System.Windows.Forms.TextBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents txtDataDatabase As System.Windows.Forms.TextBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents txtDataLogin As System.Windows.Forms.TextBox
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents txtDataPassword As System.Windows.Forms.TextBox
    Public WithEvents btnConfirm As System.Windows.Forms.Button
    Public WithEvents btnOut As System.Windows.Forms.Button
    Public WithEvents txtScriptsPassword As System.Windows.Forms.TextBox
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents txtScriptsLogin As System.Windows.Forms.TextBox
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents txtScriptsDataBase As System.Windows.Forms.TextBox
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents txtScriptDataSource As System.Windows.Forms.TextBox
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents Label11 As System.Windows.Forms.Label
    Public WithEvents Label12 As System.Windows.Forms.Label
    Public WithEvents txtNombreConexion As System.Windows.Forms.TextBox
    Public WithEvents txtMensajes As System.Windows.Forms.RichTextBox
    Public WithEvents btnProbar As System.Windows.Forms.Button
End Class
