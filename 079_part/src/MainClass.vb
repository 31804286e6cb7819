' Shows a dialog of point-of-sale help buttons laid out in a grid and reports which one was
' clicked. The caller sets AppPath and MyParameters, calls Main, then reads ReturnValue, which is
' a button's Name such as "Z001", an empty string for SALIR or Escape, or "Cerrar" if the window
' is closed any other way. On load, the window size and position come from a per-station, per-user
' file of "?name=value" pairs; without that file they come from five sixths of the primary
' screen's working area. The grid's column and row counts are derived from that size. Finishing a
' resize, or maximizing, rebuilds every control and rewrites that file.
Option Explicit On
Option Strict On
Imports System.IO

Public Class MainClass
    ''' <summary>
    ''' Grid width in buttons. AgregarBotonDeAyuda starts a new row when iColumna reaches this
    ''' count.
    ''' </summary>
    Public iColumnasTotales As Integer = 0
    ''' <summary>
    ''' Row count, used only to compute the window height, not to limit how many buttons are placed.
    ''' </summary>
    Public iFilasTotales As Integer = 0
    Public iAnchoInicial As Integer = 0
    Public iAltoInicial As Integer = 0
    Public iPosX As Integer = 0
    Public iPosY As Integer = 0
    ''' <summary>
    ''' Next free grid cell. Each AgregarBotonDeAyuda call advances it, and only the resize handler
    ''' resets it to zero, so AgregaBotones must run once per fresh set of controls.
    ''' </summary>
    Public iFila As Integer = 0
    Public iColumna As Integer = 0
    ''' <summary>
    ''' Each cell is a 144x92 button with a label of height Int(2200 / 72) = 30 below it, so rows
    ''' are 92 + 30 = 122 pixels apart.
    ''' </summary>
    Public Const iAnchoBtn As Integer = 144
    Public Const iAltoBtn As Integer = 92
    ''' <summary>
    ''' Adds Int(columns * 2.5) pixels to the window width, for example Int(11 * 2.5) = 27.
    ''' iFactorAlto adds a fixed 16 to the height.
    ''' </summary>
    Public Const iFactorAncho As Decimal = 2.5D
    Public Const iFactorAlto As Decimal = 16D
    ''' <summary>
    ''' Expected in the form "?Usuario=...?Estacion=...", read by ObtieneParametro. It must be set
    ''' before Main, because Load reads it.
    ''' </summary>
    Public MyParameters As String = ""
    Public AppPath As String = ""
    Public ReturnValue As String = "Cerrar"
    Public sDatosDeConfiguracion As String = ""
    ''' <summary>
    ''' Field initializers run while AppPath is still "", so this starts as "\apv.txt". Load
    ''' replaces it before the file is used.
    ''' </summary>
    Public sArchivoConfiguracion As String = AppPath & "\apv.txt"
    Public sUsuario As String = ""
    Public sEstacion As String = ""


    ''' <summary>
    ''' ShowDialog blocks until the form closes, so ReturnValue is final once Main returns.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub
    Private Sub frmAyudaPuntoDeVenta_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.AutoScroll = True
        sUsuario = ObtieneParametro("Usuario")
        sEstacion = ObtieneParametro("Estacion")
        ' With Estacion "2" and Usuario "U1", the file is AppPath\apv2U1.txt, so each station and
        ' user pair keeps its own layout.
        sArchivoConfiguracion = AppPath & "\apv" & sEstacion & sUsuario & ".txt"
        If ExisteArchivo(sArchivoConfiguracion) Then
            ' Only the first line of the file is read.
            sDatosDeConfiguracion = Trim(LeeArchivo(sArchivoConfiguracion))
            If sDatosDeConfiguracion <> "" Then
                ' A missing name makes ObtieneValores return "", and Val("") gives 0.
                iAnchoInicial = CInt(Val(ObtieneValores("Ancho", sDatosDeConfiguracion)))
                iAltoInicial = CInt(Val(ObtieneValores("Alto", sDatosDeConfiguracion)))
                iPosX = CInt(Val(ObtieneValores("X", sDatosDeConfiguracion)))
                iPosY = CInt(Val(ObtieneValores("Y", sDatosDeConfiguracion)))
                ' Stored sizes were already snapped to whole columns. For example, 1611 / 144 =
                ' 11.19 truncates to 11 columns, and 900 / 122 = 7.38 gives 7 rows.
                iColumnasTotales = CInt(Fix(iAnchoInicial / iAnchoBtn))
                iFilasTotales = IncrementaODisminuyeElValor(CDec(iAltoInicial / (iAltoBtn + Int(2200 / 72))))
            Else
                iAnchoInicial = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Size.Width
                iAltoInicial = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Size.Height
                iPosX = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Location.X
                iPosY = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Location.Y
                ' Example for a 1920x1040 working area: 1600 and 867, giving Fix(1600 / 144) = 11
                ' columns, and 867 / 122 = 7.11, which gives 7 rows.
                iAnchoInicial = CInt(iAnchoInicial / 6 * 5)
                iAltoInicial = CInt(iAltoInicial / 6 * 5)
                iColumnasTotales = CInt(Fix(iAnchoInicial / iAnchoBtn))
                iFilasTotales = IncrementaODisminuyeElValor(CDec(iAltoInicial / (iAltoBtn + Int(2200 / 72))))
                ' Snaps the size to the grid: 11 * 144 + 27 = 1611 wide, and 7 * 122 + 30 + 16 =
                ' 900 high.
                iAnchoInicial = CInt(iColumnasTotales * iAnchoBtn + Int(iColumnasTotales * iFactorAncho))
                iAltoInicial = CInt(iFilasTotales * (iAltoBtn + Int(2200 / 72)) + Int(2200 / 72) + iFactorAlto)
                ' Centres the window: (1920 - 1611) / 2 = 154.5, which CInt rounds to the even
                ' value 154, and (1040 - 900) / 2 = 70.
                iPosX = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Size.Width - iAnchoInicial) / 2)
                iPosY = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Size.Height - iAltoInicial) / 2)
            End If
        Else
            ' No file: the same screen-based defaults as the empty-file branch above.
            iAnchoInicial = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Size.Width
            iAltoInicial = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Size.Height
            iPosX = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Location.X
            iPosY = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Location.Y
            iAnchoInicial = CInt(iAnchoInicial / 6 * 5)
            iAltoInicial = CInt(iAltoInicial / 6 * 5)
            iColumnasTotales = CInt(Fix(iAnchoInicial / iAnchoBtn))
            iFilasTotales = IncrementaODisminuyeElValor(CDec(iAltoInicial / (iAltoBtn + Int(2200 / 72))))
            iAnchoInicial = CInt(iColumnasTotales * iAnchoBtn + Int(iColumnasTotales * iFactorAncho))
            iAltoInicial = CInt(iFilasTotales * (iAltoBtn + Int(2200 / 72)) + Int(2200 / 72) + iFactorAlto)
            iPosX = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Size.Width - iAnchoInicial) / 2)
            iPosY = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Size.Height - iAltoInicial) / 2)
        End If
        Me.Size = New System.Drawing.Size(iAnchoInicial, iAltoInicial)
        Me.Location = New System.Drawing.Point(iPosX, iPosY)
        AgregaBotones()
        ' The added width simplifies to 2.5 * (13 - 0.18 * cols * (cols - 1)). Five columns add
        ' 23.5 pixels, while eleven columns give -17, narrowing the form.
        If Me.VScroll = True Then
            Me.Width = CInt(Me.Width + iFactorAncho * iColumnasTotales * (13 / iColumnasTotales - (iColumnasTotales - 1) * 0.18))
        End If
    End Sub
    ''' <summary>
    ''' Call order fixes placement, left to right and then top to bottom. The first argument becomes
    ''' the button Name that Button_Click returns.
    ''' </summary>
    Public Sub AgregaBotones()
        AgregarBotonDeAyuda("Z001", "Cambia o da de alta un cliente", AppPath & "/interface/imagenes/clientes.jpg")
        AgregarBotonDeAyuda("Z002", "Quita bloqueo por error de código de producto", AppPath & "/interface/imagenes/bloqueo.jpg")
        AgregarBotonDeAyuda("Z003", "Confirma la venta, muestra la ventana de cobro", AppPath & "/interface/imagenes/cobro.jpg")
        AgregarBotonDeAyuda("Z004", "Alta o modificación de un artículo", AppPath & "/interface/imagenes/productos.jpg")
        AgregarBotonDeAyuda("Z005", "Deja como pendiente la venta actual", AppPath & "/interface/imagenes/ventapendiente.jpg")
        AgregarBotonDeAyuda("Z006", "Muestra lista de ventas pendientes", AppPath & "/interface/imagenes/ventaspendientes.jpg")
        AgregarBotonDeAyuda("Z007", "Posicionar el cursor en el campo del cliente", AppPath & "/interface/imagenes/cursor.jpg")
        AgregarBotonDeAyuda("Z008", "Pantalla de descuentos", AppPath & "/interface/imagenes/descuento.jpg")
        AgregarBotonDeAyuda("Z009", "Corte parcial X", AppPath & "/interface/imagenes/cortex.jpg")
        AgregarBotonDeAyuda("Z010", "Corte total Z", AppPath & "/interface/imagenes/cortez.jpg")
        AgregarBotonDeAyuda("Z011", "Ingresar dinero al cajón de dinero", AppPath & "/interface/imagenes/ingreso.png")
        AgregarBotonDeAyuda("Z012", "Retirar dinero del cajón de dinero", AppPath & "/interface/imagenes/egreso.jpg")
        AgregarBotonDeAyuda("Z013", "Devolución de mercancía", AppPath & "/interface/imagenes/devoluciones.png")
        AgregarBotonDeAyuda("Z014", "Crear factura a partir de uno o varios tickets", AppPath & "/interface/imagenes/facturas.png")
        AgregarBotonDeAyuda("Z015", "Información del producto", AppPath & "/interface/imagenes/informacion.jpg")
        AgregarBotonDeAyuda("Z016", "Reimprimir un ticket", AppPath & "/interface/imagenes/reimprimir.png")
        AgregarBotonDeAyuda("Z017", "Conteo de billetes y monedas", AppPath & "/interface/imagenes/conteo.jpg")
        AgregarBotonDeAyuda("Z018", "Cambio de usuario", AppPath & "/interface/imagenes/cambiousuario.jpg")
        AgregarBotonDeAyuda("Z019", "Muestra la calculadora", AppPath & "/interface/imagenes/calculadora.jpg")
        AgregarBotonDeAyuda("Z020", "Abre cajón de dinero", AppPath & "/interface/imagenes/cajon.jpg")
        AgregarBotonDeAyuda("Z021", "Elimina la venta que se esta capturando ahorita", AppPath & "/interface/imagenes/eliminar.jpg")
        AgregarBotonDeAyuda("Z022", "Observaciones a la venta", AppPath & "/interface/imagenes/observaciones.png")
        AgregarBotonDeAyuda("Z023", "Descuentos por importe (calcula % de descuento)", AppPath & "/interface/imagenes/descuentos.jpg")
        AgregarBotonDeAyuda("Z024", "Cambio de vale por efectivo", AppPath & "/interface/imagenes/vale.png")
        AgregarBotonDeAyuda("Z025", "Factura de cierre de día", AppPath & "/interface/imagenes/facturacierre.jpg")
        AgregarBotonDeAyuda("Z026", "Control de acceso", AppPath & "/interface/imagenes/huella.png")
        AgregarBotonDeAyuda("Z027", "Dejar como venta pendiente y solicitar pago electrónico", AppPath & "/interface/imagenes/pagoelectronico.png")
        AgregarBotonDeAyuda("Z028", "Visita de proveedores", AppPath & "/interface/imagenes/proveedores.jpg")
        AgregarBotonDeAyuda("Z029", "Cambio de turno", AppPath & "/interface/imagenes/cambioturno.png")
        AgregarBotonDeAyuda("Z030", "Facturar por medio del portal", AppPath & "/interface/imagenes/facturar2.jpg")
        AgregarBotonDeAyuda("SALIR", "Salir", AppPath & "/interface/imagenes/salir.jpg")
    End Sub
    ''' <summary>
    ''' Rounds up only when the fractional part exceeds 0.8: 7.85 gives 8, while 7.8 and 7.11 give
    ''' 7. Negative values stay at their truncation, because their fraction is never above 0.8.
    ''' </summary>
    Private Function IncrementaODisminuyeElValor(dValor As Decimal) As Integer
        Dim iPartEntera As Integer = CInt(Math.Truncate(dValor))
        Dim dPartDec As Decimal = Decimal.Subtract(dValor, iPartEntera)
        Dim dRet As Integer
        If CDbl(dPartDec) > 0.8 Then
            dRet = iPartEntera + 1
        Else
            dRet = iPartEntera
        End If
        Return dRet
    End Function
    ''' <summary>
    ''' Places one button and its caption label in the cell at iFila and iColumna, wires the click,
    ''' then advances to the next cell.
    ''' </summary>
    Private Sub AgregarBotonDeAyuda(strComandoZ As String, strTexto As String, Optional strImagen As String = "")
        Dim btn As New Windows.Forms.Button
        With btn
            .Width = iAnchoBtn
            .Height = iAltoBtn
            ' For example, column 2 and row 1 gives (288, 122).
            .Location = New System.Drawing.Point(iColumna * iAnchoBtn, CInt(iFila * (iAltoBtn + Int(2200 / 72))))
            .BackColor = Color.White
            .Name = strComandoZ
            If strImagen <> "" Then
                ' Image.FromFile throws if the file is missing and keeps the file open until the
                ' image is disposed, which the resize handler does.
                .BackgroundImage = System.Drawing.Image.FromFile(strImagen)
                .BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
                .TextAlign = ContentAlignment.BottomRight
            End If
            .Text = strComandoZ
            ' Each button gets its own Font instance, which the resize handler disposes along with
            ' the button.
            .Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            .Visible = True
            Controls.Add(btn)
            AddHandler .Click, AddressOf Button_Click
        End With

        Dim lbl As New Label
        With lbl
            .AutoSize = False
            .Width = iAnchoBtn
            .Height = CInt(Int(2200 / 72))
            ' The label sits directly under the button, filling the remaining 30 pixels of the
            ' 122-pixel row.
            .Location = New System.Drawing.Point(iColumna * iAnchoBtn, btn.Top + btn.Height)
            .BorderStyle = BorderStyle.Fixed3D
            .BackColor = Color.LightBlue
            .TextAlign = ContentAlignment.MiddleCenter
            .Text = Trim(strTexto)
            .Visible = True
            Me.Controls.Add(lbl)
        End With

        ' Wraps to column 0 of the next row after the last column.
        iColumna += 1
        If iColumna = iColumnasTotales Then
            iFila += 1
            iColumna = 0
        End If

        ' Making SALIR the CancelButton lets Escape click it, which yields an empty ReturnValue.
        If strComandoZ.Trim.ToUpper = "SALIR" Then
            Me.CancelButton = btn
        End If
    End Sub
    ''' <summary>
    ''' Places a button at explicit coordinates, using iFila as Y and iPosX as X. These parameters
    ''' shadow the fields of the same names, so the grid cursor is neither read nor advanced, and no
    ''' Name or label is set.
    ''' </summary>
    Private Sub AgregarBotonDeAyuda(iFila As Integer, iPosX As Integer, Optional Text As String = "")
        Dim btn As New Windows.Forms.Button
        With btn
            .Width = iAnchoBtn
            .Height = iAltoBtn
            .Location = New System.Drawing.Point(iPosX, iFila)
            .BackColor = Color.White
            .Text = Text
            .Visible = True
            Controls.Add(btn)
            AddHandler .Click, AddressOf Button_Click
        End With
    End Sub

    ''' <summary>
    ''' Returns the clicked button's Name through ReturnValue. SALIR, compared without regard to
    ''' case, returns "" instead.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As System.EventArgs)
        Dim b As Button = CType(sender, Windows.Forms.Button)
        If b.Name.ToUpper = "SALIR" Then
            ReturnValue = ""
            Me.Close()
        Else
            ReturnValue = b.Name
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Maximizing does not end a drag-resize, so the rebuild is run directly from here.
    ''' </summary>
    Private Sub frmAyudaPuntoDeVenta_SizeChanged(sender As Object, e As System.EventArgs) Handles Me.SizeChanged
        If Me.WindowState = FormWindowState.Maximized Then
            frmAyudaPuntoDeVenta_ResizeEnd(sender, e)
        End If
    End Sub

    Private Sub frmAyudaPuntoDeVenta_ResizeEnd(sender As Object, e As System.EventArgs) Handles Me.ResizeEnd
        ' Copying to an array first means disposing controls cannot disturb the collection being
        ' iterated.
        Dim aControles(Me.Controls.Count - 1) As Control
        Me.Controls.CopyTo(aControles, 0)
        Me.Controls.Clear()
        For Each c As Control In aControles
            If TypeOf c Is Button Then
                ' Disposing releases the image file handles and the per-button fonts created in
                ' AgregarBotonDeAyuda.
                If c.BackgroundImage IsNot Nothing Then c.BackgroundImage.Dispose()
                c.Font.Dispose()
            End If
            c.Dispose()
        Next
        ' Without this reset, the new buttons would continue from the last cell of the old grid.
        iFila = 0
        iColumna = 0
        ' The grid is recomputed from the size the user left. The position is then taken either
        ' from the current location or from a centred one.
        iAnchoInicial = Me.Size.Width
        iAltoInicial = Me.Size.Height
        iPosX = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Location.X
        iPosY = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Location.Y
        iColumnasTotales = CInt(Fix(iAnchoInicial / iAnchoBtn))
        iFilasTotales = IncrementaODisminuyeElValor(CDec(iAltoInicial / (iAltoBtn + Int(2200 / 72))))
        iAnchoInicial = CInt(iColumnasTotales * iAnchoBtn + Int(iColumnasTotales * iFactorAncho))
        iAltoInicial = CInt(iFilasTotales * (iAltoBtn + Int(2200 / 72)) + Int(2200 / 72) + iFactorAlto)
        If ExisteArchivo(sArchivoConfiguracion) Then
            iPosX = Me.Location.X
            iPosY = Me.Location.Y
            ' The stored layout is deleted here and written once, below, with the current size and
            ' location.
            EliminaArchivo(sArchivoConfiguracion)
        Else
            iPosX = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Size.Width - iAnchoInicial) / 2)
            iPosY = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Size.Height - iAltoInicial) / 2)
            ' EscribeLinea appends without a line break, so this entry and the one written below
            ' end up on one line. ObtieneValores takes the first match of each name, so these
            ' centred values are the ones Load reads.
            EscribeLinea(sArchivoConfiguracion, "?Ancho=" & iAnchoInicial & "?Alto=" & iAltoInicial & "?X=" & iPosX & "?Y=" & iPosY)
        End If
        Me.Size = New System.Drawing.Size(iAnchoInicial, iAltoInicial)
        Me.Location = New System.Drawing.Point(iPosX, iPosY)
        EscribeLinea(sArchivoConfiguracion, "?Ancho=" & iAnchoInicial & "?Alto=" & iAltoInicial & "?X=" & CStr(Me.Location.X) & "?Y=" & CStr(Me.Location.Y))
        AgregaBotones()
        If Me.VScroll = True Then
            Me.Width = CInt(Me.Width + iFactorAncho * iColumnasTotales * (13 / iColumnasTotales - (iColumnasTotales - 1) * 0.18))
        End If
    End Sub

    ''' <summary>
    ''' Finds the value of a name in MyParameters, compared case-insensitively, and returns "" if
    ''' the name is absent or MyParameters is empty.
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim sw As Boolean
        Dim A, B As Integer
        Dim strP As String
        Dim strMyParameters As String = MyParameters
        sw = True
        If MyParameters = "" Then Return ""
        While sw
            B = strMyParameters.IndexOf("?")
            A = strMyParameters.IndexOf("=")
            If B >= 0 And A >= 0 Then
                ' Mid is 1-based. The length A - 1 yields the name only when "?" is at index 0;
                ' for "?Ancho=1611?..." that gives Mid(s, 2, 5) = "Ancho".
                strP = Mid(strMyParameters, B + 2, A - 1)
                If UCase(strP) = UCase(strParametro) Then
                    sw = False
                    B = A + 2
                    ' A + 2 is the 1-based position just after "=". The value runs to the next "?"
                    ' or to the end of the string, for example "1611".
                    strMyParameters = Mid(strMyParameters, B)
                    A = strMyParameters.IndexOf("?")
                    If A >= 0 Then
                        strMyParameters = Mid(strMyParameters, 1, A)
                    End If
                Else
                    ' On a mismatch, the name is dropped and the string is cut back to start at
                    ' the next "?". For example, "?Ancho=1611?Alto=900" becomes "?Alto=900", and
                    ' the loop repeats.
                    strMyParameters = Mid(strMyParameters, A + 2)
                    B = strMyParameters.IndexOf("?")
                    A = strMyParameters.IndexOf("=")
                    If B >= 0 And A >= 0 Then
                        strMyParameters = Mid(strMyParameters, B + 1)
                    Else
                        ' The last pair did not match, so the name was not found.
                        sw = False
                        strMyParameters = ""
                    End If
                End If
            Else
                sw = False
                strMyParameters = ""
            End If
        End While
        Return strMyParameters
    End Function

    Private Function ExisteArchivo(sPath As String) As Boolean
        If System.IO.File.Exists(sPath) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the first line of the file, or "" for an empty file. The loop stops after at most
    ''' two reads, because a second line is replaced by Nothing.
    ''' </summary>
    Private Function LeeArchivo(sArchivo As String) As String
        Dim sLinea As String = ""
        Dim sValor As String = ""
        Dim contLineas As Integer = 0
        Dim sr As New StreamReader(sArchivo)
        'Loop to iterate on the lines until the end of file
        Do
            contLineas += 1
            'Getting the current iteration line
            sLinea = sr.ReadLine()
            'Verifing if there are more lines to be read
            If sLinea IsNot Nothing Then
                If contLineas = 1 Then
                    sValor = sLinea
                Else
                    sLinea = Nothing
                End If
            End If
        Loop Until sLinea Is Nothing
        sr.Close()
        Return sValor
    End Function
    Private Sub EscribeLinea(sPath As String, sContenido As String)
        Try
            ' Opens in append mode and adds no newline. Any exception is swallowed, so a failed
            ' write leaves the previous file contents in place.
            Using sw As StreamWriter = New StreamWriter(sPath, True)
                sw.Write(sContenido)
                sw.Close()
            End Using
        Catch ex As Exception

        End Try
    End Sub
    Private Sub EliminaArchivo(sPath As String)
        If ExisteArchivo(sPath) Then File.Delete(sPath)
    End Sub
    ''' <summary>
    ''' Uses the same "?name=value" search as ObtieneParametro, but on the given string, here the
    ''' stored layout line.
    ''' </summary>
    Public Function ObtieneValores(ByVal strParametro As String, ByVal strValores As String) As String
        Dim sw As Boolean
        Dim A, B As Integer
        Dim strP As String
        Dim strMyParameters As String = strValores
        sw = True
        If strValores = "" Then Return ""
        While sw
            B = strMyParameters.IndexOf("?")
            A = strMyParameters.IndexOf("=")
            If B >= 0 And A >= 0 Then
                strP = Mid(strMyParameters, B + 2, A - 1)
                If UCase(strP) = UCase(strParametro) Then
                    sw = False
                    B = A + 2
                    strMyParameters = Mid(strMyParameters, B)
                    A = strMyParameters.IndexOf("?")
                    If A >= 0 Then
                        strMyParameters = Mid(strMyParameters, 1, A)
                    End If
                Else
                    strMyParameters = Mid(strMyParameters, A + 2)
                    B = strMyParameters.IndexOf("?")
                    A = strMyParameters.IndexOf("=")
                    If B >= 0 And A >= 0 Then
                        strMyParameters = Mid(strMyParameters, B + 1)
                    Else
                        sw = False
                        strMyParameters = ""
                    End If
                End If
            Else
                sw = False
                strMyParameters = ""
            End If
        End While
        Return strMyParameters
    End Function
End Class
