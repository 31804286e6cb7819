Imports System.Windows.Forms

''' <summary>
''' Holds the state shared by the form's handlers: ConnectionString reaches the user and rights
''' tables, scriptsConnectionString reaches the formatosdelta script table, and MyParameters must be
''' filled by the caller before the form loads, because Load reads it.
''' </summary>
Public Class MainClass

    Public gf As New SQLCloudV24.GlobalFunctions
    Public ConnectionString As String
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Expected in the form "?Name=Value?Name=Value"; ObtieneParametro is the only code that reads
    ''' it, and an empty string makes every lookup return "".
    ''' </summary>
    Public MyParameters As String = ""
    Public AppPath As String = ""
    Public sUsuario As String = ""
    Public sEstacion As String = ""
    Public sOperacion As String = ""
    Public sUsuarioBarra As String = ""
    Public sBarra As String = ""
    Public strSQL As String = ""
    Public sValue As String = ""
    Public SQLBuilder
    Public ReturnValue As String = ""

    ''' <summary>
    ''' Builds the controls and then shows the form modally, so Main returns only after the form is
    ''' closed.
    ''' </summary>
    Public Sub Main()
        Me.InitializeComponent()
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Setting CancelButton makes Esc act like the exit button. The user and station read here are
    ''' passed to every EjecutaNetScript call, and the UsuBarra parameter fills in the destination
    ''' user before the user types anything.
    ''' </summary>
    Private Sub frmCopiarDerechos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CancelButton = btnSalir

        sUsuario = ObtieneParametro("Usuario")

        sEstacion = ObtieneParametro("Estacion")

        sUsuarioBarra = Me.ObtieneParametro("UsuBarra")
        Me.txtUsuario2.Text = Me.sUsuarioBarra
        Me.txtNombre2.Text = Me.NombreDelUsuario(Me.txtUsuario2.Text.Trim)
    End Sub

    ''' <summary>
    ''' The Down arrow opens the user search and Enter only moves focus. Because KeyData is compared
    ''' whole, Shift+Down or Ctrl+Down matches neither case and does nothing.
    ''' </summary>
    Private Sub txtUsuario1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUsuario1.KeyDown

        Select Case e.KeyData
            Case Keys.Down
                ' Quotes are doubled and spaces become "%" wildcards, so typing "juan pe" produces
                ' LIKE '%juan%pe%' and matches text with other characters between the two words,
                ' against both the code and the name.
                strSQL = "SELECT Usuario, Nombre FROM usuarios WHERE usuario LIKE '%" & Replace(Replace(txtUsuario1.Text.Trim(), "'", "''"), " ", "%") & "%' OR nombre LIKE '%" & Replace(Replace(txtUsuario1.Text.Trim(), "'", "''"), " ", "%") & "%' ORDER BY nombre"
                ' The search script gets its query, title and width in the same "?Name=Value"
                ' format that ObtieneParametro parses, and its return value is taken as the chosen
                ' user code.
                sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" & strSQL & "?Titulo=Búsqueda de usuarios?Ancho=500")
                ' EjecutaNetScript reports failure by returning text that starts with "Error:", so
                ' that text is cleared here instead of being shown as a user code.
                If sValue.IndexOf("Error:") >= 0 Then
                    Me.txtUsuario1.Text = ""
                Else
                    ' An empty result leaves the typed text and the shown name unchanged, and
                    ' focus does not move.
                    If sValue.Trim <> "" Then
                        Me.txtUsuario1.Text = sValue
                        Me.txtNombre1.Text = NombreDelUsuario(txtUsuario1.Text.Trim())
                        Me.txtUsuario2.Focus()
                    End If
                End If

            Case Keys.Enter
                Me.txtUsuario2.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Refreshes the name whenever focus leaves a non-empty box. ValidaDatos depends on this,
    ''' because it reads txtNombre1, not the code itself.
    ''' </summary>
    Private Sub txtUsuario1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUsuario1.Leave
        If Me.txtUsuario1.Text.Trim() <> "" Then
            Me.txtNombre1.Text = Me.NombreDelUsuario(Me.txtUsuario1.Text.Trim())
        End If
    End Sub

    Private Sub txtUsuario1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUsuario1.Enter
        Me.txtUsuario1.SelectAll()
    End Sub

    ''' <summary>
    ''' Builds a Down-arrow key event so the button runs exactly the same search path as the
    ''' keyboard.
    ''' </summary>
    Private Sub btnBuscar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar1.Click
        Dim e1 As New System.Windows.Forms.KeyEventArgs(Keys.Down)
        Me.txtUsuario1_KeyDown(sender, e1)
    End Sub


    ''' <summary>
    ''' Does the same as txtUsuario1_KeyDown for the destination user, except that focus then moves
    ''' to the first rights checkbox.
    ''' </summary>
    Private Sub txtUsuario2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUsuario2.KeyDown
        Select Case e.KeyData
            Case Keys.Down
                strSQL = "SELECT Usuario, Nombre FROM usuarios WHERE usuario LIKE '%" & Replace(Replace(txtUsuario2.Text.Trim(), "'", "''"), " ", "%") & "%' OR nombre LIKE '%" & Replace(Replace(txtUsuario2.Text.Trim(), "'", "''"), " ", "%") & "%' ORDER BY nombre"
                sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" & strSQL & "?Titulo=Búsqueda de usuarios?Ancho=500")
                If sValue.IndexOf("Error:") >= 0 Then
                    Me.txtUsuario2.Text = ""
                Else
                    If sValue.Trim <> "" Then
                        Me.txtUsuario2.Text = sValue
                        Me.txtNombre2.Text = NombreDelUsuario(txtUsuario2.Text.Trim())
                        Me.chkDerechosBarra.Focus()
                    End If
                End If

            Case Keys.Enter
                Me.chkDerechosBarra.Focus()
        End Select
    End Sub

    Private Sub txtUsuario2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUsuario2.Leave
        If Me.txtUsuario2.Text.Trim() <> "" Then
            Me.txtNombre2.Text = Me.NombreDelUsuario(Me.txtUsuario2.Text.Trim())
        End If
    End Sub

    Private Sub txtUsuario2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUsuario2.Enter
        Me.txtUsuario2.SelectAll()
    End Sub

    ''' <summary>
    ''' Reuses the keyboard search path for the destination box, just as btnBuscar1_Click does.
    ''' </summary>
    Private Sub btnBuscar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar2.Click
        Dim e2 As New System.Windows.Forms.KeyEventArgs(Keys.Down)
        Me.txtUsuario2_KeyDown(sender, e2)
    End Sub


    ''' <summary>
    ''' The form closes only when every copy finishes without an exception. On a failure the message
    ''' is shown and the form stays open with its inputs, so the user can try again.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If Me.ValidaDatos Then
            Try
                Me.EjecutaCopiadoDeDerechos()
                Me.Close()
            Catch ex As Exception
                EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Ocurrió un error al copiar los derechos?Imagen=1?Titulo=Copiar derechos")
            End Try
        End If
    End Sub

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first one that fails: it shows a message,
    ''' moves focus to the control at fault and returns False. Later checks rely on earlier ones,
    ''' for example the name checks assume the codes are not empty.
    ''' </summary>
    Public Function ValidaDatos() As Boolean
        If Me.txtUsuario1.Text.Trim = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe indicar quien es el usuario dueño de los derechos?Imagen=1?Titulo=Copiar derechos")
            Me.txtUsuario1.Focus()
            Return False

        ElseIf Me.txtUsuario2.Text.Trim = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe indicar quien es el usuario al que se le asignarán los derechos?Imagen=1?Titulo=Copiar derechos")
            Me.txtUsuario2.Focus()
            Return False

        ElseIf Me.txtUsuario1.Text.Trim = Me.txtUsuario2.Text.Trim Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El usuario al que se le asignarán los derechos es el mismo que el usuario dueño de los derechos?Imagen=1?Titulo=Copiar derechos")
            Me.txtUsuario1.Focus()
            Return False

        ElseIf Me.txtNombre1.Text = "USUARIO NO LOCALIZADO" Or Me.txtNombre1.Text.Trim() = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El usuario dueño de los derechos no existe?Imagen=1?Titulo=Copiar derechos")
            Me.txtUsuario1.Focus()
            Return False

        ElseIf Me.txtNombre2.Text = "USUARIO NO LOCALIZADO" Or Me.txtNombre2.Text.Trim() = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El usuario al que se le asignarán los derechos no existe?Imagen=1?Titulo=Copiar derechos")
            Me.txtUsuario2.Focus()
            Return False

        ElseIf Me.chkDerechosBarra.Checked = False And Me.chkDerechosBM.Checked = False And Me.chkDerechosVentas.Checked = False And Me.chkDerechosReportes.Checked = False Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=No ha seleccionado ningún derecho a asignar?Imagen=1?Titulo=Copiar derechos")
            Return False

        ElseIf Me.chkDerechosBarra.Checked = True And Me.TieneDerechos("SELECT barra FROM barras WHERE usuario = '" & Replace(Me.txtUsuario1.Text.Trim, "'", "''") & "'") = False Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El usuario dueño de los derechos no tiene derechos de barra de tareas?Imagen=1?Titulo=Copiar derechos")
            Me.chkDerechosBarra.Focus()
            Return False

        ElseIf Me.chkDerechosBM.Checked = True And Me.TieneDerechos("SELECT usuario FROM derechos WHERE usuario = '" & Replace(Me.txtUsuario1.Text.Trim, "'", "''") & "'") = False Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El usuario dueño de los derechos no tiene derechos del Business Manager?Imagen=1?Titulo=Copiar derechos")
            Me.chkDerechosBM.Focus()
            Return False

        ElseIf Me.chkDerechosVentas.Checked = True And Me.TieneDerechos("SELECT usuario FROM usuventas WHERE usuario = '" & Replace(Me.txtUsuario1.Text.Trim, "'", "''") & "'") = False Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El usuario dueño de los derechos no tiene derechos de ventas?Imagen=1?Titulo=Copiar derechos")
            Me.chkDerechosVentas.Focus()
            Return False

        ElseIf Me.chkDerechosReportes.Checked = True And Me.TieneDerechos("SELECT formato FROM usurep WHERE usuario = '" & Replace(Me.txtUsuario1.Text.Trim, "'", "''") & "'") = False Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El usuario dueño de los derechos no tiene derechos de reportes?Imagen=1?Titulo=Copiar derechos")
            Me.chkDerechosReportes.Focus()
            Return False

        Else
            Return True

        End If

    End Function

    ''' <summary>
    ''' Each checked group is copied by deleting every destination row and then inserting copies of
    ''' the source rows with the user column replaced, so the destination ends up with the source's
    ''' set, not a merge of both. The delete must come first, or old and new rows would both remain.
    ''' Because ValidaDatos rejects identical users, the delete never touches the source rows.
    ''' </summary>
    Public Sub EjecutaCopiadoDeDerechos()
        Dim sOrigen As String = Replace(Me.txtUsuario1.Text.Trim, "'", "''")
        Dim sDestino As String = Replace(Me.txtUsuario2.Text.Trim, "'", "''")
        ' The operator running the form, not the source or destination user, is recorded in the
        ' usuUsuario audit columns.
        Dim sUsuarioSQL As String = Replace(sUsuario, "'", "''")
        '------------------------------------------------------------------------------
        '-- Copia los derechos de la barra
        '------------------------------------------------------------------------------
        If Me.chkDerechosBarra.Checked = True Then
            gf.ExecSQL("DELETE FROM barras WHERE usuario = '" & sDestino & "'", ConnectionString)
            ' A single INSERT ... SELECT copies every bar row, writing the destination as the
            ' owner and the current date (yyyyMMdd) and time (HH:mm:ss) as audit values.
            gf.ExecSQL("INSERT INTO barras (barra, descripcion, usuario, activa, orden, ordenTemporal, expand, abierta, usuUsuario, usuFecha, usuHora) (SELECT barra, descripcion, '" & sDestino & "', activa, orden, ordenTemporal, expand, abierta, '" & sUsuarioSQL & "', '" & Now.ToString("yyyyMMdd") & "', '" & Now.ToString("HH:mm:ss") & "' FROM barras WHERE usuario = '" & sOrigen & "')", ConnectionString)

            gf.ExecSQL("DELETE FROM opcionesBarra WHERE usuario = '" & sDestino & "'", ConnectionString)
            ' The bar options are copied with their barra and barraTemporal values unchanged, so
            ' they point to the bars copied just above under the same codes.
            gf.ExecSQL("INSERT INTO opcionesBarra (opcion, descripcion, barra, barraTemporal, usuario, activa, imagen, orden, ordenTemporal, tipoDeObjeto, objetoAEjecutar, modal, usuUsuario, usuFecha, usuHora) (SELECT opcion, descripcion, barra, barraTemporal, '" & sDestino & "', activa, imagen, orden, ordenTemporal, tipoDeObjeto, objetoAEjecutar, modal, '" & sUsuarioSQL & "', '" & Now.ToString("yyyyMMdd") & "', '" & Now.ToString("HH:mm:ss") & "' FROM opcionesBarra WHERE usuario = '" & sOrigen & "')", ConnectionString)
        End If

        '------------------------------------------------------------------------------
        '-- Copia los derechos del Business Manager
        '------------------------------------------------------------------------------
        If Me.chkDerechosBM.Checked = True Then
            ' Business Manager rights need a new ID for each row, so they are copied row by row in
            ' a separate method instead of with one INSERT ... SELECT.
            Me.CopiaDerechosDelBusinessManager()
        End If

        '------------------------------------------------------------------------------
        '-- Copia los derechos de ventas
        '------------------------------------------------------------------------------
        If Me.chkDerechosVentas.Checked = True Then
            gf.ExecSQL("DELETE FROM usuventas WHERE usuario = '" & sDestino & "'", ConnectionString)
            gf.ExecSQL("INSERT INTO usuventas (usuario, precio, almacen, vendedor, descuento, existencia, altaclientes, altavendedor, altaalmacen, altamoneda, altaarticulo, cancelarventa, cortex, cortez, devolucion, devpunto, cambioprecios) (SELECT '" & sDestino & "', precio, almacen, vendedor, descuento, existencia, altaclientes, altavendedor, altaalmacen, altamoneda, altaarticulo, cancelarventa, cortex, cortez, devolucion, devpunto, cambioprecios FROM usuventas WHERE usuario = '" & sOrigen & "')", ConnectionString)
        End If

        '------------------------------------------------------------------------------
        '-- Copia los derechos de reportes
        '------------------------------------------------------------------------------
        If Me.chkDerechosReportes.Checked = True Then
            gf.ExecSQL("DELETE FROM usurep WHERE usuario = '" & sDestino & "'", ConnectionString)
            ' Report rights keep each formato and descripcion and change only the owner. No audit
            ' columns are written here.
            gf.ExecSQL("INSERT INTO usurep (formato, usuario, descrip) (SELECT formato, '" & sDestino & "', descrip FROM usurep WHERE usuario = '" & sOrigen & "')", ConnectionString)
        End If

    End Sub

    ''' <summary>
    ''' Returns the user's name, or "USUARIO NO LOCALIZADO" when the table is Nothing or has no
    ''' rows. ValidaDatos checks for that exact text.
    ''' </summary>
    Public Function NombreDelUsuario(ByVal strUsuario As String) As String
        Dim dt As DataTable
        Dim strNombre As String = ""
        dt = gf.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & Replace(strUsuario, "'", "''") & "'", Me.ConnectionString)
        If (dt Is Nothing) OrElse (dt.Rows.Count = 0) Then
            strNombre = "USUARIO NO LOCALIZADO"
        Else
            strNombre = dt.Rows(0).Item("nombre").ToString
        End If
        dt = Nothing
        NombreDelUsuario = strNombre
    End Function

    ''' <summary>
    ''' Takes a complete query and returns True when it yields at least one row. A Nothing table
    ''' counts as no rows.
    ''' </summary>
    Public Function TieneDerechos(ByVal strCSQL As String) As Boolean
        Dim dt As DataTable
        dt = gf.SQLTable(strCSQL, Me.ConnectionString)
        If (dt Is Nothing) OrElse (dt.Rows.Count = 0) Then
            dt = Nothing
            Return False
        Else
            dt = Nothing
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns the value as trimmed text. Nothing makes ToString throw, and the Catch turns that
    ''' into "". A DBNull value also gives "" because its ToString is empty.
    ''' </summary>
    Public Function cNull(ByVal dato As Object) As String
        Dim nombre As String

        Try
            nombre = dato.ToString.Trim

        Catch

            nombre = ""

        End Try

        Return nombre

    End Function

    ''' <summary>
    ''' Deletes the destination's derechos rows, then inserts one row for each source row read in id
    ''' order, so the new IDs follow the same relative order as the originals. Any exception is
    ''' written to the console and rethrown, so btnAceptar_Click still shows its error message.
    ''' </summary>
    Public Sub CopiaDerechosDelBusinessManager()
        Try

            Dim dt2 As DataTable
            Dim SQL As New SQLCloudV24.SQLServerTools
            Dim strResultado As String
            Dim intI As Integer

            strResultado = gf.ExecSQL("DELETE FROM derechos WHERE usuario = '" & Replace(Me.txtUsuario2.Text.Trim, "'", "''") & "'", ConnectionString)
            dt2 = gf.SQLTable("SELECT * FROM derechos WHERE usuario = '" & Replace(Me.txtUsuario1.Text.Trim, "'", "''") & "' ORDER BY id", ConnectionString)
            SQL.SetConnection(ConnectionString)
            If dt2 Is Nothing = False Then

                For intI = 0 To dt2.Rows.Count - 1
                    ' Reset and CreateInsert are called before each row, so each pass builds its
                    ' own INSERT with no fields left over from the previous row.
                    SQL.Reset()
                    SQL.CreateInsert("derechos")
                    SQL.AddField("USUARIO", Me.txtUsuario2.Text.Trim)
                    ' Each copied row gets a new number from the "Derecho" counter in consec, not
                    ' the source id, so each insert uses one counter increment.
                    SQL.AddField("ID", TraeSiguiente("Derecho", ConnectionString))
                    SQL.AddField("LLAVE", dt2.Rows(intI).Item("llave"))
                    SQL.AddField("TEXTO", Me.cNull(dt2.Rows(intI).Item("texto")))
                    ' A row whose llave is "Business" is inserted without a PARENT value. Every
                    ' other row carries its source parent unchanged.
                    If Me.cNull(dt2.Rows(intI).Item("llave")) <> "Business" Then
                        SQL.AddField("PARENT", Me.cNull(dt2.Rows(intI).Item("parent")))
                    End If
                    SQL.AddField("TIPO", Me.cNull(dt2.Rows(intI).Item("tipo")))
                    ' Permiso and padre are written as Double values converted from the source
                    ' values.
                    SQL.AddField("PERMISO", Convert.ToDouble(gf.Val2(dt2.Rows(intI).Item("permiso"))))
                    SQL.AddField("PADRE", Convert.ToDouble(gf.Val2(dt2.Rows(intI).Item("padre"))))
                    SQL.Exec()
                Next
            End If
            dt2 = Nothing
        Catch ex As Exception
            Console.WriteLine("Error: " + ex.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Increments the counter row for sDato and reads the new value in one batch inside a
    ''' transaction. For example, a stored value of 41 becomes 42 and 42 is returned. If no row
    ''' exists for sDato, the SELECT reads nothing, so a row with 1 is inserted and 1 is returned.
    ''' </summary>
    Public Function TraeSiguiente(ByVal sDato As String, ByVal sCadenaDeConexion As String) As Integer
        Dim iSiguiente As Integer = 0
        Try
            Dim SQLConn As New SqlClient.SqlConnection(sCadenaDeConexion)
            Dim SQLCmd As New SqlClient.SqlCommand
            SQLConn.Open()
            SQLCmd = SQLConn.CreateCommand()
            SQLCmd.Transaction = SQLConn.BeginTransaction()
            SQLCmd.CommandText = "UPDATE consec SET consec = consec + 1 WHERE dato = @dato; SELECT consec FROM consec WHERE dato = @dato"
            ' If turns a Nothing argument into "", so the parameter always carries a string value.
            SQLCmd.Parameters.AddWithValue("@dato", If(sDato, ""))
            Dim SQLdr As SqlClient.SqlDataReader
            SQLdr = SQLCmd.ExecuteReader()

            If SQLdr.Read Then
                iSiguiente = SQLdr.GetInt32(0)
                SQLdr.Close()
            Else
                SQLdr.Close()
                SQLCmd.CommandText = "INSERT INTO consec (consec, dato) VALUES (1, @dato)"
                SQLCmd.ExecuteNonQuery()
                iSiguiente = 1
            End If
            ' The commit makes the new counter value permanent before the ID is used, and each
            ' call does this on its own connection.
            SQLCmd.Transaction.Commit()
            SQLConn.Close()
            Return iSiguiente
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Scans MyParameters for "?Name=Value" pairs and compares names without regard to case. With
    ''' "?Usuario=ana?Estacion=PC1", the first pass reads "Usuario". When looking for Estacion, it
    ''' skips to "?Estacion=PC1", matches, and returns "PC1". A name that is not found returns "".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim MyValue As String
        Dim seguir As Boolean
        Dim Pos1 As Integer, Pos2 As Integer
        Dim Palabra As String
        Dim sTemp As String

        sTemp = MyParameters
        seguir = True

        If MyParameters = "" Then
            MyValue = ""
        Else
            While seguir

                Pos2 = sTemp.IndexOf("?")
                Pos1 = sTemp.IndexOf("=")

                If Pos2 >= 0 And Pos1 >= 0 Then
                    ' Mid is 1-based and sTemp starts with "?", so starting at Pos2 + 2 and taking
                    ' Pos1 - 1 characters gives the text between "?" and "=".
                    Palabra = Mid(sTemp, Pos2 + 2, Pos1 - 1)

                    If UCase(Palabra) = UCase(strParametro) Then
                        seguir = False
                        ' Keeps only the text after "=" and cuts it at the next "?", so a value
                        ' runs up to the following pair. The last value runs to the end of the
                        ' string.
                        Pos2 = Pos1 + 2
                        sTemp = Mid(sTemp, Pos2)
                        Pos1 = sTemp.IndexOf("?")

                        If Pos1 >= 0 Then
                            sTemp = Mid(sTemp, 1, Pos1)
                        End If

                    Else
                        ' Skips past this pair's "=" and then moves sTemp to the next "?", so the
                        ' next pass starts again at a name.
                        sTemp = Mid(sTemp, Pos1 + 2)
                        Pos2 = sTemp.IndexOf("?")
                        Pos1 = sTemp.IndexOf("=")

                        If Pos2 >= 0 And Pos1 >= 0 Then
                            sTemp = Mid(sTemp, Pos2 + 1)
                        Else
                            seguir = False
                            sTemp = ""
                        End If

                    End If

                Else
                    seguir = False
                    sTemp = ""
                End If

            End While

            MyValue = sTemp
        End If

        ObtieneParametro = MyValue
    End Function

    ''' <summary>
    ''' Loads the script stored under Procedimiento from formatosdelta, runs it, and returns its
    ''' return value. Its MyParameters argument hides the form's field of the same name, so the
    ''' script receives only the "?Name=Value" text passed here.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String


        Try
            Dim dt As DataTable
            Dim SQLntScripts As New SQLCloudV24.SQLCloudTools

            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", Me.scriptsConnectionString)

            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                ' An unknown script name returns "". Callers treat this as an empty choice, not as
                ' an error.
                Return ""
            Else

                If Referencias <> "" Then
                    ' References from the caller come first and the stored references are appended
                    ' after a ";", with "{app}" replaced by AppPath in the stored part.
                    Referencias = Referencias & ";" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", Me.AppPath)
                Else
                    Referencias = "" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", Me.AppPath)
                End If

                ' The script runs with the form's user, station, application path and both
                ' connection strings. Its printed result goes only to the console, and the caller
                ' receives getReturnValue.
                Console.WriteLine(SQLntScripts.RunAssembly(dt.Rows(0).Item("codigo").ToString, Procedimiento, CDate(dt.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, Me.AppPath, Me.ConnectionString, CompileOnMemory, MyParameters, Nothing, "", Me.scriptsConnectionString))
                Return SQLntScripts.getReturnValue
            End If

        Catch ex As Exception

            ' Any exception is turned into text starting with "Error:", which is the prefix the
            ' search handlers check for.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

    End Function

End Class
