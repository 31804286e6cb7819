' A Windows form that maintains the configuracionmenuayuda table of help-menu buttons, which holds
' group rows (esgrupo = 1) and command rows that point to a group through grupo and are ranked
' within it by orden. Loading the form creates and seeds the table when needed, then lists every
' row in ListView1. Clicking a row copies it into the edit fields and stores its id in nIdGlobal,
' which validation and deletion then read. Saving inserts or updates the row matched by comando,
' and deleting removes one command or a whole group. Both refresh the list, clear the fields and
' set nIdGlobal back to 0. sqlLocal counts a statement as successful only when its returned text
' contains "Ok.".
Imports System.IO
Imports SQLCloudV24

Public Class MainClass
    Public GlobalFunctions As Object
    Public ConnectionString As String
    Public SQLBuilder As Object
    Public AppPath As String = ""
    Public gf As New SQLCloudV24.GlobalFunctions
    Public uid As String = ""
    Public sqlLocal As New SQLCloudV24.SQLServerTools
    Public sqlTools As New SQLCloudTools
    ''' <summary>
    ''' Station name passed to RunFromDatabase when the group search is opened.
    ''' </summary>
    Public Estacion As String = "ESTACION01"
    ''' <summary>
    ''' Text in ?name=value form that ObtieneParametro searches. When it is empty, every lookup
    ''' returns "".
    ''' </summary>
    Public MyParameters As String = ""
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Id of the row loaded from the list. 0 means no row is selected. ValidaDatos excludes this id
    ''' from its duplicate-order check, and btnEliminar refuses to run while it is 0.
    ''' </summary>
    Public nIdGlobal As Integer = 0
    Public cGrupo As String = ""

    ''' <summary>
    ''' Calls inicializaComponentes before ShowDialog, so the controls exist before the Load handler
    ''' uses them.
    ''' </summary>
    Sub Main()
        Call inicializaComponentes()
        ShowDialog()
    End Sub

    ''' <summary>
    ''' VerificaTabla runs before LlenaDatos so the table exists, and has seed rows on first use,
    ''' before it is read. Upper-casing txtComando keeps typed command codes in the same case as the
    ''' seeded ones, such as Z001.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call VerificaTabla()
        txtComando.CharacterCasing = CharacterCasing.Upper
        Call ColocaImagenes()
        Call LlenaDatos()
    End Sub

    Private Sub Form2_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        txtComando.Focus()
    End Sub

    ''' <summary>
    ''' Uses one ToolTip instance for every control. When a control is set twice, the later text
    ''' replaces the earlier one.
    ''' </summary>
    Public Sub PonTooTip()
        Dim tip As New ToolTip
        tip.SetToolTip(btnAgregar, "Crea un nuevo registro")
        tip.SetToolTip(txtOrden, "Indica el orden en que se mostrará el botón en el menú de ayuda")
        tip.SetToolTip(btnEliminar, "Elimina el registro seleccionado")
        tip.SetToolTip(btnCerrar, "Cierra la pantalla actual")
        tip.SetToolTip(txtComando, "Indica el valor del comando Z que se ejecutará")
        tip.SetToolTip(btnCerrar, "Cierra la pantalla actual")
        tip.SetToolTip(ListView1, "Muestra la lista de comandos definidos")
        tip.SetToolTip(txtGrupo, "Indica el grupo al que pertenece el boton")
        tip.SetToolTip(txtImagen, "Muestra la ruta donde se encuentra la imagen")
        tip.SetToolTip(btnBusqueda3, "Muestra los registros que coinciden con el fitlro de busqueda")
        tip.SetToolTip(btnImagen, "Abre la pantalla para realizar la busqueda de la imagen")
    End Sub

    ''' <summary>
    ''' Looks up group rows only, optionally narrowed by the text already in txtGrupo, and puts the
    ''' returned value back into txtGrupo.
    ''' </summary>
    Private Sub btnBusqueda3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBusqueda3.Click
        Dim strSql As String
        Dim cCampos As String
        Dim sConsultaGrupos As String = ""

        strSql = ""
        cCampos = ""
        ' An empty box lists all groups. Otherwise the text is matched with LIKE '%text%', and
        ' single quotes are doubled so a name such as O'Neil stays inside the SQL literal.
        If String.IsNullOrEmpty(txtGrupo.Text) Then
            sConsultaGrupos = "SELECT DISTINCT grupo, comando, descripcion FROM configuracionmenuayuda WHERE esgrupo = 1 ORDER BY grupo"
        Else
            sConsultaGrupos = "SELECT DISTINCT grupo, comando, descripcion FROM configuracionmenuayuda WHERE esgrupo = 1  AND grupo like '%" & txtGrupo.Text.Replace("'", "''") & "%' ORDER BY grupo"
        End If
        Dim resultado As String = ""
        ' The query, title and column choice go to RunFromDatabase as one ?name=value string, the
        ' same layout that ObtieneParametro reads. Whatever string comes back, an empty one
        ' included, overwrites txtGrupo.
        resultado = sqlTools.RunFromDatabase("BUSQUEDA", ConnectionString, "?ConsultaSQL=" & sConsultaGrupos & "?Titulo=Tipos de procedimientos" & "?ColumnaADevolver=1", uid, Estacion, AppPath, Nothing, "")
        txtGrupo.Text = resultado

    End Sub

    ''' <summary>
    ''' Rebuilds ListView1 from the whole table, sorted by grupo and then orden, so each group's
    ''' rows appear together in menu order. Any failure is shown in a message box instead of being
    ''' thrown.
    ''' </summary>
    Sub LlenaDatos()
        Dim strSQL As String = "", i As Integer, dtMenu As DataTable, item As ListViewItem
        Try
            ' ListView.Clear removes columns as well as items, so the columns added below do not
            ' pile up when this runs again after a save or delete.
            ListView1.Clear()
            ImageList1.Images.Clear()

            strSQL = "SELECT configuracionmenuayuda.id, configuracionmenuayuda.comando, configuracionmenuayuda.tipo, configuracionmenuayuda.proceso, "
            strSQL &= "configuracionmenuayuda.orden, configuracionmenuayuda.grupo, configuracionmenuayuda.imagen, configuracionmenuayuda.esgrupo, configuracionmenuayuda.descripcion "
            strSQL &= "FROM configuracionmenuayuda "
            strSQL &= "ORDER BY configuracionmenuayuda.grupo, configuracionmenuayuda.orden "
            dtMenu = sqlLocal.SQLTable(strSQL, ConnectionString)
            ImageList1.ImageSize = New Size(8, 32)
            ImageList1.TransparentColor = System.Drawing.Color.White

            ' The Id column has width 0. It stays hidden, but it carries the row id that
            ' ListView1_Click reads from SubItems(0).
            ListView1.Columns.Add("Id", 0, HorizontalAlignment.Left)
            ListView1.Columns.Add("Comando", 75, HorizontalAlignment.Center)
            ListView1.Columns.Add("Descripcion", 150, HorizontalAlignment.Center)
            ListView1.Columns.Add("Es grupo", 75, HorizontalAlignment.Center)
            ListView1.Columns.Add("Tipo", 10, HorizontalAlignment.Center)
            ListView1.Columns.Add("Proceso", 10, HorizontalAlignment.Center)
            ListView1.Columns.Add("Orden", 75, HorizontalAlignment.Center)
            ListView1.Columns.Add("Grupo", 75, HorizontalAlignment.Center)
            ListView1.Columns.Add("Imagen", 200, HorizontalAlignment.Center)

            For i = 0 To dtMenu.Rows.Count - 1
                ' The item text is the id, so the sub-items added next must follow the column
                ' order above: Comando, Descripcion, Es grupo, Tipo, Proceso, Orden, Grupo,
                ' Imagen.
                item = ListView1.Items.Add(dtMenu.Rows(i).Item("id").ToString(), i)
                With item
                    .SubItems.Add(dtMenu.Rows(i).Item("comando").ToString.Trim())
                    .SubItems.Add(dtMenu.Rows(i).Item("descripcion").ToString.Trim())
                    ' Val2 turns the esgrupo text into a number. 1 is shown as "SI", and any other
                    ' value, 0 included, as "NO".
                    If gf.Val2(dtMenu.Rows(i).Item("esgrupo").ToString.Trim()) = 1 Then
                        .SubItems.Add("SI")
                    Else
                        .SubItems.Add("NO")
                    End If

                    .SubItems.Add(dtMenu.Rows(i).Item("tipo").ToString.Trim())
                    .SubItems.Add(dtMenu.Rows(i).Item("proceso").ToString.Trim())
                    .SubItems.Add(dtMenu.Rows(i).Item("orden").ToString.Trim())
                    .SubItems.Add(dtMenu.Rows(i).Item("Grupo").ToString.Trim())
                    .SubItems.Add(dtMenu.Rows(i).Item("imagen").ToString.Trim())
                End With
            Next
            dtMenu.Dispose()
            dtMenu = Nothing

        Catch err As Exception
            MsgBox("Ocurrio un error al llenar la lista " & err.Message & " " & err.StackTrace, MsgBoxStyle.Critical, "Error de carga de datos")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the clicked row from the database again, by id, rather than trusting the list text,
    ''' and fills the edit fields and the group checkbox from it.
    ''' </summary>
    Private Sub ListView1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.Click
        Dim sLista As ListView.SelectedListViewItemCollection = ListView1.SelectedItems, strSql As String
        Dim dtRegistro As DataTable

        Dim lvi As ListViewItem
        Dim nId As Integer = 0

        Try
            ' With several items selected, the last one wins. With none selected, nId stays 0.
            For Each lvi In sLista 'For each para examinar cada uno de los item
                nId = Convert.ToInt32(gf.Val2(lvi.SubItems(0).Text))
            Next
            ' Set before the query, so an empty selection also clears the remembered id.
            nIdGlobal = nId

            strSql = "SELECT configuracionmenuayuda.id, configuracionmenuayuda.comando, configuracionmenuayuda.tipo, configuracionmenuayuda.proceso, "
            strSql &= "configuracionmenuayuda.orden, configuracionmenuayuda.grupo, configuracionmenuayuda.imagen, configuracionmenuayuda.esgrupo, configuracionmenuayuda.descripcion "
            strSql &= "FROM configuracionmenuayuda "
            strSql &= "WHERE id = " & gf.Val2(nId)
            dtRegistro = sqlLocal.SQLTable(strSql, ConnectionString)

            ' When no row has that id (for example id 0), the fields keep their current values and
            ' the method returns quietly.
            If gf.Val2(dtRegistro.Rows.Count) = 0 Then
                Exit Sub
            End If

            txtDescrip.Text = dtRegistro.Rows(0).Item("descripcion").ToString()
            txtOrden.Text = dtRegistro.Rows(0).Item("orden").ToString()
            txtComando.Text = dtRegistro.Rows(0).Item("comando").ToString()
            txtGrupo.Text = dtRegistro.Rows(0).Item("Grupo").ToString()
            txtImagen.Text = dtRegistro.Rows(0).Item("Imagen").ToString()
            ' The checkbox mirrors esgrupo. Changing it fires CheckBox2_CheckedChanged, which
            ' enables or disables the group search.
            If gf.Val2(dtRegistro.Rows(0).Item("esgrupo").ToString()) = 1 Then
                CheckBox2.Checked = True
            Else
                CheckBox2.Checked = False
            End If
        Catch err As Exception
            MsgBox("Ocurrio un error al seleccionar un item de la lista " & err.Message & " " & err.StackTrace, MsgBoxStyle.Critical, "Error de carga de datos")
        End Try
    End Sub

    Private Sub btnCerrar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnCerrar.KeyPress
        ' Enter types a carriage return, and it triggers the button's click.
        If e.KeyChar = ControlChars.Cr Then
            btnCerrar.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Enter on the search button runs the same click handler, as with btnCerrar.
    ''' </summary>
    Private Sub btnBusqueda3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnBusqueda3.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            btnBusqueda3.PerformClick()
        End If
    End Sub

    Sub logErrorFile(ByVal sData As String)
        '-----logErrorFile: Graba cadena de errores en archivo log (LogFRMyyyyMMdd.txt).
        sData = sData & vbNewLine
        Dim archivo = String.Format("{0}\LogFRM{1:yyyyMMdd}.txt", AppPath, Now)
        ' Any failure to write the log file is swallowed, so logging never interrupts the caller.
        ' The text still goes to the console below.
        Try
            File.AppendAllText(archivo, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

    ''' <summary>
    ''' Checks the edit fields before a save and shows a message for the first rule broken. It
    ''' returns False on a broken rule or an exception, and True only after every check passes.
    ''' </summary>
    Private Function ValidaDatos() As Boolean
        Dim result As Boolean, dtBusqueda As DataTable
        Dim cCadena As String = ""
        Try

            ' Command, description, image and order are all required. The checks run in that order
            ' and stop at the first empty one.
            If String.IsNullOrEmpty(txtComando.Text) Then
                MsgBox("Debe seleccionar un comando para ejecución", MsgBoxStyle.Critical, "Error de validacion de datos")
                Return False
            End If

            If String.IsNullOrEmpty(txtDescrip.Text) Then
                MsgBox("Debe seleccionar la descripcion del comando", MsgBoxStyle.Critical, "Error de validacion de datos")
                Return False
            End If

            If String.IsNullOrEmpty(txtImagen.Text) Then
                MsgBox("Debe seleccionar una imagen para el botón", MsgBoxStyle.Critical, "Error de validacion de datos")
                Return False
            End If

            If String.IsNullOrEmpty(txtOrden.Text) Then
                MsgBox("Debe seleccionar el orden del botón en el menú", MsgBoxStyle.Critical, "Error de validacion de datos")
                Return False
            End If

            If CheckBox2.Checked = False Then

            Else
                ' A group row's grupo value can come from the description (see btnAgregar_Click),
                ' and grupo is nchar(30), so group descriptions are limited to 30 characters.
                If txtDescrip.TextLength > 30 Then
                    MsgBox("Como el comando será un grupo la longitud de la cadena no debe exceder los 30 caracteres", MsgBoxStyle.Critical, "Error de validacion de datos")
                    Return False
                End If
            End If

            ' Order must be unique among rows of the same kind (group or command) in the same
            ' group. The row being edited (nIdGlobal) is excluded. With nIdGlobal 0 nothing is
            ' excluded, because identity ids start at 1. Rows of the other kind are never counted.
            dtBusqueda = sqlLocal.SQLTable("SELECT orden FROM configuracionmenuayuda WHERE grupo = '" & txtGrupo.Text.Replace("'", "''") & "' AND orden = '" & txtOrden.Text.Replace("'", "''") & "' AND id <> " & gf.Val2(nIdGlobal) & " AND esgrupo = " & If(CheckBox2.Checked, 1, 0), ConnectionString)
            ' Example: saving a command with orden 3 in group G001 fails when another G001 command
            ' row already has orden 3, unless that row is the one being edited.
            If gf.Val2(dtBusqueda.Rows.Count) > 0 Then
                MsgBox("El orden que selecciono ya existe, debe modificar el orden para poder guardar los datos", MsgBoxStyle.Critical, "Error de validacion de datos")
                Return False
            End If
            dtBusqueda.Dispose()

            result = True
        Catch ex As Exception
            MsgBox("Ocurrio un error al validar los datos " & ex.Message & " " & ex.StackTrace, MsgBoxStyle.Critical, "Error de validacion de datos")
            result = False
        End Try

        Return result
    End Function

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

    Private Sub txtDescrip_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDescrip.KeyPress
        ValoresASCIIValidos(txtDescrip, e)
    End Sub

    ''' <summary>
    ''' For a group row, fills txtGrupo when focus leaves the description. If an existing group has
    ''' this exact description, its comando is used. Otherwise the code typed in txtComando is used,
    ''' which matches the seeded groups, where grupo equals comando.
    ''' </summary>
    Private Sub txtDescrip_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescrip.Leave
        Dim dtBusqueda As DataTable
        If CheckBox2.Checked = True Then
            dtBusqueda = sqlLocal.SQLTable("SELECT comando FROM configuracionmenuayuda WHERE descripcion = '" & txtDescrip.Text.Replace("'", "''") & "' AND esgrupo = 1", ConnectionString)
            If gf.Val2(dtBusqueda.Rows.Count) > 0 Then
                txtGrupo.Text = dtBusqueda.Rows(0).Item("comando").ToString().Trim()
            Else
                txtGrupo.Text = txtComando.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Down arrow opens the group search. Tab moves focus to the search button explicitly.
    ''' </summary>
    Private Sub txtGrupo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtGrupo.KeyDown
        If e.KeyCode = Keys.Down Then
            Call btnBusqueda3_Click(Nothing, e)
        End If
        If e.KeyCode = Keys.Tab Then
            btnBusqueda3.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Digits and control keys such as Backspace pass through, and any key that is neither a digit,
    ''' a control key nor '.' is suppressed by setting Handled.
    ''' </summary>
    Sub ValoresconDecimal(ByVal CajaTexto As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'Si NO presiona numeros o la tecla . ENTONCES
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf e.KeyChar = "." And Not CajaTexto.Text.IndexOf(".") Then
            e.Handled = True
        Else
            If e.KeyChar = "." Then
                e.Handled = False
            Else
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub txtComando_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtComando.KeyPress
        ValoresASCIIValidos(txtComando, e)
    End Sub

    Private Sub txtOrden_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOrden.KeyPress
        ValoresSinDecimal(txtOrden, e)
    End Sub

    ''' <summary>
    ''' One handler serves four text boxes: Enter is turned into a Tab keystroke, so focus moves to
    ''' the next field.
    ''' </summary>
    Private Sub txtComando_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtComando.KeyDown, txtOrden.KeyDown, txtDescrip.KeyDown, txtImagen.KeyDown
        If e.KeyCode = Keys.Enter Then
            Call SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Lets only digits and control keys reach the box. txtOrden therefore holds an unsigned whole
    ''' number, which Val2 converts when the row is saved.
    ''' </summary>
    Sub ValoresSinDecimal(ByVal CajaTexto As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'Si NO presiona numeros ENTONCES
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' A group row cannot be placed in another group, so the group box and its search button are
    ''' disabled while the checkbox is on. ReiniciaOperacion unchecks it, which enables them again.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox2.Checked = True Then
            txtGrupo.Enabled = False
            btnBusqueda3.Enabled = False

        Else
            txtGrupo.Enabled = True
            btnBusqueda3.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Accepts letters, digits, punctuation, separators, whitespace and control keys. Symbol
    ''' characters are rejected: '+' and '$' are blocked, while '-' and ',' count as punctuation and
    ''' pass.
    ''' </summary>
    Sub ValoresASCIIValidos(ByVal CajaTexto As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsNumber(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsWhiteSpace(e.KeyChar) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Save button: validates, then inserts a new row or updates the existing row that has the same
    ''' comando. The match uses the command code, not nIdGlobal.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        Dim strError As String = "", dtBusqueda As DataTable
        Dim cCadena As String = ""
        Dim cGrupoAct As String = ""
        ' The connection is set before ValidaDatos, which also queries through sqlLocal.
        sqlLocal.SetConnection(ConnectionString)
        If Not ValidaDatos() Then
            Exit Sub
        End If
        Try

            ' Example: saving Z005 when a Z005 row already exists updates that row's fields. A
            ' code not yet in the table becomes a new row.
            dtBusqueda = sqlLocal.SQLTable("SELECT id FROM configuracionmenuayuda WHERE comando = '" & txtComando.Text.Replace("'", "''") & "' ", ConnectionString)
            sqlLocal.Reset()

            If gf.Val2(dtBusqueda.Rows.Count) = 0 Then
                sqlLocal.CreateInsert("configuracionmenuayuda")
                If CheckBox2.Checked = True Then
                End If
            Else
                ' The update is limited to the id found by the comando lookup.
                sqlLocal.CreateUpdate("configuracionmenuayuda", "id = " & gf.Val2(dtBusqueda.Rows(0).Item("id").ToString()))
                cGrupoAct = ""
            End If

            ' A group row stores esgrupo 1, and its grupo falls back to the description when
            ' txtGrupo is blank. A command row stores esgrupo 0 and whatever txtGrupo holds, empty
            ' included.
            If CheckBox2.Checked = True Then
                sqlLocal.AddField("esgrupo", 1)
                If txtGrupo.Text.Trim() <> "" Then
                    sqlLocal.AddField("grupo", txtGrupo.Text)
                Else
                    sqlLocal.AddField("grupo", txtDescrip.Text)
                End If
            Else
                sqlLocal.AddField("esgrupo", 0)
                sqlLocal.AddField("grupo", txtGrupo.Text)
            End If
            sqlLocal.AddField("modal", 0)
            sqlLocal.AddField("comando", txtComando.Text)
            sqlLocal.AddField("Descripcion", txtDescrip.Text)
            ' tipo and proceso are always written as empty strings, so on an update any earlier
            ' values are cleared.
            sqlLocal.AddField("tipo", "")
            sqlLocal.AddField("proceso", "")
            ' Val2 turns the digit-only text into a number. The column itself is int.
            sqlLocal.AddField("orden", Convert.ToDouble(gf.Val2(txtOrden.Text)))
            sqlLocal.AddField("imagen", txtImagen.Text)

            sqlLocal.AddField("usuario", uid)
            ' The date is written as yyyyMMdd text into the datetime column. SQL Server reads that
            ' layout the same way under any language setting.
            sqlLocal.AddField("usufecha", Now.ToString("yyyyMMdd"))
            ' HH is the 24-hour clock.
            sqlLocal.AddField("usuhora", Now.ToString("HH:mm:ss"))
            ' Order of calls: CreateInsert or CreateUpdate, then the AddField calls, then
            ' CreateQuery. Only after that is the statement text read through SQL() and run by
            ' SQLExec.
            sqlLocal.CreateQuery()
            strError = sqlLocal.SQLExec(sqlLocal.SQL())

            ' Success is recognized only by "Ok." in the returned text. On failure the form keeps
            ' its fields so the user can correct them.
            If Not strError.Contains("Ok.") Then
                MsgBox("Ocurrio un error al guardar los datos en la tabla configuracionmenuayuda" & strError)
                Exit Sub
            End If

            Call LlenaDatos()

            Call ReiniciaOperacion()

            ' Resetting the id after a save stops the next validation from excluding a row that is
            ' no longer being edited.
            nIdGlobal = 0

            txtComando.Focus()

        Catch ex As Exception
            MsgBox("Ocurrio un error al guardar los datos " & ex.Message & " " & ex.StackTrace, MsgBoxStyle.Critical, "Error al guardar el ingreso")
        End Try
    End Sub

    ''' <summary>
    ''' Empties the edit fields and unchecks the group box. It leaves nIdGlobal alone, so each
    ''' caller resets that itself.
    ''' </summary>
    Public Sub ReiniciaOperacion()
        txtDescrip.Text = ""
        txtOrden.Text = ""
        txtGrupo.Text = ""
        txtImagen.Text = ""
        txtComando.Text = ""
        CheckBox2.Checked = False
    End Sub

    ''' <summary>
    ''' Deletes the row loaded from the list. The checkbox decides whether only that row or its
    ''' whole group is removed.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        Dim dtBusqueda As DataTable
        Dim cGrupoAct As String = ""
        Dim strError As String = ""
        Try

            ' nIdGlobal is 0 until a row is clicked, and again after a save or delete.
            If gf.Val2(nIdGlobal) = 0 Then
                MsgBox("Debe seleccionar un registro", MsgBoxStyle.Critical, "Validacion al eliminar")
                Exit Sub
            End If

            ' Removing a group asks for confirmation first, because every row sharing its grupo
            ' value goes with it.
            If CheckBox2.Checked = True Then
                Dim dialogo As DialogResult
                dialogo = MessageBox.Show("Borrar un grupo implica eliminar todas las operaciones relacionadas a él, ¿esta seguro de querer continuar?", "Confirmar eliminacion de grupo", MessageBoxButtons.YesNo)
                If dialogo = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                ' Reads the group name from the stored row instead of txtGrupo, so an unsaved edit
                ' of the box cannot change which rows are removed.
                dtBusqueda = sqlLocal.SQLTable("SELECT grupo FROM configuracionmenuayuda WHERE id = " & gf.Val2(nIdGlobal), ConnectionString)

                If gf.Val2(dtBusqueda.Rows.Count) > 0 Then
                    cGrupoAct = dtBusqueda.Rows(0).Item("grupo").ToString().Trim()
                Else
                    MsgBox("Debe seleccionar un registro", MsgBoxStyle.Critical, "Validacion al eliminar")
                    Exit Sub
                End If

                sqlLocal.SetConnection(ConnectionString)
                ' Removes every row whose grupo equals that name: the group row itself and all
                ' commands pointing to it. Quotes in the name are doubled for the literal.
                strError = sqlLocal.Execute("DELETE FROM configuracionmenuayuda WHERE grupo = '" & cGrupoAct.Replace("'", "''") & "'")
                If Not strError.Contains("Ok.") Then
                    MsgBox("Ocurrio un error al borrar el grupo ", MsgBoxStyle.Critical, "Validacion al eliminar")
                End If

            Else
                ' A command row is removed by its id alone.
                strError = sqlLocal.Execute("DELETE FROM configuracionmenuayuda WHERE id = " & gf.Val2(nIdGlobal) & " ")

                If Not strError.Contains("Ok.") Then
                    MsgBox("Ocurrio un error al borrar el registro ", MsgBoxStyle.Critical, "Validacion al eliminar")
                End If
            End If

            ' The list is refreshed and the fields cleared even when the delete reported an error.
            Call LlenaDatos()
            Call ReiniciaOperacion()
            nIdGlobal = 0
        Catch ex As Exception
            MsgBox("Ocurrio un error al eliminar los datos " & ex.Message & " " & ex.StackTrace, MsgBoxStyle.Critical, "Error al eliminar")
        End Try
    End Sub

    ''' <summary>
    ''' Stores the chosen file path with the application folder replaced by {AppPath}. This matches
    ''' the seeded image paths and keeps stored paths independent of the install location.
    ''' Cancelling the dialog clears the path.
    ''' </summary>
    Private Sub btnImagen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImagen.Click
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtImagen.Text = OpenFileDialog1.FileName.Replace(AppPath, "{AppPath}")
        Else
            txtImagen.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Loads each button icon from the images\Iconos folder under AppPath. A missing file is
    ''' skipped and leaves that button without an image.
    ''' </summary>
    Sub ColocaImagenes()

        If File.Exists(AppPath & "\images\Iconos\Agregar.png") Then
            btnAgregar.Image = Image.FromFile(AppPath & "\images\Iconos\Agregar.png")
        End If
        If File.Exists(AppPath & "\images\Iconos\Eliminar.png") Then
            btnEliminar.Image = Image.FromFile(AppPath & "\images\Iconos\Eliminar.png")
        End If
        If File.Exists(AppPath & "\images\Iconos\Salida.png") Then
            btnCerrar.Image = Image.FromFile(AppPath & "\images\Iconos\Salida.png")
        End If
        If File.Exists(AppPath & "\images\Iconos\Busqueda.png") Then
            btnBusqueda3.Image = Image.FromFile(AppPath & "\images\Iconos\Busqueda.png")
        End If
    End Sub

    ''' <summary>
    ''' Returns the next number of the counter named sDato in table consec, and stores it back.
    ''' Example: a stored consec of 41 returns 42 and saves 42. A name not yet in the table gets a
    ''' new row with 1 and returns 1. Any exception returns 0.
    ''' </summary>
    Public Function TraeSiguiente(ByVal sDato As String) As Integer
        Dim nvale As Integer = 0
        Try
            Using myConnection2 As New SqlClient.SqlConnection(ConnectionString)
            Dim myCommand As New SqlClient.SqlCommand
            Dim myReader As SqlClient.SqlDataReader

            myConnection2.Open()
            myCommand = myConnection2.CreateCommand
            ' Nothing becomes "", so the parameter always has a value to send.
            myCommand.Parameters.AddWithValue("@dato", If(sDato, ""))

            myCommand.CommandText = "SELECT consec FROM consec WHERE dato = @dato"
            myReader = myCommand.ExecuteReader
            If myReader.Read() Then
                nvale = myReader.GetInt32(0) + 1
                ' The reader is closed before the same command and connection run the UPDATE,
                ' because a connection allows only one open reader unless multiple active result
                ' sets are enabled.
                myReader.Close()
                myCommand.CommandText = "UPDATE consec SET consec = " & nvale & " WHERE dato = @dato"
                myCommand.ExecuteNonQuery()
            Else
                myReader.Close()
                myCommand.CommandText = "INSERT INTO consec (consec, dato) VALUES (1, @dato)"
                myCommand.ExecuteNonQuery()
                nvale = 1
            End If
            myConnection2.Close()
            Return nvale
            End Using

        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Returns the value of a ?name=value entry in MyParameters. The name match ignores case, and a
    ''' missing name or badly formed text gives "".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim bBuscando As Boolean, strRes As String, j As Integer, i As Integer, strParam As String

        strRes = MyParameters

        bBuscando = True
        If MyParameters = "" Then
            ObtieneParametro = ""
            Exit Function
        End If
        Do While bBuscando
            i = strRes.IndexOf("?")
            j = strRes.IndexOf("=")

            If i >= 0 And j >= 0 Then
                ' Reads the text between '?' and '='. The length j-1 is only correct while the
                ' current text starts with '?' (i = 0). For "?A=1?B=2" it reads "A".
                strParam = Mid(strRes, i + 2, j - 1)
                If UCase(strParam) = UCase(strParametro) Then
                    bBuscando = False
                    i = j + 2
                    ' For "?A=1?B=2", i becomes 4, giving "1?B=2". That is then cut before the
                    ' next '?', so "A" returns "1".
                    strRes = Mid(strRes, i)

                    j = strRes.IndexOf("?")
                    If j >= 0 Then
                        strRes = Mid(strRes, 1, j)
                    End If
                Else
                    ' Skips past this entry's '=', giving "1?B=2". The text is then cut to start
                    ' at the next '?', giving "?B=2", so the next pass again starts at position 0.
                    strRes = Mid(strRes, j + 2)
                    i = strRes.IndexOf("?")
                    j = strRes.IndexOf("=")

                    If i >= 0 And j >= 0 Then
                        strRes = Mid(strRes, i + 1)
                    Else
                        bBuscando = False
                        strRes = ""
                    End If
                End If
            Else
                bBuscando = False
                strRes = ""
            End If
        Loop
        Return strRes
    End Function

    ''' <summary>
    ''' Appends a trailing backslash to a non-empty path that lacks one. For example, C:\App becomes
    ''' C:\App\. An empty path is returned unchanged.
    ''' </summary>
    Function VerificaPath(ByVal strPath)
        Dim strAux

        If strPath = "" Then
            Return (strPath)
        End If

        strAux = Mid(strPath, Len(strPath), 1)

        If strAux <> "\" Then
            strPath = strPath & "\"
        End If
        Return (strPath)
    End Function

    ''' <summary>
    ''' Creates configuracionmenuayuda when it does not exist, then seeds the default groups and
    ''' commands, but only when the table has no rows. Deleting every row therefore brings the seed
    ''' data back at the next load.
    ''' </summary>
    Public Sub VerificaTabla()
        Dim strSql As String = ""
        Dim strRet As String = ""
        Try

            ' Looks the table up in sys.objects as a user table ('U'), so running this on every
            ' load never tries to create it twice.
            strSql = "IF  NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[configuracionmenuayuda]') AND type in (N'U')) "
            strSql &= "BEGIN "
            strSql &= "CREATE TABLE [dbo].[configuracionmenuayuda]("
            strSql &= "[id] [int] IDENTITY(1,1) NOT NULL,"
            strSql &= "[comando] [nchar](30) NOT NULL DEFAULT '',"
            strSql &= "[Descripcion] [nvarchar](200) NOT NULL DEFAULT '',"
            strSql &= "[tipo] [nchar](30) NOT NULL DEFAULT '',"
            strSql &= "[proceso] [nchar](30) NOT NULL DEFAULT '',"
            strSql &= "[orden] [int] NOT NULL DEFAULT 0,"
            strSql &= "[grupo] [nchar](30) NOT NULL DEFAULT '',"
            strSql &= "[esgrupo] [smallint] NOT NULL DEFAULT 0,"
            strSql &= "[modal] [smallint] NOT NULL DEFAULT 0,"
            strSql &= "[imagen] [text] NOT NULL DEFAULT '',"
            strSql &= "[usuario] [nchar](30) NOT NULL DEFAULT '',"
            ' Every column is NOT NULL with a default, so the seed INSERTs below can leave out
            ' tipo, proceso, usufecha and usuhora.
            strSql &= "[usufecha] [datetime] NOT NULL DEFAULT '19000101',"
            strSql &= "[usuhora] [nchar](10) NOT NULL DEFAULT '',"
            strSql &= "PRIMARY KEY CLUSTERED ([id] ASC "
            strSql &= ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] "
            strSql &= ") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            strSql &= "END;" & vbTab
            sqlLocal.SetConnection(ConnectionString)
            strRet = sqlLocal.Execute(strSql)

            ' An error is only reported. The code still goes on to read and seed the table.
            If Not strRet.Contains("Ok.") Then
                MsgBox("Ocurrio un error al crear la tabla configuracionmenuayuda " & strRet)
            End If

            Dim dtExistentes As DataTable
            dtExistentes = sqlLocal.SQLTable("SELECT * FROM configuracionmenuayuda", ConnectionString)
            ' The seed creates three groups (G001, G002, G003) whose grupo equals their own
            ' comando, followed by their commands. Within each group, the orden values run from 1
            ' with no repeats, which satisfies the uniqueness rule in ValidaDatos. G001's commands
            ' reach 23, the last one being SALIR.
            If dtExistentes.Rows.Count = 0 Then
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('G001','Operacion','1','G001','1','0', '{AppPath}\images\Iconos\storage_122344.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('G002','Caja','2','G002','1','0','{AppPath}\images\Iconos\Caja.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('G003','Catalogos','3','G003','1','0','{AppPath}\images\Iconos\Agregar.png','SUP ')")

                'G003
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z001','Cambia o da de alta un cliente','1','G003','0','0','{AppPath}\images\Iconos\Cliente.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z004','Alta o modificación de un artículo','2','G003','0','0','{AppPath}\images\Iconos\altaproducto.png','SUP ')")

                'G001
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z002','Quita bloqueo por error de código de producto','1','G001','0','0','{AppPath}\images\Iconos\Desbloqueo.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z003','Confirma la venta, muestra la ventana de cobro','2','G001','0','0','{AppPath}\images\Iconos\Confirmaventa.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z005','Deja como pendiente la venta actual','3','G001','0','0','{AppPath}\images\Iconos\Pendiente.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z006','Muestra lista de ventas pendientes','4','G001','0','0','{AppPath}\images\Iconos\ListaPendiente.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z007','Posicionar el cursor en el campo del cliente','5','G001','0','0','{AppPath}\images\Iconos\PosicionCursor.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z008','Pantalla de descuentos','6','G001','0','0','{AppPath}\images\Iconos\DescuentosGral.png','SUP ')")

                'G002
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z009','Corte parcial X','1','G002','0','0','{AppPath}\images\Iconos\CorteX.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z010','Corte total Z','2','G002','0','0','{AppPath}\images\Iconos\CorteZ.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z011','Ingresar dinero al cajón de dinero','3','G002','0','0','{AppPath}\images\Iconos\Ingresardinero.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z012','Retirar dinero del cajón de dinero','4','G002','0','0','{AppPath}\images\Iconos\SacarDinero.png','SUP ')")

                'G001
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z013','Devolución de mercancía','7','G001','0','0','{AppPath}\images\Iconos\Devolucion.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z014','Crear factura a partir de uno o varios tickets','8','G001','0','0','{AppPath}\images\Iconos\FacturaCliente.png','SUP ')")

                'G003
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z015','Información del producto','3','G003','0','0','{AppPath}\images\Iconos\InfoProd.png','SUP ')")

                'G001
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z016','Reimprimir un ticket','9','G001','0','0','{AppPath}\images\Iconos\Imprime.png','SUP ')")
                'G002
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z017','Conteo de billetes y monedas','5','G002','0','0','{AppPath}\images\Iconos\Contar.png','SUP ')")

                'G001
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z018','Cambio de usuario','10','G001','0','0','{AppPath}\images\Iconos\Cambiousuaurio.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z019','Muestra la calculadora','11','G001','0','0','{AppPath}\images\Iconos\calculadora.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z020','Abre cajón de dinero','12','G001','0','0','{AppPath}\images\Iconos\AbrirCajon.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z021','Elimina venta actual','13','G001','0','0','{AppPath}\images\Iconos\EliminarVenta.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z022','Observaciones a la venta','14','G001','0','0','{AppPath}\images\Iconos\Observaciones.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z023','Descuentos por importe','15','G001','0','0','{AppPath}\images\Iconos\DescuentoImp.heic','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z024','Cambio de vale por efectivo','16','G001','0','0','{AppPath}\images\Iconos\ValesEfectivo.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z025','Factura de cierre de día','17','G001','0','0','{AppPath}\images\Iconos\FacCierre.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z026','Control de acceso','18','G001','0','0','{AppPath}\images\Iconos\ControlAcceso.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z027','Dejar como venta pendiente y solicitar pago electrónico','19','G001','0','0','{AppPath}\images\Iconos\PagoElectronico.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z028','Visita de proveedores','20','G001','0','0','{AppPath}\images\Iconos\Proveedores.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z029','Cambio de turno','21','G001','0','0','{AppPath}\images\Iconos\Cambioturno.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('Z030','Facturar por medio del portal','22','G001','0','0','{AppPath}\images\Iconos\Portal.png','SUP ')")
                sqlLocal.Execute("INSERT INTO configuracionmenuayuda (comando, descripcion, orden, grupo, esgrupo, modal, imagen, usuario) values('SALIR ','Salir','23','G001','0','0','{AppPath}\images\Iconos\Salir.png','SUP ')")

            End If
        Catch ex As Exception
            ' Errors while creating or seeding the table are shown, not thrown, so the form still
            ' opens and LlenaDatos runs afterwards.
            MsgBox("Ocurrio un error en la funcion VerificaTabla. Error: " & ex.Message & " " & ex.ToString)
        End Try
    End Sub

End Class
