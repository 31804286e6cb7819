Partial Class MainClass
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents btnAgregar As System.Windows.Forms.Button
    Friend WithEvents txtOrden As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtComando As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents Id As System.Windows.Forms.ColumnHeader
    Friend WithEvents Comando As System.Windows.Forms.ColumnHeader
    Friend WithEvents Proceso As System.Windows.Forms.ColumnHeader
    Friend WithEvents Orden As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnBusqueda3 As System.Windows.Forms.Button
    Friend WithEvents txtGrupo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents btnImagen As System.Windows.Forms.Button
    Friend WithEvents txtImagen As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents txtDescrip As System.Windows.Forms.TextBox

    Public Sub inicializaComponentes()
        Panel1 = New System.Windows.Forms.Panel
        txtDescrip = New System.Windows.Forms.TextBox
        btnImagen = New System.Windows.Forms.Button
        txtImagen = New System.Windows.Forms.TextBox
        Label5 = New System.Windows.Forms.Label
        btnBusqueda3 = New System.Windows.Forms.Button
        txtGrupo = New System.Windows.Forms.TextBox
        Label4 = New System.Windows.Forms.Label
        CheckBox2 = New System.Windows.Forms.CheckBox
        btnEliminar = New System.Windows.Forms.Button
        btnAgregar = New System.Windows.Forms.Button
        txtOrden = New System.Windows.Forms.TextBox
        Label3 = New System.Windows.Forms.Label
        Label2 = New System.Windows.Forms.Label
        txtComando = New System.Windows.Forms.TextBox
        Label1 = New System.Windows.Forms.Label
        Panel2 = New System.Windows.Forms.Panel
        btnCerrar = New System.Windows.Forms.Button
        ListView1 = New System.Windows.Forms.ListView
        Id = New System.Windows.Forms.ColumnHeader
        Comando = New System.Windows.Forms.ColumnHeader
        Proceso = New System.Windows.Forms.ColumnHeader
        Orden = New System.Windows.Forms.ColumnHeader
        OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        ImageList1 = New System.Windows.Forms.ImageList
        Panel1.SuspendLayout()
        Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Panel1.Controls.Add(txtDescrip)
        Panel1.Controls.Add(btnImagen)
        Panel1.Controls.Add(txtImagen)
        Panel1.Controls.Add(Label5)
        Panel1.Controls.Add(btnBusqueda3)
        Panel1.Controls.Add(txtGrupo)
        Panel1.Controls.Add(Label4)
        Panel1.Controls.Add(CheckBox2)
        Panel1.Controls.Add(btnEliminar)
        Panel1.Controls.Add(btnAgregar)
        Panel1.Controls.Add(txtOrden)
        Panel1.Controls.Add(Label3)
        Panel1.Controls.Add(Label2)
        Panel1.Controls.Add(txtComando)
        Panel1.Controls.Add(Label1)
        Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Panel1.Location = New System.Drawing.Point(0, 0)
        Panel1.Name = "Panel1"
        Panel1.Size = New System.Drawing.Size(918, 192)
        Panel1.TabIndex = 0
        '
        'txtDescrip
        '
        txtDescrip.Location = New System.Drawing.Point(245, 40)
        txtDescrip.MaxLength = 250
        txtDescrip.Name = "txtDescrip"
        txtDescrip.Size = New System.Drawing.Size(322, 24)
        txtDescrip.TabIndex = 3
        '
        'btnImagen
        '
        btnImagen.BackColor = System.Drawing.Color.White
        btnImagen.Location = New System.Drawing.Point(585, 143)
        btnImagen.Name = "btnImagen"
        btnImagen.Size = New System.Drawing.Size(52, 35)
        btnImagen.TabIndex = 12
        btnImagen.Text = "..."
        btnImagen.UseVisualStyleBackColor = False
        '
        'txtImagen
        '
        txtImagen.Location = New System.Drawing.Point(244, 148)
        txtImagen.MaxLength = 5
        txtImagen.Name = "txtImagen"
        txtImagen.Size = New System.Drawing.Size(322, 24)
        txtImagen.TabIndex = 11
        '
        'Label5
        '
        Label5.AutoSize = True
        Label5.Location = New System.Drawing.Point(14, 151)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(56, 18)
        Label5.TabIndex = 20
        Label5.Text = "Imagen"
        '
        'btnBusqueda3
        '
        btnBusqueda3.BackColor = System.Drawing.Color.White
        btnBusqueda3.Location = New System.Drawing.Point(585, 102)
        btnBusqueda3.Name = "btnBusqueda3"
        btnBusqueda3.Size = New System.Drawing.Size(52, 35)
        btnBusqueda3.TabIndex = 10
        btnBusqueda3.UseVisualStyleBackColor = False
        '
        'txtGrupo
        '
        txtGrupo.Location = New System.Drawing.Point(244, 107)
        txtGrupo.MaxLength = 5
        txtGrupo.Name = "txtGrupo"
        txtGrupo.Size = New System.Drawing.Size(322, 24)
        txtGrupo.TabIndex = 9
        '
        'Label4
        '
        Label4.AutoSize = True
        Label4.Location = New System.Drawing.Point(13, 110)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(50, 18)
        Label4.TabIndex = 16
        Label4.Text = "Grupo"
        '
        'CheckBox2
        '
        CheckBox2.AutoSize = True
        CheckBox2.Location = New System.Drawing.Point(585, 8)
        CheckBox2.Name = "CheckBox2"
        CheckBox2.Size = New System.Drawing.Size(87, 22)
        CheckBox2.TabIndex = 2
        CheckBox2.Text = "Es grupo"
        CheckBox2.UseVisualStyleBackColor = True
        '
        'btnEliminar
        '
        btnEliminar.BackColor = System.Drawing.Color.White
        btnEliminar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        btnEliminar.Location = New System.Drawing.Point(783, 123)
        btnEliminar.Name = "btnEliminar"
        btnEliminar.Size = New System.Drawing.Size(108, 49)
        btnEliminar.TabIndex = 14
        btnEliminar.Text = "Eliminar"
        btnEliminar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        btnEliminar.UseVisualStyleBackColor = False
        '
        'btnAgregar
        '
        btnAgregar.BackColor = System.Drawing.Color.White
        btnAgregar.ForeColor = System.Drawing.Color.Black
        btnAgregar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        btnAgregar.Location = New System.Drawing.Point(669, 123)
        btnAgregar.Name = "btnAgregar"
        btnAgregar.Size = New System.Drawing.Size(108, 49)
        btnAgregar.TabIndex = 13
        btnAgregar.Text = "Agregar"
        btnAgregar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        btnAgregar.UseVisualStyleBackColor = False
        '
        'txtOrden
        '
        txtOrden.Location = New System.Drawing.Point(244, 70)
        txtOrden.MaxLength = 5
        txtOrden.Name = "txtOrden"
        txtOrden.Size = New System.Drawing.Size(322, 24)
        txtOrden.TabIndex = 8
        '
        'Label3
        '
        Label3.AutoSize = True
        Label3.Location = New System.Drawing.Point(12, 73)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(49, 18)
        Label3.TabIndex = 10
        Label3.Text = "Orden"
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(14, 43)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(87, 18)
        Label2.TabIndex = 8
        Label2.Text = "Descripcion"
        '
        'txtComando
        '
        txtComando.Location = New System.Drawing.Point(244, 6)
        txtComando.MaxLength = 5
        txtComando.Name = "txtComando"
        txtComando.Size = New System.Drawing.Size(322, 24)
        txtComando.TabIndex = 1
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(14, 8)
        Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(87, 18)
        Label1.TabIndex = 6
        Label1.Text = "Comando Z"
        '
        'Panel2
        '
        Panel2.Controls.Add(btnCerrar)
        Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Panel2.Location = New System.Drawing.Point(0, 546)
        Panel2.Name = "Panel2"
        Panel2.Size = New System.Drawing.Size(918, 80)
        Panel2.TabIndex = 16
        '
        'btnCerrar
        '
        btnCerrar.BackColor = System.Drawing.Color.White
        btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        btnCerrar.Location = New System.Drawing.Point(747, 15)
        btnCerrar.Name = "btnCerrar"
        btnCerrar.Size = New System.Drawing.Size(163, 53)
        btnCerrar.TabIndex = 17
        btnCerrar.Text = "&Cerrar"
        btnCerrar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        btnCerrar.UseVisualStyleBackColor = False
        '
        'ListView1
        '
        ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Id, Comando, Proceso, Orden})
        ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        ListView1.FullRowSelect = True
        ListView1.Location = New System.Drawing.Point(0, 192)
        ListView1.Name = "ListView1"
        ListView1.Size = New System.Drawing.Size(918, 354)
        ListView1.TabIndex = 15
        ListView1.UseCompatibleStateImageBehavior = False
        ListView1.View = System.Windows.Forms.View.Details
        '
        'Comando
        '
        Comando.Width = 100
        '
        'Proceso
        '
        Proceso.Width = 200
        '
        'OpenFileDialog1
        '
        OpenFileDialog1.FileName = ""
        '
        'ImageList1
        '
        ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'Form3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(918, 626)
        Me.Controls.Add(ListView1)
        Me.Controls.Add(Panel2)
        Me.Controls.Add(Panel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Form3"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mantenimiento menú de ayuda"
        Panel1.ResumeLayout(False)
        Panel1.PerformLayout()
        Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
