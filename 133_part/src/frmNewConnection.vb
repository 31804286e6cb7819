' Dialog that collects server, database, login and password for two SQL Server connections, one
' for data and one for scripts, and registers the result with the MainClass passed to it.
' Confirming runs the field checks, then the name check, then a duplicate-name query on the SQLite
' configuracion table, and then a live test of both connections; if the test fails the user can
' still choose to save. Saving adds a row to mainclass.dgv and a connectionData under the trimmed,
' upper-cased name in mainclass.connections, then tints that row. Both connection strings are
' built by cadenaConexion, and all feedback goes to txtMensajes through gf.sendMessage.
Imports SQLCloudV24
Imports SQLCloudV24.GlobalFunctions
Imports SQLCloudV24.SQLServerTools

Public Class frmNewConnection
    Inherits ConnectionForms.newConnection
    ''' <summary>
    ''' Last scripts connection string built by pruebaConexion; btnConfirm_Click builds its own and
    ''' does not read this.
    ''' </summary>
    Public connectionScripts As String = ""
    ''' <summary>
    ''' Last data connection string built by pruebaConexion.
    ''' </summary>
    Public connectionsData As String = ""
    Public mainclass As MainClass
    Public gf As New GlobalFunctions
    Public sqlite As New SQLiteTools
    Public dialogs As New SolbeRix.FenriBexDialogs
    ''' <summary>
    ''' Image.FromFile throws if any of the three icons is missing under AppPAth/imagenes, so the
    ''' form cannot be built without them.
    ''' </summary>
    Public Sub New(ByVal mainclass As MainClass)
        Me.mainclass = mainclass
        InitializeComponent()
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        btnConfirm.Image = Image.FromFile(mainclass.AppPAth & "/imagenes/oksmall.png")
        btnOut.Image = Image.FromFile(mainclass.AppPAth & "/imagenes/cancelsmall2.png")
        btnProbar.Image = Image.FromFile(mainclass.AppPAth & "/imagenes/testsmall.png")
    End Sub


    Private Sub btnOut_Click(sender As Object, e As EventArgs) Handles btnOut.Click
        Close()
    End Sub


    ''' <summary>
    ''' The order of checks decides which message the user sees first: empty fields, then the name,
    ''' then duplicates, then the live test.
    ''' </summary>
    Private Sub btnConfirm_Click(sender As Object, e As EventArgs) Handles btnConfirm.Click
        Dim cD As connectionData
        Dim dT As DataTable
        Dim ID As Integer

        If verificaDatos() = False Then
            Return
        End If

        ' Runs after verificaDatos, so missing connection fields are reported before a missing
        ' name.
        If String.IsNullOrEmpty(Me.txtNombreConexion.Text) Then
            gf.sendMessage(Me.txtMensajes, mainclass.Uid, "No ha indicado el nombre de la conexión", mainclass.AppPathTemp, Color.Red)
            Me.txtNombreConexion.Focus()
            Return
        End If

        ' The name is trimmed and upper-cased exactly as it is stored at the end, so "pos " and
        ' "POS" collide; single quotes are doubled, so O'NEIL is queried as 'O''NEIL'. Only rows
        ' already in configuracion are checked here.
        dT = mainclass.sqlite.SQLTable("SELECT * FROM configuracion WHERE nombre = '" & txtNombreConexion.Text.Trim.ToUpper.Replace("'", "''") & "'")
        If dT.Rows.Count > 0 Then
            gf.sendMessage(txtMensajes, mainclass.Uid, "Este nombre ya lo tiene registrado use uno diferente", mainclass.AppPathTemp, Color.Red)
            txtNombreConexion.Focus()
            Return
        End If

        If pruebaConexion() = False Then
            ' Only the answer "No" cancels; any other answer goes on to save the untested
            ' connection.
            If (mainclass.Pregunta("La conexión falló, Deseas guardarlo de todos modos") = "No") Then
                Return
            End If
        End If

        ' Rows.Add returns the index of the new row; it becomes cD.Id and is used below to color
        ' that same row.
        ID = mainclass.dgv.Rows.Add(txtNombreConexion.Text.Trim.ToUpper)
        cD = New connectionData
        cD.name = Me.txtNombreConexion.Text.Trim.ToUpper
        cD.Id = ID
        ' Rebuilt from the text boxes as they are now, so edits made after a test are the ones
        ' stored.
        cD.dataConnection = cadenaConexion(txtDataSource.Text, txtDataDatabase.Text, txtDataLogin.Text, txtDataPassword.Text)
        cD.scriptConnection = cadenaConexion(txtScriptDataSource.Text, txtScriptsDataBase.Text, txtScriptsLogin.Text, txtScriptsPassword.Text)
        ' The enum value is stored in an Integer property, so status holds 2 here.
        cD.status = STATUS_ROW.STATUS_NEW
        mainclass.connections.Add(Me.txtNombreConexion.Text.Trim.ToUpper, cD)

        ' The blue background marks the row added by this dialog.
        mainclass.dgv.Rows.Item(ID).DefaultCellStyle.BackColor = Color.DeepSkyBlue
        mainclass.gf.sendMessage(mainclass.txtMensajes, mainclass.Uid, "Conexión agregada: " & Me.txtNombreConexion.Text.Trim.ToUpper, mainclass.AppPathTemp, Color.Green)
        ' Dispose follows Close so the form and its loaded images are released at once.
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Shared hover handler for all three buttons; the sender is cast to Button.
    ''' </summary>
    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnOut.MouseEnter, btnConfirm.MouseEnter, btnProbar.MouseEnter
        Dim btn As Button
        btn = CType(sender, Button)
        btn.BackColor() = Color.Beige
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnOut.MouseLeave, btnConfirm.MouseLeave, btnProbar.MouseLeave
        Dim btn As Button
        btn = CType(sender, Button)
        ' Restores the base button color, the same one for all three buttons.
        btn.BackColor() = Color.FromArgb(192, 192, 0)
    End Sub

    ''' <summary>
    ''' Runs the same field checks as Confirm; the test result is dropped, so the user learns the
    ''' outcome only from the messages.
    ''' </summary>
    Private Sub btnProbar_Click(sender As Object, e As EventArgs) Handles btnProbar.Click
        If verificaDatos() = False Then
            Return
        End If

        pruebaConexion()
    End Sub


    ''' <summary>
    ''' Checks the eight fields in order and stops at the first empty one, focusing it;
    ''' whitespace-only text passes because only null or empty is rejected.
    ''' </summary>
    Private Function verificaDatos() As Boolean
        If String.IsNullOrEmpty(Me.txtDataSource.Text) Then
            gf.sendMessage(txtMensajes, mainclass.Uid, "No ha indicado el Data Source de los datos", mainclass.AppPathTemp, Color.Red)
            txtDataSource.Focus()
            Return False
        End If

        If String.IsNullOrEmpty(Me.txtDataDatabase.Text) Then
            gf.sendMessage(txtMensajes, mainclass.Uid, "No ha indicado el nombre de la base de datos para los datos de la aplicación", mainclass.AppPathTemp, Color.Red)
            txtDataDatabase.Focus()
            Return False
        End If

        If String.IsNullOrEmpty(Me.txtDataLogin.Text) Then
            gf.sendMessage(txtMensajes, mainclass.Uid, "No ha indicado el usuario de la base de datos para los datos de la aplicación", mainclass.AppPathTemp, Color.Red)
            txtDataLogin.Focus()
            Return False
        End If

        If String.IsNullOrEmpty(Me.txtDataPassword.Text) Then
            gf.sendMessage(Me.txtMensajes, mainclass.Uid, "No ha indicado el password para el login de la base de datos para los datos de la aplicación", mainclass.AppPathTemp, Color.Red)
            Me.txtDataPassword.Focus()
            Return False
        End If

        If String.IsNullOrEmpty(Me.txtScriptDataSource.Text) Then
            gf.sendMessage(Me.txtMensajes, mainclass.Uid, "No ha indicado el Data Source (servidor) para la base de datos de los scripts de la aplicación", mainclass.AppPathTemp, Color.Red)
            Me.txtScriptDataSource.Focus()
            Return False
        End If

        If String.IsNullOrEmpty(Me.txtScriptsDataBase.Text) Then
            gf.sendMessage(Me.txtMensajes, mainclass.Uid, "No ha indicado la base de datos para la base de datos de los scripts de la aplicación", mainclass.AppPathTemp, Color.Red)
            Me.txtScriptsDataBase.Focus()
            Return False
        End If

        If String.IsNullOrEmpty(Me.txtScriptsLogin.Text) Then
            gf.sendMessage(Me.txtMensajes, mainclass.Uid, "No ha indicado el login para la base de datos de los scripts de la aplicación", mainclass.AppPathTemp, Color.Red)
            Me.txtScriptsLogin.Focus()
            Return False
        End If

        If String.IsNullOrEmpty(Me.txtScriptsPassword.Text) Then
            gf.sendMessage(Me.txtMensajes, mainclass.Uid, "No ha indicado el password para la base de datos de los scripts de la aplicación", mainclass.AppPathTemp, Color.Red)
            Me.txtScriptsPassword.Focus()
            Return False
        End If

        Return True

    End Function


    ''' <summary>
    ''' Tests the data connection first and the scripts connection second, each with a new
    ''' SQLServerTools; a data failure returns False before the scripts connection is tried.
    ''' </summary>
    Private Function pruebaConexion() As Boolean ' verifica si nos podemos conectar a la base de datos del servidor
        Dim s As SQLServerTools
        Dim dT As DataTable

        Try
            connectionsData = cadenaConexion(txtDataSource.Text, txtDataDatabase.Text, txtDataLogin.Text, txtDataPassword.Text)
            s = New SQLServerTools
            s.SetConnection(s.SQLNetConnection(connectionsData))
            ' Succeeds only if the table prods exists and can be read; the returned rows are not
            ' used.
            dT = s.SQLTable("SELECT TOP 1 * FROM prods")
            gf.sendMessage(txtMensajes, mainclass.Uid, "Conexiones de datos exitosa", mainclass.AppPathTemp, Color.Green)

        Catch EXC As Exception
            ' The full exception goes to the console, while the user sees only its Message.
            Console.WriteLine(EXC.ToString)
            gf.sendMessage(txtMensajes, mainclass.Uid, "Error en conexión de datos: " & EXC.Message, mainclass.AppPathTemp, Color.Red)
            Return False
        End Try

        Try
            connectionScripts = cadenaConexion(txtScriptDataSource.Text, txtScriptsDataBase.Text, txtScriptsLogin.Text, txtScriptsPassword.Text)
            s = New SQLServerTools
            s.SetConnection(s.SQLNetConnection(connectionScripts))
            ' Same probe for the scripts database, using the table formasdelta.
            dT = s.SQLTable("SELECT TOP 1 * FROM formasdelta")
            gf.sendMessage(txtMensajes, mainclass.Uid, "Conexiones de scripts exitosa", mainclass.AppPathTemp, Color.Green)

        Catch EXC As Exception
            Console.WriteLine(EXC.ToString)
            gf.sendMessage(txtMensajes, mainclass.Uid, "Error en conexión de scripts: " & EXC.Message, mainclass.AppPathTemp, Color.Red)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' AppendLine ends each pair with a line break. For ("srv", "pos", "usr", "pw") the result
    ''' starts "Provider=SQLNCLI;" and then has one line each for "Data Source=srv;", "Initial
    ''' catalog=pos;", "User Id=usr;" and "Password=pw;". A value holding ;, = or a quote is
    ''' enclosed in double quotes, with inner double quotes doubled; other values are inserted as typed.
    ''' </summary>
    Public Function cadenaConexion(ByVal dataSource As String, ByVal databaseName As String, ByVal login As String, ByVal password As String) As String
        Dim sb As New Text.StringBuilder
        sb.AppendLine("Provider=SQLNCLI;")
        sb.AppendLine("Data Source=" & valorCadena(dataSource) & ";")
        sb.AppendLine("Initial catalog=" & valorCadena(databaseName) & ";")
        sb.AppendLine("User Id=" & valorCadena(login) & ";")
        sb.AppendLine("Password=" & valorCadena(password) & ";")
        ' Appended after the password line, so every string ends with this setting and a line
        ' break.
        sb.AppendLine("Persist Security Info=True;")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Quoting keeps a value containing ; or = from being split into extra key=value pairs when the
    ''' string is parsed.
    ''' </summary>
    Private Function valorCadena(ByVal valor As String) As String
        If valor Is Nothing OrElse valor.IndexOfAny(New Char() {";"c, "="c, """"c, "'"c}) < 0 Then
            ' Nothing is returned unchanged; the caller's concatenation then turns it into an
            ' empty value, as in "Data Source=;".
            Return valor
        End If
        ' Example: a"b becomes "a""b", with the outer quotes added and the inner quote doubled.
        Return """" & valor.Replace("""", """""") & """"
    End Function

End Class
