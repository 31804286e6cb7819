Partial Class MainClass
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnYearMenos = New System.Windows.Forms.Button()
        Me.btnYearMas = New System.Windows.Forms.Button()
        Me.btnMesMas = New System.Windows.Forms.Button()
        Me.btnMesMenos = New System.Windows.Forms.Button()
        Me.lblYear = New System.Windows.Forms.Label()
        Me.lblMonth = New System.Windows.Forms.Label()
        Me.btnFecha1 = New System.Windows.Forms.Button()
        Me.btnFecha2 = New System.Windows.Forms.Button()
        Me.btnFecha3 = New System.Windows.Forms.Button()
        Me.btnFecha4 = New System.Windows.Forms.Button()
        Me.btnFecha5 = New System.Windows.Forms.Button()
        Me.btnFecha6 = New System.Windows.Forms.Button()
        Me.btnFecha7 = New System.Windows.Forms.Button()
        Me.btnFecha14 = New System.Windows.Forms.Button()
        Me.btnFecha13 = New System.Windows.Forms.Button()
        Me.btnFecha12 = New System.Windows.Forms.Button()
        Me.btnFecha11 = New System.Windows.Forms.Button()
        Me.btnFecha10 = New System.Windows.Forms.Button()
        Me.btnFecha9 = New System.Windows.Forms.Button()
        Me.btnFecha8 = New System.Windows.Forms.Button()
        Me.btnFecha21 = New System.Windows.Forms.Button()
        Me.btnFecha20 = New System.Windows.Forms.Button()
        Me.btnFecha19 = New System.Windows.Forms.Button()
        Me.btnFecha18 = New System.Windows.Forms.Button()
        Me.btnFecha17 = New System.Windows.Forms.Button()
        Me.btnFecha16 = New System.Windows.Forms.Button()
        Me.btnFecha15 = New System.Windows.Forms.Button()
        Me.btnFecha42 = New System.Windows.Forms.Button()
        Me.btnFecha41 = New System.Windows.Forms.Button()
        Me.btnFecha40 = New System.Windows.Forms.Button()
        Me.btnFecha39 = New System.Windows.Forms.Button()
        Me.btnFecha38 = New System.Windows.Forms.Button()
        Me.btnFecha37 = New System.Windows.Forms.Button()
        Me.btnFecha36 = New System.Windows.Forms.Button()
        Me.btnFecha35 = New System.Windows.Forms.Button()
        Me.btnFecha34 = New System.Windows.Forms.Button()
        Me.btnFecha33 = New System.Windows.Forms.Button()
        Me.btnFecha32 = New System.Windows.Forms.Button()
        Me.btnFecha31 = New System.Windows.Forms.Button()
        Me.btnFecha30 = New System.Windows.Forms.Button()
        Me.btnFecha29 = New System.Windows.Forms.Button()
        Me.btnFecha28 = New System.Windows.Forms.Button()
        Me.btnFecha27 = New System.Windows.Forms.Button()
        Me.btnFecha26 = New System.Windows.Forms.Button()
        Me.btnFecha25 = New System.Windows.Forms.Button()
        Me.btnFecha24 = New System.Windows.Forms.Button()
        Me.btnFecha23 = New System.Windows.Forms.Button()
        Me.btnFecha22 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtHora = New System.Windows.Forms.TextBox()
        Me.btnHoraMas = New System.Windows.Forms.Button()
        Me.btnHoraMenos = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnYearMenos
        '
        Me.btnYearMenos.Location = New System.Drawing.Point(12, 12)
        Me.btnYearMenos.Name = "btnYearMenos"
        Me.btnYearMenos.Size = New System.Drawing.Size(94, 35)
        Me.btnYearMenos.TabIndex = 0
        Me.btnYearMenos.Text = "<"
        Me.btnYearMenos.UseVisualStyleBackColor = True
        '
        'btnYearMas
        '
        Me.btnYearMas.Location = New System.Drawing.Point(212, 12)
        Me.btnYearMas.Name = "btnYearMas"
        Me.btnYearMas.Size = New System.Drawing.Size(94, 35)
        Me.btnYearMas.TabIndex = 1
        Me.btnYearMas.Text = ">"
        Me.btnYearMas.UseVisualStyleBackColor = True
        '
        'btnMesMas
        '
        Me.btnMesMas.Location = New System.Drawing.Point(612, 12)
        Me.btnMesMas.Name = "btnMesMas"
        Me.btnMesMas.Size = New System.Drawing.Size(94, 35)
        Me.btnMesMas.TabIndex = 2
        Me.btnMesMas.Text = ">"
        Me.btnMesMas.UseVisualStyleBackColor = True
        '
        'btnMesMenos
        '
        Me.btnMesMenos.Location = New System.Drawing.Point(412, 12)
        Me.btnMesMenos.Name = "btnMesMenos"
        Me.btnMesMenos.Size = New System.Drawing.Size(94, 35)
        Me.btnMesMenos.TabIndex = 3
        Me.btnMesMenos.Text = "<"
        Me.btnMesMenos.UseVisualStyleBackColor = True
        '
        'lblYear
        '
        Me.lblYear.AutoSize = True
        Me.lblYear.Location = New System.Drawing.Point(139, 22)
        Me.lblYear.Name = "lblYear"
        Me.lblYear.Size = New System.Drawing.Size(41, 15)
        Me.lblYear.TabIndex = 4
        Me.lblYear.Text = "-Año-"
        '
        'lblMonth
        '
        Me.lblMonth.AutoSize = True
        Me.lblMonth.Location = New System.Drawing.Point(538, 22)
        Me.lblMonth.Name = "lblMonth"
        Me.lblMonth.Size = New System.Drawing.Size(44, 15)
        Me.lblMonth.TabIndex = 5
        Me.lblMonth.Text = "-Mes-"
        '
        'btnFecha1
        '
        Me.btnFecha1.Location = New System.Drawing.Point(12, 87)
        Me.btnFecha1.Name = "btnFecha1"
        Me.btnFecha1.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha1.TabIndex = 6
        Me.btnFecha1.Text = "<"
        Me.btnFecha1.UseVisualStyleBackColor = True
        '
        'btnFecha2
        '
        Me.btnFecha2.Location = New System.Drawing.Point(112, 87)
        Me.btnFecha2.Name = "btnFecha2"
        Me.btnFecha2.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha2.TabIndex = 7
        Me.btnFecha2.Text = "<"
        Me.btnFecha2.UseVisualStyleBackColor = True
        '
        'btnFecha3
        '
        Me.btnFecha3.Location = New System.Drawing.Point(212, 87)
        Me.btnFecha3.Name = "btnFecha3"
        Me.btnFecha3.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha3.TabIndex = 8
        Me.btnFecha3.Text = "<"
        Me.btnFecha3.UseVisualStyleBackColor = True
        '
        'btnFecha4
        '
        Me.btnFecha4.Location = New System.Drawing.Point(312, 87)
        Me.btnFecha4.Name = "btnFecha4"
        Me.btnFecha4.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha4.TabIndex = 9
        Me.btnFecha4.Text = "<"
        Me.btnFecha4.UseVisualStyleBackColor = True
        '
        'btnFecha5
        '
        Me.btnFecha5.Location = New System.Drawing.Point(412, 87)
        Me.btnFecha5.Name = "btnFecha5"
        Me.btnFecha5.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha5.TabIndex = 10
        Me.btnFecha5.Text = "<"
        Me.btnFecha5.UseVisualStyleBackColor = True
        '
        'btnFecha6
        '
        Me.btnFecha6.Location = New System.Drawing.Point(512, 87)
        Me.btnFecha6.Name = "btnFecha6"
        Me.btnFecha6.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha6.TabIndex = 11
        Me.btnFecha6.Text = "<"
        Me.btnFecha6.UseVisualStyleBackColor = True
        '
        'btnFecha7
        '
        Me.btnFecha7.Location = New System.Drawing.Point(612, 87)
        Me.btnFecha7.Name = "btnFecha7"
        Me.btnFecha7.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha7.TabIndex = 12
        Me.btnFecha7.Text = "<"
        Me.btnFecha7.UseVisualStyleBackColor = True
        '
        'btnFecha14
        '
        Me.btnFecha14.Location = New System.Drawing.Point(612, 138)
        Me.btnFecha14.Name = "btnFecha14"
        Me.btnFecha14.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha14.TabIndex = 19
        Me.btnFecha14.Text = "<"
        Me.btnFecha14.UseVisualStyleBackColor = True
        '
        'btnFecha13
        '
        Me.btnFecha13.Location = New System.Drawing.Point(512, 138)
        Me.btnFecha13.Name = "btnFecha13"
        Me.btnFecha13.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha13.TabIndex = 18
        Me.btnFecha13.Text = "<"
        Me.btnFecha13.UseVisualStyleBackColor = True
        '
        'btnFecha12
        '
        Me.btnFecha12.Location = New System.Drawing.Point(412, 138)
        Me.btnFecha12.Name = "btnFecha12"
        Me.btnFecha12.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha12.TabIndex = 17
        Me.btnFecha12.Text = "<"
        Me.btnFecha12.UseVisualStyleBackColor = True
        '
        'btnFecha11
        '
        Me.btnFecha11.Location = New System.Drawing.Point(312, 138)
        Me.btnFecha11.Name = "btnFecha11"
        Me.btnFecha11.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha11.TabIndex = 16
        Me.btnFecha11.Text = "<"
        Me.btnFecha11.UseVisualStyleBackColor = True
        '
        'btnFecha10
        '
        Me.btnFecha10.Location = New System.Drawing.Point(212, 138)
        Me.btnFecha10.Name = "btnFecha10"
        Me.btnFecha10.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha10.TabIndex = 15
        Me.btnFecha10.Text = "<"
        Me.btnFecha10.UseVisualStyleBackColor = True
        '
        'btnFecha9
        '
        Me.btnFecha9.Location = New System.Drawing.Point(112, 138)
        Me.btnFecha9.Name = "btnFecha9"
        Me.btnFecha9.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha9.TabIndex = 14
        Me.btnFecha9.Text = "<"
        Me.btnFecha9.UseVisualStyleBackColor = True
        '
        'btnFecha8
        '
        Me.btnFecha8.Location = New System.Drawing.Point(12, 138)
        Me.btnFecha8.Name = "btnFecha8"
        Me.btnFecha8.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha8.TabIndex = 13
        Me.btnFecha8.Text = "<"
        Me.btnFecha8.UseVisualStyleBackColor = True
        '
        'btnFecha21
        '
        Me.btnFecha21.Location = New System.Drawing.Point(612, 189)
        Me.btnFecha21.Name = "btnFecha21"
        Me.btnFecha21.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha21.TabIndex = 26
        Me.btnFecha21.Text = "<"
        Me.btnFecha21.UseVisualStyleBackColor = True
        '
        'btnFecha20
        '
        Me.btnFecha20.Location = New System.Drawing.Point(512, 189)
        Me.btnFecha20.Name = "btnFecha20"
        Me.btnFecha20.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha20.TabIndex = 25
        Me.btnFecha20.Text = "<"
        Me.btnFecha20.UseVisualStyleBackColor = True
        '
        'btnFecha19
        '
        Me.btnFecha19.Location = New System.Drawing.Point(412, 189)
        Me.btnFecha19.Name = "btnFecha19"
        Me.btnFecha19.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha19.TabIndex = 24
        Me.btnFecha19.Text = "<"
        Me.btnFecha19.UseVisualStyleBackColor = True
        '
        'btnFecha18
        '
        Me.btnFecha18.Location = New System.Drawing.Point(312, 189)
        Me.btnFecha18.Name = "btnFecha18"
        Me.btnFecha18.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha18.TabIndex = 23
        Me.btnFecha18.Text = "<"
        Me.btnFecha18.UseVisualStyleBackColor = True
        '
        'btnFecha17
        '
        Me.btnFecha17.Location = New System.Drawing.Point(212, 189)
        Me.btnFecha17.Name = "btnFecha17"
        Me.btnFecha17.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha17.TabIndex = 22
        Me.btnFecha17.Text = "<"
        Me.btnFecha17.UseVisualStyleBackColor = True
        '
        'btnFecha16
        '
        Me.btnFecha16.Location = New System.Drawing.Point(112, 189)
        Me.btnFecha16.Name = "btnFecha16"
        Me.btnFecha16.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha16.TabIndex = 21
        Me.btnFecha16.Text = "<"
        Me.btnFecha16.UseVisualStyleBackColor = True
        '
        'btnFecha15
        '
        Me.btnFecha15.Location = New System.Drawing.Point(12, 189)
        Me.btnFecha15.Name = "btnFecha15"
        Me.btnFecha15.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha15.TabIndex = 20
        Me.btnFecha15.Text = "<"
        Me.btnFecha15.UseVisualStyleBackColor = True
        '
        'btnFecha42
        '
        Me.btnFecha42.Location = New System.Drawing.Point(612, 342)
        Me.btnFecha42.Name = "btnFecha42"
        Me.btnFecha42.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha42.TabIndex = 47
        Me.btnFecha42.Text = "<"
        Me.btnFecha42.UseVisualStyleBackColor = True
        '
        'btnFecha41
        '
        Me.btnFecha41.Location = New System.Drawing.Point(512, 342)
        Me.btnFecha41.Name = "btnFecha41"
        Me.btnFecha41.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha41.TabIndex = 46
        Me.btnFecha41.Text = "<"
        Me.btnFecha41.UseVisualStyleBackColor = True
        '
        'btnFecha40
        '
        Me.btnFecha40.Location = New System.Drawing.Point(412, 342)
        Me.btnFecha40.Name = "btnFecha40"
        Me.btnFecha40.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha40.TabIndex = 45
        Me.btnFecha40.Text = "<"
        Me.btnFecha40.UseVisualStyleBackColor = True
        '
        'btnFecha39
        '
        Me.btnFecha39.Location = New System.Drawing.Point(312, 342)
        Me.btnFecha39.Name = "btnFecha39"
        Me.btnFecha39.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha39.TabIndex = 44
        Me.btnFecha39.Text = "<"
        Me.btnFecha39.UseVisualStyleBackColor = True
        '
        'btnFecha38
        '
        Me.btnFecha38.Location = New System.Drawing.Point(212, 342)
        Me.btnFecha38.Name = "btnFecha38"
        Me.btnFecha38.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha38.TabIndex = 43
        Me.btnFecha38.Text = "<"
        Me.btnFecha38.UseVisualStyleBackColor = True
        '
        'btnFecha37
        '
        Me.btnFecha37.Location = New System.Drawing.Point(112, 342)
        Me.btnFecha37.Name = "btnFecha37"
        Me.btnFecha37.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha37.TabIndex = 42
        Me.btnFecha37.Text = "<"
        Me.btnFecha37.UseVisualStyleBackColor = True
        '
        'btnFecha36
        '
        Me.btnFecha36.Location = New System.Drawing.Point(12, 342)
        Me.btnFecha36.Name = "btnFecha36"
        Me.btnFecha36.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha36.TabIndex = 41
        Me.btnFecha36.Text = "<"
        Me.btnFecha36.UseVisualStyleBackColor = True
        '
        'btnFecha35
        '
        Me.btnFecha35.Location = New System.Drawing.Point(612, 291)
        Me.btnFecha35.Name = "btnFecha35"
        Me.btnFecha35.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha35.TabIndex = 40
        Me.btnFecha35.Text = "<"
        Me.btnFecha35.UseVisualStyleBackColor = True
        '
        'btnFecha34
        '
        Me.btnFecha34.Location = New System.Drawing.Point(512, 291)
        Me.btnFecha34.Name = "btnFecha34"
        Me.btnFecha34.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha34.TabIndex = 39
        Me.btnFecha34.Text = "<"
        Me.btnFecha34.UseVisualStyleBackColor = True
        '
        'btnFecha33
        '
        Me.btnFecha33.Location = New System.Drawing.Point(412, 291)
        Me.btnFecha33.Name = "btnFecha33"
        Me.btnFecha33.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha33.TabIndex = 38
        Me.btnFecha33.Text = "<"
        Me.btnFecha33.UseVisualStyleBackColor = True
        '
        'btnFecha32
        '
        Me.btnFecha32.Location = New System.Drawing.Point(312, 291)
        Me.btnFecha32.Name = "btnFecha32"
        Me.btnFecha32.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha32.TabIndex = 37
        Me.btnFecha32.Text = "<"
        Me.btnFecha32.UseVisualStyleBackColor = True
        '
        'btnFecha31
        '
        Me.btnFecha31.Location = New System.Drawing.Point(212, 291)
        Me.btnFecha31.Name = "btnFecha31"
        Me.btnFecha31.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha31.TabIndex = 36
        Me.btnFecha31.Text = "<"
        Me.btnFecha31.UseVisualStyleBackColor = True
        '
        'btnFecha30
        '
        Me.btnFecha30.Location = New System.Drawing.Point(112, 291)
        Me.btnFecha30.Name = "btnFecha30"
        Me.btnFecha30.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha30.TabIndex = 35
        Me.btnFecha30.Text = "<"
        Me.btnFecha30.UseVisualStyleBackColor = True
        '
        'btnFecha29
        '
        Me.btnFecha29.Location = New System.Drawing.Point(12, 291)
        Me.btnFecha29.Name = "btnFecha29"
        Me.btnFecha29.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha29.TabIndex = 34
        Me.btnFecha29.Text = "<"
        Me.btnFecha29.UseVisualStyleBackColor = True
        '
        'btnFecha28
        '
        Me.btnFecha28.Location = New System.Drawing.Point(612, 240)
        Me.btnFecha28.Name = "btnFecha28"
        Me.btnFecha28.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha28.TabIndex = 33
        Me.btnFecha28.Text = "<"
        Me.btnFecha28.UseVisualStyleBackColor = True
        '
        'btnFecha27
        '
        Me.btnFecha27.Location = New System.Drawing.Point(512, 240)
        Me.btnFecha27.Name = "btnFecha27"
        Me.btnFecha27.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha27.TabIndex = 32
        Me.btnFecha27.Text = "<"
        Me.btnFecha27.UseVisualStyleBackColor = True
        '
        'btnFecha26
        '
        Me.btnFecha26.Location = New System.Drawing.Point(412, 240)
        Me.btnFecha26.Name = "btnFecha26"
        Me.btnFecha26.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha26.TabIndex = 31
        Me.btnFecha26.Text = "<"
        Me.btnFecha26.UseVisualStyleBackColor = True
        '
        'btnFecha25
        '
        Me.btnFecha25.Location = New System.Drawing.Point(312, 240)
        Me.btnFecha25.Name = "btnFecha25"
        Me.btnFecha25.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha25.TabIndex = 30
        Me.btnFecha25.Text = "<"
        Me.btnFecha25.UseVisualStyleBackColor = True
        '
        'btnFecha24
        '
        Me.btnFecha24.Location = New System.Drawing.Point(212, 240)
        Me.btnFecha24.Name = "btnFecha24"
        Me.btnFecha24.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha24.TabIndex = 29
        Me.btnFecha24.Text = "<"
        Me.btnFecha24.UseVisualStyleBackColor = True
        '
        'btnFecha23
        '
        Me.btnFecha23.Location = New System.Drawing.Point(112, 240)
        Me.btnFecha23.Name = "btnFecha23"
        Me.btnFecha23.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha23.TabIndex = 28
        Me.btnFecha23.Text = "<"
        Me.btnFecha23.UseVisualStyleBackColor = True
        '
        'btnFecha22
        '
        Me.btnFecha22.Location = New System.Drawing.Point(12, 240)
        Me.btnFecha22.Name = "btnFecha22"
        Me.btnFecha22.Size = New System.Drawing.Size(94, 45)
        Me.btnFecha22.TabIndex = 27
        Me.btnFecha22.Text = "<"
        Me.btnFecha22.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 421)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 15)
        Me.Label3.TabIndex = 48
        Me.Label3.Text = "Hora"
        '
        'txtHora
        '
        Me.txtHora.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHora.Location = New System.Drawing.Point(56, 421)
        Me.txtHora.Name = "txtHora"
        Me.txtHora.Size = New System.Drawing.Size(158, 62)
        Me.txtHora.TabIndex = 49
        '
        'btnHoraMas
        '
        Me.btnHoraMas.Location = New System.Drawing.Point(220, 421)
        Me.btnHoraMas.Name = "btnHoraMas"
        Me.btnHoraMas.Size = New System.Drawing.Size(94, 29)
        Me.btnHoraMas.TabIndex = 50
        Me.btnHoraMas.Text = "+"
        Me.btnHoraMas.UseVisualStyleBackColor = True
        '
        'btnHoraMenos
        '
        Me.btnHoraMenos.Location = New System.Drawing.Point(220, 454)
        Me.btnHoraMenos.Name = "btnHoraMenos"
        Me.btnHoraMenos.Size = New System.Drawing.Size(94, 29)
        Me.btnHoraMenos.TabIndex = 51
        Me.btnHoraMenos.Text = "-"
        Me.btnHoraMenos.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Location = New System.Drawing.Point(479, 421)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(227, 62)
        Me.btnCancelar.TabIndex = 52
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'RESERVAMESA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(717, 492)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnHoraMenos)
        Me.Controls.Add(Me.btnHoraMas)
        Me.Controls.Add(Me.txtHora)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnFecha42)
        Me.Controls.Add(Me.btnFecha41)
        Me.Controls.Add(Me.btnFecha40)
        Me.Controls.Add(Me.btnFecha39)
        Me.Controls.Add(Me.btnFecha38)
        Me.Controls.Add(Me.btnFecha37)
        Me.Controls.Add(Me.btnFecha36)
        Me.Controls.Add(Me.btnFecha35)
        Me.Controls.Add(Me.btnFecha34)
        Me.Controls.Add(Me.btnFecha33)
        Me.Controls.Add(Me.btnFecha32)
        Me.Controls.Add(Me.btnFecha31)
        Me.Controls.Add(Me.btnFecha30)
        Me.Controls.Add(Me.btnFecha29)
        Me.Controls.Add(Me.btnFecha28)
        Me.Controls.Add(Me.btnFecha27)
        Me.Controls.Add(Me.btnFecha26)
        Me.Controls.Add(Me.btnFecha25)
        Me.Controls.Add(Me.btnFecha24)
        Me.Controls.Add(Me.btnFecha23)
        Me.Controls.Add(Me.btnFecha22)
        Me.Controls.Add(Me.btnFecha21)
        Me.Controls.Add(Me.btnFecha20)
        Me.Controls.Add(Me.btnFecha19)
        Me.Controls.Add(Me.btnFecha18)
        Me.Controls.Add(Me.btnFecha17)
        Me.Controls.Add(Me.btnFecha16)
        Me.Controls.Add(Me.btnFecha15)
        Me.Controls.Add(Me.btnFecha14)
        Me.Controls.Add(Me.btnFecha13)
        Me.Controls.Add(Me.btnFecha12)
        Me.Controls.Add(Me.btnFecha11)
        Me.Controls.Add(Me.btnFecha10)
        Me.Controls.Add(Me.btnFecha9)
        Me.Controls.Add(Me.btnFecha8)
        Me.Controls.Add(Me.btnFecha7)
        Me.Controls.Add(Me.btnFecha6)
        Me.Controls.Add(Me.btnFecha5)
        Me.Controls.Add(Me.btnFecha4)
        Me.Controls.Add(Me.btnFecha3)
        Me.Controls.Add(Me.btnFecha2)
        Me.Controls.Add(Me.btnFecha1)
        Me.Controls.Add(Me.lblMonth)
        Me.Controls.Add(Me.lblYear)
        Me.Controls.Add(Me.btnMesMenos)
        Me.Controls.Add(Me.btnMesMas)
        Me.Controls.Add(Me.btnYearMas)
        Me.Controls.Add(Me.btnYearMenos)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "RESERVAMESA"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RESERVAMESA"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnYearMenos As System.Windows.Forms.Button
    Friend WithEvents btnYearMas As System.Windows.Forms.Button
    Friend WithEvents btnMesMas As System.Windows.Forms.Button
    Friend WithEvents btnMesMenos As System.Windows.Forms.Button
    Friend WithEvents lblYear As System.Windows.Forms.Label
    Friend WithEvents lblMonth As System.Windows.Forms.Label
    Friend WithEvents btnFecha1 As System.Windows.Forms.Button
    Friend WithEvents btnFecha2 As System.Windows.Forms.Button
    Friend WithEvents btnFecha3 As System.Windows.Forms.Button
    Friend WithEvents btnFecha4 As System.Windows.Forms.Button
    Friend WithEvents btnFecha5 As System.Windows.Forms.Button
    Friend WithEvents btnFecha6 As System.Windows.Forms.Button
    Friend WithEvents btnFecha7 As System.Windows.Forms.Button
    Friend WithEvents btnFecha14 As System.Windows.Forms.Button
    Friend WithEvents btnFecha13 As System.Windows.Forms.Button
    Friend WithEvents btnFecha12 As System.Windows.Forms.Button
    Friend WithEvents btnFecha11 As System.Windows.Forms.Button
    Friend WithEvents btnFecha10 As System.Windows.Forms.Button
    Friend WithEvents btnFecha9 As System.Windows.Forms.Button
    Friend WithEvents btnFecha8 As System.Windows.Forms.Button
    Friend WithEvents btnFecha21 As System.Windows.Forms.Button
    Friend WithEvents btnFecha20 As System.Windows.Forms.Button
    Friend WithEvents btnFecha19 As System.Windows.Forms.Button
    Friend WithEvents btnFecha18 As System.Windows.Forms.Button
    Friend WithEvents btnFecha17 As System.Windows.Forms.Button
    Friend WithEvents btnFecha16 As System.Windows.Forms.Button
    Friend WithEvents btnFecha15 As System.Windows.Forms.Button
    Friend WithEvents btnFecha42 As System.Windows.Forms.Button
    Friend WithEvents btnFecha41 As System.Windows.Forms.Button
    Friend WithEvents btnFecha40 As System.Windows.Forms.Button
    Friend WithEvents btnFecha39 As System.Windows.Forms.Button
    Friend WithEvents btnFecha38 As System.Windows.Forms.Button
    Friend WithEvents btnFecha37 As System.Windows.Forms.Button
    Friend WithEvents btnFecha36 As System.Windows.Forms.Button
    Friend WithEvents btnFecha35 As System.Windows.Forms.Button
    Friend WithEvents btnFecha34 As System.Windows.Forms.Button
    Friend WithEvents btnFecha33 As System.Windows.Forms.Button
    Friend WithEvents btnFecha32 As System.Windows.Forms.Button
    Friend WithEvents btnFecha31 As System.Windows.Forms.Button
    Friend WithEvents btnFecha30 As System.Windows.Forms.Button
    Friend WithEvents btnFecha29 As System.Windows.Forms.Button
    Friend WithEvents btnFecha28 As System.Windows.Forms.Button
    Friend WithEvents btnFecha27 As System.Windows.Forms.Button
    Friend WithEvents btnFecha26 As System.Windows.Forms.Button
    Friend WithEvents btnFecha25 As System.Windows.Forms.Button
    Friend WithEvents btnFecha24 As System.Windows.Forms.Button
    Friend WithEvents btnFecha23 As System.Windows.Forms.Button
    Friend WithEvents btnFecha22 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtHora As System.Windows.Forms.TextBox
    Friend WithEvents btnHoraMas As System.Windows.Forms.Button
    Friend WithEvents btnHoraMenos As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
End Class
