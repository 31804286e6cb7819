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
        Me.btnClasificacion1 = New System.Windows.Forms.Button()
        Me.btnClasificacion2 = New System.Windows.Forms.Button()
        Me.btnClasificacion3 = New System.Windows.Forms.Button()
        Me.btnClasificacion4 = New System.Windows.Forms.Button()
        Me.btnClasificacion5 = New System.Windows.Forms.Button()
        Me.btnClasificacion6 = New System.Windows.Forms.Button()
        Me.btnClasificacion7 = New System.Windows.Forms.Button()
        Me.btnClasificacion8 = New System.Windows.Forms.Button()
        Me.btnArriba = New System.Windows.Forms.Button()
        Me.btnAbajo = New System.Windows.Forms.Button()
        Me.btnSubClasif1 = New System.Windows.Forms.Button()
        Me.btnSubClasif2 = New System.Windows.Forms.Button()
        Me.btnSubClasif3 = New System.Windows.Forms.Button()
        Me.btnSubClasif4 = New System.Windows.Forms.Button()
        Me.btnSubClasif5 = New System.Windows.Forms.Button()
        Me.btnSubClasif6 = New System.Windows.Forms.Button()
        Me.btnLeft = New System.Windows.Forms.Button()
        Me.btnRigth = New System.Windows.Forms.Button()
        Me.btnPlatillo1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtClasificacion = New System.Windows.Forms.TextBox()
        Me.txtSubClasificacion = New System.Windows.Forms.TextBox()
        Me.txtPlatillo = New System.Windows.Forms.TextBox()
        Me.btnPlatillo2 = New System.Windows.Forms.Button()
        Me.btnPlatillo3 = New System.Windows.Forms.Button()
        Me.btnPlatillo4 = New System.Windows.Forms.Button()
        Me.btnPlatillo5 = New System.Windows.Forms.Button()
        Me.btnPlatillo6 = New System.Windows.Forms.Button()
        Me.btnPlatillo7 = New System.Windows.Forms.Button()
        Me.btnPlatillo8 = New System.Windows.Forms.Button()
        Me.btnPlatillo9 = New System.Windows.Forms.Button()
        Me.btnPlatillo10 = New System.Windows.Forms.Button()
        Me.btnProductoArriba = New System.Windows.Forms.Button()
        Me.btnProductoAbajo = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClasificacion1
        '
        Me.btnClasificacion1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.btnClasificacion1.Location = New System.Drawing.Point(4, 47)
        Me.btnClasificacion1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnClasificacion1.Name = "btnClasificacion1"
        Me.btnClasificacion1.Size = New System.Drawing.Size(135, 42)
        Me.btnClasificacion1.TabIndex = 0
        Me.btnClasificacion1.Text = "Button1"
        Me.btnClasificacion1.UseVisualStyleBackColor = True
        '
        'btnClasificacion2
        '
        Me.btnClasificacion2.Location = New System.Drawing.Point(4, 95)
        Me.btnClasificacion2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnClasificacion2.Name = "btnClasificacion2"
        Me.btnClasificacion2.Size = New System.Drawing.Size(135, 42)
        Me.btnClasificacion2.TabIndex = 1
        Me.btnClasificacion2.Text = "Button2"
        Me.btnClasificacion2.UseVisualStyleBackColor = True
        '
        'btnClasificacion3
        '
        Me.btnClasificacion3.Location = New System.Drawing.Point(4, 143)
        Me.btnClasificacion3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnClasificacion3.Name = "btnClasificacion3"
        Me.btnClasificacion3.Size = New System.Drawing.Size(135, 42)
        Me.btnClasificacion3.TabIndex = 2
        Me.btnClasificacion3.Text = "Button3"
        Me.btnClasificacion3.UseVisualStyleBackColor = True
        '
        'btnClasificacion4
        '
        Me.btnClasificacion4.Location = New System.Drawing.Point(4, 191)
        Me.btnClasificacion4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnClasificacion4.Name = "btnClasificacion4"
        Me.btnClasificacion4.Size = New System.Drawing.Size(135, 42)
        Me.btnClasificacion4.TabIndex = 3
        Me.btnClasificacion4.Text = "Button4"
        Me.btnClasificacion4.UseVisualStyleBackColor = True
        '
        'btnClasificacion5
        '
        Me.btnClasificacion5.Location = New System.Drawing.Point(4, 239)
        Me.btnClasificacion5.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnClasificacion5.Name = "btnClasificacion5"
        Me.btnClasificacion5.Size = New System.Drawing.Size(135, 42)
        Me.btnClasificacion5.TabIndex = 4
        Me.btnClasificacion5.Text = "Button5"
        Me.btnClasificacion5.UseVisualStyleBackColor = True
        '
        'btnClasificacion6
        '
        Me.btnClasificacion6.Location = New System.Drawing.Point(4, 287)
        Me.btnClasificacion6.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnClasificacion6.Name = "btnClasificacion6"
        Me.btnClasificacion6.Size = New System.Drawing.Size(135, 42)
        Me.btnClasificacion6.TabIndex = 5
        Me.btnClasificacion6.Text = "Button6"
        Me.btnClasificacion6.UseVisualStyleBackColor = True
        '
        'btnClasificacion7
        '
        Me.btnClasificacion7.Location = New System.Drawing.Point(4, 335)
        Me.btnClasificacion7.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnClasificacion7.Name = "btnClasificacion7"
        Me.btnClasificacion7.Size = New System.Drawing.Size(135, 42)
        Me.btnClasificacion7.TabIndex = 6
        Me.btnClasificacion7.Text = "Button7"
        Me.btnClasificacion7.UseVisualStyleBackColor = True
        '
        'btnClasificacion8
        '
        Me.btnClasificacion8.Location = New System.Drawing.Point(4, 383)
        Me.btnClasificacion8.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnClasificacion8.Name = "btnClasificacion8"
        Me.btnClasificacion8.Size = New System.Drawing.Size(135, 42)
        Me.btnClasificacion8.TabIndex = 7
        Me.btnClasificacion8.Text = "Button8"
        Me.btnClasificacion8.UseVisualStyleBackColor = True
        '
        'btnArriba
        '
        Me.btnArriba.Location = New System.Drawing.Point(4, 434)
        Me.btnArriba.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnArriba.Name = "btnArriba"
        Me.btnArriba.Size = New System.Drawing.Size(135, 42)
        Me.btnArriba.TabIndex = 8
        Me.btnArriba.Text = "Arriba"
        Me.btnArriba.UseVisualStyleBackColor = True
        '
        'btnAbajo
        '
        Me.btnAbajo.Location = New System.Drawing.Point(4, 482)
        Me.btnAbajo.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnAbajo.Name = "btnAbajo"
        Me.btnAbajo.Size = New System.Drawing.Size(135, 42)
        Me.btnAbajo.TabIndex = 9
        Me.btnAbajo.Text = "Abajo"
        Me.btnAbajo.UseVisualStyleBackColor = True
        '
        'btnSubClasif1
        '
        Me.btnSubClasif1.Location = New System.Drawing.Point(147, 5)
        Me.btnSubClasif1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSubClasif1.Name = "btnSubClasif1"
        Me.btnSubClasif1.Size = New System.Drawing.Size(96, 59)
        Me.btnSubClasif1.TabIndex = 10
        Me.btnSubClasif1.Text = "Button11"
        Me.btnSubClasif1.UseVisualStyleBackColor = True
        '
        'btnSubClasif2
        '
        Me.btnSubClasif2.Location = New System.Drawing.Point(251, 5)
        Me.btnSubClasif2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSubClasif2.Name = "btnSubClasif2"
        Me.btnSubClasif2.Size = New System.Drawing.Size(96, 59)
        Me.btnSubClasif2.TabIndex = 11
        Me.btnSubClasif2.Text = "Button12"
        Me.btnSubClasif2.UseVisualStyleBackColor = True
        '
        'btnSubClasif3
        '
        Me.btnSubClasif3.Location = New System.Drawing.Point(355, 5)
        Me.btnSubClasif3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSubClasif3.Name = "btnSubClasif3"
        Me.btnSubClasif3.Size = New System.Drawing.Size(96, 59)
        Me.btnSubClasif3.TabIndex = 12
        Me.btnSubClasif3.Text = "Button13"
        Me.btnSubClasif3.UseVisualStyleBackColor = True
        '
        'btnSubClasif4
        '
        Me.btnSubClasif4.Location = New System.Drawing.Point(459, 5)
        Me.btnSubClasif4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSubClasif4.Name = "btnSubClasif4"
        Me.btnSubClasif4.Size = New System.Drawing.Size(96, 59)
        Me.btnSubClasif4.TabIndex = 13
        Me.btnSubClasif4.Text = "Button14"
        Me.btnSubClasif4.UseVisualStyleBackColor = True
        '
        'btnSubClasif5
        '
        Me.btnSubClasif5.Location = New System.Drawing.Point(563, 5)
        Me.btnSubClasif5.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSubClasif5.Name = "btnSubClasif5"
        Me.btnSubClasif5.Size = New System.Drawing.Size(96, 59)
        Me.btnSubClasif5.TabIndex = 14
        Me.btnSubClasif5.Text = "Button15"
        Me.btnSubClasif5.UseVisualStyleBackColor = True
        '
        'btnSubClasif6
        '
        Me.btnSubClasif6.Location = New System.Drawing.Point(667, 5)
        Me.btnSubClasif6.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSubClasif6.Name = "btnSubClasif6"
        Me.btnSubClasif6.Size = New System.Drawing.Size(96, 59)
        Me.btnSubClasif6.TabIndex = 15
        Me.btnSubClasif6.Text = "Button16"
        Me.btnSubClasif6.UseVisualStyleBackColor = True
        '
        'btnLeft
        '
        Me.btnLeft.Location = New System.Drawing.Point(771, 5)
        Me.btnLeft.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnLeft.Name = "btnLeft"
        Me.btnLeft.Size = New System.Drawing.Size(96, 59)
        Me.btnLeft.TabIndex = 16
        Me.btnLeft.UseVisualStyleBackColor = True
        '
        'btnRigth
        '
        Me.btnRigth.Location = New System.Drawing.Point(875, 5)
        Me.btnRigth.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnRigth.Name = "btnRigth"
        Me.btnRigth.Size = New System.Drawing.Size(104, 59)
        Me.btnRigth.TabIndex = 17
        Me.btnRigth.UseVisualStyleBackColor = True
        '
        'btnPlatillo1
        '
        Me.btnPlatillo1.Location = New System.Drawing.Point(147, 70)
        Me.btnPlatillo1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPlatillo1.Name = "btnPlatillo1"
        Me.btnPlatillo1.Size = New System.Drawing.Size(485, 39)
        Me.btnPlatillo1.TabIndex = 18
        Me.btnPlatillo1.Text = "Button19"
        Me.btnPlatillo1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.Label1.Location = New System.Drawing.Point(2, 31)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(105, 18)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Clasificación"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.Label2.Location = New System.Drawing.Point(2, 54)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(123, 39)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Sub Clasificación"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.Label3.Location = New System.Drawing.Point(4, 108)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 18)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Platillo"
        '
        'txtClasificacion
        '
        Me.txtClasificacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.txtClasificacion.Location = New System.Drawing.Point(777, 103)
        Me.txtClasificacion.Name = "txtClasificacion"
        Me.txtClasificacion.Size = New System.Drawing.Size(195, 24)
        Me.txtClasificacion.TabIndex = 22
        '
        'txtSubClasificacion
        '
        Me.txtSubClasificacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.txtSubClasificacion.Location = New System.Drawing.Point(777, 141)
        Me.txtSubClasificacion.Name = "txtSubClasificacion"
        Me.txtSubClasificacion.Size = New System.Drawing.Size(195, 24)
        Me.txtSubClasificacion.TabIndex = 23
        '
        'txtPlatillo
        '
        Me.txtPlatillo.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.txtPlatillo.Location = New System.Drawing.Point(133, 108)
        Me.txtPlatillo.Name = "txtPlatillo"
        Me.txtPlatillo.Size = New System.Drawing.Size(195, 24)
        Me.txtPlatillo.TabIndex = 24
        '
        'btnPlatillo2
        '
        Me.btnPlatillo2.Location = New System.Drawing.Point(147, 114)
        Me.btnPlatillo2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPlatillo2.Name = "btnPlatillo2"
        Me.btnPlatillo2.Size = New System.Drawing.Size(485, 39)
        Me.btnPlatillo2.TabIndex = 25
        Me.btnPlatillo2.Text = "Button20"
        Me.btnPlatillo2.UseVisualStyleBackColor = True
        '
        'btnPlatillo3
        '
        Me.btnPlatillo3.Location = New System.Drawing.Point(147, 159)
        Me.btnPlatillo3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPlatillo3.Name = "btnPlatillo3"
        Me.btnPlatillo3.Size = New System.Drawing.Size(485, 39)
        Me.btnPlatillo3.TabIndex = 26
        Me.btnPlatillo3.Text = "Button21"
        Me.btnPlatillo3.UseVisualStyleBackColor = True
        '
        'btnPlatillo4
        '
        Me.btnPlatillo4.Location = New System.Drawing.Point(147, 204)
        Me.btnPlatillo4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPlatillo4.Name = "btnPlatillo4"
        Me.btnPlatillo4.Size = New System.Drawing.Size(485, 39)
        Me.btnPlatillo4.TabIndex = 27
        Me.btnPlatillo4.Text = "Button22"
        Me.btnPlatillo4.UseVisualStyleBackColor = True
        '
        'btnPlatillo5
        '
        Me.btnPlatillo5.Location = New System.Drawing.Point(147, 249)
        Me.btnPlatillo5.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPlatillo5.Name = "btnPlatillo5"
        Me.btnPlatillo5.Size = New System.Drawing.Size(485, 39)
        Me.btnPlatillo5.TabIndex = 28
        Me.btnPlatillo5.Text = "Button23"
        Me.btnPlatillo5.UseVisualStyleBackColor = True
        '
        'btnPlatillo6
        '
        Me.btnPlatillo6.Location = New System.Drawing.Point(147, 296)
        Me.btnPlatillo6.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPlatillo6.Name = "btnPlatillo6"
        Me.btnPlatillo6.Size = New System.Drawing.Size(485, 39)
        Me.btnPlatillo6.TabIndex = 29
        Me.btnPlatillo6.Text = "Button24"
        Me.btnPlatillo6.UseVisualStyleBackColor = True
        '
        'btnPlatillo7
        '
        Me.btnPlatillo7.Location = New System.Drawing.Point(147, 344)
        Me.btnPlatillo7.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPlatillo7.Name = "btnPlatillo7"
        Me.btnPlatillo7.Size = New System.Drawing.Size(485, 39)
        Me.btnPlatillo7.TabIndex = 30
        Me.btnPlatillo7.Text = "Button25"
        Me.btnPlatillo7.UseVisualStyleBackColor = True
        '
        'btnPlatillo8
        '
        Me.btnPlatillo8.Location = New System.Drawing.Point(147, 392)
        Me.btnPlatillo8.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPlatillo8.Name = "btnPlatillo8"
        Me.btnPlatillo8.Size = New System.Drawing.Size(485, 39)
        Me.btnPlatillo8.TabIndex = 31
        Me.btnPlatillo8.Text = "Button26"
        Me.btnPlatillo8.UseVisualStyleBackColor = True
        '
        'btnPlatillo9
        '
        Me.btnPlatillo9.Location = New System.Drawing.Point(147, 440)
        Me.btnPlatillo9.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPlatillo9.Name = "btnPlatillo9"
        Me.btnPlatillo9.Size = New System.Drawing.Size(485, 39)
        Me.btnPlatillo9.TabIndex = 32
        Me.btnPlatillo9.Text = "Button27"
        Me.btnPlatillo9.UseVisualStyleBackColor = True
        '
        'btnPlatillo10
        '
        Me.btnPlatillo10.Location = New System.Drawing.Point(147, 485)
        Me.btnPlatillo10.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPlatillo10.Name = "btnPlatillo10"
        Me.btnPlatillo10.Size = New System.Drawing.Size(485, 39)
        Me.btnPlatillo10.TabIndex = 33
        Me.btnPlatillo10.Text = "Button28"
        Me.btnPlatillo10.UseVisualStyleBackColor = True
        '
        'btnProductoArriba
        '
        Me.btnProductoArriba.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.btnProductoArriba.Location = New System.Drawing.Point(643, 222)
        Me.btnProductoArriba.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnProductoArriba.Name = "btnProductoArriba"
        Me.btnProductoArriba.Size = New System.Drawing.Size(129, 61)
        Me.btnProductoArriba.TabIndex = 34
        Me.btnProductoArriba.UseVisualStyleBackColor = True
        '
        'btnProductoAbajo
        '
        Me.btnProductoAbajo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.btnProductoAbajo.Location = New System.Drawing.Point(643, 289)
        Me.btnProductoAbajo.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnProductoAbajo.Name = "btnProductoAbajo"
        Me.btnProductoAbajo.Size = New System.Drawing.Size(129, 61)
        Me.btnProductoAbajo.TabIndex = 35
        Me.btnProductoAbajo.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.btnCancelar.Location = New System.Drawing.Point(777, 218)
        Me.btnCancelar.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(201, 132)
        Me.btnCancelar.TabIndex = 36
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.btnAceptar.Location = New System.Drawing.Point(640, 443)
        Me.btnAceptar.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(338, 81)
        Me.btnAceptar.TabIndex = 37
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnEliminar
        '
        Me.btnEliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.btnEliminar.Location = New System.Drawing.Point(640, 356)
        Me.btnEliminar.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(338, 81)
        Me.btnEliminar.TabIndex = 38
        Me.btnEliminar.Text = "Eliminar"
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txtPlatillo)
        Me.Panel1.Location = New System.Drawing.Point(642, 70)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(336, 139)
        Me.Panel1.TabIndex = 39
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.Label4.Location = New System.Drawing.Point(4, 9)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 24)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Opciónes"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.Label5.Location = New System.Drawing.Point(3, 3)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(125, 24)
        Me.Label5.TabIndex = 40
        Me.Label5.Text = "Opciones seleccionadas"
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(982, 536)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnProductoAbajo)
        Me.Controls.Add(Me.btnProductoArriba)
        Me.Controls.Add(Me.btnPlatillo10)
        Me.Controls.Add(Me.btnPlatillo9)
        Me.Controls.Add(Me.btnPlatillo8)
        Me.Controls.Add(Me.btnPlatillo7)
        Me.Controls.Add(Me.btnPlatillo6)
        Me.Controls.Add(Me.btnPlatillo5)
        Me.Controls.Add(Me.btnPlatillo4)
        Me.Controls.Add(Me.btnPlatillo3)
        Me.Controls.Add(Me.btnPlatillo2)
        Me.Controls.Add(Me.txtSubClasificacion)
        Me.Controls.Add(Me.txtClasificacion)
        Me.Controls.Add(Me.btnPlatillo1)
        Me.Controls.Add(Me.btnRigth)
        Me.Controls.Add(Me.btnLeft)
        Me.Controls.Add(Me.btnSubClasif6)
        Me.Controls.Add(Me.btnSubClasif5)
        Me.Controls.Add(Me.btnSubClasif4)
        Me.Controls.Add(Me.btnSubClasif3)
        Me.Controls.Add(Me.btnSubClasif2)
        Me.Controls.Add(Me.btnSubClasif1)
        Me.Controls.Add(Me.btnAbajo)
        Me.Controls.Add(Me.btnArriba)
        Me.Controls.Add(Me.btnClasificacion8)
        Me.Controls.Add(Me.btnClasificacion7)
        Me.Controls.Add(Me.btnClasificacion6)
        Me.Controls.Add(Me.btnClasificacion5)
        Me.Controls.Add(Me.btnClasificacion4)
        Me.Controls.Add(Me.btnClasificacion3)
        Me.Controls.Add(Me.btnClasificacion2)
        Me.Controls.Add(Me.btnClasificacion1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "MENUCOMPONEN"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form8"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnClasificacion1 As System.Windows.Forms.Button
    Friend WithEvents btnClasificacion2 As System.Windows.Forms.Button
    Friend WithEvents btnClasificacion3 As System.Windows.Forms.Button
    Friend WithEvents btnClasificacion4 As System.Windows.Forms.Button
    Friend WithEvents btnClasificacion5 As System.Windows.Forms.Button
    Friend WithEvents btnClasificacion6 As System.Windows.Forms.Button
    Friend WithEvents btnClasificacion7 As System.Windows.Forms.Button
    Friend WithEvents btnClasificacion8 As System.Windows.Forms.Button
    Friend WithEvents btnArriba As System.Windows.Forms.Button
    Friend WithEvents btnAbajo As System.Windows.Forms.Button
    Friend WithEvents btnSubClasif1 As System.Windows.Forms.Button
    Friend WithEvents btnSubClasif2 As System.Windows.Forms.Button
    Friend WithEvents btnSubClasif3 As System.Windows.Forms.Button
    Friend WithEvents btnSubClasif4 As System.Windows.Forms.Button
    Friend WithEvents btnSubClasif5 As System.Windows.Forms.Button
    Friend WithEvents btnSubClasif6 As System.Windows.Forms.Button
    Friend WithEvents btnLeft As System.Windows.Forms.Button
    Friend WithEvents btnRigth As System.Windows.Forms.Button
    Friend WithEvents btnPlatillo1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtClasificacion As System.Windows.Forms.TextBox
    Friend WithEvents txtSubClasificacion As System.Windows.Forms.TextBox
    Friend WithEvents txtPlatillo As System.Windows.Forms.TextBox
    Friend WithEvents btnPlatillo2 As System.Windows.Forms.Button
    Friend WithEvents btnPlatillo3 As System.Windows.Forms.Button
    Friend WithEvents btnPlatillo4 As System.Windows.Forms.Button
    Friend WithEvents btnPlatillo5 As System.Windows.Forms.Button
    Friend WithEvents btnPlatillo6 As System.Windows.Forms.Button
    Friend WithEvents btnPlatillo7 As System.Windows.Forms.Button
    Friend WithEvents btnPlatillo8 As System.Windows.Forms.Button
    Friend WithEvents btnPlatillo9 As System.Windows.Forms.Button
    Friend WithEvents btnPlatillo10 As System.Windows.Forms.Button
    Friend WithEvents btnProductoArriba As System.Windows.Forms.Button
    Friend WithEvents btnProductoAbajo As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label

End Class
