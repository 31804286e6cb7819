' Shows a dialog for setting up a database backup schedule: once a day or on chosen weekdays, at a
' set time, into a destination folder. It can also start a backup at once. On load, `sql` is bound
' to `ConnectionString`, and the first row of the `respaldos` table fills the controls. Saving
' deletes every row of `respaldos`, inserts one new row built from the controls, then runs an
' update that blanks the server name and location. An immediate backup loads script code from
' `formatosdelta` through `scriptsConnectionString` and runs it with `SQLCloudTools`.
' `ConnectionString`, `scriptsConnectionString`, `AppPath`, `Uid` and `Estacion` must be set
' before `Main`, because the load handler and the script runner read them.
Imports System.IO
Imports SQLCloudV24
Imports System.Text
Imports System.Data.SqlClient

Public Class MainClass

    Public Uid As String = ""
    ''' <summary>
    ''' Connection string of the database that holds `formatosdelta`, where `EjecutaNetScript` finds
    ''' script code; it is separate from `ConnectionString`, which holds `respaldos`.
    ''' </summary>
    Public scriptsConnectionString As String
    ''' <summary>
    ''' `gf` runs reads that take a connection string per call, while `sql` is bound once in the
    ''' load handler and then used for the delete, insert and update in `GuardaDatos`.
    ''' </summary>
    Public gf As New GlobalFunctions, sql As New SQLServerTools, tools As New SQLCloudTools
    Public ConnectionString As String
    ''' <summary>
    ''' Parameter string in the form `?name=value?name=value`, read by `ObtieneParametro`.
    ''' </summary>
    Public MyParameters As String = ""
    Public AppPath As String = ""
    Public Usuario As String = ""
    Public Estacion As String = ""
    Public SQLBuilder
    Public Operacion As String = "ALTA"
    Dim strSBSQL As New StringBuilder


    ''' <summary>
    ''' `InitializeComponent` must run before `ShowDialog` so the controls exist, and `CreaRuta`
    ''' runs first so the fallback folder used by the load handler exists.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        CreaRuta()
        Me.ShowDialog()
    End Sub
    Sub CreaRuta()
        If Not Directory.Exists("C:\Respaldos") Then
            Directory.CreateDirectory("C:\Respaldos")
        End If
    End Sub
    ''' <summary>
    ''' Static locals keep the last known size between resize events; zero marks the first call,
    ''' which records the starting size and sets the minimum to 80% of it, e.g. a 1000-pixel-wide
    ''' form gets an 800 minimum.
    ''' </summary>
    Private Sub MainClass_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        'Ajusta el tamaño del formulario
        Static AnchoAnterior As Single
        Static AltoAnterior As Single
        Static AnchoMinimo As Single
        Static AltoMinimo As Single

        ' Initialize the static variables.
        If AnchoAnterior = 0 Then
            AnchoAnterior = Me.Width
            AnchoMinimo = Me.Width * 0.8
        End If
        If AltoAnterior = 0 Then
            ' Storing the height minus 20 makes the first event see a height change, so controls
            ' are scaled once, e.g. height 520 gives 500 here and a 4% vertical growth.
            AltoAnterior = Me.Height - 20
            AltoMinimo = Me.Height * 0.8
        End If

        ' Make sure that the form is not too small.
        If Me.Height < AltoMinimo Then Me.Height = CInt(AltoMinimo)
        If Me.Width < AnchoMinimo Then Me.Width = CInt(AnchoMinimo)

        ' Make sure that the form is not too small.
        If Not Me.WindowState = FormWindowState.Maximized Then
            If Me.Height < AltoMinimo Then Me.Height = AltoMinimo - 100
            If Me.Width < AnchoMinimo Then Me.Width = AnchoMinimo - 100
        End If

        ' Make each control bigger or smaller.
        AjustaControlesForm(Me, AltoAnterior, AnchoAnterior)

        ' Save the form's new size.
        AltoAnterior = Me.Height
        AnchoAnterior = Me.Width

    End Sub
    ''' <summary>
    ''' Scales only the form's direct child controls by the percentage change of each axis since the
    ''' last size. Example: width 800 to 1000 gives `Porc_Anc` 25, so `Left` 40 becomes 50, `Width`
    ''' 200 becomes 250, and a 10-point font becomes 10 + 25·0.8·10/100 = 12.
    ''' </summary>
    Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        ' Make the control bigger or smaller.
        Dim Factor As Single
        Dim Porc_Alt As Double, Porc_Anc As Double

        If Formulario.Height <> AntHeight Or Formulario.Width <> AntWidth Then
            Porc_Alt = (Formulario.Height - AntHeight) * 100 / AntHeight
            Porc_Anc = (Formulario.Width - AntWidth) * 100 / AntWidth

            For Each ctrl As Control In Formulario.Controls
                ctrl.Top = CInt(ctrl.Top + Porc_Alt * ctrl.Top / 100)
                ctrl.Left = CInt(ctrl.Left + Porc_Anc * ctrl.Left / 100)
                ctrl.Width = CInt(ctrl.Width + Porc_Anc * ctrl.Width / 100)
                ctrl.Height = CInt(ctrl.Height + Porc_Alt * ctrl.Height / 100)
                ' Font size follows only the width change, at 80% of its rate, so text grows more
                ' slowly than the controls.
                Factor = CSng(ctrl.Font.Size + Porc_Anc * 0.8 * ctrl.Font.Size / 100)
                ctrl.Font = New Font(ctrl.Font.FontFamily, Factor, ctrl.Font.Style)
            Next ctrl
        End If
    End Sub
    ''' <summary>
    ''' Any first row of `respaldos` supplies the destination folder; with no row or a failed query,
    ''' the folder created by `CreaRuta` is used.
    ''' </summary>
    Private Sub frmRespaldo_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        sql.SetConnection(ConnectionString)

        'Buscar el primer registro que tenga una ubicación local y asignarsela a txtRutaDestino
        Dim dtRespaldo As DataTable = sql.SQLTable("SELECT ubicacionLocal1 FROM respaldos")
        If Not dtRespaldo Is Nothing AndAlso dtRespaldo.Rows.Count > 0 Then
            txtRutaDestino.Text = dtRespaldo.Rows(0)("ubicacionLocal1")
        Else
            txtRutaDestino.Text = "C:\Respaldos"
        End If

        BuscaDatosDelRespaldo()
    End Sub
    ''' <summary>
    ''' Reads the first row through `gf` and only sets controls to checked, relying on the form
    ''' starting with everything unchecked. Any exception goes to the console and leaves the
    ''' remaining controls untouched.
    ''' </summary>
    Sub BuscaDatosDelRespaldo()
        Try
            'Buscar los datos de la tabla de respaldos de sqlcloud y llenar los componentes del formulario
            Dim dtRespaldo As DataTable = gf.SQLTable("SELECT * FROM respaldos ", ConnectionString)

            If dtRespaldo IsNot Nothing Then
                If dtRespaldo.Rows.Count > 0 Then

                    ' `Val` turns empty or non-numeric text into 0, so only a stored 1 selects a
                    ' mode; `unaVez` wins over `losDias` when both are 1.
                    If Val(dtRespaldo.Rows(0)("unaVez").ToString) = 1 Then
                        rdbUnaPorDia.Checked = True
                    ElseIf Val(dtRespaldo.Rows(0)("losDias").ToString) = 1 Then

                        rdbLosDias.Checked = True

                        If Val(dtRespaldo.Rows(0)("lunes").ToString) = 1 Then
                            chkLunes.Checked = True
                        End If

                        If Val(dtRespaldo.Rows(0)("martes").ToString) = 1 Then
                            chkMartes.Checked = True
                        End If

                        If Val(dtRespaldo.Rows(0)("miercoles").ToString) = 1 Then
                            chkMiercoles.Checked = True
                        End If

                        If Val(dtRespaldo.Rows(0)("jueves").ToString) = 1 Then
                            chkJueves.Checked = True
                        End If

                        If Val(dtRespaldo.Rows(0)("viernes").ToString) = 1 Then
                            chkViernes.Checked = True
                        End If

                        If Val(dtRespaldo.Rows(0)("sabado").ToString) = 1 Then
                            chkSabado.Checked = True
                        End If

                        If Val(dtRespaldo.Rows(0)("domingo").ToString) = 1 Then
                            chkDomingo.Checked = True
                        End If

                    End If

                    ' Combines today's date with the stored time, rendered as 12-hour text with
                    ' AM/PM, and parses the result back; the parse follows the current culture's
                    ' date rules.
                    dtpHora.Value = Convert.ToDateTime(Now.ToString("dd-MM-yyyy") & " " & Convert.ToDateTime(dtRespaldo.Rows(0)("horaDelRespaldo").ToString).ToString("hh:mm tt"))
                End If
            End If

            dtRespaldo = Nothing

        Catch ex As Exception
            Console.WriteLine("Error al llenar los datos: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only if `Open` succeeds; `Dispose` in `Finally` releases the connection on both
    ''' paths.
    ''' </summary>
    Function PruebaConexion(ByVal sCadConexion As String) As Boolean
        Dim cn As New SqlClient.SqlConnection(sCadConexion)

        Try
            cn.Open()
            PruebaConexion = True

        Catch x As Exception
            PruebaConexion = False
        Finally
            cn.Dispose()
        End Try

    End Function

    ' ******************************************************************************************************
    'Obtiene un parámetro
    Function ObtieneParametro(ByVal strParametro As String) As String

        Dim strValor As String
        Dim strParametros As String = MyParameters
        Dim iIgual As Integer
        Dim iInterrogacion As Integer
        Dim iInd As Integer
        Dim sContinua As Boolean = True

        iIgual = 0
        iInterrogacion = 0
        iInd = 0

        ' With no parameters at all, no name can match, so the result is empty.
        If MyParameters = "" Then
            Return ""
        End If

        'Explora los parámetros
        Do While sContinua
            iInterrogacion = strParametros.IndexOf("?")
            iIgual = strParametros.IndexOf("=")

            If iInterrogacion >= 0 And iIgual >= 0 Then

                ' `Mid` is 1-based, so this takes the text between the `?` and the `=`; the length
                ' `iIgual - 1` matches the name only while the `?` is at index 0, which the
                ' trimming below keeps true. For `?respaldoManual=Si` it yields `respaldoManual`.
                strValor = Mid(strParametros, iInterrogacion + 2, iIgual - 1)

                ' Names compare case-insensitively. On a match the value starts two characters
                ' past the `=` and is cut before any following `?`, so `?respaldoManual=Si`
                ' returns `Si`.
                If UCase(strValor) = UCase(strParametro) Then
                    sContinua = False
                    iInd = iIgual + 2
                    strParametros = Mid(strParametros, iInd)
                    iIgual = strParametros.IndexOf("?")
                    If iIgual >= 0 Then
                        strParametros = Mid(strParametros, 1, iIgual)
                    End If

                Else

                    ' On a mismatch the text after the `=` is kept and then cut to start at the
                    ' next `?`. For `?a=1?b=2` asking for `b`, this gives `1?b=2` and then `?b=2`,
                    ' which the next pass reads as value `2`.
                    strParametros = Mid(strParametros, iIgual + 2)
                    iInterrogacion = strParametros.IndexOf("?")
                    iIgual = strParametros.IndexOf("=")
                    If iInterrogacion >= 0 And iIgual >= 0 Then
                        strParametros = Mid(strParametros, iInterrogacion + 1)
                    Else
                        ' No further `name=value` pair remains, so the search ends with an empty
                        ' result.
                        sContinua = False
                        strParametros = ""
                    End If

                End If

            Else
                sContinua = False
                strParametros = ""
            End If
        Loop

        Return strParametros

    End Function
    ' ******************************************************************************************************
    Private Sub rdbUnaPorDia_CheckedChanged(sender As Object, e As EventArgs) Handles rdbUnaPorDia.CheckedChanged
        ActivaChecks(False)
    End Sub
    ''' <summary>
    ''' Only enables or disables the weekday boxes and keeps their checked state; `GuardaDatos`
    ''' ignores them unless `rdbLosDias` is checked.
    ''' </summary>
    Sub ActivaChecks(ByVal Valor As Boolean)
        chkLunes.Enabled = Valor
        chkMartes.Enabled = Valor
        chkMiercoles.Enabled = Valor
        chkJueves.Enabled = Valor
        chkViernes.Enabled = Valor
        chkSabado.Enabled = Valor
        chkDomingo.Enabled = Valor
    End Sub
    Private Sub rdbLosDias_CheckedChanged(sender As Object, e As EventArgs) Handles rdbLosDias.CheckedChanged
        ActivaChecks(True)
    End Sub
    ''' <summary>
    ''' Fails only when called with True, weekday mode is selected and no day is checked. Every
    ''' other case passes, including neither radio button being checked.
    ''' </summary>
    Function ValidaDatos(Optional bRevisionAntesDelRespaldo As Boolean = False) As Boolean
        'Validar que el usuario si le asigne fechas de respaldo, de lo contrario, no se hará nunca el respaldo

        If bRevisionAntesDelRespaldo Then

            If rdbLosDias.Checked Then
                If Not chkLunes.Checked And Not chkMartes.Checked And Not chkMiercoles.Checked And Not chkJueves.Checked And Not chkViernes.Checked And Not chkSabado.Checked And Not chkDomingo.Checked Then
                    MsgBox("Debe indicar por lo menos un día en el que se realizará el respaldo de la base de datos")
                    chkLunes.Focus()
                    Return False
                End If
            End If
        End If

        Return True
    End Function
    Private Sub btnSeleccionarRuta_Click(sender As Object, e As EventArgs) Handles btnSeleccionarRuta.Click
        Dim folderDialog As New FolderBrowserDialog()

        ' Configurar el título de la ventana de diálogo
        folderDialog.Description = "Seleccione la carpeta de destino para el respaldo"

        ' Establecer la carpeta raíz predeterminada
        folderDialog.RootFolder = Environment.SpecialFolder.MyComputer

        ' Permitir seleccionar una carpeta existente o crear una nueva carpeta
        folderDialog.ShowNewFolderButton = True

        ' Mostrar la ventana de diálogo
        If folderDialog.ShowDialog() = DialogResult.OK Then
            ' Obtener la ruta completa de la carpeta seleccionada
            Dim selectedFolderPath As String = folderDialog.SelectedPath

            ' Mostrar la ruta completa en el cuadro de texto (txtRutaDestino)
            txtRutaDestino.Text = selectedFolderPath
        End If
    End Sub
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        GuardaDatos(True)

    End Sub


    ''' <summary>
    ''' Flags are stored as 0/1 integers, and only one of `unaVez` and `losDias` can be 1. The
    ''' delete before the insert keeps a single row in `respaldos`.
    ''' </summary>
    Sub GuardaDatos(Optional bCerrar As Boolean = False)

        'Valida que sí se esté definiendo una fecha de respaldo para evitar que el usuario ponga respaldos
        If Not ValidaDatos(True) Then 'Si no se validó entonces no respaldar
            Return
        End If

        Dim uaDeAlta As Integer = 0
        Dim losDias As Integer = 0
        Dim lunes As Integer = 0
        Dim martes As Integer = 0
        Dim miercoles As Integer = 0
        Dim jueves As Integer = 0
        Dim viernes As Integer = 0
        Dim sabado As Integer = 0
        Dim domingo As Integer = 0
        Dim Hora As String = ""
        Dim sErr As String = ""

        If rdbUnaPorDia.Checked Then
            uaDeAlta = 1
        ElseIf rdbLosDias.Checked Then
            losDias = 1

            If chkLunes.Checked Then
                lunes = 1
            End If
            If chkMartes.Checked Then
                martes = 1
            End If
            If chkMiercoles.Checked Then
                miercoles = 1
            End If
            If chkJueves.Checked Then
                jueves = 1
            End If
            If chkViernes.Checked Then
                viernes = 1
            End If
            If chkSabado.Checked Then
                sabado = 1
            End If
            If chkDomingo.Checked Then
                domingo = 1
            End If

        End If
        ' The delete runs immediately through `SQLExec`, separately from the insert built below,
        ' which runs only at `Exec`.
        sql.SQLExec("delete from respaldos")
        sql.Reset()
        sql.CreateInsert("respaldos")
        sql.AddField("estacion", "")
        sql.AddField("ubicacionLocal1", txtRutaDestino.Text)
        sql.AddField("ubicacionLocal2", "")
        sql.AddField("unaVez", uaDeAlta)
        sql.AddField("cada", 0)
        sql.AddField("unaCada", 0)
        sql.AddField("unaCadaTiempo", 0)
        sql.AddField("losDias", losDias)
        sql.AddField("lunes", lunes)
        sql.AddField("martes", martes)
        sql.AddField("miercoles", miercoles)
        sql.AddField("jueves", jueves)
        sql.AddField("viernes", viernes)
        sql.AddField("sabado", sabado)
        sql.AddField("domingo", domingo)
        sql.AddField("enFechas", 0)
        ' Stored as 24-hour text with seconds forced to zero, e.g. 2:30 PM becomes `14:30:00`;
        ' `BuscaDatosDelRespaldo` parses it back.
        sql.AddField("horaDelRespaldo", dtpHora.Value.ToString("HH:mm:00"))

        sErr = sql.Exec()

        ' `Exec` reports success with the exact text `Ok.`; any other text is treated as failure
        ' and the form stays open.
        If sErr <> "Ok." Then
            MsgBox("No se pudo guardar la información, inténtelo nuevamente")
            Exit Sub
        End If

        'Actualizar la ruta del servidor porque al crearse el respaldo se guarda aquí inclusive cuando sea local
        sql.Reset()
        sql.CreateUpdate("respaldos", "")
        sql.AddField("nombre", "")
        sql.AddField("ubicacionEnElServidor", "")
        sErr = sql.Exec()

        If sErr <> "Ok." Then
            MsgBox("No se pudo guardar la información, inténtelo nuevamente")
            Exit Sub
        End If


        ' The form closes only after both statements report `Ok.`, so a failure leaves the user's
        ' input on screen for another try.
        If bCerrar Then
            Me.Close()
            Exit Sub
        End If

    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Ejecutarinmediato()
    End Sub

    ''' <summary>
    ''' The `?respaldoManual=Si` parameter uses the `?name=value` layout that `ObtieneParametro`
    ''' parses.
    ''' </summary>
    Sub Ejecutarinmediato()
        ' Guardar la nueva tarea
        Dim sRes As String = EjecutaNetScript("respaldoaut", "", Uid, Estacion, True, "?respaldoManual=Si")
        ' Only failures caught in `EjecutaNetScript` carry the `Error: ` prefix; an empty result
        ' for a missing script shows no message.
        If sRes IsNot Nothing AndAlso sRes.StartsWith("Error: ") Then
            MsgBox(sRes)
        End If

    End Sub
    ''' <summary>
    ''' The `Uid`, `Estacion` and `MyParameters` parameters hide the fields of the same names inside
    ''' this function.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, _
                                    ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Dim dtFormato As DataTable
        Try
            Dim cloudTools As New SQLCloudTools

            ' Single quotes in the name are doubled so that the name stays inside the SQL string
            ' literal.
            dtFormato = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            ' Returns an empty string when no script is stored under that name or the query
            ' returns no table.
            If dtFormato Is Nothing OrElse dtFormato.Rows.Count = 0 Then
                Return ""
            End If

            ' The stored references have `{app}` replaced with `AppPath` and are appended after
            ' any caller-supplied references with a `;` separator.
            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(dtFormato.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dtFormato.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If

            ' The text returned by `RunAssembly` only goes to the console; the caller's result
            ' comes from `getReturnValue` afterwards.
            Console.WriteLine(cloudTools.RunAssembly(dtFormato.Rows(0)("codigo").ToString, Procedimiento, CDate(dtFormato.Rows(0)("usufecha").ToString), Referencias, _
                          Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            EjecutaNetScript = cloudTools.getReturnValue()
        Catch ex As Exception
            ' Every exception, including a failed `CDate` on `usufecha`, becomes a string with the
            ' `Error: ` prefix instead of propagating.
            EjecutaNetScript = "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

End Class
