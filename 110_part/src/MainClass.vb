' Shows a 7-by-5 grid of table buttons, paged by a table-number offset, and sets each button's
' image from the reservations and table-status data. Load builds the image paths and calls
' CargarDatos, which lays out the controls, then calls usoMesas to number and color the grid and
' starts a 5-second timer that calls usoMesas again. The paging, section and date buttons change
' the shared fields mov, colorSec, fecha and hora, or hide buttons, and then refresh through
' usoMesas. Reserving a table, choosing a section or a date, and showing messages all go through
' EjecutaNetScript, which looks up a named script and returns its result as a string.
Imports SQLCloudV24
Imports System.Data.SqlClient

Partial Public Class MainClass

    ''' <summary>
    ''' Used by EjecutaNetScript both to look up scripts in formatosdelta and as a connection passed
    ''' to RunAssembly.
    ''' </summary>
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Must be set before the form loads: Load hands it to sql, and SeccionTable and
    ''' EjecutaNetScript also use it.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools
    Public sq As New SQLCloud
    Public gf As New GlobalFunctions
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public MyParameters As String = ""

    ''' <summary>
    ''' 7 columns (i) by 5 rows (j), 35 table buttons in all, refilled by CargarDatos on load and on
    ''' every resize.
    ''' </summary>
    Private grid(6, 4) As Button
    Private Cont As Integer = 0

    Dim pantalla As Screen = Screen.PrimaryScreen
    Dim screen_width As Integer = 0
    Dim screen_height As Integer = 0

    Public steps As String = ""
    ''' <summary>
    ''' Table number shown on grid(0,0), so the page shows tables mov through mov+34; creaBotones
    ''' keeps it at 1 or more.
    ''' </summary>
    Public mov As Integer = 1

    Public listaPicture As String = ""
    Public reservadoPicture As String = ""
    Public enUsoPicture As String = ""
    Public suciaPicture As String = ""
    Public derecha As String = ""
    Public izquierda As String = ""
    Public seccionN As String = ""
    Public calendarN As String = ""
    Public fmt As String = "000000.##"
    ''' <summary>
    ''' Color string of the chosen section, as returned by RES_SECCIONES; the timer passes it to
    ''' usoMesas so the tint survives refreshes, and paging clears it.
    ''' </summary>
    Public colorSec As String = ""
    ''' <summary>
    ''' Overwritten with "yyyyMMdd" and "HH:mm" values by every usoMesas call, which builds the
    ''' reservation query from them.
    ''' </summary>
    Public fecha As String = Now.ToString("yyyyMMdd")
    Public hora As String = Now.ToString("H:00 tt")

    ''' <summary>
    ''' Builds the controls and shows the form modally, so Main returns only after the form closes.
    ''' </summary>
    Sub Main()
        Me.InitializeComponent()
        Me.ShowDialog()
    End Sub

    Private Sub Form10_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Stop()
    End Sub

    ''' <summary>
    ''' Sizes are derived from the form bounds, so the whole layout is rebuilt after the user
    ''' finishes resizing.
    ''' </summary>
    Private Sub Form10_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        CargarDatos()
    End Sub

    ''' <summary>
    ''' Tag holds the table number that usoMesas last assigned from mov, so the reservation script
    ''' receives the table that is currently shown, in the ?name=value form that ObtieneParametro
    ''' reads.
    ''' </summary>
    Private Sub grid_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim btn As Button = DirectCast(sender, Button)
        Dim tagB As String = btn.Tag

        EjecutaNetScript("RES_RESERVAR", "", Uid, Estacion, True, "?Mesa=" & tagB)
        usoMesas("", "", "", "")

    End Sub

    Private Sub Form10_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The connection is set before CargarDatos, because usoMesas runs its queries through sql.
        sql.SetConnection(ConnectionString)
        listaPicture = AppPath + "/images/mesasN.png"
        reservadoPicture = AppPath + "/images/mesaReservada.png"
        enUsoPicture = AppPath + "/images/mesaEnUso.png"
        suciaPicture = AppPath + "/images/mesaSuciaN.png"


        derecha = AppPath + "/images/flechaR.png"
        izquierda = AppPath + "/images/flechaL.png"

        seccionN = AppPath + "/images/seccionesN.png"
        calendarN = AppPath + "/images/calendarP.png"

        Call CargarDatos()
    End Sub

    Sub CargarDatos()
        ' The form is divided into 7 columns and 6 rows: 5 rows for tables and a toolbar row at y
        ' = alto*5. For example, a 1400x900 form gives ancho 200 and alto 135, so the toolbar sits
        ' at y 675 and txtBox starts at x 800, spanning 600.
        Dim ancho, alto As Integer
        ancho = Me.Bounds.Width / 7
        alto = Me.Bounds.Height / 6 - 15

        btn1.Location = New Point(0, alto * 5)
        btn1.Size = New Size(ancho, alto)
        btn1.TextAlign = ContentAlignment.BottomCenter
        btn1.BackgroundImageLayout = ImageLayout.Center

        btn1.Image = Image.FromFile(izquierda)

        btn2.Location = New Point((ancho), alto * 5)
        btn2.Size = New Size(ancho, alto)
        btn2.TextAlign = ContentAlignment.BottomCenter

        btn2.Image = Image.FromFile(derecha)

        btn3.Location = New Point((ancho * 2), alto * 5)
        btn3.Size = New Size(ancho, alto)
        btn3.TextAlign = ContentAlignment.BottomCenter

        btn3.Image = Image.FromFile(seccionN)

        btn4.Location = New Point((ancho * 3), alto * 5)
        btn4.Size = New Size(ancho, alto)
        btn4.TextAlign = ContentAlignment.BottomCenter

        btn4.Image = Image.FromFile(calendarN)

        txtBox.Location = New Point(ancho * 4, alto * 5)
        txtBox.Size = New Size(ancho * 3, alto)
        txtBox.Text = "SECCION"
        txtBox.ReadOnly = True
        txtBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

        ' Numbering is row-major and here always starts at 1, e.g. i=2, j=1 gives table 10;
        ' usoMesas renumbers from mov immediately afterwards.
        Dim numMesa As Object

        For i As Integer = 0 To 6
            For j As Integer = 0 To 4

                numMesa = (i + (j * 7)) + 1

                ' Removes the button from the previous layout, so a resize replaces the buttons
                ' instead of stacking new ones over them.
                Me.Controls.Remove(grid(i, j))

                grid(i, j) = New Button
                grid(i, j).Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

                grid(i, j).Size = New Size(ancho, alto)
                grid(i, j).Location = New Point(i * ancho, j * alto)
                grid(i, j).Image = Image.FromFile(listaPicture)

                grid(i, j).Tag = numMesa
                grid(i, j).Text = "Mesa " & numMesa
                grid(i, j).TextAlign = ContentAlignment.BottomCenter

                AddHandler grid(i, j).Click, AddressOf grid_Click
                Me.Controls.Add(grid(i, j))

            Next

        Next
        usoMesas("", "", "", "")
        ' Assigning a new object to the WithEvents field attaches the Timer1_Tick handler to it,
        ' so the refresh every 5000 ms keeps working.
        Timer1 = New System.Windows.Forms.Timer()

        Timer1.Interval = 5000
        Timer1.Start()

    End Sub

    ''' <summary>
    ''' A non-empty flag makes every button visible again, undoing the hiding done by
    ''' seccionLlenado. A non-empty colorBtn tints the buttons and leaves txtBox's color alone. A
    ''' selected date and time replace the current ones for this call only.
    ''' </summary>
    Private Sub usoMesas(ByVal flag As String, ByVal colorBtn As String, ByVal selectedFecha As String, ByVal selectedhora As String)
        Dim secc As DataTable = sql.SQLTable("SELECT area, supervisor FROM usuarios WHERE usuario = 'SUP'")
        Dim dt2 As DataTable
        Dim dt As DataTable
        Dim numMesa As Object

        If colorBtn = "" Then
            Me.txtBox.BackColor = Color.FromArgb(209, 204, 192)
        End If
        ' The current date and time are reset on every call, so a date chosen through btn4 lasts
        ' only until the next timer tick.
        fecha = Format(Now, "yyyyMMdd")
        hora = Format(Now, "HH:mm")
        If selectedFecha <> "" And selectedhora <> "" Then
            ' These locals shadow the fields, which is why Me. is needed below; the strings are
            ' converted using the current culture.
            Dim fecha As Date = CType(selectedFecha, Date)
            Dim hora As DateTime = CType(selectedhora, Date)

            Me.fecha = Format(fecha, "yyyyMMdd")
            Me.hora = Format(hora, "HH:mm")

        End If
        For i As Integer = 0 To 6
            For j As Integer = 0 To 4

                ' With mov = 36, grid(0,0) shows 36 and grid(6,4) shows 36+6+28 = 70.
                numMesa = (i + (j * 7)) + mov

                grid(i, j).Tag = numMesa
                grid(i, j).Text = "Mesa: " & numMesa

                If flag <> "" Then

                    grid(i, j).Visible = True

                End If

                ' A table counts as reserved if any reservation falls in the half-hour window
                ' around hora. For example, 14:20 gives fecha 14:00 to fecha 14:30, and 14:00
                ' gives 13:30 to 14:30. A reservation takes priority over the status in r_mesas.
                dt2 = sql.SQLTable("SELECT * FROM reservaciones WHERE mesa = '" & numMesa & "' " & " AND fecha >= '" & fecha & " " & horasMenos(hora) & "'" & " AND fecha <= '" & fecha & " " & horasMas(hora) & "'")

                If dt2.Rows.Count = 0 Then
                    dt = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & numMesa & "'")
                    ' From here to the end of the procedure, including later loop iterations, a
                    ' failing statement is skipped and execution carries on with the next one.
                    On Error Resume Next

                    If dt.Rows.Count = 0 Then
                        grid(i, j).Image = Image.FromFile(listaPicture)
                    End If

                    ' The status is trimmed before matching, and any value not listed shows the
                    ' free-table image.
                    Select Case dt.Rows(0)("estado").Trim

                        Case "LISTA"
                            grid(i, j).Image = Image.FromFile(listaPicture)

                        Case "EN USO"
                            grid(i, j).Image = Image.FromFile(enUsoPicture)

                        Case "SUCIA"
                            grid(i, j).Image = Image.FromFile(suciaPicture)

                        Case Else
                            grid(i, j).Image = Image.FromFile(listaPicture)

                    End Select


                Else
                    grid(i, j).Image = Image.FromFile(reservadoPicture)

                End If
                If colorBtn <> "" Then
                    ' colorBtn is converted implicitly to an Integer and used as a packed ARGB
                    ' value.
                    grid(i, j).BackColor = Color.FromArgb(colorBtn)
                Else
                    grid(i, j).BackColor = Color.FromArgb(209, 204, 192)
                End If
            Next
        Next

    End Sub

    Private Sub btn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn1.Click
        ' Goes back one page. Passing "true" re-shows the buttons hidden by a section, and
        ' clearing colorSec stops the timer from re-applying the section tint.
        Try
            creaBotones("left")
            usoMesas("true", "", "", "")
            colorSec = ""
        Catch ex As Exception
            logErrorFile(ex.ToString)
        End Try
    End Sub

    Private Sub btn2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn2.Click
        Try
            ' The text "rigth" must match exactly the string that creaBotones compares against, or
            ' the page will not move.
            creaBotones("rigth")
            usoMesas("true", "", "", "")
            colorSec = ""
        Catch ex As Exception
            logErrorFile(ex.ToString)
        End Try

    End Sub

    Private Sub btn3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn3.Click
        Try
            Dim xSEC As String = ""
            Dim partes() As String

            Dim secc As String
            ' The script is expected to return "section/color". A result with no "/" makes
            ' partes(1) throw, which is caught and logged, and an empty result changes nothing.
            xSEC = EjecutaNetScript("RES_SECCIONES", "", Uid, Estacion, True, "")

            If xSEC <> "" Then

                partes = xSEC.Split("/")
                secc = partes(0)
                colorSec = partes(1)
                seccionLlenado(secc, colorSec)
            End If

        Catch ex As Exception
            logErrorFile("Boton3: " & ex.ToString)
        End Try


    End Sub

    Private Sub btn4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn4.Click
        Try

            Dim xRESERVA As String = ""
            Dim partes() As String

            Dim cFecha As String
            Dim cHora As String

            ' The result is split as "time-date": partes(0) is the time and partes(1) the date,
            ' and only these two pieces are used. A result with no "-" throws at partes(1), and
            ' the exception is logged.
            xRESERVA = EjecutaNetScript("RES_RESERVAMESA", "", Uid, Estacion, True, "")
            partes = xRESERVA.Split("-")
            cFecha = partes(1)
            cHora = partes(0)

            txtBox.Text = "-- fecha de consulta: " & cFecha & " :" & cHora

            usoMesas("", "", cFecha, cHora)
        Catch ex As Exception
            logErrorFile("Boton3: " & ex.ToString)
        End Try

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Each tick re-queries all 35 tables and keeps the section tint, using the current time.
        usoMesas("", colorSec, "", "")
    End Sub

    ''' <summary>
    ''' Moves the page so the section's first table is at grid(0,0), but only when the section has
    ''' fewer than 35 tables; otherwise mov stays as it is. It then hides the buttons outside the
    ''' section's range. For example, mesainicial 10 and mesafinal 25 gives 16 tables, so mov
    ''' becomes 10 and tables 10 to 25 are visible while 26 to 44 are hidden. A section with no row
    ''' throws at Rows(0), which btn3's handler logs.
    ''' </summary>
    Private Sub seccionLlenado(ByVal secc As String, ByVal colorOpc As String)
        Dim dtSeccion As DataTable = SeccionTable(secc)
        Dim maxMesa As Integer
        Dim minMesa As Integer
        Dim numMesasTotal As Integer = 35

        minMesa = dtSeccion.Rows(0)("mesainicial")
        maxMesa = dtSeccion.Rows(0)("mesafinal")

        If (maxMesa - minMesa) + 1 < numMesasTotal Then
            mov = minMesa
        End If
        Dim numMesa As Object
        For x As Integer = 0 To 6
            For y As Integer = 0 To 4

                numMesa = (x + (y * 7)) + mov

                grid(x, y).Tag = numMesa
                grid(x, y).Text = "Mesa: " & numMesa

                If numMesa >= minMesa And numMesa <= maxMesa Then
                    grid(x, y).Visible = True
                Else
                    grid(x, y).Visible = False
                End If

            Next
        Next
        btn3.Text = "Sección: " & secc
        txtBox.BackColor = Color.FromArgb(colorOpc)
        ' The Fumar column is converted to Boolean to pick the smoking text.
        If dtSeccion.Rows(0)("Fumar") Then

            txtBox.Text = "SECCION: " & secc.Trim & " - " & "SE PUEDE FUMAR"

        Else

            txtBox.Text = "SECCION: " & secc.Trim & " - " & "NO SE PUEDE FUMAR"

        End If
        usoMesas("", colorOpc, "", "")

    End Sub

    Private Function SeccionTable(ByVal secc As String) As DataTable
        ' Opens its own connection and uses a parameter for the section name; it returns all
        ' columns, or an empty table if the section does not match.
        Using cn As New SqlConnection(ConnectionString)
            Using cmd As New SqlCommand("SELECT * FROM secciones WHERE seccion = @seccion", cn)
                cmd.Parameters.AddWithValue("@seccion", secc)
                Dim dt As New DataTable
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Moves one full page of 35 tables and clamps the start at 1. For example, mov 36 going left
    ''' gives 1, and mov 1 going left gives -34, which is clamped to 1. There is no upper limit.
    ''' </summary>
    Private Sub creaBotones(ByVal id As String)

        If id = "left" Then
            mov = mov - 35
        ElseIf id = "rigth" Then
            mov = mov + 35
        End If

        If mov < 1 Then
            mov = 1
        End If
    End Sub

    ''' <summary>
    ''' Lower bound of the window. The hour comes from the first two characters and the minutes from
    ''' the fourth character on, so "HH:mm" input is expected. Exactly :00 goes back to :30 of the
    ''' previous hour (14:00 gives 13:30, and 00:00 gives 23:30); any other minute gives :00 of the
    ''' same hour (14:45 gives 14:00). On an exception it returns the exception text.
    ''' </summary>
    Public Function horasMenos(ByVal cHora As String) As String
        Try
            Dim numHora As Integer = 0
            Dim minutos As Integer = 0
            Dim strHora As String = ""
            Dim strMinuto As String = ""

            numHora = Convert.ToInt32(gf.Val2(Mid(cHora, 1, 2)))
            minutos = Convert.ToInt32(gf.Val2(Mid(cHora, 4)))
            If minutos = 0 Then
                minutos = 30
                numHora = numHora - 1
                If numHora < 0 Then
                    numHora = 23
                End If
            Else
                minutos = 0
            End If
            strHora = Format(numHora, "00")
            strMinuto = Format(minutos, "00")

            Return Format(strHora & ":" & strMinuto, "")

        Catch ex As Exception
            logErrorFile("Error en horasmenos: " & ex.ToString)
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Upper bound of the window. Minutes read from the fourth character on are compared with 30. A
    ''' value of 30 or more moves to the next hour's :00, ending at 23:59 after hour 23, and anything
    ''' else gives :30 of the same hour.
    ''' </summary>
    Public Function horasMas(ByVal cHora As String) As String
        Try
            Dim numHora As Integer = 0
            Dim minutos As Integer = 0
            Dim strHora As String = ""
            Dim strMinuto As String = ""


            numHora = Convert.ToInt32(gf.Val2(Mid(cHora, 1, 2)))
            minutos = Convert.ToInt32(gf.Val2(Mid(cHora, 4)))

            ' For example, 14:30 gives 15:00 and 14:29 gives 14:30.
            If minutos >= 30 Then
                minutos = 0
                numHora = numHora + 1
                If numHora > 23 Then
                    numHora = 23
                    minutos = 59
                End If
            Else
                minutos = 30
            End If
            strHora = Format(numHora, "00")
            strMinuto = Format(minutos, "00")

            Return Format(strHora & ":" & strMinuto, "")
        Catch ex As Exception
            logErrorFile("Error en horasmas: " & ex.ToString)
            Return ex.ToString
        End Try
    End Function

    Public Function strCero(ByVal num As Integer, ByVal length As Integer) As String
        ' For example, strCero(7, 3) gives "007"; longer numbers are not shortened.
        Return num.ToString.PadLeft(length, "0")
    End Function
    ''' <summary>
    ''' Nothing makes Trim throw, which returns "".
    ''' </summary>
    Private Function cNull(ByVal dato As String) As String

        Try
            Return dato.Trim
        Catch

            Return ""

        End Try
    End Function

    ''' <summary>
    ''' Reads a value from MyParameters in the form "?Name=Value?Name2=Value2", matching names
    ''' case-insensitively. Names are read with length final-1, which equals the name length once
    ''' the remaining text starts with "?", and each re-slice below ensures that. It returns "" if
    ''' nothing matches or MyParameters is empty.
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim cParams As String
        Dim y As Boolean
        Dim inicio As Integer
        Dim final As Integer
        Dim nomParam As String

        cParams = MyParameters
        y = True
        If MyParameters = "" Then
            Return ""
        End If

        While (y)
            inicio = cParams.IndexOf("?")
            final = cParams.IndexOf("=")

            If inicio >= 0 And final >= 0 Then
                ' Tracing "?Mesa=5?Tipo=A" while looking for Tipo: the first name read is "Mesa",
                ' which does not match. The text is then cut to "5?Tipo=A" and re-sliced to
                ' "?Tipo=A". "Tipo" then matches, and the value is "A".
                nomParam = Mid(cParams, inicio + 2, final - 1)
                If UCase(nomParam) = UCase(strParametro) Then
                    y = False
                    'Obtengo el valor del parametro
                    inicio = final + 2
                    cParams = Mid(cParams, inicio)
                    ' The value stops at the next "?"; for Mesa in the example above, this gives
                    ' "5".
                    final = cParams.IndexOf("?")
                    If final >= 0 Then
                        cParams = Mid(cParams, 1, final)
                    End If

                Else

                    cParams = Mid(cParams, final + 2)
                    inicio = cParams.IndexOf("?")
                    final = cParams.IndexOf("=")
                    If inicio >= 0 And final >= 0 Then
                        cParams = Mid(cParams, inicio + 1)
                    Else
                        y = False
                        cParams = ""
                    End If
                End If
            Else
                y = False
                cParams = ""
            End If

        End While

        Return cParams
    End Function

    Private Sub MyMessage(ByVal mensaje As String)
        ' The message text is sent as the Mensaje parameter, in the same ?name=value form as the
        ' other parameters.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub

    ''' <summary>
    ''' Loads the script row for Procedimiento from the scripts database and returns "" if there is
    ''' none. The row's references, with {app} replaced by AppPath, are appended to the caller's
    ''' list using ";". The script code is run through RunAssembly, and its return value is passed
    ''' back. Exceptions become an "Error: ..." string, so callers receive errors as ordinary return
    ''' values. The Uid, Estacion and MyParameters parameters shadow the fields.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim NetCloud As New SQLCloudTools

            Dim dtFORMATO As DataTable = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Procedimiento & "'", scriptsConnectionString)

            If dtFORMATO Is Nothing Or dtFORMATO.Rows.Count = 0 Then
                Return ""
            End If

            If Referencias <> "" Then
                Referencias &= ";" & Replace(dtFORMATO.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias &= "" & Replace(dtFORMATO.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If

            ' The text that RunAssembly returns is only written to the console; the caller's
            ' result comes from getReturnValue.
            Console.WriteLine(NetCloud.RunAssembly(dtFORMATO.Rows(0)("codigo").ToString, Procedimiento, CDate(dtFORMATO.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))

            Return NetCloud.getReturnValue()

        Catch ex As Exception
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    ''' <summary>
    ''' Appends a timestamped entry to one log file per day under AppPath, named by yyyyMMdd. A
    ''' failed write is ignored, and the entry is still echoed to the console.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbCrLf

        Dim sLogFileName As String = String.Format("{0}\Log RESERVACIONES{1:yyyyMMdd}.txt", Me.AppPath, Now)
        Try
            System.IO.File.AppendAllText(sLogFileName, Now.ToString + " --- " + sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
