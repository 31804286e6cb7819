' Lines up a form that edits one row of delivery-account settings in the SQL table DCConfiguracion
' and shows what a web service returns for that account. On load it binds the connection, creates
' the table if it is missing, fills the text boxes from the first row, then asks the web service
' about the stored account. Saving checks the phone, then either replaces the whole table with a
' new row or updates the matching one. Every user message goes through EjecutaNetScript, which
' loads script code by name using scriptsConnectionString, so both connection strings must be set
' before the form loads.
Imports System.Data.SqlClient
Imports SQLCloudV24

Public Class MainClass

    ''' <summary>
    ''' Builds the controls and then blocks in ShowDialog until the form is closed.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    Public sAccount As String = ""
    Public sValue As String = ""
    Public AppPath As String = ""
    Public gf As New GlobalFunctions
    Public MyParameters As String = ""
    Public sql As New SQLCloudV24.SQLServerTools
    Public ConnectionString As String = ""
    Public scriptsConnectionString As String = ""

    ''' <summary>
    ''' alto and ancho hold the minimum height and width, 80% of the size seen on the first resize;
    ''' altoform and anchoform hold the previous size that each rescale is measured against.
    ''' </summary>
    Dim alto As Single
    Dim ancho As Single
    Dim altoform As Single
    Dim anchoform As Single

    Private Sub Form_Resize(ByVal sender As Object,
                    ByVal e As System.EventArgs) Handles Me.Resize
        ' On the first resize the current size is recorded. For example, with a 500x800 form,
        ' ancho becomes 640, altoform 480 and alto 400.
        If anchoform = 0 Then
            anchoform = Me.Width
            ancho = Me.Width * 0.8
        End If
        If altoform = 0 Then
            ' Because the stored height is 20 below the real one, the first call to
            ' AjustaControlesForm sees a change of about 4.17% in height (20 out of 480) and none
            ' in width, so controls are scaled on that first resize.
            altoform = Me.Height - 20
            alto = Me.Height * 0.8
        End If
        If Me.Height < alto Then Me.Height = alto
        If Me.Width < ancho Then Me.Width = ancho
        If Me.WindowState <> FormWindowState.Maximized Then
            If Me.Height < alto Then Me.Height = alto - 100
            If Me.Width < ancho Then Me.Width = ancho - 100
        End If
        AjustaControlesForm(Me, altoform, anchoform)
        ' Saving the new size here means the next resize scales only by its own change, not by the
        ' change since the form opened.
        altoform = Me.Height
        anchoform = Me.Width
    End Sub

    Private Sub txtTelefono_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtTelefono.KeyPress
        ' Only digits and control keys such as backspace reach the box, so a typed phone holds
        ' digits only.
        If Char.IsDigit(e.KeyChar) = False And Char.IsControl(e.KeyChar) = False Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Scales controls by the percentage change between the old size and the form's current size;
    ''' nothing happens unless one of the dimensions changed.
    ''' </summary>
    Public Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        Dim porcAlto As Double
        Dim porcAncho As Double
        Dim ctl As Control
        Dim ctlfont As Single
        If Formulario.Height <> AntHeight Or Formulario.Width <> AntWidth Then
            'Cambio el tamaño y ubicación de los controles
            porcAlto = (Formulario.Height - AntHeight) * 100 / AntHeight
            porcAncho = (Formulario.Width - AntWidth) * 100 / AntWidth
            'Cambio el tamaño de la letra
            For Each ctl In Formulario.Controls
                ' Position and size grow by the same percentage. If the width goes from 800 to
                ' 1000, porcAncho is 25, so a Left of 100 becomes 125.
                ctl.Top = ctl.Top + (porcAlto * ctl.Top) / 100
                ctl.Left = ctl.Left + (porcAncho * ctl.Left) / 100
                ctl.Width = ctl.Width + (porcAncho * ctl.Width) / 100
                ctl.Height = ctl.Height + (porcAlto * ctl.Height) / 100
                ' The font follows 80% of the width change. With the same 25% growth, a size-10
                ' font becomes 10 + 25 * 0.8 * 10 / 100 = 12.
                ctlfont = ctl.Font.Size + (porcAncho * 0.8 * ctl.Font.Size) / 100
                ctl.Font = New Font(ctl.Font.FontFamily, ctlfont, ctl.Font.Style)
            Next
        End If
    End Sub

    Private Sub frmDCConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim wsDC As New wsDeliverMessage.DeliverMessage

        ' The connection is bound and the table ensured before the SELECT, so a new database still
        ' returns an empty table here instead of failing.
        sql.SetConnection(ConnectionString)

        CreaTablas()

        Try
            Dim dtConfig As DataTable
            ' ISNULL turns a missing Telefono into an empty string for the text box.
            dtConfig = sql.SQLTable("SELECT Account, AccountKey, AppKey, Comercio, ISNULL(Telefono,'') As Telefono FROM DCConfiguracion", ConnectionString)
            If dtConfig.Rows.Count > 0 Then
                txtAccount.Text = dtConfig.Rows(0).Item("Account").ToString
                txtAccountKey.Text = dtConfig.Rows(0).Item("AccountKey").ToString
                txtAppKey.Text = dtConfig.Rows(0).Item("AppKey").ToString
                txtCommerceName.Text = dtConfig.Rows(0).Item("Comercio").ToString
                txtTelefono.Text = dtConfig.Rows(0).Item("Telefono").ToString
                ' sAccount stays empty when there is no row, so the call below then passes an
                ' empty account.
                sAccount = dtConfig.Rows(0).Item("Account").ToString
            End If

        Catch ex As Exception
            EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=Error al recuperar registros.?Imagen=4?Titulo=FenriBexDelivery")
        End Try


        Try
            txtTransacciones.Text = wsDC.TransactionC(sAccount)
        Catch ex As Exception
            EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=Error al recuperar transacciones.?Imagen=4?Titulo=FenriBexDelivery")
        End Try

    End Sub

    Private Sub cmdGuardar_Click(sender As Object, e As EventArgs) Handles cmdGuardar.Click

        Try

            ' The phone must be either blank or exactly 10 characters; anything else only shows a
            ' warning and nothing is written.
            If txtTelefono.Text.Trim = "" Or txtTelefono.Text.Trim.Length = 10 Then

                Dim _connection As New SqlClient.SqlConnection
                _connection.ConnectionString = ConnectionString
                Using _connection
                    _connection.Open()

                    Dim _comando As Object
                    _comando = _connection.CreateCommand

                    ' Apostrophes are doubled so the typed account fits inside the quoted literal.
                    Dim _table As DataTable = sql.SQLTable(String.Format("SELECT Account FROM DCConfiguracion WHERE Account = '{0}'", Replace(txtAccount.Text.Trim, "'", "''")), ConnectionString)

                    If _table.Rows.Count = 0 Then

                        ' A new account first clears every row, so the table keeps at most one
                        ' configuration.
                        sql.Execute("DELETE FROM DCConfiguracion")
                        _comando.CommandText = "INSERT INTO DCConfiguracion (Account, AccountKey, AppKey, Comercio, Telefono) VALUES (@Account, @AccountKey, @AppKey, @Comercio, @Telefono)"

                    Else

                        ' An existing account is updated in place, keyed by the same account
                        ' value.
                        _comando.CommandText = "UPDATE DCConfiguracion SET Account = @Account, AccountKey = @AccountKey, AppKey = @AppKey, Comercio = @Comercio, Telefono = @Telefono WHERE Account = @Account"

                    End If

                    ' Account and both keys are stored in upper case, while the name and phone
                    ' keep their case.
                    _comando.Parameters.AddWithValue("Account", UCase(txtAccount.Text.Trim))
                    _comando.Parameters.AddWithValue("AccountKey", UCase(txtAccountKey.Text.Trim))
                    _comando.Parameters.AddWithValue("AppKey", UCase(txtAppKey.Text.Trim))
                    _comando.Parameters.AddWithValue("Comercio", txtCommerceName.Text.Trim)
                    _comando.Parameters.AddWithValue("Telefono", txtTelefono.Text.Trim)
                    _comando.ExecuteNonQuery()

                    _comando = Nothing
                    _connection.Close()
                    _connection.Dispose()
                    _connection = Nothing
                End Using

                EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=Datos Guardados?Imagen=1?Titulo=FenriBexDelivery")

            Else
                EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=Ingrese un numero valido?Imagen=4?Titulo=FenriBexDelivery")
            End If

        Catch ex As Exception
            EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=Error al guardar los datos.?Imagen=4?Titulo=FenriBexDelivery")
        End Try

    End Sub

    Private Sub cmdConsultar_Click(sender As Object, e As EventArgs) Handles cmdConsultar.Click
        Dim wsDC As New wsDeliverMessage.DeliverMessage

        Try
            Dim dtConfig As DataTable
            dtConfig = sql.SQLTable("SELECT Account, AccountKey, AppKey, Comercio FROM DCConfiguracion", ConnectionString)
            ' Querying requires a saved configuration row; without one, the web service is never
            ' called.
            If dtConfig.Rows.Count = 0 Then

                EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=Error al recuperar registros.?Imagen=4?Titulo=FenriBexDelivery")

                Exit Sub

            End If

            ' This uses the account currently typed in the box, which may differ from the saved
            ' one.
            txtTransacciones.Text = wsDC.TransactionC(txtAccount.Text)

            dtConfig.Dispose()

        Catch ex As Exception
            EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=Error al recuperar transacciones.?Imagen=4?Titulo=FenriBexDelivery")
        End Try

    End Sub

    Private Sub cmdCerrar_Click(sender As Object, e As EventArgs) Handles cmdCerrar.Click
        Me.Close()
    End Sub

    Private Sub CreaTablas()

        ' The guarded CREATE makes this safe to run on every load. Account is the clustered
        ' primary key, so two rows can never share an account.
        sql.SQLExec("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[DCConfiguracion]') AND type in (N'U')) " &
                         "CREATE TABLE [dbo].[DCConfiguracion](" &
                             vbTab & "[Account] [nvarchar](20) NOT NULL," &
                             vbTab & "[AccountKey] [nvarchar](36) NOT NULL," &
                             vbTab & "[AppKey] [nvarchar](36) NOT NULL," &
                             vbTab & "[Comercio] [nvarchar](40) NOT NULL," &
                             vbTab & "[Telefono] [nvarchar](64) NOT NULL," &
                         " CONSTRAINT [PK_DCConfiguracion] PRIMARY KEY CLUSTERED " &
                         "(" &
                             vbTab & "[Account] ASC" &
                         ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]" &
                         ") ON [PRIMARY]")
    End Sub

    ''' <summary>
    ''' Runs the script stored under the name in Procedimiento. It returns an empty string when no
    ''' such script exists, and error text instead of throwing when something fails.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String

        Dim RES As String

        Try

            Dim dt As DataTable
            Dim _SQLCloudTools As New SQLCloudV24.SQLCloudTools

            ' The script's code, date and reference list are read from formatosdelta through
            ' scriptsConnectionString; only the first matching row is used.
            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Return ""
            End If

            ' Caller references are joined to the stored ones with a semicolon, and {app} in the
            ' stored list is replaced with AppPath.
            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If

            ' The stored date goes through CDate, so a value that cannot be converted ends in the
            ' Catch. The run's own output is only written to the console.
            System.Console.WriteLine(_SQLCloudTools.RunAssembly(dt.Rows(0).Item("codigo").ToString,
                                                             Procedimiento, CDate(dt.Rows(0).Item("usufecha").ToString),
                                                             Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))

            ' The script's return value, not the console text, is what the caller gets back.
            RES = _SQLCloudTools.getReturnValue()

        Catch ex As Exception
            RES = "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

        Return RES

    End Function

End Class
