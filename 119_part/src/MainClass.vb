' Runs a dialog that creates or edits one option of a user's bar, stored in the opcionesBarra
' table, and reports the outcome through ReturnValue. Parameters arrive as a "?Name=Value" string
' in MyParameters and are read once on first activation; they decide whether the form starts in
' "ALTA" (insert) or "MODIFICACION" (update) mode. Each lookup box opens a "BUSQUEDA" script
' through EjecutaNetScript, and leaving a box reloads its description, so sOperacion, idOpcion and
' sTipoObjeto can change while the user types. btnAceptar checks everything through Valida, then
' builds an INSERT or UPDATE with SQLBuilder and closes the form.
Imports SQLCloudV24

Public Class MainClass

    ' -=( Variables globales )=- ++++++++++++++++++++++++++++++++++++++++++++
    Public gf As New GlobalFunctions  'funciones generales
    ''' <summary>
    ''' Scripts and object catalogs (formatosdelta, formasdelta) are read through this connection.
    ''' EjecutaNetScript and LlenaDatosDeObjeto use it.
    ''' </summary>
    Public scriptsConnectionString As String  'conexion a la base de datos de scripts
    ''' <summary>
    ''' Bars and options (barras, opcionesBarra) are read and written through this connection. It is
    ''' also handed to every script that runs.
    ''' </summary>
    Public ConnectionString As String  'conexion a la base de datos del sistema
    ''' <summary>
    ''' Holds a string such as "?Usuario=X?Estacion=Y?Barra=Z", which ObtieneParametro parses. Left
    ''' empty, every parameter reads as "".
    ''' </summary>
    Public MyParameters As String = "" 'parametros que se pueden enviar desde el menu dinamico
    Public AppPath As String = ""
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    ' -=( Estas 3 variables deberán utilizarse en todos los scripts )=- ++++++
    Public sUsuario As String = ""  'usuario del sistema que ejecutó el programa
    ''' <summary>
    ''' Passed as the station argument to each EjecutaNetScript call.
    ''' </summary>
    Public sEstacion As String = "" 'estacion que abrio el programa
    ''' <summary>
    ''' Starts as "ALTA" or "MODIFICACION" from the parameters. LlenaDatosDeOpcion(barra, opcion)
    ''' overwrites it when the typed option does or does not already exist.
    ''' </summary>
    Public sOperacion As String = "" 'codigo del programa o función abierta, para identificar el origen del script 
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    ' -=( Variables personales dle form )=- ++++++++++++++++++++++++++++++++++
    Public sUsuarioBarra As String = ""
    ''' <summary>
    ''' Holds the bar key passed in. In ALTA mode it locks txtBarra so the new option lands in that
    ''' bar.
    ''' </summary>
    Public sBarra As String = ""
    ''' <summary>
    ''' Holds the id of the option to edit in MODIFICACION mode. Set from the row when an existing
    ''' option is found by name, and cleared when none is found.
    ''' </summary>
    Public idOpcion As String = ""
    Public strSQL As String = ""
    Public sValue As String = ""
    ''' <summary>
    ''' Declared without a type, so its Reset/CreateInsert/CreateUpdate/AddField/CreateQuery/SQL
    ''' members are bound at run time. It must be assigned before btnAceptar is clicked.
    ''' </summary>
    Public SQLBuilder  'objeto SQLBuilder para armar la instrucción de guardado
    ''' <summary>
    ''' Stays "CANCELAR" unless a save succeeds, which sets "REFRESH" before closing.
    ''' </summary>
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Makes sure the parameter reading in the Activated handler runs on the first activation only
    ''' and not each time the form regains focus.
    ''' </summary>
    Public bCargaInicial As Boolean = True
    ''' <summary>
    ''' Records the object type last loaded or accepted. txtTipoObjeto_Leave compares against it to
    ''' decide whether the chosen object must be cleared.
    ''' </summary>
    Public sTipoObjeto As String = ""
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------
    Public Sub Main()

        InitializeComponent()

        ' Modal show: Main does not return until the form closes, so ReturnValue is final when it
        ' does.
        ShowDialog()

    End Sub
    '--------------------------------------------------------------------------------------------------

    Private Sub frmOpcionBarra_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Activated fires again whenever the dialog regains focus. The flag keeps this setup, and
        ' the LlenaDatosDeOpcion load, from running more than once.
        If bCargaInicial Then
            bCargaInicial = False
            ' Set first so that closing with Salir or the window box reports a cancel.
            ReturnValue = "CANCELAR"


            ' -=( Obtener datos de los parámetros del SQLCloud )=- +++++++++++++++++
            sUsuario = ObtieneParametro("Usuario")  'usuario del sistema que ejecutó el programa
            sEstacion = ObtieneParametro("Estacion")  'estacion que abrio el programa
            sOperacion = ObtieneParametro("Operacion")  'operacion que abrio el programa

            ' -=( Obtener parámetros personales de la forma-script )=- +++++++++++++++++++++
            sUsuarioBarra = ObtieneParametro("UsuBarra")
            sBarra = ObtieneParametro("Barra")
            idOpcion = ObtieneParametro("idOpcion")

            ' -=( Permisos según tipo de operación )=- +++++++++++++++++++++++++++++++++++++++++++++++++++
            If sOperacion = "ALTA" Then
                ' With a bar given, only the option fields stay editable and focus goes straight
                ' to the option name.
                If sBarra <> "" Then ' Si existe una barra entonces solo se ingresará una opción al final
                    btnBuscarBarra.Enabled = False
                    txtBarra.Text = sBarra
                    txtBarra.ReadOnly = True
                    txtOpcion.Focus()
                End If
                ' New options are typed, not chosen from existing ones. txtOpcion_KeyDown also
                ' skips its lookup in ALTA mode.
                btnBuscarOpcion.Enabled = False
            ElseIf sOperacion = "MODIFICACION" Then
                ' An id loads the whole record by key. Locking the option name keeps it from
                ' drifting from the row that the UPDATE will target by opcion and usuario.
                If idOpcion <> "" Then
                    txtOpcion.Enabled = False
                    btnBuscarOpcion.Enabled = False
                    LlenaDatosDeOpcion(idOpcion)
                End If
            End If
            ' -----------------------------------------------------------------------------
        End If
    End Sub

    ''' <summary>
    ''' Each search button fakes a Down key on its text box so the text box's lookup code is reused.
    ''' The handlers never read sender.
    ''' </summary>
    private sub btnBuscarBarra_Click(sender As Object, e As EventArgs) Handles btnBuscarBarra.Click
        Dim eKD As new KeyEventArgs(Keys.Down)
        txtBarra_KeyDown(Sender, eKD)
    End Sub

    private sub btnBuscarOpcion_Click(sender As Object, e As EventArgs) Handles btnBuscarOpcion.Click
        Dim eKD As new KeyEventArgs(Keys.Down)
        txtOpcion_KeyDown(Sender, eKD)
    End Sub

    private sub btnBuscarTipo_Click(sender As Object, e As EventArgs) Handles btnBuscarTipo.Click
        Dim eKD As new KeyEventArgs(Keys.Down)
        txtTipoObjeto_KeyDown(Sender, eKD)
    End Sub

    private sub btnBuscarObjeto_Click(sender As Object, e As EventArgs) Handles btnBuscarObjeto.Click
        Dim eKD As new KeyEventArgs(Keys.Down)
        txtObjeto_KeyDown(Sender, eKD)
    End Sub

    private Sub btnImagen_Click(sender As Object, e As EventArgs) Handles btnImagen.Click
        ' Images must live in AppPath\interface\imagenes. Only the bare file name is stored, and
        ' readers rebuild the path from this same folder.
        Dim sRuta As String = System.IO.Path.Combine(AppPath, "interface", "imagenes")
        OpenFileDialog1.InitialDirectory = sRuta
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "Image Files (*.bmp, *.jpg, *.png, *.gif)|*.bmp;*.jpg;*.png;*.gif"
        OpenFileDialog1.ShowDialog()

        If OpenFileDialog1.FileName.Trim.Length > 0 Then 
            ' Compares the chosen directory with sRuta as exact strings, so a file picked from a
            ' subfolder or a differently written path is refused.
            If Trim(System.IO.Path.GetDirectoryName(OpenFileDialog1.FileName) ) <> sRuta Then
                EjecutaNetScript("MENSAJE","", sUsuario, sEstacion, True, "?Mensaje=Debe indicar el directorio correcto", Nothing)
                txtImagen.Text = ""
                ptbImagen.ImageLocation = Nothing
            Else
                ' Dir on a full path returns only the file name, e.g.
                ' "C:\App\interface\imagenes\casa.png" gives "casa.png".
                txtImagen.Text = Dir(OpenFileDialog1.FileName)
                ptbImagen.ImageLocation = System.IO.Path.Combine(sRuta, txtImagen.Text.Trim)
                chkActiva.Focus()
            End If
        End If
    End Sub


    private sub txtBarra_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBarra.KeyDown
        ' Enter skips the option box when it is disabled (MODIFICACION) and moves on to the
        ' description.
        If e.KeyCode = Keys.Enter Then
            If txtOpcion.Enabled Then
                txtOpcion.Focus()
            Else
                txtDescripcionOpcion.Focus()
            End If
        End If
        ' A bar given by the caller stays locked: no lookup replaces it.
        If txtBarra.ReadOnly Then Exit Sub

        Select Case e.KeyData
            Case Keys.Down
                ' Spaces become % wildcards, so typing "ven dia" matches barra or descripcion LIKE
                ' '%ven%dia%'. Results come in the bar's stored order.
                strSQL = "SELECT Barra, Descripcion FROM barras WHERE usuario = '" & SqlTexto(sUsuarioBarra) & "' AND (barra LIKE '%" & SqlTexto(Replace(txtBarra.Text.Trim, " ", "%")) & "%' OR descripcion LIKE '%" & SqlTexto(Replace(txtBarra.Text.Trim, " ", "%")) & "%') ORDER BY orden"
                ' BUSQUEDA reads its settings from a "?Key=Value" string, so the SQL sits between
                ' "?ConsultaSQL=" and the next "?". It returns the chosen first column, "" if
                ' cancelled, or text containing "Error:".
                sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" & strSQL & "?Titulo=Búsqueda de barras?Ancho=500", Nothing)
                If sValue.IndexOf("Error:") >= 0 Then
                    'Ocurrió un error pero es un error con formato
                    txtBarra.text = ""
                Else
                    If sValue.Trim <> "" Then
                        txtBarra.text = sValue
                        ' Reloads the description right away so Valida can see whether the bar
                        ' exists.
                        LlenaDatosDeBarra(Trim(txtBarra.text))
                        txtOpcion.Focus()
                    End If
                End If
        End Select
    End Sub

    private sub txtOpcion_KeyDown(sender As Object, e As KeyEventArgs) Handles txtOpcion.KeyDown
        If e.KeyCode = Keys.Enter Then txtDescripcionOpcion.Focus()
        ' In ALTA mode Enter still moves focus, but Down opens no lookup because the option name
        ' is new.
        If sOperacion = "ALTA" Then Exit sub

        Select Case e.KeyData
            Case Keys.Down
                ' Searches only the options of the bar currently in txtBarra. An empty bar leaves
                ' the barra = '' condition in the query.
                strSQL = "SELECT Opcion, Descripcion FROM opcionesBarra WHERE usuario = '" & SqlTexto(sUsuarioBarra) & "' AND barra = '" & SqlTexto(txtBarra.Text.Trim) & "' AND (opcion LIKE '%" & SqlTexto(Replace(txtOpcion.Text.Trim, " ", "%")) & "%' OR descripcion LIKE '%" & SqlTexto(Replace(txtOpcion.Text.Trim, " ", "%")) & "%') ORDER BY orden"
                sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" & strSQL & "?Titulo=Búsqueda de opciones?Ancho=500", Nothing)
                If sValue.IndexOf("Error:") >= 0 Then
                    'Ocurrió un error pero es un error con formato
                    txtOpcion.text = ""

                Else

                    If sValue.Trim <> "" Then
                        txtOpcion.text = sValue

                        ' Uses the two-argument overload, which switches the form to MODIFICACION
                        ' when the chosen option exists.
                        LlenaDatosDeOpcion(txtBarra.Text.Trim, txtOpcion.Text.Trim)
                        txtDescripcionOpcion.Focus()
                    End If
                End If
        End Select
    End Sub

    private sub txtDescripcionOpcion_KeyDown(sender As Object, e As KeyEventArgs) Handles txtDescripcionOpcion.KeyDown
        If e.KeyCode = Keys.Enter Then btnImagen.Focus()
    End sub

    private sub txtImagen_KeyDown(sender As Object, e As KeyEventArgs) Handles txtImagen.KeyDown
        If e.KeyCode = Keys.Enter Then chkActiva.Focus()
    End Sub

    private sub txtTipoObjeto_KeyDown(sender As Object, e As KeyEventArgs) Handles txtTipoObjeto.KeyDown
        Select case e.KeyData
            case keys.Return
                txtObjeto.FocUs()

            case Keys.Down
                ' The type list is the distinct non-empty formatosdelta types other than
                ' 'Formato', plus the fixed types 'Sistema' and 'Forma'. Both this query and the
                ' Conexion=SCRIPT lookup run on the scripts database.
                strSQL = "SELECT Tipo FROM (SELECT Tipo FROM formatosdelta WHERE tipo <> 'Formato' AND tipo <> '' GROUP BY tipo UNION ALL SELECT 'Sistema' AS 'Tipo' UNION ALL SELECT 'Forma' AS 'Tipo') tipoObjeto WHERE tipo LIKE '%" & SqlTexto(Replace(txtTipoObjeto.Text.Trim, " ", "%")) & "%'"
                sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" & strSQL & "?Titulo=Búsqueda de tipos?Ancho=500?Conexion=SCRIPT", Nothing)
                If sValue.IndexOf("Error:") >= 0 Then
                    'Ocurrió un error pero es un error con formato
                    txtTipoObjeto.text = ""
                Else
                    If sValue.Trim <> "" Then
                        txtTipoObjeto.text = sValue
                        ' The modal checkbox only matters for forms, so it is shown for "Forma"
                        ' and hidden for every other type.
                        If txtTipoObjeto.Text.Trim = "Forma" Then
                            chkModal.vISible = True
                        Else
                            chkModal.vISible = False
                        End If
                        txtObjeto.FocUs()
                    End If
                End If
        End Select
    End Sub

    private sub txtObjeto_KeyDown(sender As Object, e As KeyEventArgs) Handles txtObjeto.KeyDown
        ' The SQL is built before the key is checked. For an unrecognised type the handler leaves
        ' early, so even Enter then does not move focus to Aceptar.
        If txtTipoObjeto.Text.Trim = "ReportesMRT" or txtTipoObjeto.Text.Trim = "Graficos" or txtTipoObjeto.Text.Trim = "Programa .NET" or txtTipoObjeto.Text.Trim = "Programa" or txtTipoObjeto.Text.Trim = "Reporte" Then
            strSQL = "SELECT Formato, descrip As 'Descripción' FROM formatosDelta WHERE (formato LIKE '%" & SqlTexto(Replace(txtObjeto.Text.Trim, " ", "%")) & "%' OR descrip LIKE '%" & SqlTexto(Replace(txtObjeto.Text.Trim, " ", "%")) & "%') AND tipo = '" & SqlTexto(txtTipoObjeto.Text.Trim) & "' ORDER BY formato"
        ElseIf txtTipoObjeto.Text.Trim = "Sistema" Then
            ' 'Sistema' objects come from four fixed rows built inside the query rather than from
            ' a table. LlenaDatosDeObjeto repeats the same list.
            strSQL = "SELECT Formato, Descripción FROM (SELECT 'InventarioFisico' AS Formato, 'Ventana de inventario físico' AS Descripción UNION ALL SELECT 'activaSeriesSalida' AS Formato, 'Ventana de series' AS Descripción UNION ALL SELECT 'activaFormaDeLotes' AS Formato, 'Ventana de lotes' AS Descripción UNION ALL SELECT 'formatos' AS Formato, 'Ventana de formatos del sistema' AS Descripción) sistema WHERE formato LIKE '%" & SqlTexto(Replace(txtObjeto.Text.Trim, " ", "%")) & "%' OR Descripción LIKE '%" & SqlTexto(Replace(txtObjeto.Text.Trim, " ", "%")) & "%'"
        ElseIf txtTipoObjeto.Text.Trim = "Forma" Then
            strSQL = "SELECT forma AS Formato, descrip AS 'Descripción' FROM formasdelta WHERE (forma LIKE '%" & SqlTexto(Replace(txtObjeto.Text.Trim, " ", "%")) & "%' OR descrip LIKE '%" & SqlTexto(Replace(txtObjeto.Text.Trim, " ", "%")) & "%') ORDER BY forma"
        Else 
            Exit sub
        End If

        Select case e.KeyData
            case keys.Return
                btnAceptar.FocUs()

            case Keys.Down
                ' Down runs the query built above. Other keys only reach the Return case or do
                ' nothing.
                sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" & strSQL & "?Titulo=Búsqueda de objetos?Ancho=500?Conexion=SCRIPT", Nothing)
                If sValue.IndexOf("Error:") >= 0 Then
                    'Ocurrió un error pero es un error con formato
                    txtObjeto.text = ""
                Else

                    If sValue.Trim <> "" Then
                        txtObjeto.text = sValue

                        ' Fills txtDescripcionObjeto, which Valida checks for the not-found text.
                        LlenaDatosDeObjeto(txtTipoObjeto.Text.Trim, txtObjeto.Text.Trim)
                    End If
                End If

        End Select
    End sub


    private sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Valida stops the save and moves focus to the first field in error.
        If Not Valida() Then Exit sub

        With SQLBuilder
            ' Reset clears fields left in the builder by an earlier attempt.
            .Reset()
            Dim intOrdenNva As integer
            If sOperacion = "ALTA" Then
                ' The new option goes to the end of its bar: max(ordenTemporal) + 1 within the
                ' same owner and bar.
                intOrdenNva = CualOpcionDeBarraSigue()

                .CreateInsert("opcionesBarra")

                ' las opciones de orden se ordenan dentro de cada barra
                .AddField("opcion", Trim(txtOpcion.Text))
                .AddField("usuario", sUsuarioBarra)
                ' orden and ordenTemporal start out equal, and the Temporal columns are what
                ' CualOpcionDeBarraSigue reads.
                .AddField("orden", intOrdenNva)
                .AddField("ordenTemporal", intOrdenNva)
            Else
                ' Updates are keyed by option name and owner, not by bar or id. The barra field
                ' written below can therefore move an option to another bar.
                .CreateUpdate("opcionesBarra", "opcion = '" & SqlTexto(Trim(txtOpcion.Text)) & "' AND usuario = '" & SqlTexto(sUsuarioBarra) & "'")
            End If

            .AddField("descripcion", Trim(txtDescripcionOpcion.Text))
            .AddField("barra", Trim(txtBarra.Text))
            ' barraTemporal is kept in step with barra on both insert and update, because the
            ' next-order lookup filters on it.
            .AddField("barraTemporal", Trim(txtBarra.Text))
            If chkActiva.Checked Then
                .AddField("activa", 1)
            Else
                .AddField("activa", 0)
            End If
            .AddField("imagen", Trim(txtImagen.Text))

            .AddField("tipoDeObjeto", Trim(txtTipoObjeto.Text))
            ' Modal is forced to 0 for every type except "Forma", even if the hidden checkbox is
            ' still checked.
            If txtTipoObjeto.Text.Trim = "Forma" Then
                If chkModal.Checked Then
                    .AddField("modal", 1)
                Else
                    .AddField("modal", 0)
                End If
            Else
                .AddField("modal", 0)
            End If
            .AddField("objetoAEjecutar", Trim(txtObjeto.Text))

            .AddField("usuUsuario", sUsuario)
            ' Stamps the change as text, e.g. "20240105" for the date and "14:07:33" for the time.
            .AddField("usuFecha", Now.ToString("yyyyMMdd"))
            .AddField("usuHora", Now.ToString("HH:mm:ss"))

            .CreateQuery()

            ' Runs synchronously. If ExecSQL throws, ReturnValue stays "CANCELAR" and the form
            ' stays open.
            gf.ExecSQL(.SQL, ConnectionString)
            ReturnValue = "REFRESH"
            Me.Close()
        End With
    End sub


    ' ------

    Function Valida() As Boolean
        ' Checks run in field order and stop at the first failure, so only one message shows per
        ' click.
        If txtBarra.Text.Trim = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe capturar la clave de la barra?Imagen=1?Titulo=Configuración de opciones de barra", Nothing)
            txtBarra.Focus()
            Return False
        ElseIf txtDescripcionBarra.Text = "BARRA NO LOCALIZADA" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=La barra indicada no existe?Imagen=1?Titulo=Configuración de opciones de barra", Nothing)
            txtBarra.Focus()
            Return False
        ElseIf txtOpcion.Text.Trim = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe capturar el nombre de la opción a crear?Imagen=1?Titulo=Configuración de opciones de barra", Nothing)
            txtOpcion.Focus()
            Return False
        ElseIf txtDescripcionOpcion.Text.Trim = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe capturar la descripción de la opción a crear?Imagen=1?Titulo=Configuración de opciones de barra", Nothing)
            txtDescripcionOpcion.Focus()
            Return False
        ElseIf txtTipoObjeto.Text.Trim <> "ReportesMRT" And txtTipoObjeto.Text.Trim <> "Graficos" And txtTipoObjeto.Text.Trim <> "Programa .NET" And txtTipoObjeto.Text.Trim <> "Programa" And txtTipoObjeto.Text.Trim <> "Reporte" And txtTipoObjeto.Text.Trim <> "Sistema" And txtTipoObjeto.Text.Trim <> "Forma" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El tipo de objeto a ejecutar no es válido?Imagen=1?Titulo=Configuración de opciones de barra", Nothing)
            txtTipoObjeto.Focus()
            Return False
        ElseIf txtObjeto.Text.Trim = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe seleccionar el objeto a ejecutar?Imagen=1?Titulo=Configuración de opciones de barra", Nothing)
            txtObjeto.Focus()
            Return False
        ElseIf txtDescripcionObjeto.Text = "OBJETO NO LOCALIZADO" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El objeto a ejecutar no existe?Imagen=1?Titulo=Configuración de opciones de barra", Nothing)
            txtObjeto.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Gives the next ordenTemporal for the current owner and bar. If the largest existing value is
    ''' 4 the result is 5, and a bar with no options gets 1 through ISNULL(..., 0) + 1.
    ''' </summary>
    Private Function CualOpcionDeBarraSigue() As Integer
        Dim dtInfo As DataTable
        Dim intRegresa As Integer = 0

        dtInfo = gf.SQLTable("SELECT ISNULL(MAX(ordenTemporal), 0) AS 'maximo' FROM opcionesBarra WHERE usuario = '" & SqlTexto(sUsuarioBarra) & "' AND barraTemporal = '" & SqlTexto(txtBarra.Text.Trim) & "'", ConnectionString)

        ' A failed or empty query also yields 1, so the insert still gets an order.
        If dtInfo Is Nothing OrElse dtInfo.Rows.Count = 0 Then
            intRegresa = 1
        Else
            intRegresa = Convert.ToInt32(dtInfo.Rows(0)("maximo").ToString) + 1
        End If

        dtInfo = Nothing

        Return intRegresa
    End Function

    private sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Leaving with an empty box skips the lookup, so the description keeps its last value.
    ''' </summary>
    private sub txtBarra_Leave(sender As Object, e As EventArgs) Handles txtBarra.Leave
        If txtBarra.text.Trim <> "" Then
            LlenaDatosDeBarra(txtBarra.text.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Runs on every leave, even in ALTA mode. Typing the name of an existing option therefore
    ''' loads it and flips the form to MODIFICACION.
    ''' </summary>
    private sub txtOpcion_Leave(sender As Object, e As EventArgs) Handles txtOpcion.Leave
        LlenaDatosDeOpcion(txtBarra.Text.Trim, txtOpcion.Text.Trim)
    End Sub

    private sub txtTipoObjeto_Leave(sender As Object, e As EventArgs) Handles txtTipoObjeto.Leave
        If txtTipoObjeto.Text.Trim = "Forma" Then
            chkModal.vISible = True
        Else
            chkModal.vISible = False
        End If
        ' The chosen object belongs to a type, so switching types clears it. Re-leaving with the
        ' same type keeps it.
        If sTipoObjeto <> txtTipoObjeto.Text.Trim Then
            txtObjeto.text = ""
            txtDescripcionObjeto.text = ""
            sTipoObjeto = txtTipoObjeto.Text.Trim
        End If
    End sub

    private sub txtObjeto_Leave(sender As Object, e As EventArgs) Handles txtObjeto.Leave
        If txtObjeto.text.Trim <> "" Then
            LlenaDatosDeObjeto(txtTipoObjeto.Text.Trim, txtObjeto.Text.Trim)
        End If
    End sub

    Private sub LlenaDatosDeBarra(strBarra As String)
        Dim dtInfo As DataTable

        ' A bar exists only within the owner in sUsuarioBarra, so the same key under another owner
        ' reads as missing.
        dtInfo = gf.SQLTable("SELECT descripcion FROM barras WHERE usuario = '" & SqlTexto(sUsuarioBarra) & "' AND barra = '" & SqlTexto(strBarra) & "'", ConnectionString)

        If dtInfo Is Nothing OrElse dtInfo.Rows.Count = 0 Then
            ' Valida looks for this exact text to reject a bar that does not exist.
            txtDescripcionBarra.Text = "BARRA NO LOCALIZADA"
        Else
            txtDescripcionBarra.Text = dtInfo.Rows(0)("descripcion").ToString
        End If
        dtInfo = Nothing
    End Sub

    ''' <summary>
    ''' Loads by id for the MODIFICACION start. Unlike the name-based overload it never changes
    ''' sOperacion or the locked fields.
    ''' </summary>
    Private Sub LlenaDatosDeOpcion(sIdOpcion As String)
        Dim dtInfo As DataTable

        If sOperacion = "ALTA" Then Exit Sub

        ' Val reads the leading number and CLng makes it whole, so "12" gives id = 12, "12abc"
        ' gives 12, and "" gives 0. The id is never quoted into the SQL as text.
        dtInfo = gf.SQLTable("SELECT barra, opcion, descripcion, activa, imagen, tipoDeObjeto, objetoAEjecutar, modal FROM opcionesBarra WHERE id = " & CStr(CLng(Val(sIdOpcion))), ConnectionString)

        If dtInfo Is Nothing OrElse dtInfo.Rows.Count = 0 Then
            txtDescripcionOpcion.Text = "OPCION NO LOCALIZADA"
            ' An empty type marker means the next leave of txtTipoObjeto clears the object box.
            sTipoObjeto = ""
        Else
            txtBarra.Text = dtInfo.Rows(0)("barra").ToString
            ' Refreshes the bar description so Valida does not reject a stale or empty one.
            LlenaDatosDeBarra(txtBarra.Text.Trim)
            txtOpcion.text = dtInfo.Rows(0)("opcion").ToString

            txtDescripcionOpcion.Text = dtInfo.Rows(0)("descripcion").ToString
            txtImagen.Text = dtInfo.Rows(0)("imagen").ToString
            If txtImagen.Text.Trim <> "" Then
                Dim sRutaImg As String = System.IO.Path.Combine(AppPath, "interface", "imagenes", txtImagen.Text.Trim)
                ' The picture is set only when the file exists. Otherwise the previous
                ' ImageLocation is left as it was.
                If System.IO.File.Exists(sRutaImg) Then ptbImagen.ImageLocation = sRutaImg
            End If
            If dtInfo.Rows(0)("activa").ToString <> "1" Then
                chkActiva.Checked = False
            Else
                chkActiva.Checked = True
            End If

            txtTipoObjeto.Text = dtInfo.Rows(0)("tipoDeObjeto").ToString
            ' Recording the loaded type stops txtTipoObjeto_Leave from clearing the object loaded
            ' just below.
            sTipoObjeto = txtTipoObjeto.Text.Trim
            If txtTipoObjeto.Text.Trim = "Forma" Then
                If dtInfo.Rows(0)("modal").ToString <> "1" Then
                    chkModal.Checked = False
                Else
                    chkModal.Checked = True
                End If
                chkModal.vISible = True
            Else
                chkModal.vISible = False
            End If

            txtObjeto.text = dtInfo.Rows(0)("objetoAEjecutar").ToString
            LlenaDatosDeObjeto(txtTipoObjeto.Text.Trim, txtObjeto.Text.Trim)
        End If
        dtInfo = Nothing
    End Sub

    ''' <summary>
    ''' Looks the option up by name, as typed or picked, and sets the mode from the result. A match
    ''' turns the form into an edit of that row, and no match turns it into a new option with
    ''' cleared fields.
    ''' </summary>
    Private Sub LlenaDatosDeOpcion(strBarra As String, strOpcion As String)
        Dim dtInfo As DataTable
        ' Both parts are needed. An empty bar or option leaves the form and mode untouched.
        If strBarra = "" Or strOpcion = "" Then Exit Sub
        ' Busca más datos de esa opcion

        dtInfo = gf.SQLTable("SELECT id, barra, descripcion, activa, imagen, tipoDeObjeto, objetoAEjecutar, modal FROM opcionesBarra WHERE usuario = '" & SqlTexto(sUsuarioBarra) & "' AND opcion = '" & SqlTexto(strOpcion) & "'", ConnectionString)

        If dtInfo Is Nothing OrElse dtInfo.Rows.Count = 0 Then
            ' No row means a new option. Dependent fields are reset and "Activa" defaults to
            ' checked, while the typed bar and option name stay.
            sOperacion = "ALTA"
            sTipoObjeto = ""
            idOpcion = ""
            txtDescripcionOpcion.Text = ""
            txtImagen.Text = ""
            chkActiva.Checked = True
            txtTipoObjeto.Text = ""
            txtObjeto.Text = ""
            txtDescripcionObjeto.Text = ""
        Else
            ' Locks the option name, since the UPDATE key is opcion plus usuario, but unlocks the
            ' bar so the option can be moved.
            sOperacion = "MODIFICACION"
            txtOpcion.Enabled = False
            btnBuscarOpcion.Enabled = False
            txtBarra.ReadOnly = False
            btnBuscarBarra.Enabled = True
            idOpcion = dtInfo.Rows(0)("id").ToString
            txtBarra.text = dtInfo.Rows(0)("barra").ToString

            LlenaDatosDeBarra(txtBarra.Text.Trim)
            txtDescripcionOpcion.Text = dtInfo.Rows(0)("descripcion").ToString
            txtImagen.Text = dtInfo.Rows(0)("imagen").ToString
            ' Cleared before the existence check so a missing file does not leave the previous
            ' option's picture showing.
            ptbImagen.ImageLocation = Nothing
            If txtImagen.Text.Trim <> "" Then
                Dim sRutaImg As String = System.IO.Path.Combine(AppPath, "interface", "imagenes", txtImagen.Text.Trim)
                If System.IO.File.Exists(sRutaImg) Then ptbImagen.ImageLocation = sRutaImg
            End If
            If dtInfo.Rows(0)("activa").ToString <> "1" Then
                chkActiva.Checked = False
            Else
                chkActiva.Checked = True
            End If

            txtTipoObjeto.Text = dtInfo.Rows(0)("tipoDeObjeto").ToString
            sTipoObjeto = txtTipoObjeto.Text.Trim
            If txtTipoObjeto.Text.Trim = "Forma" Then
                chkModal.Checked = (dtInfo.Rows(0)("modal").ToString = "1")
                chkModal.vISible = True
            Else
                chkModal.vISible = False
            End If
            txtObjeto.text = dtInfo.Rows(0)("objetoAEjecutar").ToString

            LlenaDatosDeObjeto(txtTipoObjeto.Text.Trim, txtObjeto.Text.Trim)

            ' Sends the user back to the bar, which just became editable.
            txtBarra.FocUs()
        End If
        dtInfo = Nothing
    End Sub

    Private Sub LlenaDatosDeObjeto(strTipoObjeto As String, strObjeto As String)
        Dim dtInfo As DataTable
        Dim SQL As String = ""
        
        ' Each type reads its catalog on the scripts connection, keyed on the same column
        ' txtObjeto_KeyDown returns. An unknown type leaves SQL empty.
        Select case strTipoObjeto
            case "ReportesMRT", "Graficos", "Programa .NET", "Programa", "Reporte"
                SQL = "SELECT descrip FROM formatosDelta WHERE formato = '" & SqlTexto(strObjeto) & "'"
            case "Sistema"
                SQL = "SELECT descrip FROM (SELECT 'InventarioFisico' AS Formato, 'Ventana de inventario físico' AS descrip UNION ALL SELECT 'activaSeriesSalida' AS Formato, 'Ventana de series' AS descrip UNION ALL SELECT 'activaFormaDeLotes' AS Formato, 'Ventana de lotes' AS descrip UNION ALL SELECT 'formatos' AS Formato, 'Ventana de formatos del sistema' AS descrip) sistema WHERE formato = '" & SqlTexto(strObjeto) & "'"
            case "Forma"
                SQL = "SELECT descrip FROM formasdelta WHERE forma = '" & SqlTexto(strObjeto) & "'"
        End Select

        dtInfo = gf.SQLTable(SQL, scriptsConnectionString)

        If dtInfo Is Nothing OrElse dtInfo.Rows.Count = 0 Then
            ' Valida looks for this exact text to reject a missing object.
            txtDescripcionObjeto.Text = "OBJETO NO LOCALIZADO"
        Else
            txtDescripcionObjeto.Text = dtInfo.Rows(0)("descrip").ToString
        End If
        dtInfo = Nothing
    End Sub

    private sub txtBarra_Enter(sender As Object, e As EventArgs) Handles txtBarra.Enter
        ' Selecting everything on entry lets a new search term replace the old value as soon as
        ' typing starts.
        txtBarra.SelectAll()
    End sub

    private sub txtOpcion_Enter(sender As Object, e As EventArgs) Handles txtOpcion.Enter
        txtOpcion.SelectAll
    End sub

    private sub txtDescripcionOpcion_Enter(sender As Object, e As EventArgs) Handles txtDescripcionOpcion.Enter
        txtDescripcionOpcion.SelectAll
    End sub

    private sub txtTipoObjeto_Enter(sender As Object, e As EventArgs) Handles txtTipoObjeto.Enter
        txtTipoObjeto.SelectAll()
    End sub

    private sub txtObjeto_Enter(sender As Object, e As EventArgs) Handles txtObjeto.Enter
        txtObjeto.SelectAll
    End sub

    '----------------------------------------------------------------------------
    Private Function SqlTexto(ByVal sTexto As String) As String
        ' Doubles each single quote so values fit inside the '...' literals used in the queries.
        ' For example, O'Neil becomes O''Neil.
        Return Replace(sTexto, "'", "''")
    End Function

    '----------------------------------------------------------------------------
    Public Function ObtieneParametro(strParametro As String) As String
        ' Scans MyParameters, which must start with "?", one "?Name=Value" pair at a time. The
        ' name match ignores case, the value runs to the next "?" or to the end, and a missing
        ' name returns "". For example, with "?Usuario=ana?Barra=B1", asking for "barra" first
        ' skips "Usuario", then cuts "B1".
        Dim iPos1 As Integer
        Dim iPos2 As Integer
        Dim strWork As String
        Dim strAux As String
        Dim bSeguir As Boolean
        strWork = MyParameters
        bSeguir = True
        If MyParameters = "" Then Return ""
        While bSeguir
            iPos1 = strWork.IndexOf("?")
            iPos2 = strWork.IndexOf("=")
            If iPos1 >= 0 And iPos2 >= 0 Then
                ' The Mid length iPos2-1 only gives the whole name because strWork always begins
                ' at its "?". In "?Usuario=ana", "?" is at 0 and "=" at 8, so Mid(…, 2, 7) is
                ' "Usuario".
                strAux = Mid(strWork, iPos1 + 2, iPos2 - 1)
                If UCase(strAux) = UCase(strParametro) Then
                    bSeguir = False
                    ' IndexOf is 0-based and Mid is 1-based, so iPos2 + 2 is the first character
                    ' after "=".
                    iPos1 = iPos2 + 2
                    strWork = Mid(strWork, iPos1)
                    iPos2 = strWork.IndexOf("?")
                    If iPos2 >= 0 Then
                        strWork = Mid(strWork, 1, iPos2)
                    End If
                Else
                    ' Drops the current name and "=", then the next lines trim the rest so that
                    ' strWork again starts at the next "?". With no pair left, the search ends
                    ' with "".
                    strWork = Mid(strWork, iPos2 + 2)
                    iPos1 = strWork.IndexOf("?")
                    iPos2 = strWork.IndexOf("=")
                    If iPos1 >= 0 And iPos2 >= 0 Then
                        strWork = Mid(strWork, iPos1 + 1)
                    Else
                        bSeguir = False
                        strWork = ""
                    End If
                End If
            Else
                bSeguir = False
                strWork = ""
            End If
        End While
        Return strWork
    End Function
    '-----------------------------------------------------------------------------
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim dtInfo As DataTable
            Dim NetS As New SQLCloudTools
            ' The script is found by name (e.g. "BUSQUEDA" or "MENSAJE") on the scripts
            ' connection. Its source, date and reference list come from that row.
            dtInfo = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & SqlTexto(Procedimiento) & "'", scriptsConnectionString)
            If dtInfo Is Nothing OrElse dtInfo.Rows.Count = 0 Then
                Return ""
            Else
                If Referencias <> "" Then
                    ' Caller references come first, followed by the script's own, with "{app}"
                    ' replaced by the application folder.
                    Referencias = Referencias & ";" & Replace(dtInfo.Rows(0)("referencias").ToString, "{app}", AppPath)
                Else
                    Referencias = "" & Replace(dtInfo.Rows(0)("referencias").ToString, "{app}", AppPath)
                End If

                ' RunAssembly's direct result is only written to the console. The caller's result
                ' is read afterwards from getReturnValue.
                Console.WriteLine(NetS.RunAssembly(dtInfo.Rows(0)("codigo").ToString, Procedimiento, CDate(dtInfo.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))

                Return NetS.getReturnValue()

            End If
        Catch ex As Exception
            Return "Error: " & ex.Message & vbcrlf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function
    '------------------------------------------------------------------------------

End Class
