' Manages named database connection entries kept in the local SQLite file configuracion\config.db.
' Main calls startProcess, which loads every row into a grid and into the connections dictionary
' keyed by name, then shows the form modally. Selecting a row copies its data and script strings
' into the two text boxes, and edits there are written back and mark the entry modified.
' btnConfirm writes each non-normal entry back with an update or an insert, and FormClosing asks
' before discarding pending changes. EjecutaNetScript looks up a stored script by name through
' scriptsConnectionString and runs it with SQLCloudTools.
Imports System.Collections.Generic
Imports System.Data.SqlClient

Imports SQLCloudV24
Imports ConnectionForms
Imports System.Runtime.InteropServices
Imports System.Linq
Imports System.Windows.Forms

Public Class MainClass
    Inherits frmMantConnection

    ''' <summary>
    ''' Passed to RunAssembly as the script's data connection.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Used to query formatosdelta for script code and also passed to RunAssembly.
    ''' </summary>
    Public scriptsConnectionString As String

    ''' <summary>
    ''' Base folder for the button images, for config.db, and for the {app} placeholder in script
    ''' references.
    ''' </summary>
    Public AppPAth As String = ""
    Public ReturnValue As String = ""

    Public Uid As String = ""
    Public Estacion As String = ""

    Public sqlite As New SQLCloudV24.SQLiteTools
    Public gf As New SQLCloudV24.GlobalFunctions

    ''' <summary>
    ''' Keys are the raw Nombre values, which are also what the grid shows, so handlers can look
    ''' entries up by the current cell value; a duplicate Nombre makes Add throw during loading.
    ''' </summary>
    Public connections As New Dictionary(Of String, connectionData)

    Public dialogs As New SolbeRix.FenriBexDialogs

    Public AppPathTemp As String = ""

    ''' <summary>
    ''' Any exception from building or showing the form, such as a missing image file, is written to
    ''' the console and to the message box.
    ''' </summary>
    Sub Main()
        Try
            startProcess()
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.ToString)
            gf.sendMessage(txtMensajes, Uid, "Error: " & ex.ToString, AppPathTemp, Color.Red)
        End Try
    End Sub

    Sub startProcess()

        InitializeComponent()

        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen

        'Imagenes para botons 
        Me.picLogo.Image = Image.FromFile(AppPAth & "/imagenes/logo_small5.jpg")
        Me.btnConfirm.Image = Image.FromFile(AppPAth & "/imagenes/oksmall.png")
        Me.btnOut.Image = Image.FromFile(AppPAth & "/imagenes/cancelsmall2.png")
        Me.btnAdd.Image = Image.FromFile(AppPAth & "/imagenes/insert2small2.png")
        Me.btnDelete.Image = Image.FromFile(AppPAth & "/imagenes/deletesmall.png")
        Me.btnTest.Image = Image.FromFile(AppPAth & "/imagenes/testsmall.png")

        sqlite.SetConnection("Data Source=" & AppPAth & "\configuracion\config.db" & ";Version=3;" & "New=True;")
        ' Its returned status is not checked, so loading goes on whether the scripts column is
        ' added now or is already there.
        sqlite.SQLExec("ALTER TABLE configuracion ADD COLUMN scripts")
        Dim data As DataTable = sqlite.SQLTable("SELECT * FROM configuracion ORDER BY nombre")

        dgv.ReadOnly = True
        dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgv.Columns.Clear()
        dgv.Columns.Add("Empresa", "Empresa")
        dgv.Columns.Item(0).Width = 300

        Dim cnx As connectionData
        For Each row As DataRow In data.Rows
            cnx = New connectionData
            ' Rows.Add returns the new row's index, and btnConfirm later uses it to recolour that
            ' row.
            cnx.Id = dgv.Rows.Add(row.Item("Nombre"))
            ' The stored name is trimmed and upper-cased, while the dictionary key keeps the raw
            ' value; saving matches on this normalised name.
            cnx.name = row.Item("Nombre").ToString.Trim.ToUpper
            cnx.dataConnection = "" & row.Item("cadenadeconexion")
            ' Prefixing "" turns a DBNull into "", so an empty or NULL scripts column falls back
            ' to the data connection string. For example, row (X, "cs1", NULL) gives both strings
            ' "cs1".
            If String.IsNullOrEmpty("" & row.Item("scripts")) Then
                cnx.scriptConnection = "" & row.Item("cadenadeconexion")
            Else
                cnx.scriptConnection = "" & row.Item("scripts")
            End If

            ' Loaded entries start as normal, so btnConfirm does not rewrite them unless they are
            ' edited.
            cnx.status = STATUS_ROW.STATUS_NORMAL
            connections.Add("" & row.Item("Nombre"), cnx)
        Next

        ' Blocks until the form closes, after FormClosing has had a chance to cancel.
        Me.ShowDialog()
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnOut.MouseEnter, btnDelete.MouseEnter, btnConfirm.MouseEnter, btnAdd.MouseEnter, btnTest.MouseEnter
        Dim btn As Button = sender
        btn.BackColor = Color.Beige
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnOut.MouseLeave, btnDelete.MouseLeave, btnConfirm.MouseLeave, btnAdd.MouseLeave, btnTest.MouseLeave
        Dim btn As Button = sender
        ' Restores the buttons' base colour, RGB(192, 192, 0).
        btn.BackColor = Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
    End Sub

    ''' <summary>
    ''' The SQLite row is deleted first, and the dictionary entry and grid row go only if that
    ''' returns "Ok.", so a failed delete leaves memory matching the file.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        If dgv.CurrentRow.Cells.Item(0).Value Is Nothing Then
            Exit Sub
        End If

        If Not connections.ContainsKey(dgv.CurrentRow.Cells.Item(0).Value) Then
            Exit Sub
        End If

        If Not dialogs.Question("¿Desea eliminar de forma permanente la conexión?", Uid, AppPathTemp) Then
            Exit Sub
        End If

        ' Single quotes are doubled to keep the name inside the SQL literal, so O'Neil becomes
        ' 'O''Neil'.
        Dim res As String = sqlite.SQLExec("DELETE FROM configuracion WHERE nombre = '" & Replace(dgv.CurrentRow.Cells.Item(0).Value.ToString, "'", "''") & "'")

        If Not res = "Ok." Then
            gf.sendMessage(txtMensajes, Uid, "Ocurrio un error al intentar eliminar la conexión: " & res, AppPathTemp, Color.Red)
            Exit Sub
        End If

        ' The dictionary entry must be removed before the grid row, because removing the row
        ' changes CurrentRow.
        connections.Remove(dgv.CurrentRow.Cells.Item(0).Value)
        dgv.Rows.Remove(dgv.CurrentRow)
    End Sub

    ''' <summary>
    ''' Both strings must be non-empty. Each connection is then tested in its own Try, so the script
    ''' test still runs and reports even when the data test fails.
    ''' </summary>
    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click

        If String.IsNullOrEmpty(rtbData.Text) Then
            gf.sendMessage(txtMensajes, Uid, "No existe cadena de conexión para datos", AppPathTemp, Color.Red)
            Exit Sub
        End If

        If String.IsNullOrEmpty(rtbScripts.Text) Then
            gf.sendMessage(txtMensajes, Uid, "No existe cadena de conexión para scripts", AppPathTemp, Color.Red)
            Exit Sub
        End If

        Try

            Dim tools As New SQLServerTools

            tools.SetConnection(tools.SQLNetConnection(rtbData.Text))

            Dim dt As DataTable = tools.SQLTable("SELECT TOP 1 * FROM prods")

            gf.sendMessage(txtMensajes, Uid, "Conexiones de datos exitosa", AppPathTemp, Color.Green)

        Catch ex As Exception
            gf.sendMessage(txtMensajes, Uid, "Error en conexión de datos: " & ex.Message, AppPathTemp, Color.Red)
        End Try

        Try

            Dim tools As New SQLServerTools

            tools.SetConnection(tools.SQLNetConnection(rtbScripts.Text))

            Dim dt As DataTable = tools.SQLTable("SELECT TOP 1 * FROM formasdelta")

            gf.sendMessage(txtMensajes, Uid, "Conexiones de scripts exitosa", AppPathTemp, Color.Green)

        Catch ex As Exception
            gf.sendMessage(txtMensajes, Uid, "Error en conexión de scripts: " & ex.Message, AppPathTemp, Color.Red)
        End Try

    End Sub

    ''' <summary>
    ''' Stays False while SelectionChanged fills the text boxes, so those programmatic assignments
    ''' don't mark the entry modified. It starts False, so text changes before the first selection
    ''' are ignored too.
    ''' </summary>
    Dim fireEvents As Boolean = False

    Public Sub dgv_SelectionChanged(sender As Object, e As EventArgs) Handles dgv.SelectionChanged
        ' The cell value can be Nothing, for example on the grid's empty new row, so there is
        ' nothing to look up.
        If dgv.CurrentRow Is Nothing OrElse dgv.CurrentRow.Cells.Item(0).Value Is Nothing Then
            Exit Sub
        End If

        If Not connections.ContainsKey(dgv.CurrentRow.Cells.Item(0).Value) Then
            Exit Sub
        End If

        fireEvents = False
        Dim cn As connectionData = connections.Item(dgv.CurrentRow.Cells.Item(0).Value)
        rtbData.Text = cn.dataConnection
        rtbScripts.Text = cn.scriptConnection
        fireEvents = True
    End Sub

    ''' <summary>
    ''' A real user edit replaces the entry's data string, marks it modified and tints the row
    ''' Bisque. Unsaved entries are found by that status at save or close time.
    ''' </summary>
    Private Sub rtbData_TextChanged(sender As Object, e As EventArgs) Handles rtbData.TextChanged

        If dgv.CurrentRow.Cells.Item(0).Value Is Nothing Then
            Exit Sub
        End If

        If Not connections.ContainsKey(dgv.CurrentRow.Cells.Item(0).Value) Then
            Exit Sub
        End If

        If Not fireEvents Then
            Exit Sub
        End If

        Dim cn As connectionData = connections.Item(dgv.CurrentRow.Cells.Item(0).Value)
        cn.dataConnection = rtbData.Text
        cn.status = STATUS_ROW.STATUS_MODIFIED
        dgv.CurrentRow.DefaultCellStyle.BackColor = Color.Bisque

        gf.sendMessage(txtMensajes, Uid, "Conexión modificada: " + dgv.CurrentRow.Cells.Item(0).Value, AppPathTemp, Color.Yellow)
    End Sub

    ''' <summary>
    ''' Works the same as rtbData_TextChanged, but for the script connection string.
    ''' </summary>
    Private Sub rtbScripts_TextChanged(sender As Object, e As EventArgs) Handles rtbScripts.TextChanged
        If dgv.CurrentRow.Cells.Item(0).Value Is Nothing Then
            Exit Sub
        End If

        If Not connections.ContainsKey(dgv.CurrentRow.Cells.Item(0).Value) Then
            Exit Sub
        End If

        If Not fireEvents Then
            Exit Sub
        End If

        Dim cn As connectionData = connections.Item(dgv.CurrentRow.Cells.Item(0).Value)
        cn.scriptConnection = rtbScripts.Text
        cn.status = STATUS_ROW.STATUS_MODIFIED
        dgv.CurrentRow.DefaultCellStyle.BackColor = Color.Bisque

        gf.sendMessage(txtMensajes, Uid, "Conexión modificada: " + dgv.CurrentRow.Cells.Item(0).Value, AppPathTemp, Color.Yellow)
    End Sub

    ''' <summary>
    ''' If any entry is not normal, the user must agree to discard the changes; otherwise e.Cancel
    ''' keeps the form open.
    ''' </summary>
    Private Sub MainClass_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim mustAsk As Boolean = False

        For Each kvp As KeyValuePair(Of String, connectionData) In connections
            If Not kvp.Value.status = STATUS_ROW.STATUS_NORMAL Then
                mustAsk = True
            End If
        Next

        If mustAsk Then
            If Not dialogs.Question("¿Desea abandonar los cambios hechos en las conexiones?", Uid, AppPathTemp) Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        ' The new-entry dialog receives this form instance and is shown modally.
        Dim frm As New frmNewConnection(Me)
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Does nothing when no entry is pending. Otherwise, after confirmation, it saves each pending
    ''' entry on its own, so one failure does not stop the rest.
    ''' </summary>
    Private Sub btnConfirm_Click(sender As Object, e As EventArgs) Handles btnConfirm.Click
        Dim mustAskForChanges As Boolean = False
        For Each kvp As KeyValuePair(Of String, connectionData) In connections
            If Not kvp.Value.status = STATUS_ROW.STATUS_NORMAL Then
                mustAskForChanges = True
            End If
        Next

        If Not mustAskForChanges Then
            Exit Sub
        End If

        If Not dialogs.Question("¿Desea aplicar los cambios a las conexiones?", Uid, AppPathTemp) Then
            Exit Sub
        End If

        Dim allSuccess As Boolean = True

        For Each kvp As KeyValuePair(Of String, connectionData) In connections
            If Not kvp.Value.status = STATUS_ROW.STATUS_NORMAL Then
                ' Clears the statement built for the previous entry before a new update or insert
                ' is started.
                sqlite.Reset()

                ' An existing row with this name selects an update on that row; when there is
                ' none, an insert that also sets nombre is built instead.
                Dim block = sqlite.SQLTable("SELECT * FROM configuracion WHERE nombre = '" & Replace(kvp.Value.name, "'", "''") & "'")
                If block.Rows.Count > 0 Then
                    sqlite.CreateUpdate("configuracion", "nombre = '" & Replace(kvp.Value.name, "'", "''") & "'")
                Else
                    sqlite.CreateInsert("configuracion")
                    sqlite.AddField("nombre", kvp.Value.name)
                End If

                sqlite.AddField("cadenadeconexion", kvp.Value.dataConnection)
                sqlite.AddField("scripts", kvp.Value.scriptConnection)

                Dim res As String = sqlite.Exec()

                ' A failed entry is coloured red and keeps its status, so the next confirm retries
                ' it and closing still asks.
                If Not res = "Ok." Then
                    gf.sendMessage(txtMensajes, Uid, "Error al salvar en archivo de configuración: " & res, AppPathTemp, Color.Red)
                    dgv.Rows(kvp.Value.Id).DefaultCellStyle.BackColor = Color.Red
                    allSuccess = False
                Else
                    dgv.Rows(kvp.Value.Id).DefaultCellStyle.BackColor = Color.White

                    ' Only modified entries get the update message; any other non-normal status is
                    ' reported as a new configuration.
                    If kvp.Value.status = STATUS_ROW.STATUS_MODIFIED Then
                        gf.sendMessage(txtMensajes, Uid, "Configuración actualizada: " & kvp.Value.name, AppPathTemp, Color.Green)
                    Else
                        gf.sendMessage(txtMensajes, Uid, "Nueva configuración:" & kvp.Value.name, AppPathTemp, Color.Green)
                    End If

                    kvp.Value.status = STATUS_ROW.STATUS_NORMAL
                End If

            End If
        Next

        ' Both summaries are shown in green; only the text tells whether any save failed.
        If allSuccess Then
            gf.sendMessage(txtMensajes, Uid, "Proceso de salvar configuraciones terminada", AppPathTemp, Color.Green)
        Else
            gf.sendMessage(txtMensajes, Uid, "Proceso de salvar configuraciones terminada, pero con errores", AppPathTemp, Color.Green)

        End If

    End Sub

    ''' <summary>
    ''' Runs the stored PREGUNTA script, passing the message in a parameter string of the form
    ''' "?Mensaje=...?Boton=2?Titulo=FenriBex POS", and returns the script's return value.
    ''' </summary>
    Public Function Pregunta(ByVal mensaje As String) As String
        Return EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Boton=2?Titulo=FenriBex POS", Nothing)
    End Function

    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim Tabla As DataTable
            Dim objSQLCloud As New SQLCloudV24.SQLCloudTools

            ' The script is chosen by its formato name, and quotes are doubled as in the delete
            ' query. Only the first matching row is used.
            Tabla = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

            ' No matching script gives an empty result instead of an error.
            If Tabla Is Nothing Or Tabla.Rows.Count = 0 Then
                Return ""
            End If

            ' Caller references come first, followed by the stored ones, with every {app} replaced
            ' by AppPAth. For example, "a.dll" plus stored "{app}\b.dll" with AppPAth "C:\X" gives
            ' "a.dll;C:\X\b.dll".
            If Not Referencias = "" Then
                Referencias = Referencias & ";" & Replace(Tabla.Rows(0).Item("referencias").ToString, "{app}", AppPAth, 1, -1, CompareMethod.Binary)
            Else
                Referencias = "" & Replace(Tabla.Rows(0).Item("referencias").ToString, "{app}", AppPAth, 1, -1, CompareMethod.Binary)
            End If

            ' The stored usufecha text is converted with CDate. RunAssembly's own output goes only
            ' to the console; the caller gets getReturnValue.
            Console.WriteLine(objSQLCloud.RunAssembly(Tabla.Rows(0).Item("codigo").ToString, Procedimiento, CDate(Tabla.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPAth, Me.ConnectionString, CompileOnMemory, MyParameters, Nothing, "", Me.scriptsConnectionString))

            Return objSQLCloud.getReturnValue
        Catch ex As Exception
            ' Failures come back as a string starting with "Error: ", so callers must check the
            ' text rather than catch an exception.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

End Class
