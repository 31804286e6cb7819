' Configures and runs SQL Server backups per workstation from a modal form. Main brings the
' respaldos and fechasDeRespaldo schema up to date and then shows the form. Choosing a station
' loads its row into the controls and sets Operacion, which GuardaDatos later reads to choose
' between an insert and an update. The backup name and server folder are written with an update
' that has an empty condition and are read back from whichever row comes first, while local
' folders and the schedule mode belong to each station's row. CrearRespaldo writes a full backup
' to the server folder and copies the file into up to two local folders, reporting failure to the
' button handler through lRespaldoConError.
Imports System.Text
Imports System.Data
Imports System.IO

Imports SQLCloudV24

Public Class MainClass
    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Every save goes through this builder: Reset, then CreateInsert or CreateUpdate, then
    ''' AddField calls, then Exec. Exec returns the text "Ok." when it succeeds.
    ''' </summary>
    Public sql As New SQLServerTools
    Public tools As New SQLCloudTools
    ''' <summary>
    ''' ConnectionString must be set before Main runs, because the schema changes use it before the
    ''' form exists. MyParameters is parsed by ObtieneParametro in the form
    ''' "?name=value?name=value". Estacion selects a station when the form loads and is the station
    ''' that the date check in ValidaDatos looks up.
    ''' </summary>
    Public ConnectionString As String, MyParameters As String = "", AppPath As String = "", Usuario As String = "", Estacion As String = ""
    Public SQLBuilder
    ''' <summary>
    ''' "ALTA" makes GuardaDatos insert a new row and "MODIFICACION" makes it update the row of the
    ''' selected station. BuscaDatosDelRespaldo resets this value, and a successful save sets it to
    ''' "MODIFICACION".
    ''' </summary>
    Public Operacion As String = "ALTA"

    ''' <summary>
    ''' A single builder is shared by CrearRespaldo and btnEliminar_Click, and each of them empties
    ''' it before appending its statement.
    ''' </summary>
    Private strSBSQL As New System.Text.StringBuilder
    ''' <summary>
    ''' CrearRespaldo clears this flag when it starts and sets it only in its Catch.
    ''' btnCrearRespaldo_Click reads it to decide whether to show the success message.
    ''' </summary>
    Private lRespaldoConError As Boolean = False

    Public Sub Main()
        InitializeComponent()
        ' The schema changes must run before the form loads, because the Load handler and the
        ' station handler query columns that these statements add.
        ActualizaBaseDeDatos()
        sql.SetConnection(ConnectionString)
        Me.ShowDialog()

    End Sub

    Private Sub frmRespaldo_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        LlenaEstaciones()

        ' Setting Text to a value that matches a listed item selects that item. This raises
        ' SelectedIndexChanged, which loads that station's settings.
        If Estacion <> "" Then
            cmbEstacion.Text = Estacion
        End If
    End Sub

    Public Sub ActualizaBaseDeDatos()
        Dim lExistePK As Boolean = False
        ' Every index on a table named respaldos, compared in lower case, is listed. ISNULL turns
        ' an unnamed index row into an empty name, so only a named index counts as an existing
        ' key.
        Dim dtExisteTabla As DataTable = gf.SQLTable("SELECT ISNULL(indexname, '') AS 'indexname' FROM (SELECT Lower(tab.name) as tablename, ind.name as indexname FROM sys.indexes ind INNER JOIN sys.tables tab ON ind.object_id = tab.object_id) ojT WHERE tablename = 'respaldos'", ConnectionString)

        If Not dtExisteTabla Is Nothing Then
            If dtExisteTabla.Rows.Count > 0 Then If Trim(dtExisteTabla.Rows(0).Item("indexname").ToString) <> "" Then lExistePK = True
        End If
        dtExisteTabla = Nothing
        If Not lExistePK Then
            ' Makes estacion the clustered key, so each station has at most one configuration row.
            gf.ExecSQL("ALTER TABLE respaldos ADD CONSTRAINT PK_respaldos PRIMARY KEY CLUSTERED (estacion)", ConnectionString)
        End If

        ''Se esta agregando la tabla de las fechasDeRespaldo
        Dim lExisteTablaDeFechas As Boolean = False
        ' The table is found by its exact name in sysobjects. When the query returns no rows, the
        ' CREATE below runs.
        dtExisteTabla = gf.SQLTable("SELECT  sysobjects.name FROM sysobjects WHERE sysobjects.name = 'fechasDeRespaldo'", ConnectionString)
        If Not dtExisteTabla Is Nothing Then
            If dtExisteTabla.Rows.Count > 0 Then If Trim(dtExisteTabla.Rows(0).Item("name").ToString) <> "" Then lExisteTablaDeFechas = True
        End If
        If Not lExisteTablaDeFechas Then gf.ExecSQL("CREATE TABLE [dbo].[fechasDeRespaldo]([id] [bigint] IDENTITY(1,1) NOT NULL,[estacion] [nvarchar](15) NOT NULL,[fecha] [datetime] NOT NULL,CONSTRAINT [PK_fechasDeRespaldo] PRIMARY KEY CLUSTERED ([id] ASC)WITH (PAD_INDEX  = OFF, IGNORE_DUP_KEY = OFF) ON [PRIMARY]) ON [PRIMARY]", ConnectionString)

        dtExisteTabla = Nothing


        ' None of these results are checked, so the statements run at every start. An ADD for a
        ' column that already exists is rejected by SQL Server, and that rejection is ignored
        ' here.
        gf.ExecSQL("ALTER TABLE respaldos ALTER COLUMN basededatos varchar(50) NULL", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ALTER COLUMN destino varchar(50) NULL", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ALTER COLUMN unaCada_ultimaFecha datetime NULL", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ALTER COLUMN hora int NULL", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ALTER COLUMN minuto int NULL", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD nombre nvarchar(100) NULL", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD ubicacionEnElServidor nvarchar(max) NULL", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD ubicacionLocal1 nvarchar(max) NULL", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD ubicacionLocal2 nvarchar(max) NULL", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD cada tinyint NOT NULL DEFAULT(0)", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD unaCada int NULL", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD losDias tinyint NOT NULL DEFAULT(0)", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD lunes tinyint NOT NULL DEFAULT(0)", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD martes tinyint NOT NULL DEFAULT(0)", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD miercoles tinyint NOT NULL DEFAULT(0)", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD jueves tinyint NOT NULL DEFAULT(0)", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD viernes tinyint NOT NULL DEFAULT(0)", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD sabado tinyint NOT NULL DEFAULT(0)", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD domingo tinyint NOT NULL DEFAULT(0)", ConnectionString)
        gf.ExecSQL("ALTER TABLE respaldos ADD enFechas tinyint NOT NULL DEFAULT(0)", ConnectionString)
        ' Holds the time as text in the form "HH:mm:00", which fits in 8 characters. GuardaDatos
        ' writes it and BuscaDatosDelRespaldo parses it.
        gf.ExecSQL("ALTER TABLE respaldos ADD horaDelRespaldo nvarchar(8) NULL", ConnectionString)
    End Sub

    Private Sub cmbEstacion_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbEstacion.SelectedIndexChanged
        BuscaDatosDelRespaldo()
    End Sub

    ''' <summary>
    ''' Puts the controls into the "new configuration" state and then fills them from the database.
    ''' Operacion stays "ALTA" unless a row exists for the station in the combo box.
    ''' </summary>
    Public Sub BuscaDatosDelRespaldo()
        Operacion = "ALTA"
        txtUbicacionLocal1.Text = ""
        txtUbicacionLocal2.Text = ""
        rdbCada.Checked = False
        rdbLosDias.Checked = False
        rdbFechas.Checked = False
        ' Once-a-day is the default mode. It stays selected when the station has no row or when
        ' none of the mode flags equals 1.
        rdbUnaPorDia.Checked = True
        chkLunes.Checked = False
        chkMartes.Checked = False
        chkMiercoles.Checked = False
        chkJueves.Checked = False
        chkViernes.Checked = False
        chkSabado.Checked = False
        chkDomingo.Checked = False
        ' The name and server folder come from whatever row the server returns first, whichever
        ' station that row belongs to. If the table is empty, both text boxes keep what they
        ' already showed.
        Dim dtRespaldos As DataTable = gf.SQLTable("SELECT TOP 1 nombre, ubicacionEnElServidor FROM respaldos", ConnectionString)
        If Not dtRespaldos Is Nothing Then
            If dtRespaldos.Rows.Count > 0 Then
                txtNombre.Text = Trim(dtRespaldos.Rows(0).Item("nombre").ToString)
                txtUbicacionEnElServidor.Text = Trim(dtRespaldos.Rows(0).Item("ubicacionEnElServidor").ToString)
            End If
        End If
        dtRespaldos = Nothing

        ' Single quotes in the station name are doubled so the name can sit inside the SQL
        ' literal. For example, O'Hara becomes O''Hara.
        dtRespaldos = gf.SQLTable("SELECT * FROM respaldos WHERE estacion = '" & Replace(Trim(cmbEstacion.Text), "'", "''") & "'", ConnectionString)
        If Not dtRespaldos Is Nothing Then
            If dtRespaldos.Rows.Count > 0 Then
                Operacion = "MODIFICACION"
                txtUbicacionLocal1.Text = Trim(dtRespaldos.Rows(0).Item("ubicacionLocal1").ToString)
                txtUbicacionLocal2.Text = Trim(dtRespaldos.Rows(0).Item("ubicacionLocal2").ToString)

                ' Val turns an empty or non-numeric value into 0, so a missing flag reads as off.
                ' The flags are tested in a fixed order: unaVez, then cada, then losDias, then
                ' enFechas, and the first one equal to 1 decides the mode.
                If Val(dtRespaldos.Rows(0).Item("unaVez").ToString) = 1 Then
                    rdbUnaPorDia.Checked = True

                ElseIf Val(dtRespaldos.Rows(0).Item("cada").ToString) = 1 Then
                    rdbCada.Checked = True
                    ' nudNumero and cmbCada are not reset above, so they keep their earlier values
                    ' unless this branch runs.
                    nudNumero.Value = Val(dtRespaldos.Rows(0).Item("unaCada").ToString)
                    cmbCada.Text = dtRespaldos.Rows(0).Item("unaCadaTiempo").ToString

                ElseIf Val(dtRespaldos.Rows(0).Item("losDias").ToString) = 1 Then
                    rdbLosDias.Checked = True
                    If Val(dtRespaldos.Rows(0).Item("lunes").ToString) = 1 Then chkLunes.Checked = True
                    If Val(dtRespaldos.Rows(0).Item("martes").ToString) = 1 Then chkMartes.Checked = True
                    If Val(dtRespaldos.Rows(0).Item("miercoles").ToString) = 1 Then chkMiercoles.Checked = True
                    If Val(dtRespaldos.Rows(0).Item("jueves").ToString) = 1 Then chkJueves.Checked = True
                    If Val(dtRespaldos.Rows(0).Item("viernes").ToString) = 1 Then chkViernes.Checked = True
                    If Val(dtRespaldos.Rows(0).Item("sabado").ToString) = 1 Then chkSabado.Checked = True
                    If Val(dtRespaldos.Rows(0).Item("domingo").ToString) = 1 Then chkDomingo.Checked = True

                ElseIf Val(dtRespaldos.Rows(0).Item("enFechas").ToString) = 1 Then
                    rdbFechas.Checked = True

                End If

                Dim tsHora As TimeSpan
                ' A stored "14:30:00" parses to 14 hours 30 minutes, which sets the picker to
                ' today at 14:30. If parsing fails, the picker keeps its previous time.
                If TimeSpan.TryParse(dtRespaldos.Rows(0).Item("horaDelRespaldo").ToString, tsHora) Then
                    dtpHora.Value = Now.Date.Add(tsHora)
                End If
            End If
        End If
        dtRespaldos = Nothing
    End Sub

    ''' <summary>
    ''' Adds each station, trimmed, to the end of the list without clearing it first. The Load
    ''' handler calls it once.
    ''' </summary>
    Public Sub LlenaEstaciones()
        Dim x As Integer, dtEstaciones As DataTable = gf.SQLTable("SELECT estacion FROM estaciones", ConnectionString)

        If Not dtEstaciones Is Nothing Then
            If dtEstaciones.Rows.Count > 0 Then
                For x = 0 To dtEstaciones.Rows.Count - 1
                    cmbEstacion.Items.Add(Trim(dtEstaciones.Rows(x).Item("estacion").ToString))
                Next
            End If
        End If
        dtEstaciones = Nothing
    End Sub

    ''' <summary>
    ''' Returns True only if a connection with the given string can be opened. Any exception,
    ''' including a badly formed string, returns False.
    ''' </summary>
    Public Function PruebaConexion(ByVal sCadConexion As String) As Boolean
        Dim objConexion As New SqlClient.SqlConnection(sCadConexion)
        Try
            objConexion.Open()
            objConexion.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ubicacion must not be empty, because the Substring call below is outside the Try. The button
    ''' handler calls this only after ValidaDatos has rejected a blank server folder.
    ''' </summary>
    Public Sub CrearRespaldo(ByVal Ubicacion As String, ByVal Nombre As String, ByVal sCadConexion As String)
        Dim objConexion As New SqlClient.SqlConnection(sCadConexion)
        Dim Destino As String = ""

        If Ubicacion.Substring(Len(Ubicacion) - 1) <> "\" Then Ubicacion += "\"
        lRespaldoConError = False

        Try

            ' The file name includes the day's date, so a second run on the same day finds the
            ' file here. It then skips the backup and only copies the file to the local folders.
            ' File.Exists looks at the path as this machine sees it.
            If File.Exists(Ubicacion & Nombre) Then

                If Trim(txtUbicacionLocal1.Text) <> "" Then
                    Destino = ""
                    ' The last character is taken at the index given by the trimmed length. With
                    ' "D:\Copias" the separator is added, giving "D:\Copias\respaldo.bak".
                    If txtUbicacionLocal1.Text.Substring(Len(Trim(txtUbicacionLocal1.Text)) - 1) <> "\" Then
                        Destino = Trim(txtUbicacionLocal1.Text) & "\" & Nombre
                    Else
                        Destino = Trim(txtUbicacionLocal1.Text) & Nombre
                    End If

                    ' Removing the file name and its separator leaves the folder. For
                    ' "D:\Copias\respaldo.bak" that is "D:\Copias". If the folder does not exist,
                    ' the copy is skipped without any message.
                    If Directory.Exists(Replace(Destino, "\" & Nombre, "")) Then
                        If Ubicacion & Nombre <> Destino Then
                            ' An existing copy is never overwritten, and a destination equal to
                            ' the source is skipped.
                            If Not File.Exists(Destino) Then
                                File.Copy(Ubicacion & Nombre, Destino)
                            End If
                        End If
                    End If

                End If

                If Trim(txtUbicacionLocal2.Text) <> "" Then
                    Destino = ""
                    If txtUbicacionLocal2.Text.Substring(Len(Trim(txtUbicacionLocal2.Text)) - 1) <> "\" Then
                        Destino = Trim(txtUbicacionLocal2.Text) & "\" & Nombre
                    Else
                        Destino = Trim(txtUbicacionLocal2.Text) & Nombre
                    End If

                    If Directory.Exists(Replace(Destino, "\" & Nombre, "")) Then
                        If Ubicacion & Nombre <> Destino Then
                            If Not File.Exists(Destino) Then
                                File.Copy(Ubicacion & Nombre, Destino)
                            End If
                        End If
                    End If

                End If
                ' Returns without a backup, so lRespaldoConError stays False and the caller
                ' reports success.
                Exit Sub
            End If

            ' The connection is opened only to read the database name and run the command. The
            ' backup always targets the database named in the connection string.
            objConexion.Open()

            ' Clears whatever the builder still holds, since btnEliminar_Click also uses it.
            If Len(strSBSQL.ToString) > 0 Then strSBSQL.Remove(0, Len(strSBSQL.ToString))
            strSBSQL.Append("BACKUP DATABASE [")
            strSBSQL.Append(objConexion.Database)
            strSBSQL.Append("] TO  DISK = N'")
            ' The full path is placed inside a Unicode literal, with quotes doubled for the same
            ' reason as the station name.
            strSBSQL.Append(Replace(Ubicacion & Nombre, "'", "''"))
            ' NOINIT adds to an existing backup file rather than replacing it. STATS = 10 makes
            ' the server report progress every 10 percent.
            strSBSQL.Append("' WITH NOFORMAT, ")
            strSBSQL.Append("NOINIT,  NAME = N'")
            strSBSQL.Append(objConexion.Database)
            strSBSQL.Append("-Full Database Backup', ")
            strSBSQL.Append("SKIP, NOREWIND, ")
            strSBSQL.Append("NOUNLOAD,  STATS = 10")

            Dim comandoRespaldo As New SqlClient.SqlCommand
            comandoRespaldo = objConexion.CreateCommand
            comandoRespaldo.CommandText = strSBSQL.ToString()
            ' SQL Server writes the file on its own machine. The command has no timeout, so a
            ' long backup runs to the end. Any error from here on ends the method with a message,
            ' and the caller then does not show "Operación concluida".
            comandoRespaldo.CommandTimeout = 0
            comandoRespaldo.ExecuteNonQuery()

            objConexion.Close()

            ' The copy step runs only if the new file can be seen from this machine. If the server
            ' folder cannot be reached from here, the backup exists only on the server and no
            ' message is shown.
            If File.Exists(Ubicacion & Nombre) Then

                If Trim(txtUbicacionLocal1.Text) <> "" Then
                    Destino = ""
                    If txtUbicacionLocal1.Text.Substring(Len(Trim(txtUbicacionLocal1.Text)) - 1) <> "\" Then
                        Destino = Trim(txtUbicacionLocal1.Text) & "\" & Nombre
                    Else
                        Destino = Trim(txtUbicacionLocal1.Text) & Nombre
                    End If

                    If Directory.Exists(Replace(Destino, "\" & Nombre, "")) Then
                        If Ubicacion & Nombre <> Destino Then
                            If Not File.Exists(Destino) Then
                                File.Copy(Ubicacion & Nombre, Destino)
                            End If
                        End If
                    End If

                End If

                If Trim(txtUbicacionLocal2.Text) <> "" Then
                    Destino = ""
                    If txtUbicacionLocal2.Text.Substring(Len(Trim(txtUbicacionLocal2.Text)) - 1) <> "\" Then
                        Destino = Trim(txtUbicacionLocal2.Text) & "\" & Nombre
                    Else
                        Destino = Trim(txtUbicacionLocal2.Text) & Nombre
                    End If

                    If Directory.Exists(Replace(Destino, "\" & Nombre, "")) Then
                        If Ubicacion & Nombre <> Destino Then
                            If Not File.Exists(Destino) Then
                                File.Copy(Ubicacion & Nombre, Destino)
                            End If
                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            ' Closes the connection on every failure path, including failures before it was opened
            ' and failures during the file copies.
            objConexion.Close()
            lRespaldoConError = True
            MessageBox.Show("No se pudo crear el respaldo: " & ex.Message, "Respaldos", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''---
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        ' Looks up a parameter by name in MyParameters, ignoring case, and returns its value, or
        ' "" when the name is missing. For "?a=1?b=2" and name "b": "a" does not match, so the
        ' text is cut to "?b=2", and the second pass matches and returns "2".
        Dim lSeguir As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim sParametro As String
        Dim sParameters As String

        sParameters = MyParameters
        lSeguir = True

        If MyParameters = "" Then
            Return ""
        End If

        While lSeguir
            j = sParameters.IndexOf("?")
            i = sParameters.IndexOf("=")

            If (j >= 0 And i >= 0) Then

                ' Mid is 1-based, so j + 2 starts just after the "?". With "?" at index 0, the
                ' length i - 1 reaches up to the "=".
                sParametro = Mid(sParameters, j + 2, i - 1)

                If UCase(sParametro) = UCase(strParametro) Then
                    lSeguir = False
                    j = i + 2
                    ' Keeps the text after "=". If another "?" follows, it is cut to just the
                    ' value: "1?b=2" becomes "1".
                    sParameters = Mid(sParameters, j)
                    i = sParameters.IndexOf("?")
                    If i >= 0 Then
                        sParameters = Mid(sParameters, 1, i)
                    End If
                Else
                    ' Skips past "=" and then advances to the next "?". If no further "?" and "="
                    ' pair exists, the loop ends with "".
                    sParameters = Mid(sParameters, i + 2)
                    j = sParameters.IndexOf("?")
                    i = sParameters.IndexOf("=")

                    If (j >= 0 And i >= 0) Then
                        sParameters = Mid(sParameters, j + 1)
                    Else
                        lSeguir = False
                        sParameters = ""
                    End If

                End If
            Else
                lSeguir = False
                sParameters = ""
            End If
        End While
        Return sParameters
    End Function

    ''' <summary>
    ''' Like the other three mode handlers, this runs on both checking and unchecking without
    ''' testing Checked. Each handler enables only the inputs its own mode uses.
    ''' </summary>
    Private Sub rdbUnaPorDia_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdbUnaPorDia.CheckedChanged
        nudNumero.Enabled = False
        cmbCada.Enabled = False
        InactivaChecks()
        btnFechas.Enabled = False
    End Sub

    ''' <summary>
    ''' Disables the weekday boxes without clearing them. Their checked state is saved only when the
    ''' "on these days" mode is chosen.
    ''' </summary>
    Public Sub InactivaChecks()
        chkLunes.Enabled = False
        chkMartes.Enabled = False
        chkMiercoles.Enabled = False
        chkJueves.Enabled = False
        chkViernes.Enabled = False
        chkSabado.Enabled = False
        chkDomingo.Enabled = False
    End Sub

    Public Sub ActivaChecks()
        chkLunes.Enabled = True
        chkMartes.Enabled = True
        chkMiercoles.Enabled = True
        chkJueves.Enabled = True
        chkViernes.Enabled = True
        chkSabado.Enabled = True
        chkDomingo.Enabled = True
    End Sub

    Private Sub rdbCada_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdbCada.CheckedChanged
        nudNumero.Enabled = True
        cmbCada.Enabled = True
        InactivaChecks()
        btnFechas.Enabled = False
    End Sub

    Private Sub rdbLosDias_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdbLosDias.CheckedChanged
        nudNumero.Enabled = False
        cmbCada.Enabled = False
        ActivaChecks()
        btnFechas.Enabled = False
    End Sub

    ''' <summary>
    ''' Only this mode enables the button that opens the calendar of specific dates.
    ''' </summary>
    Private Sub rdbFechas_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdbFechas.CheckedChanged
        nudNumero.Enabled = False
        cmbCada.Enabled = False
        InactivaChecks()
        btnFechas.Enabled = True
    End Sub

    Private Sub btnUbicacionEnElServidor_Click(sender As System.Object, e As System.EventArgs) Handles btnUbicacionEnElServidor.Click
        Dim resultado As System.Windows.Forms.DialogResult

        ' Reset clears settings left over from the last use. Without it, the MyComputer root set
        ' by the local-folder buttons would carry over to this dialog.
        FolderBrowserDialog1.Reset()
        FolderBrowserDialog1.Description = "Seleccione la carpeta del respaldo en el servidor"
        FolderBrowserDialog1.SelectedPath = txtUbicacionEnElServidor.Text
        FolderBrowserDialog1.ShowNewFolderButton = True
        resultado = FolderBrowserDialog1.ShowDialog()

        If resultado = System.Windows.Forms.DialogResult.OK Then
            txtUbicacionEnElServidor.Text = FolderBrowserDialog1.SelectedPath
        End If
        FolderBrowserDialog1.Dispose()
    End Sub

    Private Sub btnUbicacionLocal1_Click(sender As System.Object, e As System.EventArgs) Handles btnUbicacionLocal1.Click
        Dim resultado As System.Windows.Forms.DialogResult

        FolderBrowserDialog1.Reset()
        FolderBrowserDialog1.Description = "Seleccione la carpeta local de la copia del respaldo"
        FolderBrowserDialog1.SelectedPath = txtUbicacionLocal1.Text
        FolderBrowserDialog1.ShowNewFolderButton = True
        ' Starts browsing at My Computer so that local drives are offered. The current text is
        ' preselected if it names a folder.
        FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.MyComputer
        resultado = FolderBrowserDialog1.ShowDialog()

        If resultado = System.Windows.Forms.DialogResult.OK Then
            txtUbicacionLocal1.Text = FolderBrowserDialog1.SelectedPath
        End If
        FolderBrowserDialog1.Dispose()
    End Sub

    Private Sub btnUbicacionLocal2_Click(sender As System.Object, e As System.EventArgs) Handles btnUbicacionLocal2.Click
        Dim resultado As System.Windows.Forms.DialogResult

        FolderBrowserDialog1.Reset()
        FolderBrowserDialog1.Description = "Seleccione la carpeta local de la copia del respaldo"
        FolderBrowserDialog1.SelectedPath = txtUbicacionLocal2.Text
        FolderBrowserDialog1.ShowNewFolderButton = True
        FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.MyComputer
        resultado = FolderBrowserDialog1.ShowDialog()

        If resultado = System.Windows.Forms.DialogResult.OK Then
            txtUbicacionLocal2.Text = FolderBrowserDialog1.SelectedPath
        End If
        FolderBrowserDialog1.Dispose()
    End Sub

    ''' <summary>
    ''' With no argument, as GuardaDatos calls it, only the name, server folder and first local
    ''' folder are required. With True, as used before a backup, the station must exist in
    ''' estaciones and the chosen schedule mode must be complete.
    ''' </summary>
    Public Function ValidaDatos(Optional ByVal bRevisionAntesDelRespaldo As Boolean = False) As Boolean

        If bRevisionAntesDelRespaldo Then
            If cmbEstacion.Text = "" Then
                MsgBox("Debe seleccionar la estación de trabajo donde se realizará la copia del respaldo de la base de datos")
                cmbEstacion.Focus()
                Return False
            End If

            ' When the query returns Nothing, the station is treated as not existing.
            Dim dtEstacion As DataTable = gf.SQLTable("SELECT estacion FROM estaciones WHERE estacion ='" & Replace(Trim(cmbEstacion.Text), "'", "''") & "'", ConnectionString)
            If dtEstacion Is Nothing Then
                MsgBox("La estación de trabajo seleccionada no existe, debe seleccionar una estación de la lista")
                cmbEstacion.Focus()
                Return False
            End If
            If dtEstacion.Rows.Count = 0 Then
                MsgBox("La estación de trabajo seleccionada no existe, debe seleccionar una estación de la lista")
                cmbEstacion.Focus()
                Return False
            End If
            dtEstacion = Nothing
        End If

        If Trim(txtNombre.Text) = "" Then
            MsgBox("Debe indicar el nombre que tendrá el respaldo de la base de datos")
            txtNombre.Focus()
            Return False
        ElseIf Trim(txtUbicacionEnElServidor.Text) = "" Then
            MsgBox("Debe indicar la ubicación del respaldo de la base de datos en el servidor")
            txtUbicacionEnElServidor.Focus()
            Return False
        ElseIf Trim(txtUbicacionLocal1.Text) = "" Then
            MsgBox("Debe indicar la ubicación local de la copia del respaldo de la base de datos")
            txtUbicacionLocal1.Focus()
            Return False
        Else

            If bRevisionAntesDelRespaldo Then
                If rdbCada.Checked Then
                    If Trim(cmbCada.Text) = "" Then
                        MsgBox("Debe indicar el intervalo de tiempo en el que se realizará el respaldo de la base de datos")
                        cmbCada.Focus()
                        Return False
                    End If
                ElseIf rdbLosDias.Checked Then
                    ' The "on these days" mode needs at least one weekday checked.
                    If chkLunes.Checked = False And chkMartes.Checked = False And chkMiercoles.Checked = False And chkJueves.Checked = False And chkViernes.Checked = False And chkSabado.Checked = False And chkDomingo.Checked = False Then
                        MsgBox("Debe indicar por lo menos un día en el que se realizará el respaldo de la base de datos")
                        chkLunes.Focus()
                        Return False
                    End If
                ElseIf rdbFechas.Checked Then
                    ' Checks for dates from today onward, comparing against a "yyyyMMdd" literal.
                    ' The station comes from the Estacion field, not from the combo box, and dates
                    ' are stored by the separate calendar module, not by this form.
                    Dim dtFechas As DataTable = gf.SQLTable("SELECT fecha FROM fechasDeRespaldo WHERE estacion = '" & Replace(Estacion, "'", "''") & "' AND fecha >= '" & Now.Date().ToString("yyyyMMdd") & "' ORDER BY fecha", ConnectionString)
                    If dtFechas Is Nothing Then
                        MsgBox("Debe indicar por lo menos una fecha específica para realizar el respaldo de la base de datos")
                        btnFechas.Focus()
                        Return False
                    ElseIf dtFechas.Rows.Count = 0 Then
                        MsgBox("Debe indicar por lo menos una fecha específica para realizar el respaldo de la base de datos")
                        btnFechas.Focus()
                        Return False
                    End If
                    dtFechas = Nothing
                End If
            End If

            Return True
        End If
    End Function

    Private Sub btnFechas_Click(sender As System.Object, e As System.EventArgs) Handles btnFechas.Click
        ' Hands the connection, user, station and application path to tools.RunFromDatabase under
        ' the key RESPALDOCALENDARIO. The dates that module stores are what ValidaDatos checks.
        tools.RunFromDatabase("RESPALDOCALENDARIO", ConnectionString, "", Usuario, Estacion, AppPath, Nothing, "")
    End Sub

    Private Sub btnCrearRespaldo_Click(sender As System.Object, e As System.EventArgs) Handles btnCrearRespaldo.Click
        ' The button stays disabled while the blocking backup runs, so a second click cannot start
        ' another backup. It is re-enabled on every path.
        btnCrearRespaldo.Enabled = False
        If ValidaDatos(True) = False Then
            btnCrearRespaldo.Enabled = True
            Exit Sub
        End If

        ' The file name is the trimmed name, a space, today's date as ddMMyyyy, and ".bak". This
        ' gives one file per day, which is why CrearRespaldo only copies when that file already
        ' exists.
        CrearRespaldo(Trim(txtUbicacionEnElServidor.Text), Trim(txtNombre.Text) & " " & Now.ToString("ddMMyyyy") + ".bak", ConnectionString)

        If Not lRespaldoConError Then MessageBox.Show("Operación concluida", "Respaldos", MessageBoxButtons.OK, MessageBoxIcon.Information)

        btnCrearRespaldo.Enabled = True
    End Sub

    Private Sub btnEliminar_Click(sender As System.Object, e As System.EventArgs) Handles btnEliminar.Click
        If MessageBox.Show("Desea eliminar la configuración para la estación de trabajo seleccionada", "Respaldos", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            If Len(strSBSQL.ToString) > 0 Then strSBSQL.Remove(0, Len(strSBSQL.ToString))
            strSBSQL.Append("DELETE FROM respaldos WHERE estacion = '")
            strSBSQL.Append(Replace(Trim(cmbEstacion.Text), "'", "''"))
            strSBSQL.Append("'")

            ' The delete is tried up to three times. Only a third result other than "Ok." shows
            ' the error and leaves the form as it was.
            If gf.ExecSQL(strSBSQL.ToString(), ConnectionString) <> "Ok." Then
                If gf.ExecSQL(strSBSQL.ToString(), ConnectionString) <> "Ok." Then
                    If gf.ExecSQL(strSBSQL.ToString(), ConnectionString) <> "Ok." Then
                        MessageBox.Show("No se pudo guardar la información, inténtelo nuevamente", "Respaldos", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                End If
            End If

            ' Reloads the form, which now finds no row for the station. Operacion returns to
            ' "ALTA" and the controls go back to their defaults.
            BuscaDatosDelRespaldo()

        End If
    End Sub

    Private Sub btnGuardar_Click(sender As System.Object, e As System.EventArgs) Handles btnGuardar.Click
        GuardaDatos()
    End Sub

    Private Sub btnGuardarYSalir_Click(sender As System.Object, e As System.EventArgs) Handles btnGuardarYSalir.Click
        GuardaDatos(True)
    End Sub

    ''' <summary>
    ''' Saves in two steps: first the station's own row, then the shared name and server folder. If
    ''' the second step fails after an insert, the new row is deleted again, so a failed save does
    ''' not leave a half-created configuration.
    ''' </summary>
    Public Sub GuardaDatos(Optional ByVal bCerrar As Boolean = False)
        Dim strMsgError As String, unaVez As Integer, cada As Integer, enFechas As Integer
        Dim losDias As Integer, lunes As Integer, domingo As Integer, sabado As Integer
        Dim viernes As Integer, jueves As Integer, miercoles As Integer, martes As Integer

        ' The schedule details are not checked here. A mode can be saved with no weekday or no
        ' date and is rejected only when a backup is attempted.
        If ValidaDatos() = False Then
            Exit Sub
        End If

        Dim strCampoSinTexto As String = ""


        unaVez = 0
        cada = 0
        losDias = 0
        lunes = 0
        domingo = 0
        sabado = 0
        viernes = 0
        jueves = 0
        miercoles = 0
        martes = 0
        enFechas = 0
        strMsgError = ""

        ' Exactly one of unaVez, cada, losDias and enFechas becomes 1, matching the checked radio
        ' button. Weekday flags are set only in the losDias mode.
        If rdbUnaPorDia.Checked Then
            unaVez = 1
        ElseIf rdbCada.Checked Then
            cada = 1
        ElseIf rdbLosDias.Checked Then
            losDias = 1
            If chkLunes.Checked Then lunes = 1
            If chkMartes.Checked Then martes = 1
            If chkMiercoles.Checked Then miercoles = 1
            If chkJueves.Checked Then jueves = 1
            If chkViernes.Checked Then viernes = 1
            If chkSabado.Checked Then sabado = 1
            If chkDomingo.Checked Then domingo = 1
        ElseIf rdbFechas.Checked Then
            enFechas = 1
        End If

        sql.Reset()
        If Operacion = "ALTA" Then
            sql.CreateInsert("respaldos")
            sql.AddField("estacion", Trim(cmbEstacion.Text))
        Else
            ' Updates the row whose key equals the combo-box station, quoted the same way as in
            ' the other queries.
            sql.CreateUpdate("respaldos", "estacion = '" & Replace(Trim(cmbEstacion.Text), "'", "''") & "'")
        End If
        sql.AddField("ubicacionLocal1", Trim(txtUbicacionLocal1.Text))
        sql.AddField("ubicacionLocal2", Trim(txtUbicacionLocal2.Text))
        sql.AddField("unaVez", unaVez)
        sql.AddField("cada", cada)
        ' The count and unit are saved in every mode, not only in the "every" mode, so
        ' BuscaDatosDelRespaldo reads them back only when cada is 1.
        sql.AddField("unaCada", CDbl(nudNumero.Value))
        sql.AddField("unaCadaTiempo", Trim(cmbCada.Text))
        sql.AddField("losDias", losDias)
        sql.AddField("lunes", lunes)
        sql.AddField("martes", martes)
        sql.AddField("miercoles", miercoles)
        sql.AddField("jueves", jueves)
        sql.AddField("viernes", viernes)
        sql.AddField("sabado", sabado)
        sql.AddField("domingo", domingo)
        sql.AddField("enFechas", enFechas)
        ' Seconds are forced to 00, so 14:30:45 is stored as "14:30:00", which
        ' BuscaDatosDelRespaldo parses back with TimeSpan.TryParse.
        sql.AddField("horaDelRespaldo", dtpHora.Value.ToString("HH:mm:00"))

        strMsgError = sql.Exec()

        If strMsgError <> "Ok." Then
            MsgBox("No se pudo guardar la información, inténtelo nuevamente")
            Exit Sub
        End If

        sql.Reset()
        ' The empty condition is what lets the name and server folder be shared by all stations,
        ' matching the first-row read in BuscaDatosDelRespaldo.
        sql.CreateUpdate("respaldos", "")
        sql.AddField("nombre", Trim(txtNombre.Text))
        sql.AddField("ubicacionEnElServidor", Trim(txtUbicacionEnElServidor.Text))
        strMsgError = sql.Exec()

        If strMsgError <> "Ok." Then
            If Operacion = "ALTA" Then
                gf.ExecSQL("DELETE FROM respaldos WHERE estacion = '" & Replace(Trim(cmbEstacion.Text), "'", "''") & "'", ConnectionString)
            End If
            MsgBox("No se pudo guardar la información, inténtelo nuevamente")
            Exit Sub
        End If

        ' After the first successful save, later saves update this row instead of trying to insert
        ' it again under the same key.
        Operacion = "MODIFICACION"

        If bCerrar Then
            Me.Close()
        End If
    End Sub

    Private Sub btnSalir_Click(sender As System.Object, e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

End Class
