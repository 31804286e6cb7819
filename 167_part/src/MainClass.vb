' Shows a modal calendar form where the user picks a day and a half-hour time, and leaves the
' choice in ReturnValue as the time, a dash and the picked date. Main builds the controls and
' blocks in ShowDialog. The Load handler sets the current month and a starting time, wires every
' top-level button to Boton_Click and fills the 42 day buttons through CalculaCalendario.
' Boton_Click moves the year, month or time, redraws the grid after each date change, and closes
' the form with a result for any button it does not name. The month is held twice, as Spanish text
' in lblMonth and as a number in its Tag, and mesAnteriorSiguiente and mesEnNumero keep the two in
' step.
Imports System.IO
Imports SQLCloudV24.GlobalFunctions
Imports SQLCloudV24.SQLServerTools
Imports SQLCloudV24
Imports System.Net.Mail
Imports System.CodeDom.Compiler

Public Class MainClass

    '-----------------------------------------------------------------------------------------
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Database that EjecutaNetScript reads the formatosdelta script rows from; it is also handed
    ''' on to RunAssembly.
    ''' </summary>
    Public scriptsConnectionString As String

    Public sql As New SQLServerTools()
    Public sq As New SQLCloud()
    Public gf As New GlobalFunctions()
    ''' <summary>
    ''' Folder for the daily error log, and the text that replaces {app} in script references.
    ''' </summary>
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    ''' <summary>
    ''' Result for the caller once ShowDialog returns: the shown time, a dash and the clicked day's
    ''' Tag date. Cancelar closes without setting it.
    ''' </summary>
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Parameter string in the ?Name=Value?Name=Value layout that ObtieneParametro searches.
    ''' </summary>
    Public MyParameters As String = ""
    '-----------------------------------------------------------------------------------------

    Public Mesa As Integer = 0
    Public selected As String = ""

    '-----------------------------------------------------------------------------------------

    Public Sub Main()

        InitializeComponent()
        ' ShowDialog blocks until a button closes the form, so ReturnValue is final when Main
        ' returns.
        ShowDialog()
    End Sub
    '--------------------------------------------------------------------------------------------------------
    Private Sub Boton_Click(sender As System.Object, e As System.EventArgs)

        Dim oBtn As Button = DirectCast(sender, Button)

        ' Buttons are told apart by control name, since the Load handler attaches this one handler
        ' to all of them.
        Select Case oBtn.Name
            Case "btnHoraMas"
                txtHora.Text = horasMas(txtHora.Text)

            Case "btnHoraMenos"
                txtHora.Text = horasMenos(txtHora.Text)

            Case "btnYearMenos"
                ' Only the year changes; the month number kept in lblMonth.Tag is reused to redraw
                ' the grid.
                lblYear.Text = gf.Val2(lblYear.Text) - 1
                CalculaCalendario(gf.Val2(lblYear.Text), gf.Val2(lblMonth.Tag))

            Case "btnYearMas"
                lblYear.Text = gf.Val2(lblYear.Text) + 1
                CalculaCalendario(gf.Val2(lblYear.Text), gf.Val2(lblMonth.Tag))

            Case "btnMesMas"
                ' The year label moves on when the month wraps between Diciembre and
                ' Enero.
                lblMonth.Text = mesAnteriorSiguiente(lblMonth.Text, 1)
                ' mesAnteriorSiguiente answers in title-case Spanish, the only spelling
                ' mesEnNumero matches, so Text and Tag agree after the first press replaces the
                ' upper-case text set on Load.
                lblMonth.Tag = mesEnNumero(lblMonth.Text)
                If gf.Val2(lblMonth.Tag) = 1 Then lblYear.Text = gf.Val2(lblYear.Text) + 1
                CalculaCalendario(gf.Val2(lblYear.Text), gf.Val2(lblMonth.Tag))

            Case "btnMesMenos"
                lblMonth.Text = mesAnteriorSiguiente(lblMonth.Text, -1)
                lblMonth.Tag = mesEnNumero(lblMonth.Text)
                ' Landing on 12 after a backward step means Enero wrapped to Diciembre, so the
                ' year drops by one.
                If gf.Val2(lblMonth.Tag) = 12 Then lblYear.Text = gf.Val2(lblYear.Text) - 1
                CalculaCalendario(gf.Val2(lblYear.Text), gf.Val2(lblMonth.Tag))

            Case "btnCancelar"
                Me.Close()

            Case Else
                ' Any other button, in practice a btnFecha day button, returns the time joined to
                ' the DateTime that CalculaCalendario stored in its Tag.
                ReturnValue = txtHora.Text & "-" & DirectCast(sender, System.Windows.Forms.Button).Tag
                Me.Close()

        End Select
    End Sub
    '------------------------------------------------------------------------------------------------------
    Private Sub RESERVAMESA_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        sql.SetConnection(ConnectionString)

        ' Text holds the month name for the step functions and Tag its number 1-12 for
        ' CalculaCalendario. Format follows the current culture, so the Spanish names used
        ' elsewhere only match under a Spanish culture.
        lblYear.Text = Year(Now())
        lblMonth.Text = Format(Now, "MMMM").ToUpper()
        lblMonth.Tag = Month(Now)

        ' Starts from the current hour with minutes 00. The first step gives hh:30 and the second
        ' the next full hour, so at 9:15 the box shows 10:00. For 9:00 AM, horasMas reads 9 from
        ' the first two characters and 0 from the fourth on.
        txtHora.Text = horasMas(Now.ToString("H:00 tt"))
        txtHora.Text = horasMas(txtHora.Text)
        txtHora.Enabled = False

        txtHora.BackColor = Color.FromArgb(255, 255, 255)
        txtHora.ForeColor = Color.FromArgb(255, 255, 255)


        Me.Text = "Calendario"
        Desing()

        ' Only controls placed directly on the form are visited, so a button inside a panel or
        ' group would get no Click handler.
        For Each ctrl As Object In Me.Controls
            If TypeOf ctrl Is Button Then
                Dim btn As Button = ctrl
                AddHandler btn.Click, AddressOf Boton_Click
            End If
        Next
        CalculaCalendario(gf.Val2(lblYear.Text), gf.Val2(lblMonth.Tag))

    End Sub
    '-----------------------------------------------------------------------------------------------------
    Public Sub CalculaCalendario(ByVal nYear As Integer, ByVal nMonth As Integer)
        ' Rellena dinámicamente los botones
        ' del formulario con las fechas según lo seleccionado 
        ' Tuve que calcular uno por uno los Controls
        '-----------------------------------------------------------------------------------------------------
        Try

            ' Backs up to the Sunday on or before the 1st, so the first cell opens a week. When
            ' the 1st is a Wednesday, the first three cells belong to the prior month.
            Dim tempDate As New DateTime(nYear, nMonth, 1)
            While tempDate.DayOfWeek <> DayOfWeek.Sunday
                tempDate = tempDate.AddDays(-1)
            End While

            ' 42 cells are six full weeks, enough for any month whatever weekday it starts on. A
            ' missing btnFecha button makes the lookup return Nothing, which throws, is logged and
            ' leaves the later cells unchanged.
            For i As Integer = 1 To 42
                Me.Controls("btnFecha" & i).Text = tempDate.ToString("dd-MMM")
                ' The Tag keeps the full DateTime, which Boton_Click appends to ReturnValue.
                Me.Controls("btnFecha" & i).Tag = tempDate
                If tempDate.Month <> nMonth Then
                    Me.Controls("btnFecha" & i).ForeColor = SystemColors.ControlText
                    Me.Controls("btnFecha" & i).BackColor = Color.FromArgb(223, 230, 233)
                Else
                    Me.Controls("btnFecha" & i).ForeColor = Color.FromArgb(255, 255, 255)
                    Me.Controls("btnFecha" & i).BackColor = Color.FromArgb(201, 199, 254)
                End If
                ' Runs after the month colouring, so today's colours win over both.
                If tempDate = Date.Today Then
                    Me.Controls("btnFecha" & i).ForeColor = Color.FromArgb(255, 255, 255)
                    Me.Controls("btnFecha" & i).BackColor = Color.FromArgb(22, 160, 134)
                End If
                tempDate = tempDate.AddDays(1)
            Next i

        Catch ex As Exception
            ' An invalid year or month given to the DateTime constructor also lands here and is
            ' only logged.
            logErrorFile("Error en CalculaCalendario: " & ex.ToString())
        End Try
    End Sub
    '----------------------------------------------------------------------------------------------------------------------------
    Public Function horasMenos(cHora As String) As String

        Dim hora As Integer = 0
        Dim minuto As Integer = 0
        Try
            ' Expects HH:MM: hours come from characters 1-2 and minutes from character 4 on.
            hora = gf.Val2(Mid(cHora, 1, 2))
            minuto = gf.Val2(Mid(cHora, 4))
            ' Steps back on a half-hour grid. 10:00 gives 09:30, and any other minute, such as
            ' 09:30 or 09:45, drops to 09:00. 00:00 wraps to 23:30.
            If minuto = 0 Then
                minuto = 30
                hora -= 1
                If hora < 0 Then
                    hora = 23
                End If
            Else
                minuto = 0
            End If

            horasMenos = strCero(hora, 2) & ":" & strCero(minuto, 2)
        Catch ex As Exception
            logErrorFile("Error en horasmenos: " & ex.ToString())
            ' On failure the exception text becomes the result, and so becomes the new text of
            ' txtHora.
            horasMenos = ex.ToString()
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------------------
    Public Function horasMas(cHora As String) As String
        Dim hora As Integer = 0
        Dim minuto As Integer = 0
        Try
            hora = Val(Mid(cHora, 1, 2))
            minuto = Val(Mid(cHora, 4))
            ' Mirrors horasMenos. 09:30 gives 10:00 and 23:30 wraps to 00:00, while any other
            ' minute, such as 09:00 or 09:10, moves to 09:30 of the same hour.
            If minuto = 30 Then
                minuto = 0
                hora += 1
                If hora > 23 Then
                    hora = 0
                End If
            Else
                minuto = 30
            End If

            horasMas = strCero(hora, 2) & ":" & strCero(minuto, 2)
        Catch ex As Exception
            logErrorFile("Error en horasmas: " & ex.ToString())
            horasMas = ex.ToString()
        End Try
    End Function
    '---------------------------------------------------------------------------------------------------------------------------
    Public Function strCero(num As Integer, length As Integer) As String
        ' A number already as long as length comes back unchanged; 5 with length 2 gives 05.
        Return num.ToString().PadLeft(length, "0"c)
    End Function
    '---------------------------------------------------------------------------------------------------------------------------
    Public Function mesAnteriorSiguiente(cMes As String, nMas As Integer)
        ' Matches the name in any letter case and answers in title-case Spanish. A positive nMas
        ' gives the next month and zero or negative the previous one, with Diciembre and Enero
        ' wrapping.
        Select Case UCase(cMes)
            Case "ENERO"
                If nMas > 0 Then
                    Return "Febrero"
                Else
                    Return "Diciembre"
                End If
            Case "FEBRERO"
                If nMas > 0 Then
                    Return "Marzo"
                Else
                    Return "Enero"
                End If
            Case "MARZO"
                If nMas > 0 Then
                    Return "Abril"
                Else
                    Return "Febrero"
                End If
            Case "ABRIL"
                If nMas > 0 Then
                    Return "Mayo"
                Else
                    Return "Marzo"
                End If
            Case "MAYO"
                If nMas > 0 Then
                    Return "Junio"
                Else
                    Return "Abril"
                End If
            Case "JUNIO"
                If nMas > 0 Then
                    Return "Julio"
                Else
                    Return "Mayo"
                End If
            Case "JULIO"
                If nMas > 0 Then
                    Return "Agosto"
                Else
                    Return "Junio"
                End If
            Case "AGOSTO"
                If nMas > 0 Then
                    Return "Septiembre"
                Else
                    Return "Julio"
                End If
            Case "SEPTIEMBRE"
                If nMas > 0 Then
                    Return "Octubre"
                Else
                    Return "Agosto"
                End If
            Case "OCTUBRE"
                If nMas > 0 Then
                    Return "Noviembre"
                Else
                    Return "Septiembre"
                End If
            Case "NOVIEMBRE"
                If nMas > 0 Then
                    Return "Diciembre"
                Else
                    Return "Octubre"
                End If
            Case "DICIEMBRE"
                If nMas > 0 Then
                    Return "Enero"
                Else
                    Return "Noviembre"
                End If
        End Select
        ' Any other name, such as an English month from a non-Spanish culture, yields Nothing.
        Return Nothing
    End Function
    '---------------------------------------------------------------------------------------------------------------------------
    Public Function mesEnNumero(cMes As String)
        ' The comparison is case-sensitive, so only title-case names such as Marzo match; the
        ' upper-case MARZO set on Load falls through to Nothing.
        Select Case cMes
            Case "Enero"
                Return 1
            Case "Febrero"
                Return 2
            Case "Marzo"
                Return 3
            Case "Abril"
                Return 4
            Case "Mayo"
                Return 5
            Case "Junio"
                Return 6
            Case "Julio"
                Return 7
            Case "Agosto"
                Return 8
            Case "Septiembre"
                Return 9
            Case "Octubre"
                Return 10
            Case "Noviembre"
                Return 11
            Case "Diciembre"
                Return 12
        End Select
        Return Nothing
    End Function
    '---------------------------------------------------------------------------------------------------------------------------
    Public Sub Desing()
        Me.BackColor = Color.FromArgb(255, 255, 255)

        btnCancelar.BackColor = Color.FromArgb(205, 97, 85)
        btnYearMenos.BackColor = Color.FromArgb(255, 255, 255)
        btnYearMas.BackColor = Color.FromArgb(255, 255, 255)

        btnMesMenos.BackColor = Color.FromArgb(255, 255, 255)
        btnMesMas.BackColor = Color.FromArgb(255, 255, 255)

        btnHoraMas.BackColor = Color.FromArgb(255, 255, 255)
        btnHoraMenos.BackColor = Color.FromArgb(255, 255, 255)

        btnCancelar.ForeColor = Color.FromArgb(255, 255, 255)
    End Sub

    Public Function clEmpty(param As String) As Boolean
        ' VB compares Nothing and the empty string as equal, so both tests agree: the result is
        ' true for Nothing or an empty string and false for whitespace.
        Return (param = Nothing) Or (param = "")
    End Function

    Private Function cNull(ByVal dato As String) As String

        Try
            ' Calling ToString on Nothing throws, and the catch turns that into an empty string;
            ' any other value comes back trimmed.
            cNull = dato.ToString.Trim
        Catch
            cNull = ""
        End Try
    End Function
    '
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        '---------------------------------------------------------------------------------------
        Dim i As Integer, p As Integer, Parametro As String
        Dim cPar As String
        cPar = MyParameters
        Dim continuar As Boolean = True

        ' Names are compared ignoring case, and an unknown name gives an empty string.
        If MyParameters = "" Then Return ""

        Do While continuar
            i = cPar.IndexOf("?")
            p = cPar.IndexOf("=")
            If i >= 0 And p >= 0 Then
                ' Takes the text between the leading ? and the first =, which relies on cPar
                ' starting with ?. With ?Mensaje=Hola?Imagen=1, i is 0, p is 8 and Mid(cPar, 2, 7)
                ' gives Mensaje.
                Parametro = Mid(cPar, (i + 2), (p - 1))
                If UCase(Parametro) = UCase(strParametro) Then
                    continuar = False
                    ' Cuts to the value and then at the next ?, so Mensaje yields Hola and the
                    ' last entry runs to the end of the string. Values must not contain ?.
                    i = p + 2
                    cPar = Mid(cPar, i)
                    p = cPar.IndexOf("?")
                    If p >= 0 Then
                        cPar = Mid(cPar, 1, p)
                    End If
                Else
                    ' Skips past this entry's = and then to the next ?, so cPar again starts with
                    ' ? on the next pass. For Imagen this leaves ?Imagen=1, which then yields 1.
                    cPar = Mid(cPar, p + 2)
                    i = cPar.IndexOf("?")
                    p = cPar.IndexOf("=")
                    If i >= 0 And p >= 0 Then
                        cPar = Mid(cPar, i + 1)
                    Else
                        continuar = False
                        cPar = ""
                    End If
                End If
            Else
                continuar = False
                cPar = ""
            End If
        Loop

        Return cPar
    End Function
    '
    Public Function clAt(delimiter As String, text As String) As Long
        '---------------------------------------------------------------------------
        Dim r As Long = 0
        ' Tests every position, so overlapping matches count: clAt("aa", "aaa") is 2. An empty
        ' delimiter matches at each character and returns the length of text.
        For i As Long = 1 To Len(text)
            If Mid(text, CInt(i), Len(delimiter)) = delimiter Then
                r = r + 1
            End If
        Next
        Return r
    End Function
    '
    Public Function Val3(ByVal s As Object) As Integer
        '---------------------------------------------------------------------------------
        Try
            ' Val reads the leading number, Fix drops the fraction toward zero, and the Double is
            ' turned into text for Int32.Parse: "12.7kg" gives 12 and "-3.9" gives -3. Values
            ' beyond the Int32 range make Parse throw, which shows a message box and returns 0.
            Val3 = Int32.Parse(Fix(Val(s)))
        Catch ex As Exception
            MsgBox(ex.ToString)
            Val3 = 0
        End Try
    End Function

    Public Function PadR(ByVal cadena As String, ByVal longitud As Integer) As String
        '-----------------------------------------------------------------------------
        If Len(cadena) >= longitud Then
            Return cadena
        Else
            Return cadena.PadRight(longitud)

        End If
    End Function

    'Funcion para mandar mensaje
    Private Sub MyMessage(ByVal mensaje As String)
        '---------------------------------------------------------------------------------------------
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub

    ''' <summary>
    ''' The Uid, Estacion and MyParameters arguments hide the fields of the same name, so
    ''' RunAssembly gets the values passed in, not the fields.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------
        Try
            Dim DS As DataTable
            Dim cloudTools As New SQLCloudTools
            ' Single quotes in the name are doubled before it goes into the SQL text, and only the
            ' first matching row is used.
            DS = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", Me.scriptsConnectionString)
            If DS Is Nothing OrElse DS.Rows.Count = 0 Then
                ' A missing table or no row means no script is stored under that name, and the
                ' empty string is returned.
                Return ""
            Else
                If Referencias <> "" Then
                    ' Caller references come first, then the stored ones with {app} replaced by
                    ' AppPath, joined by a semicolon.
                    Referencias = Referencias & ";" & Replace(DS.Rows(0)("referencias").ToString, "{app}", Me.AppPath)
                Else
                    Referencias = "" & Replace(DS.Rows(0)("referencias").ToString, "{app}", Me.AppPath)
                End If
                ' RunAssembly's own result is only written to the console; the caller gets
                ' getReturnValue. A usufecha that CDate cannot read throws and ends in the error
                ' text below.
                Console.WriteLine(cloudTools.RunAssembly(DS.Rows(0)("codigo").ToString, Procedimiento, CDate(DS.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, Me.AppPath, Me.ConnectionString, CompileOnMemory, MyParameters, Nothing, "", Me.scriptsConnectionString))
                Return (cloudTools.getReturnValue)
            End If
        Catch ex As Exception
            ' Failures come back as text starting with "Error:" rather than as an exception, so
            ' callers must check the string.
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    Public Sub logErrorFile(sData As String)
        sData += vbCrLf
        ' One file per day in AppPath, named with the current date in yyyyMMdd form.
        Dim VarFileName = String.Format("{0}\Log RESERVAR{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' Each entry is prefixed with the current time. A failed write is swallowed so it does
            ' not break the caller, and the text still goes to the console.
            File.AppendAllText(VarFileName, (Now.ToString() & " --- " & sData))
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
