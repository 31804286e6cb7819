' Runs a Windows Forms dialog that edits a user's "Z" permissions. Main makes sure the
' permisostouchZ table exists, reads every command starting with Z from configuracionmenuayuda,
' adds one checkbox and one description label per command, then shows the form modally. Entering a
' user, or picking one through the BUSQUEDA script, loads that user's name and stored PERMISO
' columns into the checkboxes, and the accept button writes them back as an insert or an update.
' checkboxList links loading and saving, because each box's text picks its PERMISOn column.
' ConnectionString, scriptsConnectionString, AppPath and uid must be set before Main runs.
Imports System.IO
Imports System.Drawing
Imports System.Reflection.Emit
Imports System.Windows.Forms
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic

Imports SQLCloudV24
Imports SQLCloudV24.GlobalFunctions
Imports SQLCloudV24.SQLCloudTools
Imports SQLCloudV24.SQLServerTools
Imports System.CodeDom.Compiler

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Connection for the permission and user tables; passed to sql at the start of Main and also
    ''' handed to each script run.
    ''' </summary>
    Public ConnectionString As String
    ''' <summary>
    ''' Connection used only to read scripts from formatosdelta, and passed along to RunAssembly.
    ''' </summary>
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Shared query and command builder; btnAceptar relies on its Reset, CreateInsert/CreateUpdate,
    ''' AddField, Exec sequence.
    ''' </summary>
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Replaces {app} in script references and is the base folder for the error log.
    ''' </summary>
    Public AppPath As String = ""
    Public uid As String = ""
    Public Estacion As String = ""
    Public sValue As String = ""
    Public strSQL As String = ""
    Public checkbox As New CheckBox
    ''' <summary>
    ''' Filled in row order in Main; each index matches the label at the same index in
    ''' listaDescripcion, which the hover handler depends on.
    ''' </summary>
    Public checkboxList As New List(Of CheckBox)
    Public gf As New SQLCloudV24.GlobalFunctions

    ''' <summary>
    ''' SetConnection must come before creacionTablas and the permission query, and
    ''' InitializeComponent before the dynamic controls are added; ShowDialog blocks until the form
    ''' closes.
    ''' </summary>
    Public Sub Main()

        sql.SetConnection(ConnectionString)

        '**************************Obtención de controles
        Me.InitializeComponent()

        '**************************Obtención de tablas
        creacionTablas()

        ' Ordered by comando as text, so Z10 is laid out before Z2.
        Dim permisos As DataTable = sql.SQLTable("SELECT * FROM configuracionmenuayuda WHERE  LEFT(comando, 1) = 'Z' ORDER BY comando")
        Dim nRows As Integer
        ' Layout starts at (30,120) and fills columns of 12 boxes each.
        Dim enterX As Integer = 30
        Dim enterY As Integer = 120
        Dim listaDescripcion As New List(Of System.Windows.Forms.Label)
        txtPermiso.Text = "Si el texto de la descripción no se muestra correctamente situé el mouse en el permiso"
        ' nRows is 1-based, so rows are read at nRows - 1; the control name uses this position,
        ' while saving and loading map columns from the checkbox text instead.
        For nRows = 1 To permisos.Rows.Count

            checkbox = New CheckBox
            checkbox.Text = permisos.Rows(nRows - 1)("comando").Trim
            checkbox.Name = "PERMISO" & nRows
            checkbox.Checked = False
            checkbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            checkbox.TextAlign = System.Drawing.ContentAlignment.BottomLeft
            checkbox.Location = New System.Drawing.Point(enterX, enterY)
            Me.Controls.Add(checkbox)

            checkboxList.Add(checkbox)

            ' Descriptions longer than 4000 characters are cut and given "...", so a
            ' 4500-character text becomes 4003 characters.
            Dim cantidadMaxima As Integer = 4000
            Dim textoDescripcion As String = permisos.Rows(nRows - 1)("descripcion").Trim
            If textoDescripcion.Length > cantidadMaxima Then
                textoDescripcion = textoDescripcion.Substring(0, cantidadMaxima) + "..."
            End If

            Dim lblDescripcion As New System.Windows.Forms.Label
            lblDescripcion.Text = textoDescripcion
            lblDescripcion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            lblDescripcion.AutoSize = False
            lblDescripcion.Location = New System.Drawing.Point(enterX, enterY + checkbox.Height)
            ' The label is fixed at 200x15 with AutoEllipsis, so most text is hidden; hovering
            ' shows the full text in txtPermiso.
            lblDescripcion.Size = New System.Drawing.Size(200, 15)
            lblDescripcion.AutoEllipsis = True
            lblDescripcion.TextAlign = System.Drawing.ContentAlignment.BottomLeft
            listaDescripcion.Add(lblDescripcion)

            ' The handler looks up the hovered checkbox's index in checkboxList and reads the
            ' label at the same index, which works because both lists gain one item per iteration.
            AddHandler checkbox.MouseHover, Sub(ByVal sender As Object, ByVal e As System.EventArgs)
                                                Dim projectIndex As Integer = checkboxList.IndexOf(sender)
                                                Dim lblTxt As System.Windows.Forms.Label = listaDescripcion(projectIndex)
                                                txtPermiso.Text = lblTxt.Text.ToUpper
                                            End Sub

            Me.Controls.Add(lblDescripcion)

            ' After every 12th box, x moves right by the box width plus 125 and y returns to 120;
            ' otherwise y advances by the box height plus 20, leaving room for the label placed
            ' just below the box.
            If nRows Mod 12 = 0 Then
                enterX = enterX + (checkbox.Width + 125)
                enterY = 120
            Else
                enterY = enterY + (checkbox.Height + 20)
            End If
        Next
        permisos.Dispose()
        creacionTablas()

        Me.ShowDialog()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        EjeBusqueda()
    End Sub

    ''' <summary>
    ''' Enter loads the typed user directly; Down opens the search. KeyData includes modifiers, so
    ''' Shift+Down does not search, while KeyCode lets Enter match even with modifiers held.
    ''' </summary>
    Private Sub txtUsuario_KeyDown(sender As Object, e As KeyEventArgs) Handles txtUsuario.KeyDown
        Try
            'PRESIONA ENTER
            If e.KeyCode = Keys.Enter Then
                llenaCampos(Trim(txtUsuario.Text))
                'PRESIONA BAJAR
            ElseIf e.KeyData = Keys.Down Then
                EjeBusqueda()
            End If
        Catch ex As Exception
            LogErrorFile("Error al Buscar Key Down: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Spaces in the typed text become % wildcards and quotes are doubled, so "juan lo" matches
    ''' "juan%lo" in either usuario or nombre.
    ''' </summary>
    Public Sub EjeBusqueda()
        strSQL = "SELECT usuario, nombre FROM usuarios WHERE " & _
                    "usuario LIKE '%" & Replace(Replace(txtUsuario.Text.Trim, " ", "%"), "'", "''") & "%' OR " & _
                    "nombre LIKE '%" & Replace(Replace(txtUsuario.Text.Trim, " ", "%"), "'", "''") & "%' ORDER BY usuario"
        ' The query, title and width are passed to the script as ?-separated parameters in a
        ' single string.
        sValue = EjecutaNetScript("BUSQUEDA", "", uid, Estacion, True, "?ConsultaSQL=" & strSQL & "?Titulo=Busqueda local usuarios?Ancho=500")
        ' EjecutaNetScript returns text starting with "Error:" when the script fails, and that
        ' clears both fields.
        If sValue.IndexOf("Error:") >= 0 Then
            txtUsuario.Text = ""
            txtNomUsuario.Text = ""
            Exit Sub
        End If

        ' An empty value means nothing was chosen or no script was found, and the fields are left
        ' as they are.
        If sValue.Trim <> "" Then
            txtUsuario.Text = sValue
            llenaCampos(sValue)
        End If
    End Sub

    ''' <summary>
    ''' Boxes are cleared before anything else, so a previous user's marks never stay visible; an
    ''' unknown user shows "NO" in the name field.
    ''' </summary>
    Public Sub llenaCampos(usuario As String)
        Try
            Dim dt1 As DataTable = sql.SQLTable("SELECT NOMBRE FROM usuarios WHERE usuario = '" & Replace(usuario, "'", "''") & "'")
            reiniciarCampos()
            If dt1.Rows.Count = 0 Then
                txtNomUsuario.Text = "NO"
                Exit Sub
            Else
                txtNomUsuario.Text = cNull(dt1.Rows(0)("NOMBRE"))
            End If

            Dim dt As DataTable = sql.SQLTable("SELECT * " & _
                                                   "FROM permisostouchZ " & _
                                                   "WHERE usuario = '" & Replace(usuario, "'", "''") & "'")

            ' A user with no stored row keeps every box unchecked.
            If dt.Rows.Count = 0 Then
                Exit Sub
            Else
                For Each chk As CheckBox In checkboxList
                    ' The column comes from the box text with every Z removed: "Z5" becomes "5"
                    ' before Val2, and the result is appended to PERMISO. A stored "1" checks the
                    ' box. An exception here, such as a missing column, goes to the catch and
                    ' leaves the remaining boxes unchanged.
                    chk.Checked = cNull(dt.Rows(0)("PERMISO" & gf.Val2(chk.Text.Replace("Z", "")))) = "1"
                Next
            End If

            dt1 = Nothing
            dt = Nothing
        Catch ex As Exception
            LogErrorFile("Error al Llenar Campos: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Each statement is guarded by IF NOT EXISTS, so calling this repeatedly is harmless. The
    ''' table has 32 PERMISO columns, so any command whose number maps past 32 has no column.
    ''' Results go to the console, and failures are logged with their message only.
    ''' </summary>
    Private Sub creacionTablas()
        Try
            Console.WriteLine(sql.SQLExec("IF NOT EXISTS(SELECT * FROM sys.tables WHERE name = N'permisostouchZ') " & _
                                        "CREATE TABLE permisostouchZ ( " & _
                                        "ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, " & _
                                        "usuario NVARCHAR(50), " & _
                                        "usuUsuario NVARCHAR(50) NOT NULL, " & _
                                        "usuFecha DATE NOT NULL, " & _
                                        "usuHora NVARCHAR(10) NOT NULL, " & _
                                        "PERMISO1 INT, " & _
                                        "PERMISO2 INT, " & _
                                        "PERMISO3 INT, " & _
                                        "PERMISO4 INT, " & _
                                        "PERMISO5 INT, " & _
                                        "PERMISO6 INT, " & _
                                        "PERMISO7 INT, " & _
                                        "PERMISO8 INT, " & _
                                        "PERMISO9 INT, " & _
                                        "PERMISO10 INT, " & _
                                        "PERMISO11 INT, " & _
                                        "PERMISO12 INT, " & _
                                        "PERMISO13 INT, " & _
                                        "PERMISO14 INT, " & _
                                        "PERMISO15 INT, " & _
                                        "PERMISO16 INT, " & _
                                        "PERMISO17 INT, " & _
                                        "PERMISO18 INT, " & _
                                        "PERMISO19 INT, " & _
                                        "PERMISO20 INT, " & _
                                        "PERMISO21 INT, " & _
                                        "PERMISO22 INT, " & _
                                        "PERMISO23 INT, " & _
                                        "PERMISO24 INT, " & _
                                        "PERMISO25 INT, " & _
                                        "PERMISO26 INT, " & _
                                        "PERMISO27 INT, " & _
                                        "PERMISO28 INT, " & _
                                        "PERMISO29 INT, " & _
                                        "PERMISO30 INT," & _
                                        "PERMISO31 INT," & _
                                        "PERMISO32 INT)"))
            ' Index existence is checked by name across all of sys.indexes, not only this table's
            ' indexes.
            Console.WriteLine(sql.SQLExec("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'IDX_PERMISOSTOUCHZ')" & _
                                        "CREATE NONCLUSTERED INDEX IDX_PERMISOSTOUCHZ ON permisostouchZ (usuario)"))
            Console.WriteLine(sql.SQLExec("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'IDX_PERMISOSTOUCHZusuUsuario')" & _
                                        "CREATE NONCLUSTERED INDEX IDX_PERMISOSTOUCHZusuUsuario ON permisostouchZ (usuUsuario)"))
        Catch ex As Exception
            LogErrorFile("Error tablas local: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Form size recorded after the last resize; zero means it has not been captured yet.
    ''' </summary>
    Dim FormIniHeight As Single
    Dim FormIniWidth As Single
    Dim FormIniMinHeight As Single
    Dim FormIniMinWidth As Single

    ''' <summary>
    ''' The first Resize records the size and minimums of 80% of it. The controls are then scaled
    ''' from the recorded size to the current one, and the current size is stored for the next call.
    ''' </summary>
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        If FormIniWidth = 0 Then
            FormIniWidth = MyBase.Width
            FormIniMinWidth = MyBase.Width * 0.8
        Else
        End If
        If FormIniHeight = 0 Then
            FormIniHeight = MyBase.Height - 20 'Height sin contar el Title
            FormIniMinHeight = MyBase.Height * 0.8
        Else
        End If
        If MyBase.Height < FormIniMinHeight Then
            MyBase.Height = FormIniMinHeight
        Else
        End If
        If MyBase.Width < FormIniMinWidth Then
            MyBase.Width = FormIniMinWidth
        Else
        End If
        If MyBase.WindowState <> FormWindowState.Maximized Then
            If MyBase.Height < FormIniMinHeight Then
                MyBase.Height = FormIniMinHeight - 100
            Else
            End If
            If MyBase.Width < FormIniMinWidth Then
                MyBase.Width = FormIniMinWidth - 100
            Else
            End If
        End If
        'Y, por fin, se ajustan los controles:
        AjustaControlesForm(Me, FormIniHeight, FormIniWidth)
        'Se reasignan los valores iniciales del formulario al final:
        FormIniHeight = MyBase.Height
        FormIniWidth = MyBase.Width
    End Sub

    ''' <summary>
    ''' Scales every direct child control by the percentage change of the form. Example: a height
    ''' change from 500 to 600 gives PorcentajeH = 20, so Top 100 becomes 120 and Height 30 becomes
    ''' 36. Nested controls are not visited, and each result is rounded to whole pixels.
    ''' </summary>
    Public Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        If Formulario.Height <> AntHeight Or Formulario.Width <> AntWidth Then
            Dim PorcentajeH As Double = (Formulario.Height - AntHeight) * 100 / AntHeight
            Dim PorcentajeW As Double = (Formulario.Width - AntWidth) * 100 / AntWidth
            For Each _Ctrl As Control In Formulario.Controls
                _Ctrl.Top = _Ctrl.Top + PorcentajeH * _Ctrl.Top / 100
                _Ctrl.Left = _Ctrl.Left + PorcentajeW * _Ctrl.Left / 100
                _Ctrl.Width = _Ctrl.Width + PorcentajeW * _Ctrl.Width / 100
                _Ctrl.Height = _Ctrl.Height + PorcentajeH * _Ctrl.Height / 100
            Next
        End If
    End Sub

    ''' <summary>
    ''' Saving needs a non-empty user that exists in usuarios; an unknown user returns without any
    ''' message.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Try
            Dim mensaje As String = ""
            If txtUsuario.Text = "" Then
                MsgBox("El campo usuario esta vacio", Title:="Error")
                txtUsuario.Focus()
                Exit Sub
            End If

            Dim dtU As DataTable = sql.SQLTable("SELECT * FROM usuarios WHERE usuario = '" & Replace(txtUsuario.Text, "'", "''") & "'")
            If dtU.Rows.Count = 0 Then
                Exit Sub
            End If

            Dim dt As DataTable = sql.SQLTable("SELECT * FROM permisostouchZ WHERE usuario = '" & Replace(txtUsuario.Text, "'", "''") & "'")
            ' Clears the builder before choosing insert or update. usuario is added only on
            ' insert, because the update finds the row through its WHERE filter.
            sql.Reset()

            If dt.Rows.Count = 0 Then
                sql.CreateInsert("permisostouchZ")
                sql.AddField("usuario", txtUsuario.Text)
            Else
                sql.CreateUpdate("permisostouchZ", "usuario = '" & Replace(txtUsuario.Text, "'", "''") & "'")
            End If

            sql.AddField("usuUsuario", uid)
            ' Stored as yyyyMMdd and HH:mm:ss; the 8-character time fits usuHora's NVARCHAR(10).
            sql.AddField("usuFecha", Now.ToString("yyyyMMdd"))
            sql.AddField("usuHora", Now.ToString("HH:mm:ss"))

            For Each chk As CheckBox In checkboxList
                ' Uses the same text-to-column mapping as llenaCampos and stores the Checked
                ' boolean.
                sql.AddField("PERMISO" & gf.Val2(chk.Text.Replace("Z", "")), chk.Checked)
            Next

            ' Exec reports success as exactly "Ok."; any other text is logged and shown, and the
            ' entries stay on screen so the save can be retried.
            mensaje = Me.sql.Exec()
            If mensaje <> "Ok." Then
                LogErrorFile("Error al insertar o actualizar: " & mensaje)
                MsgBox("Error al insertar o actualizar: " & mensaje)
                Exit Sub
            End If
            ' After a successful save, the form is cleared and focus returns to the user field for
            ' the next entry.
            txtUsuario.Text = ""
            txtNomUsuario.Text = ""
            reiniciarCampos()
            txtUsuario.Focus()
        Catch ex As Exception
            LogErrorFile("Error al guardar: " & ex.ToString)
            MsgBox("Error al guardar: " & ex.Message, Title:="Error")
        End Try

    End Sub

    ''' <summary>
    ''' Any exception from ToString or Trim, such as on Nothing, produces an empty string.
    ''' </summary>
    Private Function cNull(ByVal dato As Object) As String
        Try
            cNull = dato.ToString.Trim
        Catch
            cNull = ""
        End Try
    End Function

    Public Sub reiniciarCampos()
        For Each chk As CheckBox In checkboxList
            chk.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' Closing ends the ShowDialog call in Main.
    ''' </summary>
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Looks up the script code by procedure name in formatosdelta, joins the caller's references
    ''' with the stored ones using ";" after replacing {app} with AppPath, and runs it through
    ''' RunAssembly using the stored usufecha. It returns "" when no script row exists,
    ''' getReturnValue on success and "Error: ..." on any exception; RunAssembly's own output only
    ''' goes to the console.
    ''' </summary>
    Public Function EjecutaNetScript(Procedimiento As String, _
                            Referencias As String, _
                            Uid As String, _
                            Estacion As String, _
                            CompileOnMemory As Boolean, _
                            MyParameters As String, _
                            Optional NetObject As Object = Nothing) As String

        Dim dt As DataTable
        Dim sData As String
        Try
            Dim cloudTools As New SQLCloudTools

            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta " & _
                             "WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Return ""
            End If
            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If
            sData = cloudTools.RunAssembly(dt.Rows(0).Item("codigo").ToString, Procedimiento,
                                      CDate(dt.Rows(0).Item("usufecha").ToString),
                                       Referencias, Uid, Estacion, AppPath, Me.ConnectionString,
                                       CompileOnMemory, MyParameters, Nothing, "", Me.scriptsConnectionString)
            Console.WriteLine(sData)
            EjecutaNetScript = cloudTools.getReturnValue()
        Catch ex As Exception
            EjecutaNetScript = "Error: " & ex.Message & vbNewLine & vbNewLine & _
                                "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    ''' <summary>
    ''' Appends to a daily file under AppPath\Temp named with the yyyyMMdd date. Write failures,
    ''' such as a missing Temp folder, are ignored, and the message always goes to the console.
    ''' </summary>
    Public Sub LogErrorFile(sData As String)
        sData = sData & vbCrLf
        Dim sFile As String = String.Format("{0}\Temp\LogErrorPERMISOSOPTOUCH{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            File.AppendAllText(sFile, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub


End Class
