Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnLista = New System.Windows.Forms.Button()
        Me.btnSucia = New System.Windows.Forms.Button()
        Me.btnEnUso = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtComensales = New System.Windows.Forms.TextBox()
        Me.txtMesero = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblMesa = New System.Windows.Forms.Label()
        Me.txtUnido = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnUnir = New System.Windows.Forms.Button()
        Me.btnSepararMesa = New System.Windows.Forms.Button()
        Me.txtImpresora = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnPlatillo1 = New System.Windows.Forms.Button()
        Me.btnPlatillo2 = New System.Windows.Forms.Button()
        Me.btnPlatillo3 = New System.Windows.Forms.Button()
        Me.btnPlatillo4 = New System.Windows.Forms.Button()
        Me.btnPlatillo5 = New System.Windows.Forms.Button()
        Me.btnPlatillo6 = New System.Windows.Forms.Button()
        Me.btnAbajo = New System.Windows.Forms.Button()
        Me.btnConfirmar = New System.Windows.Forms.Button()
        Me.btnImprimir = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.btnPlatillo7 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtImporte = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtPropina1 = New System.Windows.Forms.TextBox()
        Me.txtPropina2 = New System.Windows.Forms.TextBox()
        Me.btnImpresora = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnAgregar = New System.Windows.Forms.Button()
        Me.btnBorrarComensal = New System.Windows.Forms.Button()
        Me.btnComensal0 = New System.Windows.Forms.Button()
        Me.btnComensal5 = New System.Windows.Forms.Button()
        Me.btnComensal1 = New System.Windows.Forms.Button()
        Me.btnComensal6 = New System.Windows.Forms.Button()
        Me.btnComensal2 = New System.Windows.Forms.Button()
        Me.btnComensal3 = New System.Windows.Forms.Button()
        Me.btnComensal4 = New System.Windows.Forms.Button()
        Me.btnComensal7 = New System.Windows.Forms.Button()
        Me.btnComensal8 = New System.Windows.Forms.Button()
        Me.btnComensal9 = New System.Windows.Forms.Button()
        Me.ttxComensal = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtPlatilloSeleccionado = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.btnArriba = New System.Windows.Forms.Button()
        Me.btnClasificacion4 = New System.Windows.Forms.Button()
        Me.btnClasificacion3 = New System.Windows.Forms.Button()
        Me.btnClasificacion2 = New System.Windows.Forms.Button()
        Me.btnClasificacion1 = New System.Windows.Forms.Button()
        Me.btnClasificacionUp = New System.Windows.Forms.Button()
        Me.btnClasificacionDown = New System.Windows.Forms.Button()
        Me.btnGridUp = New System.Windows.Forms.Button()
        Me.btnGridDown = New System.Windows.Forms.Button()
        Me.btnSubIzquierda = New System.Windows.Forms.Button()
        Me.btnSub1 = New System.Windows.Forms.Button()
        Me.btnSub2 = New System.Windows.Forms.Button()
        Me.btnSub3 = New System.Windows.Forms.Button()
        Me.btnSub4 = New System.Windows.Forms.Button()
        Me.btnSubDerecha = New System.Windows.Forms.Button()
        Me.txtClasificacion = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtSubClasificacion = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.btnProducto1 = New System.Windows.Forms.Button()
        Me.btnProducto4 = New System.Windows.Forms.Button()
        Me.btnProducto7 = New System.Windows.Forms.Button()
        Me.btnProducto10 = New System.Windows.Forms.Button()
        Me.btnProducto11 = New System.Windows.Forms.Button()
        Me.btnProducto8 = New System.Windows.Forms.Button()
        Me.btnProducto5 = New System.Windows.Forms.Button()
        Me.btnProducto2 = New System.Windows.Forms.Button()
        Me.btnProducto12 = New System.Windows.Forms.Button()
        Me.btnProducto9 = New System.Windows.Forms.Button()
        Me.btnProducto6 = New System.Windows.Forms.Button()
        Me.btnProducto3 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(126, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Estado de la mesa"
        '
        'btnLista
        '
        Me.btnLista.Location = New System.Drawing.Point(15, 27)
        Me.btnLista.Name = "btnLista"
        Me.btnLista.Size = New System.Drawing.Size(100, 50)
        Me.btnLista.TabIndex = 2
        Me.btnLista.Text = "Desactivar mesa"
        Me.btnLista.UseVisualStyleBackColor = True
        '
        'btnSucia
        '
        Me.btnSucia.Location = New System.Drawing.Point(15, 83)
        Me.btnSucia.Name = "btnSucia"
        Me.btnSucia.Size = New System.Drawing.Size(100, 50)
        Me.btnSucia.TabIndex = 3
        Me.btnSucia.Text = "Sucia"
        Me.btnSucia.UseVisualStyleBackColor = True
        '
        'btnEnUso
        '
        Me.btnEnUso.Location = New System.Drawing.Point(15, 139)
        Me.btnEnUso.Name = "btnEnUso"
        Me.btnEnUso.Size = New System.Drawing.Size(100, 50)
        Me.btnEnUso.TabIndex = 4
        Me.btnEnUso.Text = "En uso"
        Me.btnEnUso.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 204)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(86, 15)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Comensales"
        '
        'txtComensales
        '
        Me.txtComensales.Location = New System.Drawing.Point(15, 222)
        Me.txtComensales.Name = "txtComensales"
        Me.txtComensales.Size = New System.Drawing.Size(100, 21)
        Me.txtComensales.TabIndex = 6
        '
        'txtMesero
        '
        Me.txtMesero.Location = New System.Drawing.Point(15, 298)
        Me.txtMesero.Name = "txtMesero"
        Me.txtMesero.Size = New System.Drawing.Size(100, 21)
        Me.txtMesero.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 280)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 15)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Mesero:"
        '
        'lblMesa
        '
        Me.lblMesa.AutoSize = True
        Me.lblMesa.Location = New System.Drawing.Point(12, 251)
        Me.lblMesa.Name = "lblMesa"
        Me.lblMesa.Size = New System.Drawing.Size(42, 15)
        Me.lblMesa.TabIndex = 9
        Me.lblMesa.Text = "Mesa"
        '
        'txtUnido
        '
        Me.txtUnido.Location = New System.Drawing.Point(15, 355)
        Me.txtUnido.Name = "txtUnido"
        Me.txtUnido.Size = New System.Drawing.Size(100, 21)
        Me.txtUnido.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 337)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(116, 15)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Unida a la mesa:"
        '
        'btnUnir
        '
        Me.btnUnir.Location = New System.Drawing.Point(15, 382)
        Me.btnUnir.Name = "btnUnir"
        Me.btnUnir.Size = New System.Drawing.Size(100, 50)
        Me.btnUnir.TabIndex = 12
        Me.btnUnir.Text = "Unir a otra mesa"
        Me.btnUnir.UseVisualStyleBackColor = True
        '
        'btnSepararMesa
        '
        Me.btnSepararMesa.Location = New System.Drawing.Point(15, 438)
        Me.btnSepararMesa.Name = "btnSepararMesa"
        Me.btnSepararMesa.Size = New System.Drawing.Size(100, 50)
        Me.btnSepararMesa.TabIndex = 13
        Me.btnSepararMesa.Text = "Separa mesa"
        Me.btnSepararMesa.UseVisualStyleBackColor = True
        '
        'txtImpresora
        '
        Me.txtImpresora.Location = New System.Drawing.Point(15, 521)
        Me.txtImpresora.Name = "txtImpresora"
        Me.txtImpresora.Size = New System.Drawing.Size(100, 21)
        Me.txtImpresora.TabIndex = 15
        Me.txtImpresora.Text = ""
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 503)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 15)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Impresora"
        '
        'btnPlatillo1
        '
        Me.btnPlatillo1.Location = New System.Drawing.Point(144, 12)
        Me.btnPlatillo1.Name = "btnPlatillo1"
        Me.btnPlatillo1.Size = New System.Drawing.Size(202, 40)
        Me.btnPlatillo1.TabIndex = 16
        Me.btnPlatillo1.Text = "..."
        Me.btnPlatillo1.UseVisualStyleBackColor = True
        '
        'btnPlatillo2
        '
        Me.btnPlatillo2.Location = New System.Drawing.Point(144, 52)
        Me.btnPlatillo2.Name = "btnPlatillo2"
        Me.btnPlatillo2.Size = New System.Drawing.Size(202, 40)
        Me.btnPlatillo2.TabIndex = 17
        Me.btnPlatillo2.Text = "..."
        Me.btnPlatillo2.UseVisualStyleBackColor = True
        '
        'btnPlatillo3
        '
        Me.btnPlatillo3.Location = New System.Drawing.Point(144, 92)
        Me.btnPlatillo3.Name = "btnPlatillo3"
        Me.btnPlatillo3.Size = New System.Drawing.Size(202, 40)
        Me.btnPlatillo3.TabIndex = 18
        Me.btnPlatillo3.Text = "..."
        Me.btnPlatillo3.UseVisualStyleBackColor = True
        '
        'btnPlatillo4
        '
        Me.btnPlatillo4.Location = New System.Drawing.Point(144, 132)
        Me.btnPlatillo4.Name = "btnPlatillo4"
        Me.btnPlatillo4.Size = New System.Drawing.Size(202, 40)
        Me.btnPlatillo4.TabIndex = 19
        Me.btnPlatillo4.Text = "..."
        Me.btnPlatillo4.UseVisualStyleBackColor = True
        '
        'btnPlatillo5
        '
        Me.btnPlatillo5.Location = New System.Drawing.Point(144, 172)
        Me.btnPlatillo5.Name = "btnPlatillo5"
        Me.btnPlatillo5.Size = New System.Drawing.Size(202, 40)
        Me.btnPlatillo5.TabIndex = 20
        Me.btnPlatillo5.Text = "..."
        Me.btnPlatillo5.UseVisualStyleBackColor = True
        '
        'btnPlatillo6
        '
        Me.btnPlatillo6.Location = New System.Drawing.Point(144, 212)
        Me.btnPlatillo6.Name = "btnPlatillo6"
        Me.btnPlatillo6.Size = New System.Drawing.Size(202, 40)
        Me.btnPlatillo6.TabIndex = 21
        Me.btnPlatillo6.Text = "..."
        Me.btnPlatillo6.UseVisualStyleBackColor = True
        '
        'btnAbajo
        '
        Me.btnAbajo.Location = New System.Drawing.Point(362, 57)
        Me.btnAbajo.Name = "btnAbajo"
        Me.btnAbajo.Size = New System.Drawing.Size(100, 47)
        Me.btnAbajo.TabIndex = 23
        Me.btnAbajo.Text = "Abajo"
        Me.btnAbajo.UseVisualStyleBackColor = True
        '
        'btnConfirmar
        '
        Me.btnConfirmar.Location = New System.Drawing.Point(362, 110)
        Me.btnConfirmar.Name = "btnConfirmar"
        Me.btnConfirmar.Size = New System.Drawing.Size(100, 62)
        Me.btnConfirmar.TabIndex = 24
        Me.btnConfirmar.Text = "Confirmar order en cocina"
        Me.btnConfirmar.UseVisualStyleBackColor = True
        '
        'btnImprimir
        '
        Me.btnImprimir.Location = New System.Drawing.Point(362, 178)
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Size = New System.Drawing.Size(100, 50)
        Me.btnImprimir.TabIndex = 25
        Me.btnImprimir.Text = "Imprimir cuenta"
        Me.btnImprimir.UseVisualStyleBackColor = True
        '
        'btnCerrar
        '
        Me.btnCerrar.Location = New System.Drawing.Point(362, 242)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(100, 50)
        Me.btnCerrar.TabIndex = 26
        Me.btnCerrar.Text = "Cerrar cuenta"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'btnPlatillo7
        '
        Me.btnPlatillo7.Location = New System.Drawing.Point(144, 252)
        Me.btnPlatillo7.Name = "btnPlatillo7"
        Me.btnPlatillo7.Size = New System.Drawing.Size(202, 40)
        Me.btnPlatillo7.TabIndex = 27
        Me.btnPlatillo7.Text = "..."
        Me.btnPlatillo7.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.Black
        Me.TextBox1.ForeColor = System.Drawing.Color.White
        Me.TextBox1.Location = New System.Drawing.Point(144, 298)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(318, 21)
        Me.TextBox1.TabIndex = 28
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(141, 337)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(72, 15)
        Me.Label7.TabIndex = 29
        Me.Label7.Text = "Importe $:"
        '
        'txtImporte
        '
        Me.txtImporte.BackColor = System.Drawing.Color.Black
        Me.txtImporte.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtImporte.ForeColor = System.Drawing.Color.Lime
        Me.txtImporte.Location = New System.Drawing.Point(362, 331)
        Me.txtImporte.Name = "txtImporte"
        Me.txtImporte.Size = New System.Drawing.Size(147, 38)
        Me.txtImporte.TabIndex = 30
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(170, 391)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(73, 15)
        Me.Label8.TabIndex = 31
        Me.Label8.Text = "Propina %"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(170, 428)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(69, 15)
        Me.Label9.TabIndex = 32
        Me.Label9.Text = "Propina $"
        '
        'txtPropina1
        '
        Me.txtPropina1.Location = New System.Drawing.Point(391, 388)
        Me.txtPropina1.Name = "txtPropina1"
        Me.txtPropina1.Size = New System.Drawing.Size(118, 21)
        Me.txtPropina1.TabIndex = 33
        '
        'txtPropina2
        '
        Me.txtPropina2.Location = New System.Drawing.Point(391, 422)
        Me.txtPropina2.Name = "txtPropina2"
        Me.txtPropina2.Size = New System.Drawing.Size(118, 21)
        Me.txtPropina2.TabIndex = 34
        '
        'btnImpresora
        '
        Me.btnImpresora.Location = New System.Drawing.Point(139, 492)
        Me.btnImpresora.Name = "btnImpresora"
        Me.btnImpresora.Size = New System.Drawing.Size(100, 50)
        Me.btnImpresora.TabIndex = 35
        Me.btnImpresora.Text = "Selecciona impresora"
        Me.btnImpresora.UseVisualStyleBackColor = True
        '
        'btnSalir
        '
        Me.btnSalir.Location = New System.Drawing.Point(282, 477)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(227, 65)
        Me.btnSalir.TabIndex = 36
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.UseVisualStyleBackColor = True
        '
        'btnAgregar
        '
        Me.btnAgregar.Location = New System.Drawing.Point(577, 507)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(227, 39)
        Me.btnAgregar.TabIndex = 37
        Me.btnAgregar.Text = "Agregar platillo"
        Me.btnAgregar.UseVisualStyleBackColor = True
        '
        'btnBorrarComensal
        '
        Me.btnBorrarComensal.Location = New System.Drawing.Point(810, 507)
        Me.btnBorrarComensal.Name = "btnBorrarComensal"
        Me.btnBorrarComensal.Size = New System.Drawing.Size(97, 39)
        Me.btnBorrarComensal.TabIndex = 38
        Me.btnBorrarComensal.Text = "Corregir comensal"
        Me.btnBorrarComensal.UseVisualStyleBackColor = True
        '
        'btnComensal0
        '
        Me.btnComensal0.Location = New System.Drawing.Point(577, 392)
        Me.btnComensal0.Name = "btnComensal0"
        Me.btnComensal0.Size = New System.Drawing.Size(97, 50)
        Me.btnComensal0.TabIndex = 39
        Me.btnComensal0.Text = "0"
        Me.btnComensal0.UseVisualStyleBackColor = True
        '
        'btnComensal5
        '
        Me.btnComensal5.Location = New System.Drawing.Point(577, 448)
        Me.btnComensal5.Name = "btnComensal5"
        Me.btnComensal5.Size = New System.Drawing.Size(97, 50)
        Me.btnComensal5.TabIndex = 40
        Me.btnComensal5.Text = "5"
        Me.btnComensal5.UseVisualStyleBackColor = True
        '
        'btnComensal1
        '
        Me.btnComensal1.Location = New System.Drawing.Point(680, 392)
        Me.btnComensal1.Name = "btnComensal1"
        Me.btnComensal1.Size = New System.Drawing.Size(97, 50)
        Me.btnComensal1.TabIndex = 41
        Me.btnComensal1.Text = "1"
        Me.btnComensal1.UseVisualStyleBackColor = True
        '
        'btnComensal6
        '
        Me.btnComensal6.Location = New System.Drawing.Point(680, 448)
        Me.btnComensal6.Name = "btnComensal6"
        Me.btnComensal6.Size = New System.Drawing.Size(97, 50)
        Me.btnComensal6.TabIndex = 42
        Me.btnComensal6.Text = "6"
        Me.btnComensal6.UseVisualStyleBackColor = True
        '
        'btnComensal2
        '
        Me.btnComensal2.Location = New System.Drawing.Point(783, 392)
        Me.btnComensal2.Name = "btnComensal2"
        Me.btnComensal2.Size = New System.Drawing.Size(97, 50)
        Me.btnComensal2.TabIndex = 43
        Me.btnComensal2.Text = "2"
        Me.btnComensal2.UseVisualStyleBackColor = True
        '
        'btnComensal3
        '
        Me.btnComensal3.Location = New System.Drawing.Point(886, 392)
        Me.btnComensal3.Name = "btnComensal3"
        Me.btnComensal3.Size = New System.Drawing.Size(97, 50)
        Me.btnComensal3.TabIndex = 44
        Me.btnComensal3.Text = "3"
        Me.btnComensal3.UseVisualStyleBackColor = True
        '
        'btnComensal4
        '
        Me.btnComensal4.Location = New System.Drawing.Point(989, 392)
        Me.btnComensal4.Name = "btnComensal4"
        Me.btnComensal4.Size = New System.Drawing.Size(97, 50)
        Me.btnComensal4.TabIndex = 45
        Me.btnComensal4.Text = "4"
        Me.btnComensal4.UseVisualStyleBackColor = True
        '
        'btnComensal7
        '
        Me.btnComensal7.Location = New System.Drawing.Point(783, 448)
        Me.btnComensal7.Name = "btnComensal7"
        Me.btnComensal7.Size = New System.Drawing.Size(97, 50)
        Me.btnComensal7.TabIndex = 46
        Me.btnComensal7.Text = "7"
        Me.btnComensal7.UseVisualStyleBackColor = True
        '
        'btnComensal8
        '
        Me.btnComensal8.Location = New System.Drawing.Point(886, 448)
        Me.btnComensal8.Name = "btnComensal8"
        Me.btnComensal8.Size = New System.Drawing.Size(97, 50)
        Me.btnComensal8.TabIndex = 47
        Me.btnComensal8.Text = "8"
        Me.btnComensal8.UseVisualStyleBackColor = True
        '
        'btnComensal9
        '
        Me.btnComensal9.Location = New System.Drawing.Point(989, 448)
        Me.btnComensal9.Name = "btnComensal9"
        Me.btnComensal9.Size = New System.Drawing.Size(97, 50)
        Me.btnComensal9.TabIndex = 48
        Me.btnComensal9.Text = "9"
        Me.btnComensal9.UseVisualStyleBackColor = True
        '
        'ttxComensal
        '
        Me.ttxComensal.Location = New System.Drawing.Point(680, 352)
        Me.ttxComensal.Name = "ttxComensal"
        Me.ttxComensal.Size = New System.Drawing.Size(100, 21)
        Me.ttxComensal.TabIndex = 50
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(591, 355)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(71, 15)
        Me.Label10.TabIndex = 49
        Me.Label10.Text = "Comensal"
        '
        'txtPlatilloSeleccionado
        '
        Me.txtPlatilloSeleccionado.Location = New System.Drawing.Point(801, 312)
        Me.txtPlatilloSeleccionado.Name = "txtPlatilloSeleccionado"
        Me.txtPlatilloSeleccionado.Size = New System.Drawing.Size(379, 21)
        Me.txtPlatilloSeleccionado.TabIndex = 54
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(798, 283)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(141, 15)
        Me.Label11.TabIndex = 53
        Me.Label11.Text = "Platillo seleccionado"
        '
        'btnArriba
        '
        Me.btnArriba.Location = New System.Drawing.Point(362, 9)
        Me.btnArriba.Name = "btnArriba"
        Me.btnArriba.Size = New System.Drawing.Size(100, 47)
        Me.btnArriba.TabIndex = 55
        Me.btnArriba.Text = "Arriba"
        Me.btnArriba.UseVisualStyleBackColor = True
        '
        'btnClasificacion4
        '
        Me.btnClasificacion4.Location = New System.Drawing.Point(477, 193)
        Me.btnClasificacion4.Name = "btnClasificacion4"
        Me.btnClasificacion4.Size = New System.Drawing.Size(100, 47)
        Me.btnClasificacion4.TabIndex = 56
        Me.btnClasificacion4.Text = "4"
        Me.btnClasificacion4.UseVisualStyleBackColor = True
        '
        'btnClasificacion3
        '
        Me.btnClasificacion3.Location = New System.Drawing.Point(477, 147)
        Me.btnClasificacion3.Name = "btnClasificacion3"
        Me.btnClasificacion3.Size = New System.Drawing.Size(100, 47)
        Me.btnClasificacion3.TabIndex = 57
        Me.btnClasificacion3.Text = "3"
        Me.btnClasificacion3.UseVisualStyleBackColor = True
        '
        'btnClasificacion2
        '
        Me.btnClasificacion2.Location = New System.Drawing.Point(477, 101)
        Me.btnClasificacion2.Name = "btnClasificacion2"
        Me.btnClasificacion2.Size = New System.Drawing.Size(100, 47)
        Me.btnClasificacion2.TabIndex = 58
        Me.btnClasificacion2.Text = "2"
        Me.btnClasificacion2.UseVisualStyleBackColor = True
        '
        'btnClasificacion1
        '
        Me.btnClasificacion1.Location = New System.Drawing.Point(477, 55)
        Me.btnClasificacion1.Name = "btnClasificacion1"
        Me.btnClasificacion1.Size = New System.Drawing.Size(100, 47)
        Me.btnClasificacion1.TabIndex = 59
        Me.btnClasificacion1.Text = "1"
        Me.btnClasificacion1.UseVisualStyleBackColor = True
        '
        'btnClasificacionUp
        '
        Me.btnClasificacionUp.Location = New System.Drawing.Point(477, 9)
        Me.btnClasificacionUp.Name = "btnClasificacionUp"
        Me.btnClasificacionUp.Size = New System.Drawing.Size(100, 47)
        Me.btnClasificacionUp.TabIndex = 60
        Me.btnClasificacionUp.Text = "Arriba"
        Me.btnClasificacionUp.UseVisualStyleBackColor = True
        '
        'btnClasificacionDown
        '
        Me.btnClasificacionDown.Location = New System.Drawing.Point(477, 239)
        Me.btnClasificacionDown.Name = "btnClasificacionDown"
        Me.btnClasificacionDown.Size = New System.Drawing.Size(100, 47)
        Me.btnClasificacionDown.TabIndex = 61
        Me.btnClasificacionDown.Text = "Abajo"
        Me.btnClasificacionDown.UseVisualStyleBackColor = True
        '
        'btnGridUp
        '
        Me.btnGridUp.Location = New System.Drawing.Point(577, 286)
        Me.btnGridUp.Name = "btnGridUp"
        Me.btnGridUp.Size = New System.Drawing.Size(100, 47)
        Me.btnGridUp.TabIndex = 62
        Me.btnGridUp.Text = "Platillo"
        Me.btnGridUp.UseVisualStyleBackColor = True
        '
        'btnGridDown
        '
        Me.btnGridDown.Location = New System.Drawing.Point(683, 286)
        Me.btnGridDown.Name = "btnGridDown"
        Me.btnGridDown.Size = New System.Drawing.Size(100, 47)
        Me.btnGridDown.TabIndex = 63
        Me.btnGridDown.Text = "Platillo"
        Me.btnGridDown.UseVisualStyleBackColor = True
        '
        'btnSubIzquierda
        '
        Me.btnSubIzquierda.Location = New System.Drawing.Point(580, 9)
        Me.btnSubIzquierda.Name = "btnSubIzquierda"
        Me.btnSubIzquierda.Size = New System.Drawing.Size(100, 47)
        Me.btnSubIzquierda.TabIndex = 64
        Me.btnSubIzquierda.Text = "Izquierda"
        Me.btnSubIzquierda.UseVisualStyleBackColor = True
        '
        'btnSub1
        '
        Me.btnSub1.Location = New System.Drawing.Point(680, 9)
        Me.btnSub1.Name = "btnSub1"
        Me.btnSub1.Size = New System.Drawing.Size(100, 47)
        Me.btnSub1.TabIndex = 65
        Me.btnSub1.Text = "1"
        Me.btnSub1.UseVisualStyleBackColor = True
        '
        'btnSub2
        '
        Me.btnSub2.Location = New System.Drawing.Point(780, 9)
        Me.btnSub2.Name = "btnSub2"
        Me.btnSub2.Size = New System.Drawing.Size(100, 47)
        Me.btnSub2.TabIndex = 66
        Me.btnSub2.Text = "2"
        Me.btnSub2.UseVisualStyleBackColor = True
        '
        'btnSub3
        '
        Me.btnSub3.Location = New System.Drawing.Point(880, 9)
        Me.btnSub3.Name = "btnSub3"
        Me.btnSub3.Size = New System.Drawing.Size(100, 47)
        Me.btnSub3.TabIndex = 67
        Me.btnSub3.Text = "3"
        Me.btnSub3.UseVisualStyleBackColor = True
        '
        'btnSub4
        '
        Me.btnSub4.Location = New System.Drawing.Point(980, 9)
        Me.btnSub4.Name = "btnSub4"
        Me.btnSub4.Size = New System.Drawing.Size(100, 47)
        Me.btnSub4.TabIndex = 68
        Me.btnSub4.Text = "4"
        Me.btnSub4.UseVisualStyleBackColor = True
        '
        'btnSubDerecha
        '
        Me.btnSubDerecha.Location = New System.Drawing.Point(1080, 9)
        Me.btnSubDerecha.Name = "btnSubDerecha"
        Me.btnSubDerecha.Size = New System.Drawing.Size(100, 47)
        Me.btnSubDerecha.TabIndex = 69
        Me.btnSubDerecha.Text = "Derecha"
        Me.btnSubDerecha.UseVisualStyleBackColor = True
        '
        'txtClasificacion
        '
        Me.txtClasificacion.Location = New System.Drawing.Point(583, 77)
        Me.txtClasificacion.Name = "txtClasificacion"
        Me.txtClasificacion.Size = New System.Drawing.Size(228, 21)
        Me.txtClasificacion.TabIndex = 71
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(585, 59)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(89, 15)
        Me.Label12.TabIndex = 70
        Me.Label12.Text = "Clasificación"
        '
        'txtSubClasificacion
        '
        Me.txtSubClasificacion.Location = New System.Drawing.Point(817, 77)
        Me.txtSubClasificacion.Name = "txtSubClasificacion"
        Me.txtSubClasificacion.Size = New System.Drawing.Size(228, 21)
        Me.txtSubClasificacion.TabIndex = 73
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(819, 59)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(118, 15)
        Me.Label13.TabIndex = 72
        Me.Label13.Text = "Sub Clasificación"
        '
        'btnProducto1
        '
        Me.btnProducto1.Location = New System.Drawing.Point(583, 104)
        Me.btnProducto1.Name = "btnProducto1"
        Me.btnProducto1.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto1.TabIndex = 74
        Me.btnProducto1.Text = "1"
        Me.btnProducto1.UseVisualStyleBackColor = True
        '
        'btnProducto4
        '
        Me.btnProducto4.Location = New System.Drawing.Point(583, 148)
        Me.btnProducto4.Name = "btnProducto4"
        Me.btnProducto4.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto4.TabIndex = 75
        Me.btnProducto4.Text = "4"
        Me.btnProducto4.UseVisualStyleBackColor = True
        '
        'btnProducto7
        '
        Me.btnProducto7.Location = New System.Drawing.Point(583, 192)
        Me.btnProducto7.Name = "btnProducto7"
        Me.btnProducto7.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto7.TabIndex = 76
        Me.btnProducto7.Text = "7"
        Me.btnProducto7.UseVisualStyleBackColor = True
        '
        'btnProducto10
        '
        Me.btnProducto10.Location = New System.Drawing.Point(583, 236)
        Me.btnProducto10.Name = "btnProducto10"
        Me.btnProducto10.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto10.TabIndex = 77
        Me.btnProducto10.Text = "10"
        Me.btnProducto10.UseVisualStyleBackColor = True
        '
        'btnProducto11
        '
        Me.btnProducto11.Location = New System.Drawing.Point(780, 236)
        Me.btnProducto11.Name = "btnProducto11"
        Me.btnProducto11.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto11.TabIndex = 81
        Me.btnProducto11.Text = "11"
        Me.btnProducto11.UseVisualStyleBackColor = True
        '
        'btnProducto8
        '
        Me.btnProducto8.Location = New System.Drawing.Point(780, 192)
        Me.btnProducto8.Name = "btnProducto8"
        Me.btnProducto8.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto8.TabIndex = 80
        Me.btnProducto8.Text = "8"
        Me.btnProducto8.UseVisualStyleBackColor = True
        '
        'btnProducto5
        '
        Me.btnProducto5.Location = New System.Drawing.Point(781, 148)
        Me.btnProducto5.Name = "btnProducto5"
        Me.btnProducto5.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto5.TabIndex = 79
        Me.btnProducto5.Text = "5"
        Me.btnProducto5.UseVisualStyleBackColor = True
        '
        'btnProducto2
        '
        Me.btnProducto2.Location = New System.Drawing.Point(780, 104)
        Me.btnProducto2.Name = "btnProducto2"
        Me.btnProducto2.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto2.TabIndex = 78
        Me.btnProducto2.Text = "2"
        Me.btnProducto2.UseVisualStyleBackColor = True
        '
        'btnProducto12
        '
        Me.btnProducto12.Location = New System.Drawing.Point(980, 236)
        Me.btnProducto12.Name = "btnProducto12"
        Me.btnProducto12.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto12.TabIndex = 85
        Me.btnProducto12.Text = "12"
        Me.btnProducto12.UseVisualStyleBackColor = True
        '
        'btnProducto9
        '
        Me.btnProducto9.Location = New System.Drawing.Point(980, 193)
        Me.btnProducto9.Name = "btnProducto9"
        Me.btnProducto9.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto9.TabIndex = 84
        Me.btnProducto9.Text = "9"
        Me.btnProducto9.UseVisualStyleBackColor = True
        '
        'btnProducto6
        '
        Me.btnProducto6.Location = New System.Drawing.Point(980, 148)
        Me.btnProducto6.Name = "btnProducto6"
        Me.btnProducto6.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto6.TabIndex = 83
        Me.btnProducto6.Text = "6"
        Me.btnProducto6.UseVisualStyleBackColor = True
        '
        'btnProducto3
        '
        Me.btnProducto3.Location = New System.Drawing.Point(980, 104)
        Me.btnProducto3.Name = "btnProducto3"
        Me.btnProducto3.Size = New System.Drawing.Size(192, 40)
        Me.btnProducto3.TabIndex = 82
        Me.btnProducto3.Text = "3"
        Me.btnProducto3.UseVisualStyleBackColor = True
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1190, 556)
        Me.Controls.Add(Me.btnProducto12)
        Me.Controls.Add(Me.btnProducto9)
        Me.Controls.Add(Me.btnProducto6)
        Me.Controls.Add(Me.btnProducto3)
        Me.Controls.Add(Me.btnProducto11)
        Me.Controls.Add(Me.btnProducto8)
        Me.Controls.Add(Me.btnProducto5)
        Me.Controls.Add(Me.btnProducto2)
        Me.Controls.Add(Me.btnProducto10)
        Me.Controls.Add(Me.btnProducto7)
        Me.Controls.Add(Me.btnProducto4)
        Me.Controls.Add(Me.btnProducto1)
        Me.Controls.Add(Me.txtSubClasificacion)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.txtClasificacion)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.btnSubDerecha)
        Me.Controls.Add(Me.btnSub4)
        Me.Controls.Add(Me.btnSub3)
        Me.Controls.Add(Me.btnSub2)
        Me.Controls.Add(Me.btnSub1)
        Me.Controls.Add(Me.btnSubIzquierda)
        Me.Controls.Add(Me.btnGridDown)
        Me.Controls.Add(Me.btnGridUp)
        Me.Controls.Add(Me.btnClasificacionDown)
        Me.Controls.Add(Me.btnClasificacionUp)
        Me.Controls.Add(Me.btnClasificacion1)
        Me.Controls.Add(Me.btnClasificacion2)
        Me.Controls.Add(Me.btnClasificacion3)
        Me.Controls.Add(Me.btnClasificacion4)
        Me.Controls.Add(Me.btnArriba)
        Me.Controls.Add(Me.txtPlatilloSeleccionado)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.ttxComensal)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.btnComensal9)
        Me.Controls.Add(Me.btnComensal8)
        Me.Controls.Add(Me.btnComensal7)
        Me.Controls.Add(Me.btnComensal4)
        Me.Controls.Add(Me.btnComensal3)
        Me.Controls.Add(Me.btnComensal2)
        Me.Controls.Add(Me.btnComensal6)
        Me.Controls.Add(Me.btnComensal1)
        Me.Controls.Add(Me.btnComensal5)
        Me.Controls.Add(Me.btnComensal0)
        Me.Controls.Add(Me.btnBorrarComensal)
        Me.Controls.Add(Me.btnAgregar)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.btnImpresora)
        Me.Controls.Add(Me.txtPropina2)
        Me.Controls.Add(Me.txtPropina1)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtImporte)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.btnPlatillo7)
        Me.Controls.Add(Me.btnCerrar)
        Me.Controls.Add(Me.btnImprimir)
        Me.Controls.Add(Me.btnConfirmar)
        Me.Controls.Add(Me.btnAbajo)
        Me.Controls.Add(Me.btnPlatillo6)
        Me.Controls.Add(Me.btnPlatillo5)
        Me.Controls.Add(Me.btnPlatillo4)
        Me.Controls.Add(Me.btnPlatillo3)
        Me.Controls.Add(Me.btnPlatillo2)
        Me.Controls.Add(Me.btnPlatillo1)
        Me.Controls.Add(Me.txtImpresora)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnSepararMesa)
        Me.Controls.Add(Me.btnUnir)
        Me.Controls.Add(Me.txtUnido)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblMesa)
        Me.Controls.Add(Me.txtMesero)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtComensales)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnEnUso)
        Me.Controls.Add(Me.btnSucia)
        Me.Controls.Add(Me.btnLista)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "MESAS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MESAS"
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
