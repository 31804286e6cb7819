' A Windows form where the user picks a supplier, sees that supplier's visit schedule, and runs
' stored scripts that edit the schedule or print a report. Load reads its startup values from the
' query-style MyParameters string through ObtieneParametro. A search, leaving the supplier box,
' and each schedule script all end in LlenaDatosDelProveedor. That method refreshes the name and
' note boxes and the shared sDatosDeVisita, sNotaDelProveedor, sHoraDeVisita and
' iOpcionSeleccionada fields, which the next ROLSEMANAL or ROLCALENDARIO call sends back. Every
' script runs through EjecutaNetScript, which reports a failure as text starting with "Error:".
Imports SQLCloudV24

Public Class MainClass
    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Used for the proveed, rolDelProveedor and visitaDeProveedores queries and handed to each
    ''' script run.
    ''' </summary>
    Public ConnectionString As String
    ''' <summary>
    ''' Used to read the stored scripts from formatosdelta.
    ''' </summary>
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Holds "?Name=Value" pairs. ObtieneParametro expects the text to start with "?".
    ''' </summary>
    Public MyParameters As String = ""
    Public AppPath As String = ""
    Public strSQL As String = ""
    Public sValue As String = ""
    ''' <summary>
    ''' Keeps the raw datosDeVisita text, including its leading "?Dias=" key, so it can be appended
    ''' as-is to the ROLSEMANAL parameters.
    ''' </summary>
    Public sDatosDeVisita As String = ""
    Public sNotaDelProveedor As String = ""
    Public sHoraDeVisita As String = ""
    Public iOpcionSeleccionada As Integer = 0
    Public sUsuario As String = ""
    Public sEstacion As String = ""
    Public iAniosDelRol As Integer = 0

    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    Private Sub frmRolProveedor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        sUsuario = ObtieneParametro("Usuario")
        sEstacion = ObtieneParametro("Estacion")
        iAniosDelRol = ObtieneParametro("AniosDelRol")
    End Sub

    Private Sub btnBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar.Click
        ' Runs the same search as pressing Down in the supplier box.
        txtProveedor_KeyDown(sender, New KeyEventArgs(Keys.Down))
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private Sub btnSemanal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSemanal.Click
        ' Both schedule buttons need a supplier whose name was found, so the "PROVEEDOR NO
        ' LOCALIZADO" marker blocks them.
        If txtProveedor.Text.Trim() <> "" And txtNombre.Text <> "PROVEEDOR NO LOCALIZADO" And txtNombre.Text.Trim() <> "" Then
            ' No "?" is added before sDatosDeVisita because the field already begins with
            ' "?Dias=".
            Dim sResultado As String = EjecutaNetScript("ROLSEMANAL", "", sUsuario, sEstacion, True, "?Usuario=" & sUsuario & "?Estacion=" & sEstacion & "?Proveedor=" & txtProveedor.Text.Trim() & "?Nombre=" & txtNombre.Text.Trim() & "?HoraDeVisita=" & sHoraDeVisita & "?NotaDelProveedor=" & sNotaDelProveedor & sDatosDeVisita & "?AniosDelRol=" & iAniosDelRol)
            If sResultado.StartsWith("Error:") Then MessageBox.Show(sResultado)
            ' Reloads the supplier so the note shows whatever the script saved.
            LlenaDatosDelProveedor(txtProveedor.Text.Trim)

        End If
    End Sub

    Private Sub txtProveedor_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtProveedor.KeyDown
        Select Case e.KeyData
            Case Keys.Down
                ' Quotes are doubled and spaces become % wildcards, so typing "abc def" gives LIKE
                ' '%abc%def%' against both the code and the name.
                strSQL = "SELECT proveedor, nombre FROM proveed WHERE proveedor LIKE '%" & Replace(Replace(txtProveedor.Text.Trim, "'", "''"), " ", "%") & "%' OR nombre LIKE '%" & Replace(Replace(txtProveedor.Text.Trim, "'", "''"), " ", "%") & "%' ORDER BY nombre"
                ' The SQL itself is the script's parameter. The script returns the chosen supplier
                ' code, or blank text if nothing was chosen.
                sValue = EjecutaNetScript("BUSCAPROVEEDOR", "", sUsuario, sEstacion, True, strSQL)
                ' Checks for "Error:" anywhere in the text rather than only at the start.
                If sValue.IndexOf("Error:") >= 0 Then
                    txtProveedor.Text = ""
                Else
                    If sValue.Trim() <> "" Then
                        txtProveedor.Text = sValue
                        ' Focusing the supplier box first and then the note box raises
                        ' txtProveedor.Leave, which loads the supplier's data. This also works
                        ' when the search was started from btnBuscar.
                        txtProveedor.Focus()
                        txtNota.Focus()
                    End If
                End If
            Case Keys.Enter
                ' Moving focus raises Leave, and the Leave handler does the loading.
                If txtProveedor.Text.Trim() <> "" Then txtNota.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Only lowercase acute vowels are replaced. Uppercase and other accented letters pass through
    ''' unchanged.
    ''' </summary>
    Function QuitaAcentos(ByVal strDato As String) As String
        Dim strRetorno As String
        strRetorno = strDato
        strRetorno = Replace(strRetorno, "á", "a")
        strRetorno = Replace(strRetorno, "é", "e")
        strRetorno = Replace(strRetorno, "í", "i")
        strRetorno = Replace(strRetorno, "ó", "o")
        strRetorno = Replace(strRetorno, "ú", "u")
        Return strRetorno
    End Function

    Private Sub btnOtro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOtro.Click
        If txtProveedor.Text.Trim() <> "" And txtNombre.Text <> "PROVEEDOR NO LOCALIZADO" And txtNombre.Text.Trim() <> "" Then
            ' Unlike ROLSEMANAL, this call sends the stored option instead of the weekly days.
            Dim sResultado As String = EjecutaNetScript("ROLCALENDARIO", "", sUsuario, sEstacion, True, "?Usuario=" & sUsuario & "?Estacion=" & sEstacion & "?Proveedor=" & txtProveedor.Text.Trim() & "?Nombre=" & txtNombre.Text.Trim() & "?HoraDeVisita=" & sHoraDeVisita & "?NotaDelProveedor=" & sNotaDelProveedor & "?AniosDelRol=" & iAniosDelRol & "?OpcionSeleccionada=" & iOpcionSeleccionada)
            If sResultado.StartsWith("Error:") Then MessageBox.Show(sResultado)
            LlenaDatosDelProveedor(txtProveedor.Text.Trim)
        End If
    End Sub

    Private Sub btnInforme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInforme.Click
        ' Covers every date and every supplier, so no supplier has to be selected.
        Dim sResultado As String = EjecutaNetScript("ROLVISITAPROVEEDORES", "", sUsuario, sEstacion, True, "?Usuario=" & sUsuario & "?Estacion=" & sEstacion & "?TodasFechas=Si?TodosProveedores=Si")
        If sResultado.StartsWith("Error:") Then MessageBox.Show(sResultado)
    End Sub

    Private Sub txtProveedor_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProveedor.Leave
        If txtProveedor.Text.Trim <> "" Then
            LlenaDatosDelProveedor(txtProveedor.Text.Trim)
        End If
    End Sub

    Sub LlenaDatosDelProveedor(ByVal strProveedor As String)
        Dim dt As DataTable
        Dim strDiasDeVisita As String = ""

        ' The marker text set below is what both schedule buttons test for.
        dt = gf.SQLTable("SELECT nombre FROM proveed WHERE proveedor = '" & Replace(strProveedor, "'", "''") & "'", ConnectionString)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            txtNombre.Text = "PROVEEDOR NO LOCALIZADO"
        Else
            txtNombre.Text = dt.Rows(0).Item("nombre").ToString
        End If
        dt = Nothing

        dt = gf.SQLTable("SELECT tipoDeVisita, datosDeVisita, horaAproxDeVisita, nota, opcionSeleccionada FROM rolDelProveedor WHERE proveedor = '" & Replace(strProveedor, "'", "''") & "'", ConnectionString)
        ' With no schedule row, the shared fields are cleared so that no earlier supplier's values
        ' are sent.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            txtNota.Text = "A este proveedor aún no se le asigna ningún día de visita"
            sDatosDeVisita = ""
            sNotaDelProveedor = ""
            sHoraDeVisita = ""
            iOpcionSeleccionada = 0
        

        Else
            ' "Semanal" shows a weekday list. Any other type shows this month's recorded visit
            ' dates.
            If dt.Rows(0).Item("tipoDeVisita").ToString() = "Semanal" Then
                ' For example, a stored "?Dias=Lunes, Sábado" is shown as "Lunes y Sábados".
                txtNota.Text = "Este proveedor te visita cada semana los días: " & AjustarInformacion(Replace(dt.Rows(0).Item("datosDeVisita").ToString.Trim(), "?Dias=", ""))
                sDatosDeVisita = QuitaAcentos(dt.Rows(0).Item("datosDeVisita").ToString.Trim())
                sNotaDelProveedor = dt.Rows(0).Item("nota").ToString.Trim()
                sHoraDeVisita = dt.Rows(0).Item("horaAproxDeVisita").ToString()

            Else
                ' An empty result means no visit rows fall in the current month.
                strDiasDeVisita = ObtieneDiasDeVisita(strProveedor)
                If strDiasDeVisita <> "" Then
                    txtNota.Text = "Este proveedor te visitó ó visitará los días: " & strDiasDeVisita

                Else
                    txtNota.Text = "A este proveedor aún no se le asigna ningún día de visita para esté mes"
                End If
                ' Cleared so that a later ROLSEMANAL call does not carry days from a weekly
                ' schedule.
                sDatosDeVisita = ""
                sNotaDelProveedor = dt.Rows(0).Item("nota").ToString.Trim()
                iOpcionSeleccionada = Convert.ToInt32(dt.Rows(0).Item("opcionSeleccionada").ToString())
                sHoraDeVisita = dt.Rows(0).Item("horaAproxDeVisita").ToString()
            End If

        End If
        dt = Nothing
    End Sub

    Function ObtieneDiasDeVisita(ByVal strProveedor As String) As String
        Dim dt As DataTable
        Dim i As Integer
        Dim iPos As Integer = 0
        Dim strUltimaFecha As String = ""
        Dim dtFechaFin, dtFechaInicio As Date

        Dim strRetorno As String = ""
        iPos = 0
        strUltimaFecha = ""

        ' The range runs from the 1st of the current month up to, but not including, the 1st of
        ' the next month. In December that is January 1 of the next year.
        If Now.Month = 12 Then
            dtFechaInicio = DateSerial(Now.Year, 12, 1)
            dtFechaFin = DateSerial(Now.Year + 1, 01, 01)
        Else
            dtFechaInicio = DateSerial(Now.Year, Now.Month, 1)
            dtFechaFin = DateSerial(Now.Year, Now.Month + 1, 1)
        End If

        ' Both bounds are sent as yyyyMMdd text.
        dt = gf.SQLTable("SELECT fecha FROM visitaDeProveedores WHERE proveedor = '" & Replace(strProveedor, "'", "''") & "' AND fecha >= '" & dtFechaInicio.ToString("yyyyMMdd") & "' AND fecha < '" & dtFechaFin.ToString("yyyyMMdd") & "' ORDER BY fecha", ConnectionString)
        If dt IsNot Nothing Then
            For i = 0 To dt.Rows.Count - 1

                ' Each visit adds its two-digit day followed by ", ".
                strRetorno = strRetorno & Convert.ToDateTime(dt.Rows(i).Item("fecha").ToString).Date.ToString("dd") & ", "
            Next
        End If
        If strRetorno <> "" Then
            ' Drops the trailing ", ".
            strRetorno = Mid(strRetorno, 1, Len(strRetorno) - 2)

            ' Example: "03, 10, 17" has its last ", " at index 6. Mid from position 7 gives ",
            ' 17", which becomes " y 17", and the result is "03, 10 y 17". A single date has no
            ' separator and stays "03".
            iPos = strRetorno.LastIndexOf(", ")
            If iPos >= 0 Then
                strUltimaFecha = Mid(strRetorno, iPos + 1)
                strUltimaFecha = Replace(strUltimaFecha, ", ", " y ")
                strRetorno = Mid(strRetorno, 1, iPos) & strUltimaFecha
            End If
            ' Always names the current month, which matches the date range above.
            strRetorno = strRetorno & " de " & mesEnLetra(Now.Month)
        End If
        dt = Nothing

        Return strRetorno
    End Function

    Function mesEnLetra(ByVal iMes As Integer) As String
        ' Any value outside 1–12 returns ENERO.
        Dim endRetorno As String = "ENERO"

        Select Case iMes
            Case 1
                endRetorno = "ENERO"
            Case 2
                endRetorno = "FEBRERO"
            Case 3
                endRetorno = "MARZO"
            Case 4
                endRetorno = "ABRIL"
            Case 5
                endRetorno = "MAYO"
            Case 6
                endRetorno = "JUNIO"
            Case 7
                endRetorno = "JULIO"
            Case 8
                endRetorno = "AGOSTO"
            Case 9
                endRetorno = "SEPTIEMBRE"
            Case 10
                endRetorno = "OCTUBRE"
            Case 11
                endRetorno = "NOVIEMBRE"
            Case 12
                endRetorno = "DICIEMBRE"
        End Select

        Return endRetorno
    End Function

    ''' <summary>
    ''' Inside this function, MyParameters means the argument, not the form field of the same name.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim sqlct As New SQLCloudTools
            Dim dt As DataTable = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            ' An unknown script name returns blank text. Callers treat that as neither an error
            ' nor a result.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Return ""
            End If
            If Referencias <> "" Then
                ' The stored references have {app} replaced by AppPath and are appended after any
                ' references the caller passed.
                Referencias = Referencias & ";" & Replace(dt.Rows(0).Item("referencias").ToString(), "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0).Item("referencias").ToString(), "{app}", AppPath)
            End If

            ' RunAssembly's own result only goes to the console. The caller gets the script's
            ' value from getReturnValue.
            Console.WriteLine(sqlct.RunAssembly(dt.Rows(0).Item("codigo").ToString(), Procedimiento, CDate(dt.Rows(0).Item("usufecha").ToString()), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return sqlct.getReturnValue()
        Catch ex As Exception
            ' Callers detect failure by this "Error: " prefix.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    ''' <summary>
    ''' Looks up a key case-insensitively and returns its value, or "" when the key is missing or
    ''' the string is empty.
    ''' </summary>
    Function ObtieneParametro(ByVal strParametro As String) As String
        Dim strCadena As String
        Dim iSignoDeInterrogacion As Integer
        Dim iSignoDeIgual As Integer
        Dim strRetorno As String
        Dim iIgual As Boolean
        strCadena = MyParameters
        iIgual = True
        If MyParameters = "" Then
            Return ""
        Else
            While iIgual
                iSignoDeInterrogacion = strCadena.IndexOf("?")
                iSignoDeIgual = strCadena.IndexOf("=")
                If iSignoDeInterrogacion >= 0 And iSignoDeIgual >= 0 Then
                    ' The key length is taken from the "=" index alone, which matches the key only
                    ' while the remaining text starts with "?". Example: in
                    ' "?Usuario=ana?Estacion=E1", "=" is at 8, so Mid(…, 2, 7) gives "Usuario".
                    strRetorno = Mid(strCadena, iSignoDeInterrogacion + 2, iSignoDeIgual - 1)
                    If UCase(strRetorno) = UCase(strParametro) Then
                        iIgual = False
                        ' On a match, the value starts two characters past the "=". In
                        ' "?Estacion=E1" that is position 11, giving "E1". Anything from the next
                        ' "?" onward is then cut off.
                        iSignoDeInterrogacion = iSignoDeIgual + 2
                        strCadena = Mid(strCadena, iSignoDeInterrogacion)
                        iSignoDeIgual = strCadena.IndexOf("?")
                        If iSignoDeIgual >= 0 Then
                            strCadena = Mid(strCadena, 1, iSignoDeIgual)
                        End If
                    Else
                        ' On a miss, skips past the "=". For example, "?Usuario=ana?Estacion=E1"
                        ' becomes "ana?Estacion=E1".
                        strCadena = Mid(strCadena, iSignoDeIgual + 2)
                        iSignoDeInterrogacion = strCadena.IndexOf("?")
                        iSignoDeIgual = strCadena.IndexOf("=")
                        If iSignoDeInterrogacion >= 0 And iSignoDeIgual >= 0 Then
                            ' Trims back to the next "?", giving "?Estacion=E1", so the next pass
                            ' again starts at "?".
                            strCadena = Mid(strCadena, iSignoDeInterrogacion + 1)
                        Else
                            iIgual = False
                            strCadena = ""
                        End If
                    End If
                Else
                    iIgual = False
                    strCadena = ""
                End If
            End While
            Return strCadena
        End If
    End Function

    ''' <summary>
    ''' Turns Sábado and Domingo into plurals and joins the last item with " y ". For example,
    ''' "Lunes, Martes, Sábado" becomes "Lunes, Martes y Sábados".
    ''' </summary>
    Function AjustarInformacion(ByVal strDato As String) As String
        Dim strUltimaFecha As String = ""
        Dim strRetorno As String
        Dim iPos As Integer = 0

        strRetorno = strDato
        strRetorno = Replace(strRetorno, "Sábado", "Sábados")
        strRetorno = Replace(strRetorno, "Domingo", "Domingos")
        strUltimaFecha = ""
        iPos = strRetorno.LastIndexOf(", ")

        If iPos >= 0 Then
            strUltimaFecha = Mid(strRetorno, iPos + 1)
            strUltimaFecha = Replace(strUltimaFecha, ", ", " y ")
            strRetorno = Mid(strRetorno, 1, iPos) & strUltimaFecha
        End If

        Return strRetorno
    End Function

End Class
