Imports SQLCloudV24
Imports DPUruNet
Imports System.Globalization
Imports System.Net

''' <summary>
''' Shows a login dialog that takes a user name and password, either typed in or recovered from a
''' fingerprint read, and reports the outcome through ReturnValue. StartProcess must be called after
''' ConnectionString and AppPAth are set. It configures the form and blocks in ShowDialog, and the
''' Load event inside that call opens the first attached reader and starts an asynchronous capture.
''' Each capture arrives in OnCaptured, which compares the print with every stored template. On a
''' match it fills the text boxes from the usuarios table and runs testLogin, the same path the
''' buttons take. testLogin checks the station, can validate the account against a cloud service
''' through GetCydaroUser, compares the stored shifted password and closes the form, and closing
''' cancels the capture and disposes the reader.
''' </summary>
Public Class MainClass
    Public ConnectionString As String = ""
    Public AppPAth As String = ""
    ''' <summary>
    ''' Stays empty unless btnOut sets "ABORTAR" or a successful testLogin sets
    ''' "Ok.&gt;&gt;user&gt;&gt;area&gt;&gt;station", so the caller can tell cancel, success and any
    ''' other close apart.
    ''' </summary>
    Public ReturnValue As String = ""
    Public sql As New SQLServerTools
    Public gf As New GlobalFunctions
    Public AppPathTemp As String = ""
    ''' <summary>
    ''' When False, testLogin skips the cloud check whatever cfd_datos says.
    ''' </summary>
    Public useCydaRo As Boolean = True


    ''' <summary>
    ''' Any exception thrown out of StartProcess is shown in a critical message box and also written
    ''' to the console.
    ''' </summary>
    Public Sub Main()
        Call InitializeComponent()
        Try
            Call StartProcess()
        Catch exc As Exception
            MsgBox(exc.ToString, vbCritical)
            Console.WriteLine(exc.ToString)
        End Try
    End Sub

    Public Sub StartProcess()
        sql.SetConnection(ConnectionString)
        ' Every status message passes this folder to sendMessage.
        AppPathTemp = AppPAth & "\temp"
        gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "*FenriBex POS Login", AppPathTemp, Color.AliceBlue)


        ' Images load from paths under AppPAth, so a missing file throws here and ends
        ' StartProcess through Main's catch.
        picLogo.Image = System.Drawing.Bitmap.FromFile(AppPAth & "/imagenes/logo_small5.png")
        btnConfirm.Image = System.Drawing.Bitmap.FromFile(AppPAth & "/imagenes/oksmall.png")
        btnDefault.Image = System.Drawing.Bitmap.FromFile(AppPAth & "/interface/imagenes/DefaultUser.png")
        btnOut.Image = System.Drawing.Bitmap.FromFile(AppPAth & "/imagenes/cancelsmall2.png")


        ' Without a supplied connection string, a local default is used and pushed into sql again,
        ' because sql was already given the empty value above.
        If String.IsNullOrEmpty(ConnectionString) Then
            ConnectionString = "Data Source=tcp:localhost,53100;" &
            "Initial Catalog = FenriBex20;" &
            "Persist Security Info=True;" &
            "User ID=sa; Password=YOUR_PASSWORD"
            sql.SetConnection(ConnectionString)
        End If


        ' The later assignment of None is the one that takes effect, so the dialog ends up
        ' frameless and centered.
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.FormBorderStyle = FormBorderStyle.None

        Me.StartPosition = FormStartPosition.CenterScreen

        ' AutoCompletar builds its own SQLServerTools and uses the connection string passed in.
        AutoCompletar(txtUsuario, ConnectionString)

        ' A station name saved in MiEstacion.txt is loaded and locked. Otherwise the user types
        ' one, and testLogin checks it against estaciones.
        If System.IO.File.Exists(AppPAth & "\configuracion\MiEstacion.txt") Then
            txtEstacion.Text = System.IO.File.ReadAllText(AppPAth & "\configuracion\MiEstacion.txt")
            txtEstacion.Enabled = False
        End If

        ' Blocks until testLogin, btnOut or the user closes the form, and the Load event and
        ' fingerprint capture run while it is open.
        Me.ShowDialog()


    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call ObtieneLector()

    End Sub

    ''' <summary>
    ''' Uses only the first reader in the collection. With no reader, or on any exception, it posts
    ''' a red message and returns False, so typed logins still work.
    ''' </summary>
    Private Function ObtieneLector() As Boolean
        Try
            _readers = ReaderCollection.GetReaders()

            If _readers.Count > 0 Then
                _currentReader = _readers.Item(0)
                If OpenReader() Then
                    StartCaptureAsync(AddressOf Me.OnCaptured)
                    Return True
                Else
                    Return False
                End If
            Else
                gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "No se encontró el lector", AppPathTemp, Color.Red)
                Return False
            End If
        Catch ex As Exception
            gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, String.Format("Error: {0}", ex.Message), AppPathTemp, Color.Red)
            Return False
        End Try
    End Function


    Private Const DPFJ_PROBABILITY_ONE As Integer = 2147483647
    Dim _readers As ReaderCollection
    Dim _currentReader As Reader
    ''' <summary>
    ''' Set by open, status, capture or conversion failures, and CancelCaptureAndCloseReader then
    ''' drops the reader reference.
    ''' </summary>
    Dim _reset As Boolean

    ''' <summary>
    ''' Opens the device with cooperative priority. Reset is cleared first, so only a failure in
    ''' this attempt leaves it set.
    ''' </summary>
    Public Function OpenReader() As Boolean
        Dim res As Constants.ResultCode = Constants.ResultCode.DP_DEVICE_FAILURE
        Reset = False

        res = _currentReader.Open(Constants.CapturePriority.DP_PRIORITY_COOPERATIVE)

        If res <> Constants.ResultCode.DP_SUCCESS Then
            gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, String.Format("Error: {0}", res), AppPathTemp, Color.Red)
            Reset = True
            Return False
        End If

        Return True
    End Function

    Public Property Reset() As Boolean
        Get
            Return _reset
        End Get
        Set(ByVal value As Boolean)
            _reset = value
        End Set
    End Property

    Public Property CurrentReader() As Reader
        Get
            Return _currentReader
        End Get

        Set(ByVal value As Reader)
            _currentReader = value
        End Set
    End Property

    ''' <summary>
    ''' The handler is attached before capture starts, so a result that arrives quickly is still
    ''' delivered to OnCaptured.
    ''' </summary>
    Public Function StartCaptureAsync(ByVal OnCaptured As Reader.CaptureCallback) As Boolean
        ' Activate capture handler
        AddHandler _currentReader.On_Captured, OnCaptured

        ' Call capture
        If Not CaptureFingerAsync() Then
            Return False
        End If

        Return True
    End Function

    Public Function CaptureFingerAsync() As Boolean

        Try

            GetStatus()

            ' Asks for an ANSI 381 image at the reader's first listed resolution, and the image
            ' comes back later through On_Captured. A failing code is raised as an exception so
            ' the catch posts it and returns False.
            Dim captureResult As Constants.ResultCode = _currentReader.CaptureAsync(Constants.Formats.Fid.ANSI381_2004, Constants.CaptureProcessing.DP_IMG_PROC_DEFAULT, _currentReader.Capabilities.Resolutions(0))
            If captureResult <> Constants.ResultCode.DP_SUCCESS Then
                _reset = True
                Throw New Exception("" & captureResult.ToString())
            End If

        Catch ex As Exception
            ' Send message if any
            gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, String.Format("Error: {0}", ex.ToString), AppPathTemp, Color.Red)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' A BUSY reader only waits 50 ms and returns without checking again. NEED_CALIBRATION triggers
    ''' calibration, and any other state that is not READY throws.
    ''' </summary>
    Public Sub GetStatus()
        Dim statusRes As Constants.ResultCode = _currentReader.GetStatus()

        If (statusRes <> Constants.ResultCode.DP_SUCCESS) Then
            If (Not CurrentReader Is Nothing) Then
                _reset = True
                Throw New Exception("" & statusRes.ToString())
            End If
        End If

        If (_currentReader.Status.Status = Constants.ReaderStatuses.DP_STATUS_BUSY) Then
            Threading.Thread.Sleep(50)
        Else
            If (_currentReader.Status.Status = Constants.ReaderStatuses.DP_STATUS_NEED_CALIBRATION) Then
                _currentReader.Calibrate()
            Else
                If (_currentReader.Status.Status <> Constants.ReaderStatuses.DP_STATUS_READY) Then
                    Throw New Exception("Reader Status - " & CurrentReader.Status.Status.ToString())
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when there is image data and a success code. A failing code marks reset
    ''' and throws. Missing data with a success code returns False quietly only when the quality is
    ''' CANCELED, and throws with the quality otherwise.
    ''' </summary>
    Public Function CheckCaptureResult(ByVal captureResult As CaptureResult) As Boolean
        If captureResult.Data Is Nothing Or captureResult.ResultCode <> Constants.ResultCode.DP_SUCCESS Then

            If (captureResult.ResultCode <> Constants.ResultCode.DP_SUCCESS) Then
                _reset = True
                Throw New Exception("" & captureResult.ResultCode.ToString())
            End If

            If (captureResult.Quality <> Constants.CaptureQuality.DP_QUALITY_CANCELED) Then
                Throw New Exception("Quality - " & captureResult.Quality.ToString())
            End If

            Return False
        End If

        Return True
    End Function

    Private Sub Form_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        CancelCaptureAndCloseReader(AddressOf Me.OnCaptured)
    End Sub

    ''' <summary>
    ''' Cancels any pending capture before disposing. The reference is cleared only when _reset
    ''' records a failure.
    ''' </summary>
    Public Sub CancelCaptureAndCloseReader(ByVal OnCaptured As Reader.CaptureCallback)
        If (Not _currentReader Is Nothing) Then

            CurrentReader.CancelCapture()
            CurrentReader.Dispose()

            If (_reset) Then
                CurrentReader = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' When called off the form's thread, it re-posts itself with BeginInvoke so that the controls
    ''' are touched only on the UI thread.
    ''' </summary>
    Public Sub OnCaptured(ByVal captureResult As CaptureResult)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Reader.CaptureCallback(AddressOf Me.OnCaptured), captureResult)
            Return
        End If
        Try
            If Not CheckCaptureResult(captureResult) Then Return

            ' Create feature set out of finger image 
            Dim resultConversion As DataResult(Of Fmd) = FeatureExtraction.CreateFmdFromFid(captureResult.Data, Constants.Formats.Fmd.ANSI)


            ' Only a too-small-area result leaves Reset alone. Every conversion failure is still
            ' raised and posted by the catch below.
            If resultConversion.ResultCode <> Constants.ResultCode.DP_SUCCESS Then
                If resultConversion.ResultCode <> Constants.ResultCode.DP_TOO_SMALL_AREA Then
                    Reset = True
                End If
                Throw New Exception("" & resultConversion.ResultCode.ToString())
            End If

            If Not CheckCaptureResult(captureResult) Then Return

            ' A stored template matches when its comparison score is below 21475, so lower means
            ' closer here. For example, rows scoring 30000 and then 5000 are accepted at the
            ' second row.
            Dim score As Integer = 21475

            Dim encontrado As Boolean = False
            Dim fmds As Data.DataTable


            ' Every stored template is loaded and compared one at a time, so the work grows with
            ' the number of rows.
            fmds = sql.SQLTable("SELECT * FROM usuarioshuella")

            For Each row As DataRow In fmds.Rows

                ' Match finger image feaures with feature set
                Dim fmdLeido As New Fmd(row("huella"), Constants.Formats.Fmd.ANSI, "1.0.0")


                Dim result As Object
                ' Both feature sets are compared on their first view, index 0.
                result = Comparison.Compare(resultConversion.Data, 0, fmdLeido, 0)

                If result.Score < score Then
                    If result.ResultCode = Constants.ResultCode.DP_SUCCESS Then
                        Dim drX As DataTable
                        ' A matching template whose user is no longer in usuarios is skipped, and
                        ' the search moves on to the next row.
                        drX = sql.SQLTable("SELECT usuario, clave FROM usuarios WHERE usuario = '" & row("usuario").ToString().Replace("'", "''") & "'")
                        If drX.Rows.Count > 0 Then
                            encontrado = True
                            txtUsuario.Text = drX.Rows(0)("usuario")
                            ' The stored password is unshifted with the same key testLogin uses,
                            ' so the login runs just as if the user had typed it.
                            txtPassword.Text = Decrypta(drX.Rows(0)("clave"), 777)
                            Call testLogin()
                            Exit Sub
                        Else
                            drX.Dispose()
                        End If
                    Else
                        Console.WriteLine("No identificado")
                    End If
                End If
            Next
            fmds.Dispose()


            ' Reached only when no row both matched and had an existing user.
            If encontrado = False Then
                gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Usuario no reconocido", AppPathTemp, Color.Red)
            End If



        Catch ex As Exception
            gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Error al leer la huella: " & ex.ToString, AppPathTemp, Color.Red)
            ' Send message if any
        End Try
    End Sub

    ''' <summary>
    ''' Each failed check posts a red message and leaves the form open. Only the final success path
    ''' sets ReturnValue and closes the form.
    ''' </summary>
    Sub testLogin()

        ' A user name containing a semicolon is refused before any query uses it.
        If txtUsuario.Text.IndexOf(";") >= 0 Then
            gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Datos incorrectos de la cuenta", AppPathTemp, Color.Red)
            Exit Sub
        End If


        Dim dtCfdDatos As Data.DataTable

        dtCfdDatos = sql.SQLTable("SELECT * FROM cfd_datos")
        Dim loginporazure As Boolean
        ' The cloud check runs only when useCydaRo is True, cfd_datos has a row, and loginporazure
        ' parses to 1. Text that Val2 cannot parse counts as 0.
        If dtCfdDatos.Rows.Count > 0 AndAlso useCydaRo Then
            If Val2(dtCfdDatos.Rows(0)("loginporazure")) = 1 Then
                loginporazure = True
            End If

            If loginporazure Then
                Dim valida As String
                valida = GetCydaroUser()
                ' The reply must equal "Ok." exactly. The empty string returned when no internet
                ' connection is found also stops the login here.
                If valida <> "Ok." Then
                    gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, valida, AppPathTemp, Color.Red)
                    Exit Sub
                End If
            End If
        End If

        Dim dtEstacion As Data.DataTable
        Dim dtConteo As Data.DataTable
        dtEstacion = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & txtEstacion.Text.Trim.ToUpper.Replace("'", "''") & "'")
        If dtEstacion.Rows.Count = 0 Then
            gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "La estación de trabajo no existe", AppPathTemp, Color.Red)
            Exit Sub
        End If


        ' When usuarios is empty, a supervisor account SUP is seeded so that btnDefault can log
        ' in. SQL Server comparisons ignore trailing spaces, so the padded name still matches
        ' 'SUP'.
        dtConteo = sql.SQLTable("SELECT COUNT(*) FROM usuarios")
        If dtConteo.Rows(0)(0) = 0 Then
            sql.Reset()
            sql.CreateInsert("usuarios")
            sql.AddField("usuario", "SUP    ")
            sql.AddField("nombre", "SUPERVISOR DEL SISTEMA")
            sql.AddField("clave", Encrypta("SUP", 777))
            sql.AddField("area", "ADMIN")
            sql.AddField("camfecha", 1)
            sql.AddField("periodos", 1)
            sql.AddField("numpoliza", 1)
            sql.AddField("cydaro", "")
            sql.Exec()
        End If
        Dim dtUsuario As Data.DataTable

        dtUsuario = sql.SQLTable("SELECT * FROM usuarios WHERE usuario = '" & txtUsuario.Text.Trim.ToUpper.Replace("'", "''") & "'")

        If dtUsuario.Rows.Count = 0 Then
            gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Datos incorrectos de la cuenta", AppPathTemp, Color.Red)
            Exit Sub
        End If


        ' The typed password is trimmed and upper-cased before the comparison, so a stored
        ' password matches only if it unshifts to upper-case text. GetCydaroUser upper-cases
        ' passwords before shifting them.
        If txtPassword.Text.Trim.ToUpper() <> Decrypta(dtUsuario.Rows(0)("clave"), 777) Then
            gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Datos incorrectos de la cuenta (password)", AppPathTemp, Color.Red)
            Exit Sub
        End If


        gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Cuenta Ok.", AppPathTemp, Color.YellowGreen)
        ' For example, user ana with area ADMIN at station CAJA1 gives "Ok.>>ANA>>ADMIN>>CAJA1".
        ' The area is copied from the row as stored.
        ReturnValue = "Ok." & ">>" & txtUsuario.Text.Trim.ToUpper & ">>" & dtUsuario.Rows(0)("area") & ">>" & txtEstacion.Text.Trim.ToUpper

        Me.Close()
    End Sub

    ''' <summary>
    ''' Attaches every user name as suggest-and-append completion on the box and also returns the
    ''' collection.
    ''' </summary>
    Private Function AutoCompletar(ByVal Control As TextBox, ByVal ConnectionString As String) As System.Windows.Forms.AutoCompleteStringCollection
        Dim TextAuto As New System.Windows.Forms.AutoCompleteStringCollection
        Dim dt As DataTable
        Dim sql As New SQLServerTools
        Dim cSQL As String

        cSQL = "SELECT usuario FROM usuarios"
        dt = sql.SQLTable(cSQL, ConnectionString)
        Dim n As Integer
        For n = 0 To dt.Rows.Count - 1
            TextAuto.AddRange(New String() {dt.Rows(n).Item("usuario").ToString})
        Next


        Control.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Control.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Control.AutoCompleteCustomSource = TextAuto

        Return TextAuto
    End Function

    ''' <summary>
    ''' Subtracts a fixed offset from each character code, where the offset is CLng(nLlave / 256 *
    ''' 4). Key 777 gives 12.14, rounded to 12, which turns "O" (79) back into "C" (67).
    ''' </summary>
    Function Decrypta(ByVal cTexto As String, ByVal nLlave As Integer) As String
        Dim cValor As String
        Dim nAscii As Long
        Dim cRetorna As String
        Dim nCont As Long
        Dim nX As Long
        nCont = Len(Trim(cTexto))
        cRetorna = ""
        nX = CLng((nLlave / 256) * 4)
        For nAscii = 1 To nCont
            cValor = Chr(Asc(Mid(cTexto, nAscii, 1)) - nX)
            cRetorna = cRetorna & cValor
        Next
        Decrypta = cRetorna
    End Function


    ''' <summary>
    ''' Returns "" when offline, a Spanish error when cloud data is missing or access is refused,
    ''' and otherwise the text from IsUserValid. On a reply starting "Ok." the local row is inserted
    ''' or updated with the shifted upper-case password, the cloud group as area and the permission
    ''' string. On "El usuario no existe" the local row is deleted.
    ''' </summary>
    Public Function GetCydaroUser() As String

        sql.SetConnection(ConnectionString)
        GetCydaroUser = ""
        If CheckForInternetConnection() = True Then

            Dim c As Data.DataTable

            c = sql.SQLTable("SELECT * FROM cfd_datos")

            If c.Rows.Count = 0 Then
                Return "No existen datos de la cuenta de la nube"
            End If
            Dim cloud As New SQLCloud
            cloud.StartSQLCloud(c.Rows(0)("usuarioAzure"), c.Rows(0)("passwordazure"))
            If cloud.authorizedAccess() = False Then
                Return "No se autorizo el acceso a la cuenta"
            End If

            GetCydaroUser = cloud.IsUserValid(cloud, cloud.getAccount(), txtUsuario.Text, txtPassword.Text)

            If GetCydaroUser.StartsWith("Ok.") Then
                'Si es OK, trae los permisos
                sql.SQLExec("ALTER TABLE usuarios ADD cydaro NVARCHAR(250)")
                Dim pGrupo As String
                Dim p = sql.SQLTable("SELECT * FROM usuarios WHERE usuario = '" & txtUsuario.Text.Trim.Replace("'", "''") & "'", ConnectionString)
                pGrupo = cloud.grupo
                If p.Rows.Count = 0 Then
                    sql.Reset()
                    sql.CreateInsert("usuarios")
                    sql.AddField("usuario", txtUsuario.Text.Trim)
                    sql.AddField("nombre", txtUsuario.Text.Trim)
                    sql.AddField("clave", Encrypta(txtPassword.Text.Trim.ToUpper, 777))
                    sql.AddField("area", pGrupo)
                    sql.AddField("camfecha", 1)
                    sql.AddField("periodos", 1)
                    sql.AddField("numpoliza", 1)
                    sql.AddField("cydaro", cloud.permisos)
                    sql.Exec()
                Else
                    sql.Reset()
                    sql.CreateUpdate("usuarios", "usuario = '" & txtUsuario.Text.Trim.Replace("'", "''") & "'")
                    sql.AddField("clave", Encrypta(txtPassword.Text.Trim.ToUpper, 777))
                    sql.AddField("area", pGrupo)
                    sql.AddField("cydaro", cloud.permisos)
                    sql.Exec()
                End If


            Else
                If GetCydaroUser = "El usuario no existe" Then
                    sql.SQLExec("DELETE FROM usuarios WHERE usuario = '" & txtUsuario.Text.Trim.Replace("'", "''") & "'")
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Reads a single flag at zero-based position nPermiso, and any string shorter than 200
    ''' characters grants nothing. For example, a "1" at index 5 makes permiso(5, permisos) True.
    ''' </summary>
    Public Shared Function permiso(nPermiso As Integer, permisos As String) As Boolean
        If permisos.Length < 200 Then
            Return False
        Else
            If permisos.Substring(nPermiso, 1) = "1" Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Reverses Decrypta by adding the same offset, so key 777 turns "C" into "O". On Error Resume
    ''' Next keeps the loop going after a failing character.
    ''' </summary>
    Public Function Encrypta(ByVal cTexto As String, ByVal nLlave As Integer) As String
        On Error Resume Next
        Dim cValor As String
        Dim nAscii As Long
        Dim cRetorna As String
        Dim nCont As Long
        Dim nX As Long
        nCont = Len(cTexto)
        cRetorna = ""

        nX = CLng((nLlave / 256) * 4)
        For nAscii = 1 To nCont
            cValor = Chr(Asc(Mid(cTexto, nAscii, 1)) + nX)
            cRetorna = cRetorna & cValor
        Next
        Encrypta = cRetorna
    End Function
    ''' <summary>
    ''' Accepts unsigned en-US decimals with thousands separators, so "1,234.5" gives 1234.5. A null
    ''' value, a sign or any other unparseable text returns 0.
    ''' </summary>
    Public Function Val2(ByVal s As Object) As Decimal
        Try
            Dim styles As Object
            styles = NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands
            Dim culture As Object
            culture = New CultureInfo("en-US")
            Val2 = Decimal.Parse(s, styles, culture)
        Catch ex As Exception
            Val2 = 0
        End Try
    End Function

    ''' <summary>
    ''' The check only opens the stream and never reads it. Any exception, such as a timeout or a
    ''' name lookup failure, counts as offline.
    ''' </summary>
    Public Function CheckForInternetConnection() As Boolean
        Try
            Using client = New WebClient()
                ' The setting InternetCheckUrl of the program's .config points the check elsewhere.
                Using reader = client.OpenRead(If(System.Configuration.ConfigurationManager.AppSettings("InternetCheckUrl"), "http://www.google.com"))
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Sub btnConfirm_Click(sender As Object, e As EventArgs) Handles btnConfirm.Click
        Call testLogin()
    End Sub

    ''' <summary>
    ''' Fills in SUP/SUP, the account that testLogin seeds into an empty usuarios table.
    ''' </summary>
    Private Sub btnDefault_Click(sender As Object, e As EventArgs) Handles btnDefault.Click
        txtUsuario.Text = "SUP"
        txtPassword.Text = "SUP"
        Call testLogin()
    End Sub

    Private Sub btnOut_Click(sender As Object, e As EventArgs) Handles btnOut.Click
        ' Lets the caller tell a cancel apart from a successful login.
        ReturnValue = "ABORTAR"
        Me.Close()
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnConfirm.MouseEnter, btnOut.MouseEnter, btnDefault.MouseEnter
        Dim x As Button
        x = sender
        ' The hover color is reset by btn_MouseLeave.
        x.BackColor = System.Drawing.Color.Beige
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnConfirm.MouseLeave, btnOut.MouseLeave, btnDefault.MouseLeave
        Dim x As Button
        x = sender
        ' Sets the buttons to an olive tone (192,192,0) when the pointer leaves.
        x.BackColor = Color.FromArgb(192, 192, 0)
    End Sub
End Class
