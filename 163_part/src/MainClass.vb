Imports System.IO
Imports SQLCloudV24
Public Class MainClass
#Region "Variables"
    ''' <summary>
    ''' Connection string handed to EjecutaNetScript and on to RunAssembly; EjecutaNetScript also
    ''' uses it to read the script source from formatosdelta, so it must point at the database
    ''' holding that table.
    ''' </summary>
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Set by the caller before Main. Main applies it to the sql helper, which then serves every
    ''' query and save on this form.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Folder for the daily log file. It also replaces the {app} placeholder in script references
    ''' and is passed to each script run.
    ''' </summary>
    Public AppPAth As String = ""
    Public ReturnValue As String = ""
    Public sql As New SQLServerTools
    Public sq As New SQLCloud
    Public gf As New GlobalFunctions
    Public AppPathTemp As String = ""
    Dim count As Integer = 0
    Public MyParameters As String = ""
    ''' <summary>
    ''' Station identifier and user id (uid) are passed to every script call. uid is also stored as
    ''' the editing user in each saved row.
    ''' </summary>
    Public Estacion As String
    Public uid As String = ""
#End Region

    ''' <summary>
    ''' Call order matters: the connection is set first, then the cloud login is checked and the
    ''' tables ensured. Only then are the controls built and the form shown modally, so Main returns
    ''' when the form closes and never shows it if the cloud check fails.
    ''' </summary>
    Public Sub Main()
        'Prepara la conexiona  la base de datos
        sql.SetConnection(ConnectionString)
        'Valida conexión a la nube
        If Not ValidaConexion() Then
            Exit Sub
        End If
        ValidaTabla()
        'Carga Formas
        InitializeComponent()
        ShowDialog()
    End Sub

    'Verifica la conexión a la nube, si no existe cierra el programa 
    Function ValidaConexion() As Boolean
        'Toma los datos de acceso a la nube que se encuentran en la tabla cfd_datos
        Dim Rs As DataTable = sql.SQLTable("SELECT * FROM cfd_datos")

        'Verifica si existe datos configurados para la nube
        If Rs.Rows.Count = 0 Then
            'No existen datos para acceso a la nube, desactiva la forma
            logErrorFile("Sin cuenta de la nube")
            MyMessage("Sin cuenta de la nube")
            Return False
        End If

        'Inicia sesión SQLCloudv4
        sq.StartSQLCloud(cNull(Rs.Rows(0)("usuarioazure")), cNull(Rs.Rows(0)("passwordazure")))

        'Verifica si tiene acceso autorizado a SQLCloud
        If Not sq.authorizedAccess Then
            'No tiene acceso a sitio de comunicación
            logErrorFile("Acceso no autorizado")
            MyMessage("Acceso no autorizado")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The Static locals keep the previous size between Resize events. On the first event they are
    ''' seeded: minimum sizes become 80% of the initial size, e.g. a width of 1000 gives a minimum
    ''' of 800.
    ''' </summary>
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Static AntHeight, AntWidth As Single
        Static MinHeight, MinWidth As Single

        If AntWidth = 0 Then
            AntWidth = Me.Width
            MinWidth = (Me.Width * 0.8)
        End If

        If AntHeight = 0 Then
            ' Seeding the height 20 below the current value makes the first AjustaControlesForm
            ' call see a change. For a height of 520 the base is 500, so Dind = 20*100/500 = 4 and
            ' every control's top and height grow by 4%.
            AntHeight = Me.Height - 20
            MinHeight = (Me.Height * 0.8)
        End If

        If Me.Height < MinHeight Then
            Me.Height = MinHeight
        End If

        If Me.Width < MinWidth Then
            Me.Width = MinWidth
        End If

        If WindowState <> FormWindowState.Maximized Then
            If Me.Height < MinHeight Then Me.Height = MinHeight - 100
            If Me.Width < MinWidth Then Me.Width = MinWidth - 100
        End If

        ' The stored size is updated only after scaling, so each event scales by the change since
        ' the previous event, not since startup.
        AjustaControlesForm(Me, AntHeight, AntWidth)

        AntHeight = Me.Height
        AntWidth = Me.Width
    End Sub

    ''' <summary>
    ''' Scales each control by the percentage change in form size: height drives Top and Height,
    ''' width drives Left, Width and font size. Example: width 800 to 1000 gives Dancho = 25, so a
    ''' 10-point font becomes 10 + (25*0.8)*10/100 = 12. Only the form's direct Controls are
    ''' adjusted; children inside containers are not touched here.
    ''' </summary>
    Public Sub AjustaControlesForm(Formulario As Form, AntHeight As Single, AntWidth As Single)
        Dim Dind As Double
        Dim Dancho As Double

        ' When the size is unchanged nothing runs, which also avoids dividing by a zero base.
        If Formulario.Height <> AntHeight Or Formulario.Width <> AntWidth Then
            Dind = (Formulario.Height - AntHeight) * 100 / AntHeight
            Dancho = (Formulario.Width - AntWidth) * 100 / AntWidth

            For Each oControl As Control In Formulario.Controls
                oControl.Top = oControl.Top + Dind * oControl.Top / 100
                oControl.Left = oControl.Left + Dancho * oControl.Left / 100
                oControl.Width = oControl.Width + Dancho * oControl.Width / 100
                oControl.Height = oControl.Height + Dind * oControl.Height / 100

                Dim zoom As Single = oControl.Font.Size + (Dancho * 0.8) * oControl.Font.Size / 100
                oControl.Font = New Font(oControl.Font.FontFamily, zoom, oControl.Font.Style)
            Next
        End If
    End Sub
    Private Sub frmActivacionUsuarios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargaReportes()
    End Sub
    ''' <summary>
    ''' Clear also removes the columns, so they are re-added on every call before the rows are
    ''' loaded.
    ''' </summary>
    Private Sub CargaReportes()
        lsvReportes.Clear()
        'Agrega columnas
        lsvReportes.Columns.Add("Nombre", 250, HorizontalAlignment.Left)
        lsvReportes.Columns.Add("Descripción", 400, HorizontalAlignment.Left)

        Dim Rs As DataTable
        Dim myItem As ListViewItem

        ' In SQL LIKE the underscore matches any single character. This pattern therefore lists
        ' every format whose name starts with WR followed by at least one more character, not only
        ' names with a literal underscore.
        Rs = sql.SQLTable("SELECT formato, descrip FROM formatosdelta WHERE formato LIKE 'WR_%'")
        For i As Integer = 0 To Rs.Rows.Count - 1
            'Crea el elemento
            myItem = lsvReportes.Items.Add(cNull(Rs.Rows(i)("formato")))

            'Agrega los subitems
            With myItem
                .SubItems.Add(cNull(Rs.Rows(i)("Descrip")))
                ' Every report starts unchecked; LlenaUsuario later checks the ones enabled for
                ' the loaded user.
                .Checked = False
            End With
        Next
    End Sub
    ''' <summary>
    ''' Messages are shown through the MENSAJE script rather than a local dialog. Parameters are
    ''' passed as ?Key=Value pairs joined into one string.
    ''' </summary>
    Private Sub MyMessage(ByVal mensaje As String)
        EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub

    ''' <summary>
    ''' Converts any field value to trimmed text. Nothing throws inside the Try and yields "", and
    ''' DBNull.Value converts to "" through ToString, so database nulls also come back empty.
    ''' </summary>
    Public Function cNull(dato As Object) As String
        Try
            Return dato.ToString().Trim
        Catch
            Return ""
        End Try
    End Function
    Private Sub chkSeleccionar_CheckedChanged(sender As Object, e As EventArgs) Handles chkSeleccionar.CheckedChanged
        For i As Integer = 0 To lsvReportes.Items.Count - 1
            lsvReportes.Items(i).Checked = chkSeleccionar.Checked
        Next
    End Sub

    ''' <summary>
    ''' Enter loads the typed user by exact code; the Down arrow opens the search list instead.
    ''' </summary>
    Private Sub txtUsuario_KeyDown(sender As Object, e As KeyEventArgs) Handles txtUsuario.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                LlenaUsuario(cNull(txtUsuario.Text))
                Exit Sub
            End If

            Select Case e.KeyData
                Case Keys.Down
                    buscaUsuario()
            End Select
        Catch ex As Exception
            logErrorFile("Error al buscar el usuario: " & ex.ToString)
        End Try
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        buscaUsuario()
    End Sub
    ''' <summary>
    ''' Builds a search query and hands it to the BUSQUEDA script, which returns the chosen user
    ''' code or text starting with "Error:" (the prefix EjecutaNetScript uses for failures).
    ''' </summary>
    Private Sub buscaUsuario()
        Dim SQL1 As String = ""
        Dim Res1 As String

        SQL1 = ""
        SQL1 &= "SELECT RVU.usuario, RVU.nombre, RVI.rutaImagen FROM RV_usuarios RVU "
        SQL1 &= "LEFT JOIN RV_image RVI ON RVU.usuario = RVI.usuario "
        ' Quotes are doubled for SQL and spaces become % wildcards. For example, "juan pe" becomes
        ' LIKE '%juan%pe%', matching words in that order with anything between.
        SQL1 &= "WHERE RVU.usuario LIKE '%" & Replace(Replace(txtUsuario.Text.Trim(), "'", "''"), " ", "%") & "%' "
        SQL1 &= "OR RVU.nombre LIKE '%" & Replace(Replace(txtUsuario.Text.Trim(), "'", "''"), " ", "%") & "%' ORDER BY RVU.usuario"
        Res1 = EjecutaNetScript("BUSQUEDA", "", uid, Estacion, True, "?ConsultaSQL=" & SQL1 & "?Titulo=Conceptos de salidas de inventario?Ancho=500")
        If Res1.IndexOf("Error:") >= 0 Then
            txtUsuario.Text = ""
        Else
            ' An empty result, e.g. a cancelled search or a missing script, leaves the text box
            ' unchanged.
            If Res1.Trim() <> "" Then
                txtUsuario.Text = Res1
                LlenaUsuario(Trim(txtUsuario.Text))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads one user by exact code into the fields and marks that user's reports in the list.
    ''' </summary>
    Private Sub LlenaUsuario(usuario As String)
        Try
            Dim RsUsuario As DataTable
            Dim tRs As DataTable
            Dim lActiva As Boolean = False
            Dim activoReporte As Boolean

            RsUsuario = sql.SQLTable("SELECT RVU.usuario, RVU.nombre, RVU.password, RVU.activa, RVI.rutaImagen FROM RV_usuarios RVU LEFT JOIN RV_image RVI ON RVU.usuario = RVI.usuario  WHERE RVU.usuario = '" & Replace(usuario, "'", "''") & "'")
            If RsUsuario.Rows.Count = 0 Then
                ' This sentinel text in the name box is what Valida rejects, so a user that was
                ' not found cannot be saved.
                txtNombre.Text = "Usuario no localizado"
                txtUsuario.Focus()
                chkActiva.Checked = False
                Exit Sub
            End If

            txtUsuario.Text = cNull(RsUsuario.Rows(0)("usuario"))
            txtNombre.Text = cNull(RsUsuario.Rows(0)("nombre"))
            ' The stored password is reversed with the same key Encrypta uses in Guarda.
            txtPass.Text = Decrypta(RsUsuario.Rows(0)("password"), 777)
            txtImgPerfil.Text = cNull(RsUsuario.Rows(0)("rutaImagen"))

            If gf.Val2(RsUsuario.Rows(0)("activa")) = 1 Then
                chkActiva.Checked = True
            Else
                chkActiva.Checked = False
            End If

            ' When the user has no report rows the method returns here, and the list keeps
            ' whatever check marks it already had. Likewise, reports missing from RV_reportes keep
            ' their previous state in the loop below.
            tRs = sql.SQLTable("SELECT * FROM RV_reportes WHERE usuario = '" & Replace(usuario, "'", "''") & "'")
            If tRs.Rows.Count = 0 Then
                Exit Sub
            End If
            For i As Integer = 0 To tRs.Rows.Count - 1
                For x As Integer = 0 To lsvReportes.Items.Count - 1
                    ' Report names are compared case-insensitively because Guarda stores them in
                    ' upper case.
                    If UCase(cNull(tRs.Rows(i)("reporte"))) = UCase(lsvReportes.Items(x).Text) Then
                        activoReporte = False
                        If gf.Val2(tRs.Rows(i)("ActivaReporte")) = 1 Then
                            activoReporte = True
                        End If
                        lsvReportes.Items(x).Checked = activoReporte
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            logErrorFile("Error al traer el usuario: " & ex.ToString)
        End Try
    End Sub
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If Valida() Then
            Guarda()
        End If
    End Sub

    ''' <summary>
    ''' The checks run in order, and the first failure shows a message, focuses the offending field
    ''' and returns False. The password must be non-blank after trimming and have at least 3
    ''' characters counting any surrounding spaces.
    ''' </summary>
    Private Function Valida() As Boolean
        Dim flag As Integer

        If cNull(txtUsuario.Text) = "" Then
            EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error, usuario no valido?Imagen=4?Titulo=FenriBex POS")
            txtUsuario.Focus()
            Return False
        End If
        flag += 1

        If cNull(txtNombre.Text) = "" Then
            EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error, nombre no valido?Imagen=4?Titulo=FenriBex POS")
            txtNombre.Focus()
            Return False
        End If
        flag += 1

        If cNull(txtNombre.Text) = "Usuario no localizado" Then
            EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error, nombre no valido?Imagen=4?Titulo=FenriBex POS")
            txtNombre.Focus()
            Return False
        End If
        flag += 1

        If cNull(txtPass.Text) <> "" Then
            If txtPass.Text.Length >= 3 Then
                flag += 1
            Else
                EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error, contraseña no valida, minimo 3 caracteres?Imagen=4?Titulo=FenriBex POS")
                txtPass.Focus()
                Return False
            End If
        Else
            EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error, contraseña no valida?Imagen=4?Titulo=FenriBex POS")
            txtPass.Focus()
            Return False
        End If
        If flag = 4 Then
            Return True
        End If
        Return False
    End Function

    Function Decrypta(ByVal cTexto As String, ByVal nLlave As Integer) As String
        Dim nX As Long, t As Long, nDesp As Long
        Dim cNvo As String, cCar As String

        t = cTexto.Trim.Length
        cNvo = ""
        ' Key 777 gives 777/256*4 = 12.140625, which becomes 12 when stored in the Long. Each
        ' character code is therefore lowered by 12, the reverse of Encrypta's shift.
        nDesp = ((nLlave / 256) * 4)
        For nX = 1 To t
            cCar = Chr((Asc(Mid(cTexto, nX, 1)) - nDesp))

            cNvo = cNvo & cCar
        Next

        Decrypta = cNvo
    End Function

    Function Encrypta(ByVal cTexto As String, ByVal nLlave As Integer) As String
        On Error Resume Next
        Dim nX As Long, t As Long
        Dim cNvo As String, cCar As String

        t = Len(cTexto)
        cNvo = ""
        ' Same derivation as in Decrypta: assigning 12.140625 back to the Integer parameter gives
        ' 12, so each character code is raised by 12.
        nLlave = ((nLlave / 256) * 4)
        For nX = 1 To t
            cCar = Chr(Asc(Mid$(cTexto, nX, 1)) + nLlave)

            cNvo = cNvo & cCar
        Next
        Encrypta = cNvo
    End Function

    Private Sub btnImgPerfil_Click(sender As Object, e As EventArgs) Handles btnImgPerfil.Click
        'TITULO DEL SELECTOR
        OpenFileDialog1.Title = "Selector de Imagen"

        'FILTROS DEL SELECTOR
        OpenFileDialog1.Filter = "Image Files|*.jpg;*.jpeg;*.png;*.gif;*.tif;..."

        'QUITA EL VALOR DEL FILENAME, ESTO QUIERE DECIR QUE NO HAY NADA SELECCIONADO
        OpenFileDialog1.FileName = Nothing

        'ESTABLECE LA RUTA INICIAL DEL SELECTOR
        'OPCIONES: MyDocuments, MyComputer, Desktop, etc
        OpenFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyPictures
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            txtImgPerfil.Text = OpenFileDialog1.FileName
        End If
    End Sub
    ''' <summary>
    ''' Saves the user in three steps. It inserts or updates the RV_usuarios row, rewrites every
    ''' report row, then rewrites the image row. A failure in any step logs and shows the message
    ''' and stops, so later steps are skipped and earlier writes remain.
    ''' </summary>
    Private Sub Guarda()
        Try
            Dim Activa As Integer = 0
            Dim reactivarUsuario As DataTable
            Dim versions As DataTable
            Dim R As String
            Dim activo As Integer

            If chkActiva.Checked Then
                Activa = 1
            End If

            ' The user code is always upper-cased on save, so lookups and keys here use the
            ' upper-case form.
            reactivarUsuario = sql.SQLTable("SELECT *  FROM RV_usuarios WHERE usuario = '" & Replace(UCase(cNull(txtUsuario.Text)), "'", "''") & "'")
            ' MAX over zero rows still returns one row with a NULL value, so Rows(0) exists for a
            ' new user as well. Val2 then decides the version stored.
            versions = sql.SQLTable("SELECT Max(version + 1) As 'Version'  FROM RV_usuarios WHERE usuario = '" & Replace(UCase(cNull(txtUsuario.Text)), "'", "''") & "'")

            ' Reset precedes every CreateInsert and CreateUpdate in this method, so each statement
            ' starts from an empty field list.
            sql.Reset()
            If reactivarUsuario.Rows.Count = 0 Then
                sql.CreateInsert("RV_usuarios")
                sql.AddField("usuario", UCase(cNull(txtUsuario.Text)))
            Else
                sql.CreateUpdate("RV_usuarios", "usuario = '" & Replace(UCase(cNull(txtUsuario.Text)), "'", "''") & "'")
            End If
            sql.AddField("activa", Activa)
            sql.AddField("nombre", UCase(cNull(txtNombre.Text)))
            ' The password is upper-cased before encryption, so LlenaUsuario later shows it in
            ' upper case.
            sql.AddField("password", Encrypta(UCase(cNull(txtPass.Text)), 777))
            sql.AddField("usuario1", uid)
            sql.AddField("usufecha", Now.ToString("yyyyMMdd"))
            sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
            sql.AddField("version", CDbl(gf.Val2(versions.Rows(0)("version"))))
            sql.AddField("nube", 0)
            R = sql.Exec()
            ' The helper signals success with the exact text "Ok."; anything else is treated as an
            ' error message.
            If R <> "Ok." Then
                logErrorFile("Error al guardar: " & R)
                EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error al guardar: " & R & "?Imagen=1?Titulo=FenriBex POS")
                Exit Sub
            End If

            ' Report rows are replaced rather than updated. Every list item gets a row, checked or
            ' not, with activareporte 1 or 0.
            sql.SQLExec("DELETE FROM RV_reportes WHERE usuario = '" & Replace(UCase(cNull(txtUsuario.Text)), "'", "''") & "'")
            For i As Integer = 0 To lsvReportes.Items.Count - 1
                activo = 0
                If lsvReportes.Items(i).Checked Then
                    activo = 1
                End If
                sql.Reset()
                sql.CreateInsert("RV_reportes")
                sql.AddField("usuario", UCase(cNull(txtUsuario.Text)))
                sql.AddField("reporte", UCase(cNull(lsvReportes.Items(i).Text)))
                sql.AddField("activareporte", activo)
                sql.AddField("usuario1", uid)
                sql.AddField("usufecha", Now.ToString("yyyyMMdd"))
                sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
                R = sql.Exec()
                If R <> "Ok." Then
                    logErrorFile("Error al guardar: " & R)
                    EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error al guardar: " & R & "?Imagen=1?Titulo=FenriBex POS")
                    Exit Sub
                End If
            Next

            sql.SQLExec("DELETE FROM RV_image WHERE usuario = '" & Replace(UCase(cNull(txtUsuario.Text)), "'", "''") & "'")

            sql.Reset()
            sql.CreateInsert("RV_image")
            sql.AddField("usuario", UCase(cNull(txtUsuario.Text)))
            sql.AddField("rutaImagen", cNull(txtImgPerfil.Text))
            ' The image file is read and Base64-encoded only when a path is set. A missing or
            ' unreadable file throws, which is caught below and reported as a save error.
            sql.AddField("imagen", If(cNull(txtImgPerfil.Text) = "", "", cNull(IMGbase64(txtImgPerfil.Text))))
            sql.AddField("usuUsuario", uid)
            sql.AddField("usufecha", Now.ToString("yyyyMMdd"))
            sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
            R = sql.Exec()
            If R <> "Ok." Then
                logErrorFile("Error al guardar: " & R)
                EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error al guardar: " & R & "?Imagen=1?Titulo=FenriBex POS")
                Exit Sub
            End If

            ' The form is cleared only after all three steps succeed, ready for the next user.
            Limpia()

            EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Proceso completado?Imagen=1?Titulo=FenriBex POS")
        Catch ex As Exception
            logErrorFile("Error al guardar: " & ex.ToString)
            EjecutaNetScript("MENSAJE", "", uid, Estacion, True, "?Mensaje=Error al guardar: " & ex.Message & "?Imagen=1?Titulo=FenriBex POS")
        End Try
    End Sub
    Public Function IMGbase64(ByVal cRutaImg As String) As String
        IMGbase64 = Convert.ToBase64String(File.ReadAllBytes(cRutaImg))
    End Function
    ''' <summary>
    ''' Setting chkSeleccionar to False raises its CheckedChanged handler when it was checked; the
    ''' loop then unchecks every report in either case.
    ''' </summary>
    Private Sub Limpia()
        txtUsuario.Text = ""
        txtNombre.Text = ""
        txtPass.Text = ""
        txtImgPerfil.Text = ""
        chkActiva.Checked = False
        chkSeleccionar.Checked = False
        For i As Integer = 0 To lsvReportes.Items.Count - 1
            lsvReportes.Items(i).Checked = chkSeleccionar.Checked
        Next
    End Sub
    ''' <summary>
    ''' Checks sqlite_master through the cloud connection and creates each missing table with an
    ''' index on usuario. The result text of every create statement is written to the log.
    ''' </summary>
    Private Sub ValidaTabla()
        Dim strSQL As String = ""
        Dim Rs As DataTable

        Rs = sq.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='RV_reportes'")
        If Rs.Rows.Count = 0 Then
            strSQL = "CREATE TABLE RV_reportes("
            strSQL &= "usuario TEXT,"
            strSQL &= "reporte TEXT, "
            strSQL &= "activareporte INTEGER, "
            strSQL &= "usuario1 TEXT, "
            strSQL &= "usufecha DATE, "
            strSQL &= "usuhora TEXT, "
            strSQL &= "adn TEXT, "
            strSQL &= "UIDD TEXT ) "
            logErrorFile(sq.SQLExec(strSQL))

            logErrorFile(sq.SQLExec("CREATE INDEX idx_RVReportesU ON RV_reportes(usuario)"))
        End If

        Rs = sq.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='RV_Usuarios'")
        If Rs.Rows.Count = 0 Then
            strSQL = "CREATE TABLE RV_Usuarios("
            strSQL &= "usuario TEXT,"
            strSQL &= "nombre TEXT,"
            strSQL &= "password TEXT,"
            strSQL &= "activa INTEGER,"
            strSQL &= "usuario1 TEXT, "
            strSQL &= "usufecha DATE, "
            strSQL &= "usuhora TEXT, "
            strSQL &= "version INTEGER, "
            strSQL &= "adn TEXT, "
            strSQL &= "UIDD TEXT ) "

            logErrorFile(sq.SQLExec(strSQL))

            logErrorFile(sq.SQLExec("CREATE INDEX idx_RV_UsuariosU ON RV_Usuarios(usuario)"))
        End If

        Rs = sq.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='RV_image'")
        If Rs.Rows.Count = 0 Then
            strSQL = "CREATE TABLE RV_image("
            strSQL &= "usuario TEXT,"
            strSQL &= "image TEXT,"
            strSQL &= "usufecha DATE, "
            strSQL &= "usuhora TEXT, "
            strSQL &= "version INTEGER, "
            strSQL &= "UIDD TEXT ) "

            logErrorFile(sq.SQLExec(strSQL))

            logErrorFile(sq.SQLExec("CREATE INDEX idx_RV_Image ON RV_image(usuario)"))
        End If
    End Sub
    ''' <summary>
    ''' Writes to one log file per day, named from the current date in yyyyMMdd form under AppPAth.
    ''' Write failures are swallowed so logging never interrupts the caller, and the text is always
    ''' echoed to the console.
    ''' </summary>
    Public Sub logErrorFile(sData As String)
        sData &= vbNewLine
        Dim logFzErr As String = String.Format("{0}\logActivaUsuarioRv{1:yyyyMMdd}.txt", AppPAth, Now)
        Try
            File.AppendAllText(logFzErr, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.WriteLine(sData)
    End Sub
    ''' <summary>
    ''' Looks up a script by name in formatosdelta through scriptsConnectionString, merges its
    ''' references, and runs it with RunAssembly. It returns the script's return value, "" when the
    ''' script is not found, or text starting with "Error:" on any exception.
    ''' </summary>
    Public Function EjecutaNetScript(Procedimiento As String, Referencias As String, Uid As String, Estacion As String, CompileOnMemory As Boolean, MyParameters As String, Optional NetObject As Object = Nothing) As String
        Try
            Dim SQLCloudTools As New SQLCloudV24.SQLCloudTools
            Dim R1 As DataTable = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If R1 Is Nothing OrElse R1.Rows.Count = 0 Then
                Return ""
            End If
            If Referencias <> "" Then
                ' Caller references come first, joined with ";". The {app} placeholder in the
                ' stored references is replaced with AppPAth.
                Referencias = Referencias & ";" & Replace(R1.Rows(0)("referencias").ToString, "{app}", AppPAth)
            Else
                Referencias = "" & Replace(R1.Rows(0)("referencias").ToString, "{app}", AppPAth)
            End If
            ' RunAssembly's own result is only printed to the console; callers receive
            ' getReturnValue instead.
            Console.WriteLine(SQLCloudTools.RunAssembly(R1.Rows(0)("codigo").ToString, Procedimiento, CDate(R1.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, AppPAth, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return SQLCloudTools.getReturnValue
        Catch ex As Exception
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

End Class
