' Shows 35 table buttons, seven across and five down, paged through a run of table numbers, and
' paints each one from database rows as reserved, ready, in use with pending or confirmed orders,
' or dirty. CargarDatos builds the layout and the buttons. usoMesas runs after every layout, page
' change, section choice, click and timer tick, and sets each button's number, text, image and
' color. The shared field mov holds the number of the top-left table and colorSec the current
' section color, and both feed each repaint. Clicking a table or choosing a section runs stored
' scripts through EjecutaNetScript, and errors in the navigation handlers go to a daily log file.
Imports System.IO
Imports SQLCloudV24

Public Class MainClass

    Inherits System.Windows.Forms.Form
    Public scriptsConnectionString As String

    Public ConnectionString As String = ""
    Public sql As New SQLServerTools
    Public sq As New SQLCloud
    Public gf As New GlobalFunctions
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public MyParameters As String = ""
    ''' <summary>
    ''' Seven columns by five rows, indexed (column, row); the table number shown in cell (i, j) is
    ''' i + j*7 + mov.
    ''' </summary>
    Dim grid(6, 4) As Button
    Dim Cont As Integer = 0
    Dim mainScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.PrimaryScreen
    Dim screen_width As Integer = 0
    Dim screen_height As Integer = 0
    Public steps As String = ""
    ''' <summary>
    ''' Table number of the top-left cell; paging moves it in steps of 35, and seccionLlenado can
    ''' set it to a section's first table.
    ''' </summary>
    Public mov As Integer = 1
    Public listaPicture As String = ""
    Public reservadoPicture As String = ""
    Public enUsoPicture As String = ""
    Public suciaPicture As String = ""
    Public derecha As String = ""
    Public izquierda As String = ""
    Public seccionN As String = ""
    Public fmt As String = "000000.##"
    ''' <summary>
    ''' Color of the chosen section as numeric text, taken from the section script's result. The
    ''' timer passes it to usoMesas so refreshes keep the section color, and paging clears it.
    ''' </summary>
    Public colorSec As String = ""

    ''' <summary>
    ''' Builds the designer controls and shows the form modally, so the call returns only after the
    ''' form closes.
    ''' </summary>
    Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    Private Sub Form10_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Stop()
    End Sub

    Private Sub Form10_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' Rebuilding after a resize recomputes cell sizes from the new bounds and repaints every
        ' table.
        Call CargarDatos()
    End Sub

    Private Sub grid_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim btn As Button = CType(sender, Button)
        ' The tag holds the table number last assigned by usoMesas, seccionLlenado or creaBotones,
        ' so it follows the current page rather than the cell position.
        Dim mesa As String = btn.Tag
        Call EjecutaNetScript("RES_MESAS", "", Uid, Estacion, True, "?Mesa=" & mesa)
        ' Empty arguments repaint with the neutral gray and reset the section box color; the next
        ' timer tick brings colorSec back.
        Call usoMesas("", "")
    End Sub

    Private Sub Form10_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The connection has to be set before CargarDatos, whose repaint queries the tables, so
        ' AppPath and ConnectionString must already be assigned when the form loads.
        Call sql.SetConnection(ConnectionString)
        listaPicture = AppPath & "/images/mesasN.png"
        reservadoPicture = AppPath & "/images/mesaReservada.png"
        enUsoPicture = AppPath & "/images/mesaEnUso.png"
        suciaPicture = AppPath & "/images/mesaSuciaN.png"
        derecha = AppPath & "/images/flechaR.png"
        izquierda = AppPath & "/images/flechaL.png"
        seccionN = AppPath & "/images/seccionesN.png"
        Me.BackColor = Color.FromArgb(255, 255, 255)
        Call CargarDatos()
    End Sub


    Public Sub CargarDatos()
        ' Splits the form into seven columns and six rows, each row 15 pixels shorter; five rows
        ' hold the grid and the sixth holds the controls bar. For a 1400 by 900 form, cells are
        ' 200 by 135 and the bar starts at y = 675.
        Dim dgWidth As Integer = Math.Round(Me.Bounds.Width / 7)
        Dim dgHeight As Integer = Math.Round(Me.Bounds.Height / 6 - 15)

        btn1.Location = New Point(0, (dgHeight * 5))
        btn1.Size = New Size(dgWidth, dgHeight)
        btn1.TextAlign = ContentAlignment.BottomCenter
        btn1.BackgroundImageLayout = ImageLayout.Center
        btn1.Image = System.Drawing.Image.FromFile(izquierda)
        btn2.Location = New Point(dgWidth, (dgHeight * 5))
        btn2.Size = New Size(dgWidth, dgHeight)
        btn2.TextAlign = ContentAlignment.BottomCenter

        btn2.Image = System.Drawing.Image.FromFile(derecha)

        btn3.Location = New Point(dgWidth * 2, dgHeight * 5)
        btn3.Size = New Size(dgWidth, dgHeight)
        btn3.TextAlign = ContentAlignment.BottomCenter
        btn3.Image = System.Drawing.Image.FromFile(seccionN)

        txtBox.Location = New Point(dgWidth * 3, dgHeight * 5)
        txtBox.Size = New Size(dgWidth * 4, dgHeight)
        txtBox.Text = "SECCION"
        txtBox.ReadOnly = True
        txtBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 40, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

        ' The legend sits in the lower half of the bar, under the section box, and its three
        ' colors match those usoMesas paints onto buttons.
        lblInfo.Location = New Point(dgWidth * 3, (dgHeight * 5.5))
        lblInfo.Size = New Size(dgWidth * 4, dgHeight * 0.5)
        lblInfo.Clear()
        lblInfo.SelectionColor = System.Drawing.Color.FromArgb(243, 156, 18)
        lblInfo.SelectionFont = New System.Drawing.Font("Microsoft Sans Serif", 12, System.Drawing.FontStyle.Bold)
        lblInfo.AppendText("Amarillo: Orden pendiente de confirmación en esta mesa" & vbCrLf)
        lblInfo.SelectionColor = System.Drawing.Color.FromArgb(205, 97, 85)
        lblInfo.SelectionFont = New System.Drawing.Font("Microsoft Sans Serif", 12, System.Drawing.FontStyle.Bold)
        lblInfo.AppendText("Rojo: Mesa sucia" & vbCrLf)
        lblInfo.SelectionColor = System.Drawing.Color.FromArgb(116, 125, 140)
        lblInfo.SelectionFont = New System.Drawing.Font("Microsoft Sans Serif", 12, System.Drawing.FontStyle.Bold)
        lblInfo.AppendText("Gris: Orden confirmada para esta mesa")


        lblInfo.ReadOnly = True
        lblInfo.BorderStyle = BorderStyle.None
        lblInfo.BackColor = Me.BackColor

        For i As Integer = 0 To 6
            For j As Integer = 0 To 4
                Dim tagmesa = i + (j * 7) + 1
                ' Old buttons are removed and their image, font and control disposed before new
                ' ones are made, so repeated resizes do not pile up controls or file-backed
                ' images.
                Me.Controls.Remove(grid(i, j))
                If grid(i, j) IsNot Nothing Then
                    If grid(i, j).Image IsNot Nothing Then grid(i, j).Image.Dispose()
                    grid(i, j).Font.Dispose()
                    grid(i, j).Dispose()
                End If
                grid(i, j) = New Button
                grid(i, j).Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                grid(i, j).Size = New Size(dgWidth, dgHeight)
                grid(i, j).Location = New Point(i * dgWidth, j * dgHeight)
                grid(i, j).Image = System.Drawing.Image.FromFile(listaPicture)
                ' Initial tags count from 1; usoMesas, called right after, retags every cell with
                ' the current mov.
                grid(i, j).Tag = tagmesa
                grid(i, j).Text = "Mesa " & tagmesa

                grid(i, j).TextAlign = ContentAlignment.BottomCenter
                AddHandler grid(i, j).Click, AddressOf grid_Click
                Me.Controls.Add(grid(i, j))

            Next
        Next

        Call usoMesas("", "")

        ' A fresh timer replaces the old one on each layout, and the Tick handler follows the new
        ' instance because the field is wired by Handles. It repaints every 50 seconds (50000 ms).
        If Timer1 IsNot Nothing Then Timer1.Dispose()
        Timer1 = New Timer
        Timer1.Interval = 50000
        Timer1.Start()

    End Sub

    ''' <summary>
    ''' Repaints all 35 cells, reading for each one its joined table, current reservations, table
    ''' state and unconfirmed orders. A non-empty flag makes every cell visible again, undoing
    ''' section filtering. A non-empty colorBtn replaces gray as the default button color and keeps
    ''' the section box color.
    ''' </summary>
    Private Sub usoMesas(ByVal flag As String, ByVal colorBtn As String)
        Dim dt, dt2, dt3, enUso, dtSuc As DataTable
        ' fecha and hora are compared as text with the stored fecha column in the form yyyyMMdd
        ' HH:mm, so the window is a string range; at 14:20 it runs from 14:00 to 14:30 of today's
        ' date.
        Dim fecha As String = Now.ToString("yyyyMMdd")
        ' Hour with a leading zero, in 24-hour form. horasMenos and horasMas read the hour and
        ' minutes out of this text by position.
        Dim hora As String = Now.ToString("HH:mm")
        dtSuc = sql.SQLTable("SELECT area, supervisor FROM usuarios WHERE usuario = 'SUP'")
        Dim condicion As String = ""

        If colorBtn = "" Then
            txtBox.BackColor = Color.FromArgb(178, 190, 195)
        End If

        For i As Integer = 0 To 6
            For j As Integer = 0 To 4
                condicion = ""
                ' Example: cell (2, 1) with mov 36 shows table 2 + 7 + 36 = 45.
                Dim tagmesa = i + (j * 7) + mov
                grid(i, j).Tag = tagmesa
                dt2 = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & tagmesa & "'")
                If dt2.Rows.Count > 0 Then
                    ' When the table has a row in r_mesas, its joined table is added to the order
                    ' query below, so unconfirmed orders on either table turn the button yellow.
                    ' The clause is added even when unionmesa is blank.
                    condicion = "OR mesa = '" & Trim(dt2.Rows(0)("unionmesa").ToString) & "'"
                    If cNull(dt2.Rows(0)("unionmesa").ToString) <> "" Then
                        grid(i, j).Text = "Mesas unidas: " & tagmesa & " - " & Trim(dt2.Rows(0)("unionmesa"))
                    Else
                        grid(i, j).Text = "Mesa: " & tagmesa
                    End If
                Else
                    grid(i, j).Text = "Mesa: " & tagmesa
                End If

                If flag <> "" Then
                    'ponerla visible
                    grid(i, j).Visible = True
                End If

                ' A reservation whose time falls in the half-hour window around now shows the
                ' reserved image and skips the state checks.
                dt = sql.SQLTable("SELECT * FROM reservaciones WHERE mesa = '" & tagmesa & "' " & "AND fecha >= '" & fecha & " " & horasMenos(hora) & "'" & "AND fecha <= '" & fecha & " " & horasMas(hora) & "'")
                If dt.Rows.Count = 0 Then
                    'no hay reservacion
                    enUso = sql.SQLTable("SELECT Estado FROM r_mesas WHERE mesa = '" & tagmesa & "'")
                    Dim sinConfirmar As DataTable
                    sinConfirmar = sql.SQLTable("SELECT confirmado FROM r_comandas WHERE confirmado = 0 AND (mesa = '" & tagmesa & "' " & Trim(condicion) & ")")
                    ' From here on, runtime errors in this method resume at the next statement
                    ' instead of leaving it.
                    On Error Resume Next
                    If colorBtn <> "" Then
                        ' The text is converted implicitly to the integer ARGB overload, so
                        ' colorBtn must hold a number.
                        grid(i, j).BackColor = Color.FromArgb(colorBtn)
                    Else
                        grid(i, j).BackColor = Color.FromArgb(178, 190, 195)
                    End If
                    If enUso.Rows.Count = 0 Then
                        'no existe la mesa, se dibuja como lista para ocupar
                        Call ponerImagen(grid(i, j), listaPicture)
                    End If
                    ' The state text decides image and color. A table in use is yellow with
                    ' unconfirmed orders and gray when all its orders are confirmed, a dirty table
                    ' is red, and any other state shows as ready.
                    Select Case enUso.Rows(0)("Estado").Trim
                        Case "LISTA"
                            Call ponerImagen(grid(i, j), listaPicture)
                        Case "EN USO"
                            Call ponerImagen(grid(i, j), enUsoPicture)
                            If sinConfirmar.Rows.Count > 0 Then
                                grid(i, j).BackColor = Color.FromArgb(243, 156, 18)
                            Else
                                grid(i, j).BackColor = Color.FromArgb(116, 125, 140)
                            End If
                        Case "SUCIA"
                            Call ponerImagen(grid(i, j), suciaPicture)
                            grid(i, j).BackColor = Color.FromArgb(205, 97, 85)
                        Case Else
                            Call ponerImagen(grid(i, j), listaPicture)
                    End Select
                Else
                    'si hay reservacion
                    Call ponerImagen(grid(i, j), reservadoPicture)
                    grid(i, j).BackColor = Color.FromArgb(178, 190, 195)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The previous image is disposed only after the new one is set, so the button never holds a
    ''' disposed image; FromFile keeps each file open until its image is disposed.
    ''' </summary>
    Private Sub ponerImagen(ByVal btn As Button, ByVal ruta As String)
        Dim anterior As System.Drawing.Image = btn.Image
        btn.Image = System.Drawing.Image.FromFile(ruta)
        If anterior IsNot Nothing Then anterior.Dispose()
    End Sub

    Private Sub btn1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn1.Click
        Try
            ' Moves back one page of 35 and then repaints with all cells visible; a section chosen
            ' earlier no longer applies, so its color is dropped.
            Call creaBotones("left")
            Call usoMesas("true", "")
            colorSec = ""  'se reinicia la seccion
        Catch ex As Exception
            Call logErrorFile(ex.ToString)

        End Try
    End Sub

    Private Sub btn2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn2.Click
        Try
            ' The "rigth" spelling must match the test in creaBotones, or the page would not move.
            Call creaBotones("rigth")
            Call usoMesas("true", "")
            colorSec = ""  'se reinicia la seccion
        Catch ex As Exception
            Call logErrorFile(ex.ToString)
        End Try
    End Sub

    Private Sub btn3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn3.Click
        Try
            Dim retorno As String = ""
            Dim seccion As String
            Dim array As String()
            ' The section script returns text in the form "section/color"; for example "A/123"
            ' gives section A and color 123. An empty result leaves the screen unchanged, and a
            ' result without "/" fails on array(1) and is logged.
            retorno = Me.EjecutaNetScript("RES_SECCIONES", "", Uid, Estacion, True, "")
            If retorno <> "" Then
                array = retorno.Split("/")

                seccion = array(0)
                colorSec = array(1)
                Call seccionLlenado(seccion, colorSec)
            End If
        Catch ex As Exception
            Call logErrorFile("Boton3: " & ex.ToString)

        End Try
    End Sub
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Repaints states with the current section color so a chosen section keeps its color
        ' across refreshes.
        Call usoMesas("", colorSec)
    End Sub
    ''' <summary>
    ''' Shows only the tables of one section. It reads the section's first and last table, orders
    ''' them, places them on the grid and hides cells outside the range. It then labels the section
    ''' and its smoking rule and repaints in the section color. A section with no row fails on
    ''' Rows(0); when called from btn3_Click, that error is logged.
    ''' </summary>
    Private Sub seccionLlenado(ByVal secc As String, ByVal colorOpc As String)
        Dim dt3 As DataTable
        Dim mesaInicial As Integer
        Dim mesafinal As Integer
        Dim numCampos As Integer = 35 '5 campos de 7 opc

        mesaInicial = 0
        mesafinal = 0
        dt3 = sql.SQLTable("SELECT * FROM secciones WHERE seccion = '" & Replace(secc, "'", "''") & "'")

        mesaInicial = dt3.Rows(0)("mesainicial")
        mesafinal = dt3.Rows(0)("mesafinal")

        'codigo para el intercambio correcto de valores
        If mesaInicial > mesafinal Then
            mesaInicial = dt3.Rows(0)("mesafinal") 'LA QUE NO TIENE PARA NO REPETIR LA LOGICA 
            mesafinal = dt3.Rows(0)("mesainicial")
        End If
        dt3.Dispose()
        'si la cantidad de mesas es menor a 35 siempre primera añade mesa a la lista
        If ((mesafinal - mesaInicial) + 1) < numCampos Then
            ' se inicializa ese nuevo movimiento siempre pero solo si cumple condicion
            mov = mesaInicial
        End If
        For i As Integer = 0 To 6
            For j As Integer = 0 To 4
                Dim tagmesa = i + (j * 7) + mov
                grid(i, j).Tag = tagmesa
                grid(i, j).Text = "Mesa: " & tagmesa
                ' Cells are hidden, not removed, so usoMesas with a non-empty flag can show them
                ' again.
                If tagmesa >= mesaInicial And tagmesa <= mesafinal Then
                    grid(i, j).Visible = True
                Else
                    grid(i, j).Visible = False
                End If

            Next
        Next
        btn3.Text = "Sección: " & secc
        txtBox.BackColor = Color.FromArgb(colorOpc)
        ' Fumar is read from the section row taken above, and its value is converted to Boolean.
        If dt3.Rows(0)("Fumar") Then
            txtBox.Text = "SECCION: " & secc.Trim & " - SE PUEDE FUMAR"
        Else
            txtBox.Text = "SECCION: " & secc.Trim & " - NO SE PUEDE FUMAR"
        End If

        Call usoMesas("", colorOpc)
    End Sub


    ''' <summary>
    ''' Pages the grid by 35 tables: "left" goes back, "rigth" goes forward, and any other id keeps
    ''' mov. Example: mov 36 going left gives 1. Mov 1 going left gives -34, which resets to 1
    ''' without retagging, and the repaint that follows retags the cells.
    ''' </summary>
    Private Sub creaBotones(ByVal id As String)

        If id = "left" Then
            mov = (mov - 35)
        ElseIf id = "rigth" Then
            mov = (mov + 35)
        End If
        If mov < 1 Then
            mov = 1  'no puede ser negativo, se reinicia
        Else
            For i As Integer = 0 To 6
                For j As Integer = 0 To 4
                    Dim tagmesa = i + (j * 7) + mov
                    grid(i, j).Tag = tagmesa
                    grid(i, j).Text = "Mesa: " & tagmesa
                Next
            Next
        End If

    End Sub


    Function horasMas(ByVal cHora As String) As String
        Try
            Dim nHora As Integer = 0
            Dim cHora2 As String = ""
            Dim cMinutos As String = ""
            Dim nMinutos As Integer = 0
            '' cambio 07/05/2015
            nHora = Convert.ToInt32(gf.Val2(Mid(cHora, 1, 2)))
            nMinutos = Convert.ToInt32(gf.Val2(Mid(cHora, 4)))
            ' Ends the window on the next half hour: minute 30 or later goes to the next hour at
            ' :00, and any earlier minute to :30 of the same hour. After 23 the window ends at
            ' 23:59 of the same fecha.
            If nMinutos >= 30 Then
                nMinutos = 0
                nHora = nHora + 1
                If nHora > 23 Then
                    nHora = 23
                    nMinutos = 59
                End If
            Else
                nMinutos = 30
            End If

            cHora2 = Format(nHora, "00")
            cMinutos = Format(nMinutos, "00")

            ' On error the exception text is returned instead of a time, so the reservation query
            ' then compares against that text.
            horasMas = Format(cHora2 + ":" + cMinutos, "")
        Catch ex As Exception
            Call logErrorFile("Error en horasmas: " & ex.ToString)
            horasMas = ex.ToString
        End Try
    End Function


    Function horasMenos(ByVal cHora As String) As String
        Try
            Dim nHora As Integer = 0
            Dim cHora2 As String = ""
            Dim cMinutos As String = ""
            Dim nMinutos As Integer = 0
            nHora = Convert.ToInt32(gf.Val2(Mid(cHora, 1, 2)))
            nMinutos = Convert.ToInt32(gf.Val2(Mid(cHora, 4)))

            ' Starts the window on the previous half hour: minute 0 goes back to :30 of the
            ' previous hour, and any other minute goes to :00 of the same hour. Examples: 14:00
            ' gives 13:30, 14:20 gives 14:00, and 00:00 gives 23:30.
            If nMinutos = 0 Then
                nMinutos = 30
                nHora = nHora - 1
                If nHora < 0 Then
                    nHora = 23
                End If
            Else
                nMinutos = 0
            End If

            cHora2 = Format(nHora, "00")
            cMinutos = Format(nMinutos, "00")

            horasMenos = Format(cHora2 + ":" + cMinutos, "")
        Catch ex As Exception
            Call logErrorFile("Error en horasmenos: " & ex.ToString)
            horasMenos = ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Returns the trimmed text, or an empty string when trimming raises, such as on Nothing.
    ''' </summary>
    Private Function cNull(ByVal dato As String) As String
        'Function para limpiar espacios.
        Try
            Return dato.Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Finds a value in the MyParameters field, written as "?Name=value?Name=value". Names compare
    ''' case-insensitively, and a missing name or empty text gives "".
    ''' </summary>
    Function ObtieneParametro(ByVal strParametro As String) As String
        Dim lBuscando As Boolean
        Dim lPosPreg, lPosIgual As Integer
        Dim cNombre As String
        Dim cParametros As String = MyParameters

        lBuscando = True

        If MyParameters = "" Then
            Return ""
        End If

        While lBuscando = True
            lPosPreg = cParametros.IndexOf("?")
            lPosIgual = cParametros.IndexOf("=")
            If lPosPreg >= 0 And lPosIgual >= 0 Then
                ' The length equals the name's length only when "?" is the first character, which
                ' the else branch restores before looping. Trace with "?Mesa=5?Otro=x" and "Mesa":
                ' lPosPreg is 0 and lPosIgual is 5, so Mid(…, 2, 4) is "Mesa".
                cNombre = Mid(cParametros, lPosPreg + 2, lPosIgual - 1)
                If UCase(cNombre) = UCase(strParametro) Then
                    lBuscando = False
                    lPosPreg = lPosIgual + 2
                    ' After a match, the text after "=" is kept and cut at the next "?", so
                    ' "5?Otro=x" becomes "5".
                    cParametros = Mid(cParametros, lPosPreg)
                    lPosIgual = cParametros.IndexOf("?")
                    If lPosIgual >= 0 Then
                        cParametros = Mid(cParametros, 1, lPosIgual)
                    End If
                Else
                    ' On a mismatch, the text up to the next "?" past "=" is dropped and the loop
                    ' tries the next pair; with no further pair the search ends with "".
                    cParametros = Mid(cParametros, lPosIgual + 2)
                    lPosPreg = cParametros.IndexOf("?")
                    lPosIgual = cParametros.IndexOf("=")

                    If lPosPreg >= 0 And lPosIgual >= 0 Then
                        cParametros = Mid(cParametros, lPosPreg + 1)
                    Else
                        lBuscando = False
                        cParametros = ""
                    End If
                End If
            Else
                lBuscando = False
                cParametros = ""
            End If
        End While
        Return cParametros
    End Function

    Private Sub MyMessage(ByVal mensaje As String)
        ' Parameters are separated by "?", so a message containing "?" would be cut into another
        ' parameter.
        Call Me.EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub


    ''' <summary>
    ''' Looks up a stored script by name in formatosdelta over scriptsConnectionString, runs it
    ''' through RunAssembly with the caller's references, user, station and parameters, and returns
    ''' the script's return value. It returns "" when no script row is found and text starting
    ''' "Error: " when anything throws. The Uid, Estacion and MyParameters arguments hide the form
    ''' fields of the same names.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim dt As DataTable
            Dim sqlcloudR As New SQLCloudTools  'v24
            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Procedimiento & "'", scriptsConnectionString)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return ""
            If Referencias <> "" Then
                ' Caller references and the script's stored references are joined with ";", and
                ' "{app}" in the stored list becomes AppPath.
                Referencias = Referencias & ";" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If
            ' The run result is only written to the console; callers receive getReturnValue
            ' instead.
            Console.WriteLine(sqlcloudR.RunAssembly(dt.Rows(0).Item("codigo").ToString, Procedimiento, CType(dt.Rows(0).Item("usufecha").ToString, Date), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return sqlcloudR.getReturnValue

        Catch ex As Exception
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

    End Function


    ''' <summary>
    ''' Appends a time-stamped line to a daily file named Log COMANDAS plus yyyyMMdd under AppPath.
    ''' Any write failure is ignored, and the text is always also written to the console.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbCrLf
        Dim sFile As Object
        sFile = String.Format("{0}\Log COMANDAS{1:yyyyMMdd}.txt", AppPath, Now)

        Try
            File.AppendAllText(sFile, Now.ToString & " --- " & sData)
        Catch : End Try
        Console.Write(sData)

    End Sub


End Class
