Option Explicit On
Imports System.Data.SqlClient
Imports System.IO.File
Imports SQLCloudV24

''' <summary>
''' Booking screen for one table, whose number comes from the "Mesa" entry in MyParameters.
''' </summary>
Public Class MainClass
    Inherits System.Windows.Forms.Form


    Public scriptsConnectionString As String
    Public ConnectionString As String = "" 'Cadena de conexion a la BD
    Public sql As New SQLCloudV24.SQLServerTools
    Public sq As New SQLCloudV24.SQLCloud
    Public gf As New SQLCloudV24.GlobalFunctions
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public ReturnValue As String = ""
    Public MyParameters As String = ""
    Public Mesa As Integer = 0
    Public selected As String = ""
    Public Sub Main()
        InitializeComponent()
        ' Modal: Load runs inside this call, and Main returns once the form closes.
        ShowDialog()
    End Sub

    Private Sub Boton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim btn As System.Windows.Forms.Button
        Dim reservacion(), fecha, hora As String
        btn = CType(sender, Windows.Forms.Button)

        Select Case btn.Name

            Case "btnCalendario" 'Obtener fecha y hora de reservación
                selected = EjecutaNetScript("RES_RESERVAMESA", "", Uid, Estacion, True, "", Nothing)
                Console.WriteLine(selected)

                If selected <> "" Then
                    ' The script's result is read as time, then date, split on "-". Element 0
                    ' fills the time box, element 1 the date picker through an implicit
                    ' string-to-date conversion.
                    reservacion = selected.Split("-"c)
                    fecha = reservacion(1)
                    hora = reservacion(0)

                    dtpFecha.Value = fecha
                    txtHora.Text = hora
                End If

            Case "btnCancelar" 'Cancelar y regresar
                Me.Close()
            Case "btnAceptar" 'Guardar cambios y salir
                salvaReservacion()
            Case "btnEliminar" 'Eliminar reservación del grid

                Dim LaMesa As String = ""
                Dim Id As String = ""
                Dim Mensaje As String = ""
                Dim result As Int32

                If DataGrid.SelectedCells Is Nothing Then
                    MyMessage("Es necesario que seleccione una fecha de reservación")
                    Exit Sub
                End If

                ' An empty selection leaves without a message.
                If DataGrid.SelectedCells.Count = 0 Then
                    Exit Sub
                End If

                '---------SEGUIMIENTO Y DEPURACIÓN--------------
                '---------Actividad: Selección de una reservación del grid
                '---------Proposito: eliminarla
                LaMesa = Me.DataGrid.Rows(Me.DataGrid.SelectedCells(0).RowIndex).Cells(3).Value.ToString
                ' Column 0 is ID only because of the column order in llenaGrid's SELECT; changing
                ' that query changes which row the delete targets.
                Id = Me.DataGrid.Rows(Me.DataGrid.SelectedCells(0).RowIndex).Cells(0).Value.ToString

                Mensaje = "Desea eliminar la reservación " + Id.Trim + " de la mesa " + LaMesa.Trim + "?"
                result = MessageBox.Show(Mensaje, "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                If result = DialogResult.No Then
                    Exit Sub
                End If

                ' Single quotes in the id are doubled so it stays inside the SQL literal.
                sql.SQLExec("DELETE FROM reservaciones WHERE id = '" + Strings.Replace(Id, "'", "''") + "'")
                'Actualizamos grid
                llenaGrid()

        End Select
    End Sub

    Private Sub RESERVAR_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim o As Object
        ' The connection must be set before llenaGrid issues its first query.
        sql.SetConnection(ConnectionString)
        txtReservado.TabIndex = 0
        dtpFecha.TabIndex = 1
        txtHora.TabIndex = 2
        ' Disabled so the time only arrives from the calendar script.
        txtHora.Enabled = False
        btnCalendario.TabIndex = 3
        btnAceptar.TabIndex = 4

        dtpFecha.Value = Now

        Mesa = Convert.ToInt32(gf.Val2(ObtieneParametro("Mesa")))
        lblMesa.Text = gf.Val2(ObtieneParametro("Mesa"))
        Me.Text = "Reservar mesa: " & Mesa

        '-----------Estandar-------------
        Desing()
        ' Must run after lblMesa is set, since the grid query filters on its text.
        llenaGrid()
        '--------------------------------

        For Each o In Me.Controls
            If TypeOf (o) Is System.Windows.Forms.Button Then
                AddHandler (CType(o, System.Windows.Forms.Button)).Click, AddressOf Boton_Click
            End If
        Next

    End Sub

    Sub salvaReservacion()

        '---------SEGUIMIENTO Y DEPURACIÓN--------------
        '---------Actividad: botón Aceptar
        '---------Proposito: salvar una reservacion

        Dim comprobador As Object

        If clEmpty(txtReservado.Text) Then
            MyMessage("Es necesario que indique el nombre de la persona que desea reservar")
            txtReservado.Focus()
            Exit Sub
        End If

        If clEmpty(txtHora.Text) Then
            MyMessage("Es necesario que ingrese una para reservar")
            Exit Sub
        End If

        Console.WriteLine(txtHora.Text)
        Console.WriteLine(Format(Now, "H:mm"))

        ' Runs only when the picked date is today. Both sides are text, so this compares strings,
        ' not parsed times.
        If Format(dtpFecha.Value, "yyyyMMdd") = Format(Now, "yyyyMMdd") Then
            If txtHora.Text < Format(Now, "H:mm") Then
                MyMessage("La hora no puede ser inferior a la hora actual para una reservación")
                Exit Sub
            End If
        End If

        ' Fixed-width year-month-day text sorts in calendar order, so a string comparison is
        ' enough for dates.
        If Format(dtpFecha.Value, "yyyyMMdd") < Format(Now, "yyyyMMdd") Then
            MyMessage("La fecha de la reservación es inferior a la fecha de hoy")
            Exit Sub
        End If


        ' The window runs from horasMenos to horasMas of the chosen time on the same day: for
        ' 20:00 it is 19:30 to 20:30, for 20:15 it is 20:00 to 20:30. Only a booking under the
        ' same guest name counts as a match here.
        comprobador = sql.SQLTable("SELECT * FROM reservaciones WHERE mesa = '" + lblMesa.Text + "' AND reservado = '" + Strings.Replace(txtReservado.Text, "'", "''") + "' AND fecha >= '" + Format(dtpFecha.Value, "yyyyMMdd") + " " + horasMenos(txtHora.Text) + "' AND fecha <= '" + Format(dtpFecha.Value, "yyyyMMdd") + " " + horasMas(txtHora.Text) + "'")

        ' Declining leaves every existing booking untouched.
        If comprobador.Rows.Count <> 0 Then
            Dim pregunta As DialogResult = MessageBox.Show("Ya existe reservación para esta mesa, desea eliminar la anterior y sobreescribirla con la actual", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If pregunta = DialogResult.No Then
                Exit Sub
            End If
        End If

        ' Runs whether or not the check above found rows, and has no name filter, so every booking
        ' on this table inside the same window is removed before the insert.
        sql.SQLExec("DELETE FROM reservaciones WHERE mesa = '" + lblMesa.Text + "' AND fecha >= '" + Format(dtpFecha.Value, "yyyyMMdd") + " " + horasMenos(txtHora.Text) + "' AND fecha <= '" + Format(dtpFecha.Value, "yyyyMMdd") + " " + horasMas(txtHora.Text) + "'")

        sql.Reset()
        sql.CreateInsert("reservaciones")
        sql.AddField("mesa", lblMesa.Text)
        ' fecha holds date and time together as "yyyyMMdd HH:mm" text, the same shape the window
        ' queries compare against.
        sql.AddField("fecha", Format(dtpFecha.Value, "yyyyMMdd") + " " + txtHora.Text)
        sql.AddField("hora", txtHora.Text)
        sql.AddField("tolerancia", 30)
        sql.AddField("reservado", txtReservado.Text)
        sql.Exec()

        Me.Close()

    End Sub

    Sub llenaGrid()

        Try

            Dim CadenaSQL As String = ""

            ' Lists this table's bookings from the start of the picker's date. The grid refreshes
            ' only on load and after a delete, not when the picker changes.
            CadenaSQL = CadenaSQL + "SELECT id As 'ID', hora As 'Hora', reservado As 'Reservado', mesa As 'Mesa', Fecha As 'Fecha', tolerancia As 'Tolerancia' FROM reservaciones WHERE mesa = '" + lblMesa.Text
            CadenaSQL = CadenaSQL + "' AND fecha >= '" + Format(dtpFecha.Value, "yyyyMMdd") + "'"

            FillGrid(CadenaSQL)

        Catch ex As Exception
            logErrorFile("Error al llenarGrid: " + ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Lower edge of the clash window. Expects "HH:mm" with a two-digit hour, since it reads
    ''' characters 1-2 and from 4 on. On the hour it goes back half an hour (14:00 gives 13:30);
    ''' otherwise it drops to the top of the hour (14:30 or 14:15 give 14:00). 00:00 gives 23:30
    ''' without changing the date.
    ''' </summary>
    Function horasMenos(ByVal cHora As String) As String

        Try

            Dim horas As Integer = 0
            Dim minutos As Integer = 0
            Dim Horas_String As String = ""
            Dim minutos_String As String = ""

            horas = Convert.ToInt32(gf.Val2(Strings.Mid(cHora, 1, 2)))

            minutos = Convert.ToInt32(gf.Val2(Strings.Mid(cHora, 4)))

            If minutos = 0 Then
                minutos = 30
                horas = horas - 1
                If horas < 0 Then
                    horas = 23
                End If
            Else
                minutos = 0
            End If

            Horas_String = Format(horas, "00")
            minutos_String = Format(minutos, "00")

            horasMenos = Format(Horas_String + ":" + minutos_String, "")

        Catch ex As Exception
            logErrorFile("Error en horasmenos: " + ex.ToString)
            horasMenos = ex.ToString()
        End Try

    End Function

    Sub actualizaBD()
        ' Adds the Hora column only if it is missing, so it can run more than once.
        Console.WriteLine(sql.Execute("If Not EXISTS ( SELECT * FROM sys.columns WHERE Name = N'Hora' And Object_ID = Object_ID(N'reservaciones') ) BEGIN ALTER TABLE reservaciones ADD Hora NVARCHAR (30); End"))
    End Sub

    ''' <summary>
    ''' Upper edge of the clash window. At half past it moves to the next hour (14:30 gives 15:00);
    ''' any other minute gives half past (14:00 or 14:15 give 14:30). 23:30 gives 23:59 of the same
    ''' date.
    ''' </summary>
    Function horasMas(ByVal cHora As String) As String

        Try

            Dim horas As Integer = 0
            Dim minutos As Integer = 0
            Dim Horas_String As String = ""
            Dim minutos_String As String = ""

            horas = Convert.ToInt32(gf.Val2(Strings.Mid(cHora, 1, 2)))

            minutos = Convert.ToInt32(gf.Val2(Strings.Mid(cHora, 4)))

            If minutos = 30 Then
                minutos = 0
                horas = horas + 1
                If horas > 23 Then
                    horas = 23
                    minutos = 59
                End If
            Else
                minutos = 30
            End If

            Horas_String = Format(horas, "00")
            minutos_String = Format(minutos, "00")

            horasMas = Format(Horas_String + ":" + minutos_String, "")

        Catch ex As Exception
            logErrorFile("Error en horasmas: " + ex.ToString())
            horasMas = ex.ToString()
        End Try


    End Function

    Sub FillGrid(ByVal Data As String)
        DataGrid.DataSource = sql.SQLTable("" + Data, ConnectionString)
    End Sub

    Sub Desing()
        'Diseño del formulario
        Me.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
        ''these codes set the buttons' and labels' background colors 
        btnAceptar.BackColor = System.Drawing.Color.FromArgb(22, 160, 134)
        btnEliminar.BackColor = System.Drawing.Color.FromArgb(205, 97, 85)
        btnCancelar.BackColor = System.Drawing.Color.FromArgb(109, 122, 138)
        btnCalendario.BackColor = System.Drawing.Color.FromArgb(220, 118, 51)
        ''these codes change the font's color of the labels and buttons 
        btnAceptar.ForeColor = System.Drawing.Color.FromArgb(251, 251, 251)
        btnEliminar.ForeColor = System.Drawing.Color.FromArgb(251, 251, 251)
        btnCancelar.ForeColor = System.Drawing.Color.FromArgb(251, 251, 251)
        btnCalendario.ForeColor = System.Drawing.Color.FromArgb(251, 251, 251)
        ''these codes change the font and font size of the labels and buttons
        btnAceptar.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        btnEliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        btnCancelar.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        btnCalendario.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

    End Sub
    Public Function clEmpty(ByVal param As String) As Boolean
        ' In VB, comparing a string to Nothing is also true for "", so both tests agree;
        ' whitespace-only text is not empty.
        Return (param = Nothing) Or (param = "")

    End Function

    ''' <summary>
    ''' Returns the trimmed text, or "" when dato is Nothing and Trim throws.
    ''' </summary>
    Private Function cNull(ByVal dato As String) As String
        'Esta funcion se asegura de devolver un valor si se pasa un null
        ' para mantener compatibilidad con mySQL

        Try
            cNull = dato.Trim
        Catch
            cNull = ""
        End Try

    End Function

    ''' <summary>
    ''' MyParameters has the form "?Name=Value?Name=Value". Names compare without case;
    ''' "?Mesa=5?X=1" asked for "mesa" gives "5". A missing name gives "".
    ''' </summary>
    Function ObtieneParametro(ByVal strParametro As String) As String
        '
        'Duvuelve un parametro especifico que esta en la cadena de parametros
        'Esta funcion separa los parametros enviados y permite accesarlos
        'como variables globales en los scripts
        '
        Dim iPos, iCont As Integer
        Dim sNombre As String
        Dim Temp As String
        Dim bEncontro As Boolean

        Temp = MyParameters
        bEncontro = True

        If MyParameters = "" Then
            Return ""
        End If

        While bEncontro
            iCont = Temp.IndexOf("?")
            iPos = Temp.IndexOf("=")

            If (iCont >= 0) And (iPos >= 0) Then
                ' Each pass keeps Temp starting at a "?", so the name is the text between it and
                ' the first "="; Mid is 1-based and IndexOf 0-based, hence the +1 and +2 offsets.
                sNombre = Mid(Temp, iCont + 2, iPos - 1)
                If UCase(sNombre) = UCase(strParametro) Then
                    bEncontro = False
                    iCont = iPos + 2
                    Temp = Mid(Temp, iCont)
                    iPos = Temp.IndexOf("?")
                    If iPos >= 0 Then
                        Temp = Mid(Temp, 1, iPos)
                    End If

                Else
                    Temp = Mid(Temp, iPos + 2)
                    iCont = Temp.IndexOf("?")
                    iPos = Temp.IndexOf("=")
                    If (iCont >= 0) And (iPos >= 0) Then
                        Temp = Mid(Temp, iCont + 1)
                    Else
                        bEncontro = False
                        Temp = ""
                    End If 'Si hay parametros todavia
                End If 'Si es el valor que buscas
            Else
                bEncontro = False
                Temp = ""
            End If  'Si hay parametros todavia
        End While

        ObtieneParametro = Temp

    End Function

    ''' <summary>
    ''' Counts every position where delimiter starts, overlapping ones included: "aa" in "aaa" gives
    ''' 2.
    ''' </summary>
    Function clAt(ByVal delimiter As String, ByVal text As String) As Long
        ' Devuelve el numero de veces que esta un caracter en una cadena
        Dim VecesEnc As Long = 0
        Dim cont As Long

        For cont = 1 To Len((text))
            If Mid(text, cont, Len(delimiter)) = delimiter Then
                VecesEnc = VecesEnc + 1
            End If
        Next

        clAt = VecesEnc


    End Function

    ''' <summary>
    ''' A value with a fractional part fails Int32.Parse, shows the exception in a message box and
    ''' returns 0.
    ''' </summary>
    Public Function Val3(ByVal s As Object) As Integer
        'Este es el val tradicional de VB.net, si encuentra texto en la cadena regresa cero
        Try
            Val3 = Int32.Parse(Val(s))

        Catch e As Exception
            MsgBox(e.ToString)
            Val3 = 0
        End Try

    End Function

    ''' <summary>
    ''' Never truncates: text already at or over longitud comes back unchanged.
    ''' </summary>
    Public Function PadR(ByVal cadena As String, ByVal longitud As Integer) As String
        If Len(cadena) >= longitud Then
            PadR = cadena
            Exit Function
        End If

        PadR = cadena.PadRight(longitud)
    End Function

    Private Sub MyMessage(ByVal mensaje As String)
        'Se envia a llamar a un "messagebox" personalizado el cual creamos en el sistema y asignamos al script llamado MENSAJE en el
        'formulario se envia un parametro llamado mensaje el cual se especifica en la siguiente linea del codigo y se captura en el script
        ' en dicho script se busca si en Mensaje. hay alguna informacion recibida del procedimiento
        ' si existe informacion se muestra en el mensaje personalizado
        ' aunque no es necesario se envia tambien el titulo y dos parametros mas para la imagen y el color pero no se realizo la logica
        ' en el mensaje personalizado para que verifique dicha informacion y la utilice para el color de fondo y/o imagen a mostrar
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" + mensaje + "?Imagen=1?Titulo=FenriBex POS", Nothing)
    End Sub

    Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        'Esta funcion recupera el programa de C# de la BD, lo compila, manda
        'llamar la funcion Main del programa e inserta la forma que regreso
        'la funcion en pantalla
        Try

            Dim cloudTools As New SQLCloudV24.SQLCloudTools

            Dim TempTable As DataTable
            'Recuperar el procedimiento de C# de la tabla formatosdelta
            TempTable = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Strings.Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

            ' An empty string means no script with that name exists.
            If TempTable Is Nothing Or TempTable.Rows.Count = 0 Then
                Return ""
            Else
                ' Caller references and the stored ones are joined with ";", with "{app}" replaced
                ' by AppPath.
                If Referencias <> "" Then
                    Referencias = Referencias + ";" & Strings.Replace(TempTable.Rows(0).Item("referencias").ToString, "{app}", AppPath)
                Else
                    Referencias = "" + Strings.Replace(TempTable.Rows(0).Item("referencias").ToString, "{app}", AppPath)
                End If
                Console.WriteLine(cloudTools.RunAssembly(TempTable.Rows(0).Item("codigo").ToString, Procedimiento, TempTable.Rows(0).Item("usufecha").ToString, Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
                Return cloudTools.getReturnValue
            End If
        Catch e As Exception
            ' Returns text instead of throwing, so callers that only test for an empty string will
            ' take this message as a result.
            Return "Error: " + e.Message + vbCrLf + vbCrLf + "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

    End Function

    ''' <summary>
    ''' One log file per day under AppPath. Write failures are swallowed, but the text always goes
    ''' to the console.
    ''' </summary>
    Sub logErrorFile(ByVal sData As String)
        ' Crea una entrada en el archivo log 
        sData = sData + vbCrLf

        Dim ruta = String.Format("{0}\Log RESERVAR{1:yyyyMMdd}.txt", AppPath, Now)
        Try

            AppendAllText(ruta, Now.ToString + " --- " + sData)

        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
