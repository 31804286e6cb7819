' Shows a dialog for one supplier's weekly visit schedule: the weekdays, an approximate hour and a
' note. On load it reads its starting values from the "?Name=value" text in MyParameters through
' ObtieneParametro. On accept it inserts or updates the supplier's row in rolDelProveedor, then
' walks day by day from today for iAniosDelRol * 52 weeks, deleting pending visits and inserting a
' visitaDeProveedores row on each checked weekday. EjecutaNetScript loads a stored script by name
' from formatosdelta and runs it through SQLCloudTools; here it only shows a warning.
' MyParameters, both connection strings and SQLBuilder must be set before Main shows the dialog.
Option Strict Off
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports SQLCloudV24
Imports System.Windows.Forms
Imports System.Drawing

Public Class MainClass
    ''' <summary>
    ''' Shared helper for every query here: SQLTable for reads and ExecSQL for statements, each
    ''' given a connection string.
    ''' </summary>
    Public gf As New GlobalFunctions
    'Pantalla que se encarga de registrar los dias del rol del proveedor
    Public ConnectionString, scriptsConnectionString As String
    ''' <summary>
    ''' Parameter chain such as "?A=1?B=2", read by name through ObtieneParametro.
    ''' </summary>
    Public MyParameters As String = ""
    Public AppPath As String = ""
    Public sProveedor As String = "", sUsuario As String = "", sEstacion As String = ""
    ''' <summary>
    ''' Late-bound statement builder, which Option Strict Off allows; each statement follows Reset,
    ''' CreateInsert or CreateUpdate, AddField calls, CreateQuery, then its SQL property is
    ''' executed.
    ''' </summary>
    Public SQLBuilder As Object
    ''' <summary>
    ''' Number of years of visits to generate; each year counts as 52 weeks in btnAceptar_Click.
    ''' </summary>
    Public iAniosDelRol As Integer = 0

    Private timePicker As DateTimePicker

    Private Sub InitializeTimePicker()
        ' Initialize DateTimePicker
        timePicker = New DateTimePicker()
        ' Time format with up-down arrows edits only the hour, but Value still carries a date, so
        ' readers take just the time with ToString("HH:mm:ss").
        timePicker.Format = DateTimePickerFormat.Time ' Set format to Time
        timePicker.ShowUpDown = True ' Show up-down arrows

        ' Set location, width, font, etc., similar to a TextBox
        timePicker.Location = New Point(230, 145)
        timePicker.Width = 150
        timePicker.Font = New Font("Microsoft Sans Serif", 12.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        timePicker.TabIndex = 7

        ' Add DateTimePicker to the form
        Me.Controls.Add(timePicker)

    End Sub

    Private Sub frmDias_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeTimePicker()
        sUsuario = ObtieneParametro("Usuario")
        sEstacion = ObtieneParametro("Estacion")
        sProveedor = ObtieneParametro("Proveedor")
        ' The returned text is converted to Integer implicitly under Option Strict Off.
        iAniosDelRol = ObtieneParametro("AniosDelRol")
        If ObtieneParametro("HoraDeVisita") <> "" Then
            ' Only the time part is used later. CDate reads the time text with the current culture,
            ' and that time is placed on today's date.
            timePicker.Value = Now.Date.Add(CDate(ObtieneParametro("HoraDeVisita")).TimeOfDay)
        End If

        txtNota.Text = ObtieneParametro("NotaDelProveedor")
        ' Appends the code and name to the label's designer text rather than replacing it.
        lblProveedor.Text = lblProveedor.Text & " " & sProveedor & " -- " & ObtieneParametro("Nombre")

        ' Checks the boxes of the weekdays previously stored by btnAceptar_Click, which start with
        ' the "?Dias=" prefix.
        ObtieneLosDiasDeVisita(ObtieneParametro("Dias"))
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Close()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim sDias As String = "?Dias=", bSoloUnaVez As Boolean = True, bEsDiaSeleccionado As Boolean = False, dtmFecha As Date = Now.Date, oTable As DataTable
        Dim oRecord As Object
        'Guarda los dias del rol del proveedor y crea las visitas
        If chkLunes.Checked = True Then sDias = sDias & "Lunes, "
        If chkMartes.Checked = True Then sDias = sDias & "Martes, "
        If chkMiercoles.Checked = True Then sDias = sDias & "Miércoles, "
        If chkJueves.Checked = True Then sDias = sDias & "Jueves, "
        If chkViernes.Checked = True Then sDias = sDias & "Viernes, "
        If chkSabado.Checked = True Then sDias = sDias & "Sábado, "
        If chkDomingo.Checked = True Then sDias = sDias & "Domingo, "

        'Elimina la última " ,"
        If sDias <> "?Dias=" Then sDias = Mid(sDias, 1, sDias.Trim.Length - 1) Else EjecutaNetScript("MENSAJEENPANTALLA", "", sUsuario, sEstacion, True, "?Mensaje=Debe seleccionar por lo menos un día de visita?Imagen=1?Titulo=Rol del proveedor") : Exit Sub

        ' An existing roll row decides between update and insert, so each supplier keeps one row
        ' in rolDelProveedor.
        oTable = gf.SQLTable("SELECT proveedor FROM rolDelProveedor WHERE proveedor = '" & Replace(sProveedor, "'", "''") & "'", ConnectionString)
        SQLBuilder.Reset()

        If oTable Is Nothing OrElse oTable.Rows.Count = 0 Then
            SQLBuilder.CreateInsert("rolDelProveedor")
            SQLBuilder.AddField("proveedor", sProveedor)
        Else
            SQLBuilder.CreateUpdate("rolDelProveedor", "proveedor = '" & Replace(sProveedor, "'", "''") & "'")
        End If

        SQLBuilder.AddField("tipoDeVisita", "Semanal")
        SQLBuilder.AddField("datosDeVisita", sDias)
        ' Times are stored as 24-hour text and dates as yyyyMMdd text throughout.
        SQLBuilder.AddField("horaAproxDeVisita", timePicker.Value.ToString("HH:mm:ss"))
        SQLBuilder.AddField("nota", txtNota.Text.Trim)
        SQLBuilder.AddField("opcionSeleccionada", 0)
        SQLBuilder.AddField("usuario", sUsuario)
        SQLBuilder.AddField("usufecha", Now.ToString("yyyyMMdd"))
        SQLBuilder.AddField("usuhora", Now.ToString("HH:mm:ss"))
        SQLBuilder.CreateQuery()
        oRecord = gf.ExecSQL(SQLBuilder.SQL, ConnectionString)

        'Elimina mientras no se hayan realizado las visitas programadas anteriormente
        For y As Integer = 1 To iAniosDelRol * 52
            For d As Integer = 1 To 7
                'El primer registro considera a la fecha en la cual se registra
                If bSoloUnaVez = True Then
                    ' Aligns d with the weekday so each inner pass ends on Saturday: on a
                    ' Wednesday Weekday gives 4, d becomes 3, and Next makes it 4, so today is
                    ' checked first; Thursday to Saturday are d = 5 to 7, and the next week starts
                    ' at Sunday with d = 1. Today is not skipped because dtmFecha is not advanced
                    ' on this pass.
                    d = Weekday(dtmFecha) - 1 : bSoloUnaVez = False
                Else
                    ' NombreDelDia returns unaccented names, so Miercoles and Sabado are compared
                    ' without accents even though sDias stores them with accents.
                    If NombreDelDia(Weekday(dtmFecha)) = "Domingo" And chkDomingo.Checked = True Then
                        bEsDiaSeleccionado = True
                    ElseIf NombreDelDia(Weekday(dtmFecha)) = "Lunes" And chkLunes.Checked = True Then
                        bEsDiaSeleccionado = True
                    ElseIf NombreDelDia(Weekday(dtmFecha)) = "Martes" And chkMartes.Checked = True Then
                        bEsDiaSeleccionado = True
                    ElseIf NombreDelDia(Weekday(dtmFecha)) = "Miercoles" And chkMiercoles.Checked = True Then
                        bEsDiaSeleccionado = True
                    ElseIf NombreDelDia(Weekday(dtmFecha)) = "Jueves" And chkJueves.Checked = True Then
                        bEsDiaSeleccionado = True
                    ElseIf NombreDelDia(Weekday(dtmFecha)) = "Viernes" And chkViernes.Checked = True Then
                        bEsDiaSeleccionado = True
                    ElseIf NombreDelDia(Weekday(dtmFecha)) = "Sabado" And chkSabado.Checked = True Then
                        bEsDiaSeleccionado = True
                    End If

                    'El día en turno está seleccionado
                    If bEsDiaSeleccionado = True Then
                        SQLBuilder.Reset()
                        ' Deletes, from this date onward, visits whose realizoLaVisita is not 1,
                        ' so visits already made are kept while pending ones are rebuilt for the
                        ' new days.
                        oRecord = gf.ExecSQL("DELETE FROM visitaDeProveedores WHERE proveedor = '" & Replace(sProveedor, "'", "''") & "' AND fecha >= '" & dtmFecha.ToString("yyyyMMdd") & "' AND realizoLaVisita <> 1", ConnectionString)

                        'Verifica si ya existe la visita para no duplicarla
                        oTable = gf.SQLTable("SELECT id FROM visitaDeProveedores WHERE proveedor = '" & Replace(sProveedor, "'", "''") & "' AND fecha = '" & dtmFecha.ToString("yyyyMMdd") & "'", ConnectionString)

                        ' A date that still has a row after the delete, such as one already
                        ' visited, gets no second visit.
                        If oTable Is Nothing OrElse oTable.Rows.Count = 0 Then
                            SQLBuilder.CreateInsert("visitaDeProveedores")
                            SQLBuilder.AddField("proveedor", sProveedor)
                            SQLBuilder.AddField("fecha", dtmFecha.ToString("yyyyMMdd"))
                            SQLBuilder.AddField("horaVisita", timePicker.Value.ToString("HH:mm:ss"))
                            SQLBuilder.AddField("usuario", sUsuario)
                            SQLBuilder.AddField("usufecha", Now.ToString("yyyyMMdd"))
                            SQLBuilder.AddField("usuhora", Now.ToString("HH:mm:ss"))
                            SQLBuilder.CreateQuery()
                            oRecord = gf.ExecSQL(SQLBuilder.SQL, ConnectionString)
                        End If

                        ' Cleared so the next date starts unselected; the flag is only set when a
                        ' day matches.
                        bEsDiaSeleccionado = False
                    End If

                    ' The date advances only in this branch, once per inner step after the first,
                    ' so it stays in step with d.
                    dtmFecha = VB.DateAdd(DateInterval.Day, 1, dtmFecha)
                End If
            Next d
        Next y

        Close()
    End Sub

    Public Function ObtieneParametro(ByVal strParametro As String) As String

        Dim bBandera As Boolean, iIndex, iIndex1 As Integer, strTexto As String, strTemp As String
        strTexto = MyParameters
        bBandera = True
        ' An empty chain returns "" for every name.
        If MyParameters = "" Then ObtieneParametro = "" : Exit Function
        Do While bBandera = True
            iIndex1 = strTexto.IndexOf("?")
            iIndex = strTexto.IndexOf("=")
            If iIndex1 >= 0 And iIndex >= 0 Then
                ' The loop keeps strTexto starting at "?", so the name spans from the second
                ' character up to the "=". For "?A=1?B=2" this gives "A"; names match without
                ' regard to case.
                strTemp = Mid(strTexto, iIndex1 + 2, iIndex - 1)

                If UCase(strTemp) = UCase(strParametro) Then
                    bBandera = False
                    ' Takes the text after "=" and cuts it at the next "?": asking for A gives
                    ' "1", and asking for B gives "2" because no "?" follows.
                    iIndex1 = iIndex + 2
                    strTexto = Mid(strTexto, iIndex1)
                    iIndex = strTexto.IndexOf("?")
                    If iIndex >= 0 Then
                        strTexto = Mid(strTexto, 1, iIndex)
                    End If
                Else
                    ' Skips past this name's "=", then moves to the next "?" so the following pass
                    ' again starts at a name; for "?A=1?B=2" this leaves "?B=2".
                    strTexto = Mid(strTexto, iIndex + 2)
                    iIndex1 = strTexto.IndexOf("?")
                    iIndex = strTexto.IndexOf("=")
                    If iIndex1 >= 0 And iIndex >= 0 Then
                        strTexto = Mid(strTexto, iIndex1 + 1)
                    Else
                        bBandera = False
                        ' A name that is not found returns "".
                        strTexto = ""
                    End If
                End If
            Else
                bBandera = False
                strTexto = ""
            End If
        Loop

        Return strTexto

    End Function

    ''' <summary>
    ''' Only lowercase acute vowels are replaced, which is enough for the stored day names Miércoles
    ''' and Sábado.
    ''' </summary>
    Public Function QuitaAcentos(ByVal strDato As String) As String
        Dim strTemp As String = strDato
        strTemp = Replace(strTemp, "á", "a")
        strTemp = Replace(strTemp, "é", "e")
        strTemp = Replace(strTemp, "í", "i")
        strTemp = Replace(strTemp, "ó", "o")
        strTemp = Replace(strTemp, "ú", "u")
        Return strTemp
    End Function

    Public Sub ObtieneLosDiasDeVisita(ByVal strDato As String)
        ' Concatenating "" gives IndexOf a string even when the value is Nothing.
        strDato = QuitaAcentos(strDato) & ""
        ' Boxes are only ever checked, never cleared, and a day name found anywhere in the text
        ' counts.
        If strDato.IndexOf("Lunes") >= 0 Then chkLunes.Checked = True
        If strDato.IndexOf("Martes") >= 0 Then chkMartes.Checked = True
        If strDato.IndexOf("Miercoles") >= 0 Then chkMiercoles.Checked = True
        If strDato.IndexOf("Jueves") >= 0 Then chkJueves.Checked = True
        If strDato.IndexOf("Viernes") >= 0 Then chkViernes.Checked = True
        If strDato.IndexOf("Sabado") >= 0 Then chkSabado.Checked = True
        If strDato.IndexOf("Domingo") >= 0 Then chkDomingo.Checked = True
    End Sub

    ''' <summary>
    ''' Numbers follow Weekday's default Sunday = 1; any value outside 1 to 7 also returns Domingo.
    ''' </summary>
    Public Function NombreDelDia(ByVal iNumero As Integer) As String
        Select Case iNumero
            Case 1
                Return "Domingo"
            Case 2
                Return "Lunes"
            Case 3
                Return "Martes"
            Case 4
                Return "Miercoles"
            Case 5
                Return "Jueves"
            Case 6
                Return "Viernes"
            Case 7
                Return "Sabado"
        End Select
        Return "Domingo"
    End Function

    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        'Parámetros
        ' Procedimiento: Nombre del procedimiento
        ' Referencias: Son los assembly adicionales que se utilizarán para compilar el procedimiento
        ' Uid: El nombre del usuario de la sesión

        Dim oTable As DataTable
        Try

            Dim SQLCS As New SQLCloudTools
            Dim sSQL As String

            ' Looks up the script by name in the scripts database; an unknown name returns "".
            sSQL = "SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'"
            oTable = gf.SQLTable(sSQL, scriptsConnectionString)

            If oTable Is Nothing OrElse oTable.Rows.Count = 0 Then
                Return ""
            End If

            If Referencias <> "" Then
                ' The stored references have "{app}" replaced with AppPath and are appended to any
                ' caller references after a ";".
                Referencias = Referencias & ";" & Replace(oTable.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(oTable.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If

            ' The script is compiled from the stored code and run with the caller's parameters;
            ' its result text goes to the console, and the value returned to the caller comes from
            ' getReturnValue.
            Console.WriteLine(SQLCS.RunAssembly(oTable.Rows(0).Item("codigo").ToString, Procedimiento, CDate(oTable.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return SQLCS.getReturnValue
        Catch ex As Exception
            ' Any failure returns the message as text instead of raising it.
            Return "Error: " & ex.Message & VB.vbCrLf & VB.vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

    End Function

    Public Sub Main()
        InitializeComponent()
        ' Shows the form modally, which triggers frmDias_Load; control returns to the caller once
        ' the form closes.
        ShowDialog()
    End Sub

End Class
