Imports DPUruNet
Imports DPUruNet.Constants

Public Class MainClass
    ''' <summary>
    ''' Used by sql.SetConnection in StartProcess and GetCydaroUser, and passed to AutoCompletar;
    ''' when it is still empty at startup, StartProcess replaces it with a built-in local connection
    ''' string before the second SetConnection call.
    ''' </summary>
    Public ConnectionString As String = ""
    Public AppPAth As String = ""
    ''' <summary>
    ''' Result of the dialog: it holds the trimmed, upper-cased user name after testLogin succeeds
    ''' and is set to empty when the user cancels, so callers read it after ShowDialog returns.
    ''' </summary>
    Public ReturnValue As String = ""
    Public sql As New SQLCloudV24.SQLServerTools
    Public gf As New SQLCloudV24.GlobalFunctions
    Public AppPathTemp As String = ""
    Public useCydaRo As Boolean = True

    ''' <summary>
    ''' Builds the form's controls and then runs StartProcess; any exception escaping startup is
    ''' shown in a message box and written to the console, and the form is not shown in that case.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        Try


            StartProcess()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    Sub StartProcess()
        sql.SetConnection(ConnectionString)

        AppPathTemp = AppPAth & "\temp"

        ' Only the first reader that is found is used; it is opened cooperatively and its capture
        ' callback is registered before the form is shown, so a finger placed while the dialog is
        ' open is handled by OnCaptured.
        _readers = ReaderCollection.GetReaders()
        If _readers.Count > 0 Then
            _currentReader = _readers(0)
            _currentReader.Open(Constants.CapturePriority.DP_PRIORITY_COOPERATIVE)

            StartCaptureAsync(New Reader.CaptureCallback(AddressOf Me.OnCaptured))

            ' The fingerprint hint image is added only when a reader exists; with no reader the
            ' user sees the red message and can still log in by typing.
            Dim pbTouch As New PictureBox

            pbTouch.Location = New System.Drawing.Point(770, 320)
            pbTouch.Size = New System.Drawing.Size(113, 90)
            pbTouch.SizeMode = PictureBoxSizeMode.StretchImage
            pbTouch.Image = System.Drawing.Image.FromFile(AppPAth & "/imagenes/huellasmall.png")
            pbTouch.Visible = True
            Me.Controls.Add(pbTouch)


        Else
            gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "No se encontró el lector", AppPathTemp, Color.Red)

        End If

        gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "*FenriBex POS Login", AppPathTemp, Color.AliceBlue)


        btnConfirm.Image = System.Drawing.Image.FromFile(AppPAth & "/imagenes/oksmall.png")
        btnOut.Image = System.Drawing.Image.FromFile(AppPAth & "/imagenes/cancelsmall2.png")

        ' SQL access uses the built-in default only if no connection string was supplied;
        ' SetConnection is then called again so sql uses the final value.
        If String.IsNullOrEmpty(ConnectionString) Then
            ConnectionString = "Data Source=tcp:localhost,53100;Initial Catalog = FenriBex20;Persist Security Info=True;User ID=sa; Password=<password>"
        End If
        sql.SetConnection(ConnectionString)

        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog

        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None

        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen

        ' The autocomplete list is loaded once, before the modal loop starts, and does not refresh
        ' while the dialog is open.
        AutoCompletar(txtUsuario, ConnectionString)

        ' Blocks until Me.Close is called by testLogin or btnOut, so StartProcess returns only
        ' after ReturnValue is final.
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Shared by the Confirm button and by fingerprint matching, which fills both text boxes first;
    ''' every failure path shows a red message and leaves the form open.
    ''' </summary>
    Sub testLogin()
        If txtUsuario.Text.IndexOf(";") >= 0 Then
            Call gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Datos incorrectos de la cuenta", AppPathTemp, Color.Red)
            Exit Sub
        End If

        ' Single quotes are doubled so a name such as O'NEIL stays inside the string literal; the
        ' lookup uses the trimmed, upper-cased name.
        Dim dt As DataTable = sql.SQLTable("SELECT * FROM usuarios WHERE usuario = '" & txtUsuario.Text.Trim.ToUpper.Replace("'", "''") & "'")
        If dt.Rows.Count = 0 Then
            Call gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Datos incorrectos de la cuenta", AppPathTemp, Color.Red)
            Exit Sub
        End If
        ' Passwords are compared case-insensitively by upper-casing the typed value; the stored
        ' value is decrypted rather than the typed one encrypted. Example with key 777: a stored
        ' "M" (code 77) decrypts to "A" (65), so typing "a" passes.
        If txtPassword.Text.Trim.ToUpper <> Decrypta(dt.Rows(0)("clave"), 777) Then
            Call gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Datos incorrectos de la cuenta (password)", AppPathTemp, Color.Red)
            Exit Sub
        End If
        Call gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Cuenta Ok.", AppPathTemp, Color.YellowGreen)
        ReturnValue = txtUsuario.Text.Trim.ToUpper
        Me.Close()
    End Sub


    ''' <summary>
    ''' Uses its own SQLServerTools instance with the given connection string, so it does not depend
    ''' on the state of the shared sql object; every user name in the table becomes a suggestion.
    ''' </summary>
    Private Function AutoCompletar(Control As TextBox, ConnectionString As String) As AutoCompleteStringCollection
        'Control de autocompletar
        Dim miColeccion As AutoCompleteStringCollection
        Dim dtAutocompletar As DataTable
        Dim miSql As New SQLCloudV24.SQLServerTools
        Dim cSql As String = "SELECT usuario FROM usuarios"

        miColeccion = New AutoCompleteStringCollection()

        dtAutocompletar = miSql.SQLTable(cSql, ConnectionString)

        For t As Integer = 0 To dtAutocompletar.Rows.Count - 1 Step 1
            'Ciclo que añade los datos obtenidos de la consulta SQL y los sube a la colección del control
            miColeccion.AddRange(New String(0) {dtAutocompletar.Rows(t)("usuario").ToString})
        Next

        Control.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        Control.AutoCompleteSource = AutoCompleteSource.CustomSource
        Control.AutoCompleteCustomSource = miColeccion
        Return miColeccion
    End Function
    ''' <summary>
    ''' Shifts each character code down by a key derived from nLlave and is the inverse of Encrypta
    ''' when both use the same nLlave.
    ''' </summary>
    Public Function Decrypta(cTexto As String, nLlave As Integer) As String
        Dim i As Long

        Dim nLen As Long
        Dim nKey As Long
        Dim cBuffer As String
        ' Buffer array to hold decrypted
        Dim [cChar] As String
        ' One character of decrypted Data.
        nLen = Len(Trim(cTexto))


        ' Get length of encrypted block.
        cBuffer = ""
        ' The division gives a Double that is rounded when stored in a Long: for 777, 777 / 256 *
        ' 4 = 12.140625, which becomes 12.
        nKey = nLlave / (256) * 4
        '# key code.


        For i = 1 To nLen

            ' Subtracting the key from a character whose code is below the key gives a negative
            ' code; Chr rejects codes below -32768, so this cannot be reached from Asc values.
            [cChar] = Chr(Asc(Mid(cTexto, i, 1)) - nKey)

            cBuffer = cBuffer & [cChar]
        Next i
        Decrypta = cBuffer
    End Function


    ''' <summary>
    ''' Checks the typed credentials against the cloud account and mirrors the outcome into the
    ''' local usuarios table. It returns "" when there is no internet and otherwise returns an error
    ''' text or the cloud result string.
    ''' </summary>
    Public Function GetCydaroUser() As String
        Dim sqlCydaro As SQLCloudV24.SQLCloud
        Dim cAccount As String

        sql.SetConnection(ConnectionString)
        Dim result As String = ""

        If CheckForInternetConnection() Then
            '** obtiene los valores del usuario
            Dim dbc As DataTable = sql.SQLTable("SELECT * FROM cfd_datos")
            If dbc.Rows.Count = 0 Then
                Return "No existen datos de la cuenta de la nube"
            End If
            sqlCydaro = New SQLCloudV24.SQLCloud
            ' Cloud credentials come from the first row of cfd_datos only; any other rows are
            ' ignored.
            sqlCydaro.StartSQLCloud(dbc.Rows(0)("usuarioAzure"), dbc.Rows(0)("passwordazure"))

            If (sqlCydaro.authorizedAccess()) = False Then
                Return "No se autorizo el acceso a la cuenta"
            End If
            cAccount = sqlCydaro.getAccount

            ''*obtiene el valor del usuario


            result = sqlCydaro.IsUserValid(sqlCydaro, cAccount, txtUsuario.Text, txtPassword.Text)
            ' Any result starting with "Ok." counts as valid. The local row is then created or
            ' refreshed with the upper-cased password encrypted the same way testLogin expects,
            ' plus the group and permission string from the cloud.
            If result.StartsWith("Ok.") Then

                'asegura el campo cydaro en la tabla de usuarios local
                sql.SQLExec("ALTER TABLE usuarios ADD cydaro NVARCHAR(250)")
                ' This lookup keeps the original case of the name, whereas testLogin upper-cases
                ' it; whether a row is found therefore depends on how the database compares case.
                Dim miUsr = sql.SQLTable("SELECT * FROM usuarios WHERE usuario = " & "'" & txtUsuario.Text.Trim.Replace("'", "''") & "'", ConnectionString)
                Dim area As String = sqlCydaro.grupo
                If miUsr.Rows.Count = 0 Then
                    'inserta
                    sql.Reset()
                    sql.CreateInsert("usuarios")
                    sql.AddField("usuario", txtUsuario.Text.Trim)
                    sql.AddField("nombre", txtUsuario.Text.Trim)
                    sql.AddField("clave", Encrypta(txtPassword.Text.Trim.ToUpper, 777))
                    sql.AddField("area", area)
                    sql.AddField("camfecha", 1)
                    sql.AddField("periodos", 1)
                    sql.AddField("numpoliza", 1)
                    sql.AddField("cydaro", sqlCydaro.permisos)
                    sql.Exec()
                Else
                    'actualiza password, permisos y grupo/area
                    sql.Reset()
                    sql.CreateUpdate("usuarios", "usuario = '" & txtUsuario.Text.Trim.Replace("'", "''") & "'")
                    sql.AddField("clave", Encrypta(txtPassword.Text.Trim.ToUpper, 777))
                    sql.AddField("area", area)
                    sql.AddField("cydaro", sqlCydaro.permisos)
                    sql.Exec()
                End If

            Else
                ' Only this exact message removes the local user; other failure texts leave the
                ' local table unchanged.
                If result = "El usuario no existe" Then
                    sql.SQLExec("DELETE FROM usuarios WHERE usuario = '" & txtUsuario.Text.Trim.Replace("'", "''") & "'")
                End If
            End If
        End If


        Return result

    End Function


    ''' <summary>
    ''' The permission string must be at least 200 characters long or every check is False. nPermiso
    ''' is a zero-based index, for example permiso(5, p) is True only when p.Chars(5) is "1".
    ''' </summary>
    Public Shared Function permiso(ByVal nPermiso As Integer, permisos As String) As Boolean

        If permisos.Length < 200 Then
            Return False
        End If

        If permisos.Substring(nPermiso, 1) = "1" Then
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Adds the derived key to each character code; with nLlave 777 the key is 12, so "ABC" becomes
    ''' "MNO". On Error Resume Next skips any character whose conversion fails.
    ''' </summary>
    Public Function Encrypta(cTexto As String, nLlave As Integer) As String
        On Error Resume Next
        Dim i As Long
        ' Clear accounts and ScreenNames.


        Dim nLen As Long
        Dim nKey As Long
        Dim nChar As Long
        Dim cBuffer As String
        ' Buffer array to hold encrypted
        Dim [cChar] As String
        ' One character of encrypted data
        ' Initialize variables.
        nLen = Len(cTexto)
        ' Get length of block to encrypt.

        nKey = nLlave / (256) * 4
        '# key code.

        cBuffer = ""
        For i = 1 To nLen
            [cChar] = Chr(Asc(Mid(cTexto, i, 1)) + nKey)
            cBuffer = cBuffer + [cChar]
        Next i

        Encrypta = cBuffer
    End Function

    ''' <summary>
    ''' Parses with en-US separators whatever the machine culture is, so "1,234.50" gives 1234.50
    ''' and "-3" gives -3; anything unparsable, including Nothing, returns 0.
    ''' </summary>
    Function Val2(ByVal s As Object) As Decimal
        Try
            Dim style = Globalization.NumberStyles.AllowDecimalPoint Or Globalization.NumberStyles.AllowThousands Or Globalization.NumberStyles.AllowLeadingSign
            Dim culture As Object = New Globalization.CultureInfo("en-US")
            Return Decimal.Parse(s, style, culture)
        Catch ex As Exception
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Counts as online only if a stream to the check URL can be opened; any exception, including
    ''' timeouts and DNS failures, gives False.
    ''' </summary>
    Public Function CheckForInternetConnection() As Boolean
        Try
            Using client = New System.Net.WebClient()
                ' The setting InternetCheckUrl of the program's .config points the check elsewhere.
                Using stream = client.OpenRead(If(System.Configuration.ConfigurationManager.AppSettings("InternetCheckUrl"), "http://www.google.com"))
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function


    Private Sub Form_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Cancelling before disposing stops the pending asynchronous capture, so OnCaptured is not
        ' raised for a reader that is being released.
        CancelCaptureAndCloseReader(New Reader.CaptureCallback(AddressOf Me.OnCaptured))
    End Sub


    Public Sub CancelCaptureAndCloseReader(ByVal OnCaptured As Reader.CaptureCallback)
        If Not (_currentReader Is Nothing) Then
            _currentReader.CancelCapture()
            _currentReader.Dispose()

            ' The reference is dropped only after a failed status or capture check; otherwise
            ' _currentReader keeps pointing at the disposed reader.
            If _reset Then
                _currentReader = Nothing
            End If
        End If
    End Sub

    Private Sub btnConfirm_Click(sender As System.Object, e As System.EventArgs) Handles btnConfirm.Click
        testLogin()
    End Sub

    Private Sub btnOut_Click(sender As System.Object, e As System.EventArgs) Handles btnOut.Click
        ReturnValue = ""
        Me.Close()
    End Sub
    Private Sub btn_MouseEnter(sender As System.Object, e As System.EventArgs) Handles btnConfirm.MouseEnter, btnOut.MouseEnter
        Dim btn As Button = sender
        btn.BackColor = Color.Beige
    End Sub
    Private Sub btn_MouseLeave(sender As System.Object, e As System.EventArgs) Handles btnConfirm.MouseLeave, btnOut.MouseLeave
        Dim btn As Button = sender
        ' Restores the buttons' normal olive color (192, 192, 0) after the hover color set in
        ' btn_MouseEnter.
        btn.BackColor = System.Drawing.Color.FromArgb(192, 192, 0)
    End Sub

    Private Sub Identification_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If Not (_currentReader Is Nothing) Then
            _currentReader.CancelCapture()
            _currentReader.Dispose()

            If _reset Then
                _currentReader = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' The handler is attached before capture starts so that the first capture event cannot be
    ''' missed.
    ''' </summary>
    Public Function StartCaptureAsync(ByVal OnCaptured As Reader.CaptureCallback) As Boolean
        AddHandler _currentReader.On_Captured, OnCaptured
        'Start Identification
        If Not CaptureFingerAsync() Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Errors are reported in a message box and turned into False; nothing is thrown to the caller.
    ''' </summary>
    Public Function CaptureFingerAsync() As Boolean
        Try
            GetStatus()

            ' Captures in ANSI 381 format at the reader's first listed resolution; a non-success
            ' code marks the reader for reset on close.
            Dim captureStatus = _currentReader.CaptureAsync(Constants.Formats.Fid.ANSI_381_2004, Constants.CaptureProcessing.DP_IMG_PROC_DEFAULT, _currentReader.Capabilities.Resolutions(0))
            If captureStatus <> Constants.ResultCode.DP_SUCCESS Then

                _reset = True
                Throw New Exception("" & captureStatus.ToString())
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show("Error:  " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Must run before each capture. A busy reader only waits 50 ms and then lets capture proceed,
    ''' a reader that needs calibration is calibrated, and any other state that is not ready throws.
    ''' </summary>
    Public Sub GetStatus()
        Dim readerStatus = _currentReader.GetStatus()
        If readerStatus <> Constants.ResultCode.DP_SUCCESS Then
            If Not CurrentReader Is Nothing Then

                _reset = True
                Throw New Exception("" & readerStatus.ToString())
            End If
        End If

        If _currentReader.Status.Status = Constants.ReaderStatuses.DP_STATUS_BUSY Then
            Threading.Thread.Sleep(50)
        ElseIf _currentReader.Status.Status = Constants.ReaderStatuses.DP_STATUS_NEED_CALIBRATION Then
            _currentReader.Calibrate()
        ElseIf _currentReader.Status.Status <> Constants.ReaderStatuses.DP_STATUS_READY Then

            Throw New Exception("Reader Status - " & CurrentReader.Status.Status.ToString())
        End If
    End Sub

    ''' <summary>
    ''' The SDK can raise this callback off the UI thread; BeginInvoke re-enters the method on the
    ''' form's thread before any control is touched.
    ''' </summary>
    Public Sub OnCaptured(ByVal captureResult As CaptureResult)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Reader.CaptureCallback(AddressOf Me.OnCaptured), captureResult)
            Return
        End If

        Try
            If Not CheckCaptureResult(captureResult) Then Return


            Console.WriteLine("A finger was captured.")


            ' Extract features
            Dim resultConversion As DataResult(Of Fmd) = FeatureExtraction.CreateFmdFromFid(captureResult.Data, Constants.Formats.Fmd.ANSI_378_2004)
            ' A too-small-area result only means the finger covered too little of the sensor, so
            ' the reader is reset only for other errors; both cases end in a red error message.
            If resultConversion.ResultCode <> ResultCode.DP_SUCCESS Then
                If resultConversion.ResultCode <> ResultCode.DP_TOO_SMALL_AREA Then
                    _currentReader.Reset()
                End If
                Throw New Exception("" & resultConversion.ResultCode.ToString())
            End If

            ' Comparison scores measure dissimilarity, so lower is closer; only scores below this
            ' cutoff count as matches. The value is about DPFJ_PROBABILITY_ONE / 100000
            ' (2147483647 / 100000 ≈ 21474.8).
            Dim maxScore As Integer = 21475

            Dim dt As DataTable = sql.SQLTable("SELECT * FROM usuarioshuella")
            Dim found As Boolean = False
            ' Stored templates are checked in table order and the first match that also has a
            ' usuarios row wins; a matching template whose user was removed is skipped.
            For Each row As DataRow In dt.Rows
                Dim huellaFmd As Fmd = New Fmd(row("huella"), Constants.Formats.Fmd.ANSI_378_2004, "1.0.0")
                Dim result = DPUruNet.Comparison.Compare(resultConversion.Data, 0, huellaFmd, 0)
                If (result.Score < maxScore) Then

                    If (result.ResultCode = Constants.ResultCode.DP_SUCCESS) Then
                        Dim buscaHuella As DataTable = sql.SQLTable("SELECT usuario, clave FROM usuarios WHERE usuario = " & "'" & row("usuario").ToString.Replace("'", "''") & "'")

                        If buscaHuella.Rows.Count > 0 Then
                            found = True
                            txtUsuario.Text = buscaHuella.Rows(0)("usuario")
                            ' The stored password is decrypted into the box so that testLogin
                            ' re-encounters the same comparison as a typed login.
                            txtPassword.Text = Decrypta(buscaHuella.Rows(0)("clave"), 777)
                            testLogin()
                            Exit Sub
                        End If

                        buscaHuella.Dispose()


                    Else
                        Console.WriteLine("No identificado")
                    End If
                End If
            Next
            dt.Dispose()
            If Not found Then
                Call gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Usuario no reconocido", AppPathTemp, Color.Red)
            End If

        Catch ex As Exception
            Console.WriteLine("Error:  " & ex.Message)
            Call gf.sendMessage(txtMensajes, txtUsuario.Text.Trim.ToUpper, "Error: " & ex.Message, AppPathTemp, Color.Red)
        End Try
    End Sub


    ''' <summary>
    ''' A canceled capture, such as one stopped when the form closes, returns False quietly; a
    ''' failed result code resets the reader and throws; missing data with any other quality throws
    ''' a quality error.
    ''' </summary>
    Public Function CheckCaptureResult(ByVal captureResult As CaptureResult) As Boolean
        If (captureResult.Data Is Nothing) Or (captureResult.ResultCode <> Constants.ResultCode.DP_SUCCESS) Then
            If captureResult.ResultCode <> Constants.ResultCode.DP_SUCCESS Then
                _currentReader.Reset()
                Throw New Exception("" & captureResult.ResultCode.ToString())
            End If

            If captureResult.Quality <> Constants.CaptureQuality.DP_QUALITY_CANCELED Then

                Throw New Exception("Quality - " & captureResult.Quality.ToString())
            End If
            Return False
        End If

        Return True
    End Function

    Public Property Reset() As Boolean
        Set(ByVal value As Boolean)
            _reset = value
        End Set
        Get
            Return _reset
        End Get
    End Property

    Public Property CurrentReader() As Reader
        Set(ByVal value As Reader)
            _currentReader = value
        End Set
        Get
            Return _currentReader
        End Get
    End Property

    Private WithEvents identificationControl As DPCtlUruNet.IdentificationControl
    Private Const DPFJ_PROBABILITY_ONE As Integer = &H7FFFFFFF
    Private _readers As ReaderCollection
    Private _currentReader As Reader

    ' Main purpose is to track if there is any need to dispose the current reader, to select another reader.
    Private count As Integer = 0
    ''' <summary>
    ''' Set to True when a status or capture check fails; on close it decides whether the reader
    ''' reference is cleared.
    ''' </summary>
    Private _reset As Boolean

    Private Enum Action As Integer
        UpdateReaderState = 0
    End Enum

End Class
