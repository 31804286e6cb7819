' Edits a composite tax, made of a base tax row in the impuestos table and its component rows in
' detalleImpuestos, each component having a name, a + or - operation, a rate and a Federal or
' Local scope. Choosing a base tax loads its description and stored total into the text boxes and
' its components into dgvDetalle, while dTasaTotal is rebuilt as the signed sum of the component
' rates. Adding, editing and deleting components change the grid and dTasaTotal together.
' GuardaDatos then writes the base row first and upserts every grid row, keyed by base name and
' component name. Searches, questions and messages go through EjecutaNetScript, which runs scripts
' loaded from the database, and start-up values come from the ?Name=Value string in MyParameters,
' parsed by ObtieneParametro.
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class MainClass
    'Variables de uso general
    Public gf As New SQLCloudV24.GlobalFunctions
    ''' <summary>
    ''' Connection for the tax tables, used by the lookups, by ExecSQL and by the save commands; it
    ''' must be set before the form loads any data.
    ''' </summary>
    Public ConnectionString As String
    ''' <summary>
    ''' Separate connection used to read script rows from formatosdelta; it is also passed on to
    ''' RunAssembly.
    ''' </summary>
    Public scriptsConnectionString As String '23/03/2019
    'Parámetros de auto ejecución de SQLCloudV24
    Public MyParameters As String = ""
    ''' <summary>
    ''' Folder that replaces {app} in script references and that holds the daily error log.
    ''' </summary>
    Public AppPath As String = ""
    'Variables de uso especifico
    Public sUsuario As String = ""
    Public sEstacion As String = ""
    Public sOperacion As String = ""
    Public sUsuarioBarra As String = ""
    Public sBarra As String = ""
    Public strSQL As String = ""
    Public sValue As String = ""
    Public SQLBuilder As Object
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Numbers the rows added in this session, starting at 0; it is unrelated to the database id
    ''' shown in the same column for loaded rows, and that column is never saved.
    ''' </summary>
    Public nContadorGeneral As Integer = 0
    ''' <summary>
    ''' Signed sum of the grid's rates, kept in step by LlenaGrid, AgregaImpuesto and
    ''' EliminarPartida; for rows +16, +3 and -2 it holds 17.
    ''' </summary>
    Public dTasaTotal As Decimal = 0
    Public bConfirmarCadaOperacion As Boolean 'Variable creada para habilitar o deshabilitar los popups de confirmación en cada una de las opreaciones que afecten directamente el alta, baja o modificación de registors de la base de datos.
    ''' <summary>
    ''' Two decimals with group separators, so 1234.5 is shown as 1,234.50 under a culture that uses
    ''' a comma and a point.
    ''' </summary>
    Public sFDinero As String = "###,##0.00"

    ''' <summary>
    ''' Builds the controls and shows the form modally, so the call returns only after the form
    ''' closes; Load runs inside ShowDialog.
    ''' </summary>
    Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    ''' <summary>
    ''' User and station are read once here, and every later script call passes these values.
    ''' </summary>
    Private Sub frmDetalleImpuestos_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        sUsuario = ObtieneParametro("Usuario")
        sEstacion = ObtieneParametro("Estacion")
        bConfirmarCadaOperacion = True
        ' With the operation box hidden and preset to +, components added through the form are
        ' additive unless editing a - row has left - in the box; - rows can also arrive from the
        ' database.
        txtOperacion.Text = "+"
        'Sabotaje inicial
        Label7.Visible = False
        txtOperacion.Visible = False
        txtImpuestoFinal.Text = ""
    End Sub

    ''' <summary>
    ''' Enter loads the typed base tax, and the Down arrow opens the search script and loads
    ''' whatever it returns.
    ''' </summary>
    Private Sub txtImpuestoFinal_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtImpuestoFinal.KeyDown
        If e.KeyCode = Keys.Enter Then
            If txtImpuestoFinal.Text <> "" Then
                LlenaDatosDeImpuesto(Trim(txtImpuestoFinal.Text))
                txtImpuesto.Focus()
            End If
        Else
            Select Case e.KeyData
                'Aquí colocamos las condiciones que se deseen, en nuestro caso.
                Case Keys.Down
                    '----------------------------------------------------------------
                    ' Transfiere datos al formulario de busqueda dinámica
                    '---------------------------------------------------------------
                    strSQL = "SELECT impuesto, descrip FROM impuestos WHERE impuesto LIKE '%" & Replace(Replace(txtImpuestoFinal.Text.Trim, " ", "%"), "'", "''") & "%' OR descrip LIKE '%" & Replace(Replace(txtImpuestoFinal.Text.Trim, " ", "%"), "'", "''") & "%' ORDER BY impuesto"
                    ' In the query built above, spaces become % wildcards and quotes are doubled,
                    ' so typing iva 16 matches impuesto or descrip LIKE '%iva%16%'; the query
                    ' travels to the search script inside the ?ConsultaSQL parameter.
                    sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" & strSQL & "?Titulo=Búsqueda de impuestos?Ancho=500")
                    '----------------------------------------------------------------
                    ' Si el usuario presiono CANCELAR en la ventana de busqueda
                    '---------------------------------------------------------------
                    If sValue.IndexOf("Error:") >= 0 Then
                        ' A script that throws also yields Error: text, so that case is handled
                        ' the same way as a cancel.
                        txtImpuestoFinal.Text = ""
                        Exit Select
                    End If
                    '----------------------------------------------------------------
                    ' Si el usuario ha elegido algún articulo
                    '---------------------------------------------------------------
                    If sValue.Trim <> "" Then
                        ' An empty return, as from a search script that is not found, leaves the
                        ' typed text unchanged.
                        txtImpuestoFinal.Text = sValue
                        LlenaDatosDeImpuesto(Trim(txtImpuestoFinal.Text))
                        txtImpuesto.Focus()
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Focus moving away after Enter also fires this, so the lookup runs a second time; each lookup
    ''' replaces the grid with the database rows, dropping any unsaved additions.
    ''' </summary>
    Private Sub txtImpuestoFinal_Leave(sender As Object, e As System.EventArgs) Handles txtImpuestoFinal.Leave
        If txtImpuestoFinal.Text <> "" Then
            LlenaDatosDeImpuesto(Trim(txtImpuestoFinal.Text))
            txtImpuesto.Focus()
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Enter walks the fields in entry order: component, then rate, then the Federal radio button.
    ''' </summary>
    Private Sub txtImpuesto_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtImpuesto.KeyDown
        If e.KeyCode = Keys.Enter Then
            txtTasa.Focus()
        End If
    End Sub

    Private Sub txtTasa_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtTasa.KeyDown
        If e.KeyCode = Keys.Enter Then
            rbnFederal.Focus()
        End If
    End Sub

    Private Sub btnBusqueda_Click(sender As System.Object, e As System.EventArgs) Handles btnBusqueda.Click
        ' Reuses the Down-arrow branch, so the button and the key run the same search.
        Dim e2 As New System.Windows.Forms.KeyEventArgs(Keys.Down)
        txtImpuestoFinal_KeyDown(sender, e2)
    End Sub

    ''' <summary>
    ''' When the base tax is not found, the grid and dTasaTotal are not rebuilt, so rows from a
    ''' previously loaded tax stay on screen while the description reports the miss.
    ''' </summary>
    Private Sub LlenaDatosDeImpuesto(ByVal strImpuesto As String)
        Dim ws As DataTable
        ws = gf.SQLTable("SELECT descrip, valor FROM impuestos WHERE impuesto = '" & Replace(strImpuesto, "'", "''") & "'", ConnectionString)
        If ws Is Nothing OrElse ws.Rows.Count = 0 Then
            txtTasaTotal.Text = "0.00"
            txtDescripcion.Text = "IMPUESTO NO LOCALIZADO"
        Else
            ' The stored valor is shown as the total, not dTasaTotal; LlenaGrid recomputes
            ' dTasaTotal but leaves this box alone until a component is added or removed.
            txtTasaTotal.Text = Format(Val2(ws.Rows.Item(0).Item("valor").ToString), sFDinero)
            txtDescripcion.Text = ws.Rows.Item(0).Item("descrip").ToString
            LlenaGrid()
        End If
        ws = Nothing
    End Sub

    Public Sub LlenaGrid()
        Dim ws As DataTable
        ' Clearing the grid and zeroing dTasaTotal first means both reflect only this query, read
        ' in id order.
        ws = gf.SQLTable("SELECT id, impuesto, operacion, tasa, ambito FROM detalleImpuestos WHERE impuestoBase = '" & Replace(Trim(txtImpuestoFinal.Text), "'", "''") & "' ORDER BY id", ConnectionString)
        dgvDetalle.Rows.Clear()
        dTasaTotal = 0
        If Not ws Is Nothing Then
            For I As Integer = 0 To ws.Rows.Count - 1
                dgvDetalle.Rows.Add(1)
                dgvDetalle.Item(0, I).Value = ws.Rows.Item(I).Item("id").ToString
                dgvDetalle.Item(1, I).Value = ws.Rows.Item(I).Item("impuesto").ToString
                dgvDetalle.Item(2, I).Value = ws.Rows.Item(I).Item("operacion").ToString
                dgvDetalle.Item(3, I).Value = Format(Val2(ws.Rows.Item(I).Item("tasa").ToString), sFDinero)
                dgvDetalle.Item(4, I).Value = ws.Rows.Item(I).Item("ambito").ToString
                ' Only an exact + adds, and any other operation value subtracts; for example, +16,
                ' +3 and -2 give 17.
                If Trim(ws.Rows.Item(I).Item("operacion").ToString) = "+" Then
                    dTasaTotal += Val2(ws.Rows.Item(I).Item("tasa").ToString)
                Else
                    dTasaTotal -= Val2(ws.Rows.Item(I).Item("tasa").ToString)
                End If
            Next
        End If
        ws = Nothing
    End Sub

    Private Sub btnAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnAdd.Click
        AgregaImpuesto()
    End Sub

    Private Sub btnSalir_Click(sender As System.Object, e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private Sub btnAceptar_Click(sender As System.Object, e As System.EventArgs) Handles btnAceptar.Click
        ' Saving with True closes the form after the writes.
        GuardaDatos(True)
    End Sub

    Private Sub btnEliminarPartida_Click(sender As System.Object, e As System.EventArgs) Handles btnEliminarPartida.Click
        If dgvDetalle.CurrentCell IsNot Nothing AndAlso dgvDetalle.CurrentCell.RowIndex >= 0 Then
            ' Only the exact answer Si deletes, and the deletion is saved at once through
            ' EliminarPartida.
            If EjecutaNetScript("PREGUNTA", "", sUsuario, sEstacion, True, "?Mensaje=Desea eliminar el impuesto seleccionado." & vbCrLf & vbCrLf & "Esta seguro de continuar con el cambio") = "Si" Then
                EliminarPartida()
            End If
        End If
    End Sub

    Public Sub AgregaImpuesto()
        If ValidaDatos() Then
            ' Only an answer of No cancels; any other return, including an empty one when the
            ' question script is missing, goes ahead.
            If bConfirmarCadaOperacion Then If EjecutaNetScript("PREGUNTA", "", sUsuario, sEstacion, True, "?Mensaje=Si aplica los cambios sobre esta configuración para el impuesto: " & Trim(txtImpuestoFinal.Text) & ", la tasa del impuesto se cambiará a todos los artículos que tengan el impuesto." & vbCrLf & vbCrLf & "Esta seguro de continuar con el cambio") = "No" Then Exit Sub
            ' The new row lives only in the grid until GuardaDatos runs, either from Aceptar or
            ' after a later deletion.
            nContadorGeneral += 1
            dgvDetalle.Rows.Add(1)
            dgvDetalle.Item(0, dgvDetalle.Rows.Count - 1).Value = nContadorGeneral
            dgvDetalle.Item(1, dgvDetalle.Rows.Count - 1).Value = Trim(txtImpuesto.Text)
            dgvDetalle.Item(2, dgvDetalle.Rows.Count - 1).Value = Trim(txtOperacion.Text)
            dgvDetalle.Item(3, dgvDetalle.Rows.Count - 1).Value = Format(Val2(txtTasa.Text), sFDinero)
            ' ValidaDatos has already required one of the two scope buttons, so column 4 is always
            ' filled here.
            If rbnFederal.Checked = True Then
                dgvDetalle.Item(4, dgvDetalle.Rows.Count - 1).Value = "Federal"
            ElseIf rbnLocal.Checked = True Then
                dgvDetalle.Item(4, dgvDetalle.Rows.Count - 1).Value = "Local"
            End If
            ' For example, a total of 16 and a - row of 2 gives 14, shown as 14.00.
            If Trim(txtOperacion.Text) = "+" Then
                dTasaTotal += Val2(txtTasa.Text)
            Else
                dTasaTotal -= Val2(txtTasa.Text)
            End If
            txtTasaTotal.Text = Format(dTasaTotal, sFDinero)
            LimpiaControles()
        End If
    End Sub

    ''' <summary>
    ''' Checks run in the shown order and stop at the first failure, showing a message and focusing
    ''' the field; the scope check has no field to focus.
    ''' </summary>
    Public Function ValidaDatos() As Boolean
        If Trim(txtImpuesto.Text) = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe establecer el nombre del impuesto?Imagen=1?Titulo=Detalle de impuestos")
            txtImpuesto.Focus()
            Return False
        End If
        If Trim(txtOperacion.Text) <> "+" And Trim(txtOperacion.Text) <> "-" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El dato operación solo puede ser + ó -?Imagen=1?Titulo=Detalle de impuestos")
            txtOperacion.Focus()
            Return False
        End If
        ' Text that Val2 cannot parse becomes 0 and fails here, as does any negative rate.
        If Val2(txtTasa.Text) <= 0 Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=La tasa del impuesto debe ser mayor a cero?Imagen=1?Titulo=Detalle de impuestos")
            txtTasa.Focus()
            Return False
        End If
        If rbnFederal.Checked = False And rbnLocal.Checked = False Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe seleccionar el ámbito de aplicación del impuesto?Imagen=1?Titulo=Detalle de impuestos")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The hidden operation box is not reset, so it keeps whatever the last edited row held.
    ''' </summary>
    Public Sub LimpiaControles()
        txtImpuesto.Text = ""
        txtTasa.Text = ""
        rbnFederal.Checked = False
        rbnLocal.Checked = False
        txtImpuesto.Focus()
    End Sub

    Private Sub dgvDetalle_CellDoubleClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDetalle.CellDoubleClick
        ModificaImpuesto()
    End Sub

    ''' <summary>
    ''' Editing is a load-and-delete: the row's values go into the input boxes, the row is removed
    ''' from the grid and the database and the rest is saved, so the user must add it again with
    ''' AgregaImpuesto to put it back.
    ''' </summary>
    Public Sub ModificaImpuesto()
        If dgvDetalle.CurrentCell IsNot Nothing AndAlso dgvDetalle.CurrentCell.RowIndex >= 0 Then
            If bConfirmarCadaOperacion Then
                If EjecutaNetScript("PREGUNTA", "", sUsuario, sEstacion, True, "?Mensaje=Si aplica los cambios sobre esta configuración para el impuesto: " & Trim(txtImpuestoFinal.Text) & ", la tasa del impuesto se cambiará a todos los artículos que tengan el impuesto." & vbCrLf & vbCrLf & "Esta seguro de continuar con el cambio") = "No" Then Exit Sub
            End If
            txtImpuesto.Text = dgvDetalle.Item(1, dgvDetalle.CurrentCell.RowIndex).Value.ToString.Trim
            txtOperacion.Text = dgvDetalle.Item(2, dgvDetalle.CurrentCell.RowIndex).Value.ToString.Trim
            ' The rate comes back as its formatted text, such as 16.00, which Val2 reads again on
            ' the next add.
            txtTasa.Text = dgvDetalle.Item(3, dgvDetalle.CurrentCell.RowIndex).Value.ToString.Trim
            If dgvDetalle.Item(4, dgvDetalle.CurrentCell.RowIndex).Value.ToString.Trim = "Federal" Then
                rbnFederal.Checked = True
            ElseIf dgvDetalle.Item(4, dgvDetalle.CurrentCell.RowIndex).Value.ToString.Trim = "Local" Then
                rbnLocal.Checked = True
            End If
            EliminarPartida()
        End If
    End Sub

    Public Sub EliminarPartida()
        ' The delete matches base name and component name, not column 0; a failed delete leaves
        ' the grid and the total untouched, while a row that exists only in the grid still passes,
        ' because deleting nothing reports Ok.
        If ExecSQL("DELETE FROM detalleImpuestos WHERE impuestoBase = '" & Replace(Trim(txtImpuestoFinal.Text), "'", "''") & "' AND impuesto = '" & Replace(dgvDetalle.Item(1, dgvDetalle.CurrentCell.RowIndex).Value.ToString.Trim, "'", "''") & "'", ConnectionString) <> "Ok." Then Exit Sub
        ' The removed rate is undone with the opposite sign; for example, a total of 17 minus a +
        ' row of 3 gives 14.
        If dgvDetalle.Item(2, dgvDetalle.CurrentCell.RowIndex).Value.ToString.Trim = "+" Then
            dTasaTotal -= Val2(dgvDetalle.Item(3, dgvDetalle.CurrentCell.RowIndex).Value.ToString.Trim)
        Else
            dTasaTotal += Val2(dgvDetalle.Item(3, dgvDetalle.CurrentCell.RowIndex).Value.ToString.Trim)
        End If
        txtTasaTotal.Text = Format(Val2(CStr(dTasaTotal)), sFDinero)
        ' The row is removed only after every read through CurrentCell, because the row indexes
        ' shift once it is gone.
        dgvDetalle.Rows.Remove(dgvDetalle.CurrentRow)
        ' Saving without closing writes the new total into the base row and stores the remaining
        ' rows, including unsaved additions.
        GuardaDatos(False)
    End Sub

    ''' <summary>
    ''' Nothing is written unless the base row was saved, so an empty base name stops the whole
    ''' save.
    ''' </summary>
    Public Sub GuardaDatos(bDescargaForma As Boolean)
        If GuardaDatosDelImpuestoBase() Then
            Dim draCommand As SqlClient.SqlCommand
            Dim w As New SqlClient.SqlConnection
            w.ConnectionString = ConnectionString
            w.Open()
            draCommand = w.CreateCommand()
            Dim ws As DataTable
            Try
            ' Each grid row is looked up by base name and component name to choose UPDATE or
            ' INSERT; if two grid rows share a name, the first inserts and the later one
            ' overwrites it.
            For I As Integer = 0 To dgvDetalle.Rows.Count - 1
                ws = gf.SQLTable("SELECT impuesto FROM detalleImpuestos WHERE impuestoBase = '" & Replace(Trim(txtImpuestoFinal.Text), "'", "''") & "' AND impuesto = '" & Replace(dgvDetalle.Item(1, I).Value.ToString, "'", "''") & "'", ConnectionString)
                If Not ws Is Nothing Then
                    If ws.Rows.Count > 0 Then
                        draCommand.CommandText = "UPDATE detalleimpuestos SET operacion = @operacion, tasa = @tasa, ambito = @ambito WHERE impuestoBase = @impuestoBase AND impuesto = @impuesto"
                    Else
                        draCommand.CommandText = "INSERT INTO detalleimpuestos (impuestoBase, impuesto, operacion, tasa, ambito) VALUES (@impuestoBase, @impuesto, @operacion, @tasa, @ambito)"
                    End If
                    draCommand.Parameters.AddWithValue("impuestoBase", Trim(txtImpuestoFinal.Text))
                    draCommand.Parameters.AddWithValue("impuesto", dgvDetalle.Item(1, I).Value.ToString)
                    draCommand.Parameters.AddWithValue("operacion", dgvDetalle.Item(2, I).Value.ToString)
                    ' The rate is sent as the formatted text from column 3, not as a number.
                    draCommand.Parameters.AddWithValue("tasa", dgvDetalle.Item(3, I).Value.ToString)
                    draCommand.Parameters.AddWithValue("ambito", dgvDetalle.Item(4, I).Value.ToString)
                    draCommand.ExecuteNonQuery()
                    draCommand.Parameters.Clear()
                    draCommand.Dispose()
                End If
                ws = Nothing
            Next
            Finally
            ' The connection closes whether or not a write throws; an exception still propagates
            ' to the button handler.
            w.Close()
            End Try
            If bDescargaForma Then
                Me.Close()
            Else
                txtImpuesto.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False only for an empty base name; otherwise it upserts the base row and returns
    ''' True, storing Val2 of txtTasaTotal, so the displayed total, not dTasaTotal, is what gets
    ''' saved.
    ''' </summary>
    Public Function GuardaDatosDelImpuestoBase() As Boolean
        'Validando datos
        If Trim(txtImpuestoFinal.Text) = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El nombre del impuesto base no puede quedar vacio?Imagen=1?Titulo=Detalle de impuestos")
            txtImpuestoFinal.Focus()
            Return False
        End If
        Dim draCommand As SqlClient.SqlCommand
        Dim w As New SqlClient.SqlConnection
        w.ConnectionString = ConnectionString
        w.Open()
        draCommand = w.CreateCommand()
        Dim ws As DataTable
        Try
        ws = gf.SQLTable("SELECT impuesto FROM impuestos WHERE impuesto = '" & Replace(Trim(txtImpuestoFinal.Text), "'", "''") & "'", ConnectionString)
        If Not ws Is Nothing Then
            If ws.Rows.Count > 0 Then
                draCommand.CommandText = "UPDATE impuestos SET Descrip = @Descrip, Valor = @Valor, Usuario = @Usuario, usuFecha = @usuFecha, usuHora = @usuHora WHERE Impuesto = @Impuesto"
            Else
                draCommand.CommandText = "INSERT INTO impuestos (Impuesto, Descrip, Valor, Usuario, usuFecha, usuHora) VALUES (@Impuesto, @Descrip, @Valor, @Usuario, @usuFecha, @usuHora)"
            End If
            draCommand.Parameters.AddWithValue("Impuesto", txtImpuestoFinal.Text)
            draCommand.Parameters.AddWithValue("Descrip", txtDescripcion.Text)
            draCommand.Parameters.AddWithValue("Valor", Val2(txtTasaTotal.Text))
            draCommand.Parameters.AddWithValue("Usuario", sUsuario)
            ' Audit stamps are stored as text, the date as yyyyMMdd and the time as 24-hour
            ' HH:mm:ss, alongside the current user.
            draCommand.Parameters.AddWithValue("usuFecha", Now.ToString("yyyyMMdd"))
            draCommand.Parameters.AddWithValue("usuHora", Now.ToString("HH:mm:ss"))
        End If
        draCommand.ExecuteNonQuery()
        draCommand.Parameters.Clear()
        draCommand.Dispose()
        Finally
        w.Close()
        End Try
        ws = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Scans the parameter string for a name, ignoring case, and returns its value, or an empty
    ''' string when the name or the whole string is absent.
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim bPendientes As Boolean, nPos1 As Integer, nPos2 As Integer, strValor As String
        Dim strSobrante As String

        strSobrante = MyParameters
        bPendientes = True

        If MyParameters = "" Then
            Return ""
        End If

        While bPendientes = True
            nPos2 = strSobrante.IndexOf("?")
            nPos1 = strSobrante.IndexOf("=")
            If nPos2 >= 0 And nPos1 >= 0 Then
                ' With ?Usuario=u1?Estacion=E2, the ? is at index 0 and the = at index 8, so Mid
                ' from position 2 for 7 characters yields Usuario; this works only while the
                ' remaining text starts with ?.
                strValor = Mid$(strSobrante, nPos2 + 2, nPos1 - 1)
                If UCase$(strValor) = UCase$(strParametro) Then
                    bPendientes = False
                    nPos2 = nPos1 + 2
                    ' Mid from just past the = gives u1?Estacion=E2, and cutting at the next ?
                    ' leaves u1; the last value has no ? after it and is kept whole.
                    strSobrante = Mid$(strSobrante, nPos2)
                    nPos1 = strSobrante.IndexOf("?")
                    If nPos1 >= 0 Then
                        strSobrante = Mid$(strSobrante, 1, nPos1)
                    End If
                Else
                    ' On a mismatch, the text after the = becomes u1?Estacion=E2, which is then
                    ' cut back to start at the next ?, giving ?Estacion=E2 for the next pass.
                    strSobrante = Mid$(strSobrante, nPos1 + 2)
                    nPos2 = strSobrante.IndexOf("?")
                    nPos1 = strSobrante.IndexOf("=")
                    If nPos2 >= 0 And nPos1 >= 0 Then
                        strSobrante = Mid$(strSobrante, nPos2 + 1)
                    Else
                        bPendientes = False
                        strSobrante = ""
                    End If
                End If
            Else
                bPendientes = False
                strSobrante = ""
            End If
        End While

        'Regresamos el valor
        ObtieneParametro = strSobrante
    End Function

    '---------------------------------------------------------------------------------------
    ' Esta funcion ejecuta Scripts almacenados en la base de datos
    '---------------------------------------------------------------------------------------
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        'VARIABLES
        Dim ws As DataTable
        ' Looks up the named script in formatosdelta; an unknown name returns an empty string,
        ' which callers read as neither Si nor No.
        Try
            Dim Ejecuta As New SQLCloudV24.SQLCloudTools
            ws = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Procedimiento & "'", scriptsConnectionString) '23/03/2019
            If ws Is Nothing OrElse ws.Rows.Count = 0 Then
                Return ""
            End If
            If Referencias <> "" Then
                ' The caller's references and the script's stored references are joined with a
                ' semicolon, and {app} in the stored list becomes AppPath.
                Referencias = Referencias & ";" & Replace(ws.Rows.Item(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(ws.Rows.Item(0).Item("referencias").ToString, "{app}", AppPath)
            End If
            'Ejecución de macro nueva
            Console.WriteLine(Ejecuta.RunAssembly(ws.Rows.Item(0).Item("codigo").ToString, Procedimiento, CDate(ws.Rows.Item(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString)) '23/03/2019
            ' The run result is only written to the console; the method's value is the script's
            ' return value, which callers compare with Si or No, or put into the base tax box
            ' after a search.
            EjecutaNetScript = Ejecuta.getReturnValue()
        Catch ex As Exception
            ' Any exception becomes text starting with Error:, which the search handler tests for.
            EjecutaNetScript = "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    ''' <summary>
    ''' Parses with the current culture; any text that Decimal.Parse rejects, including an empty
    ''' box, yields 0.
    ''' </summary>
    Public Function Val2(ByVal s As String) As Decimal
        Try
            Return Decimal.Parse(s)
        Catch ex As Exception
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Returns Ok. on success or the exception message otherwise, which EliminarPartida compares
    ''' against; failures are logged unless agregarAlLog is False.
    ''' </summary>
    Public Function ExecSQL(ByVal SQL As String, ByVal ConnectionString As String, Optional ByVal agregarAlLog As Boolean = True) As String
        Dim draConnection As New SqlClient.SqlConnection
        Try
            draConnection.ConnectionString = ConnectionString
            draConnection.Open()
            Dim draCommand As Object = draConnection.CreateCommand()
            draCommand.CommandText = SQL
            draCommand.ExecuteNonQuery()
            draCommand.Dispose()
            draConnection.Close()
            draConnection.Dispose()
            Return "Ok."
        Catch ex As Exception
            draConnection.Dispose()
            If agregarAlLog Then logErrorFile("Error en función ExecSQL: " & SQL & " ---- " & ex.Message)
            Return ex.Message
        End Try
    End Function

    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbCrLf
        ' One log file per day is kept under AppPath, named with the date as yyyyMMdd.
        Dim sLog As Object = String.Format("{0}\Log DetalleImpuestos{1:yyyyMMdd}.txt", AppPath, Now)
        ' Write errors are ignored so that logging never raises, and the text still goes to the
        ' console.
        Try
            File.AppendAllText(CStr(sLog), Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
