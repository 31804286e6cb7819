Imports SQLCloudV24

Public Class MainClass

    Public gf As New GlobalFunctions
    Public ConnectionString As String
    Public scriptsConnectionString As String
    Public MyParameters As String = ""
    Public AppPath As String = ""
    Public sUsuario As String = ""
    Public sEstacion As String = ""
    ''' <summary>
    ''' Late bound. It must be assigned before Aceptar, which calls Reset, CreateUpdate, AddField,
    ''' CreateQuery and SQL on it.
    ''' </summary>
    Public SQLBuilder As Object
    Public iAniosDelRol As Integer = 0
    Public dFechaMenor As Date

    Public strSQL As String = ""
    Public sValue As String = ""


    'Función principal que se ejecuta al momento de abrir el script
    Public Sub Main()
        'Se obliga a esta forma a tener un método sub main() ya que de esta manera
        'es que se comporta el ejecutor de powerOn
        InitializeComponent()
        ' Modal: returns only after Aceptar or Salir closes the form. AppPath must be set before
        ' Main, because InitializeComponent loads the button images from files under it.
        ' MyParameters must be set before Load reads it.
        ShowDialog()
    End Sub

    ''' <summary>
    ''' Setting the checkboxes, pickers and text boxes here raises their change handlers, and each
    ''' one calls LlenaGrid, so the grid fills during Load, possibly several times. An assigned date
    ''' or supplier text also clears the matching "all" checkbox.
    ''' </summary>
    Private Sub frmVisitaDeProveedores_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Cargar las fechas de las visitas a consultar
        Dim sDiaInicial As String = ObtieneParametro("DiaInicial")
        Dim sDiaFinal As String = ObtieneParametro("DiaFinal")

        'Cargar los proveedores a analizar
        Dim sProveedorInicial As String = ObtieneParametro("ProveedorInicial")
        Dim sProveedorFinal As String = ObtieneParametro("ProveedorFinal")

        'Se obtiene el estacion y uid del parámetro
        sUsuario = ObtieneParametro("Usuario")
        sEstacion = ObtieneParametro("Estacion")

        'Si se indica que son todas las fechas, no se filtra por fecha
        If ObtieneParametro("TodasFechas") = "Si" Then

            'Marcar todas las fechas
            chkTodasLasFechas.Checked = True

        Else
            If sDiaInicial <> "" Then
                dtpFechaInicial.Value = Convert.ToDateTime(sDiaInicial)
            Else
                dtpFechaInicial.Value = Now
            End If

            'Asignar la fecha final en el Date Time Picker
            If sDiaFinal <> "" Then
                dtpFechaFinal.Value = Convert.ToDateTime(sDiaFinal)
            Else
                dtpFechaFinal.Value = Now
            End If

        End If

        'Revisar si hay condiciones para los proveedores
        If ObtieneParametro("TodosProveedores") = "Si" Then

            chkTodosProveedores.Checked = True

        Else

            If sProveedorInicial <> "" Then
                txtProveedorInicial.Text = sProveedorInicial
            Else
                txtProveedorInicial.Text = ""
            End If

            If sProveedorFinal <> "" Then
                txtProveedorFinal.Text = sProveedorFinal
            Else
                txtProveedorFinal.Text = ""
            End If

        End If

    End Sub

    'Subrutina de llenado del grid, en función de las fechas seleccionadas, así como los proveedores
    Private Sub LlenaGrid()

        'Variables de apoyo
        Dim datos As DataTable
        ' Rebuilds the grid on every filter change. Column 0 holds the row counter, hidden column
        ' 1 the record id, and hidden column 2 the supplier code. btnAceptar reads the same
        ' positions.
        Dim sSQL As String = ""
        Dim i As Integer, j As Integer

        dgvDatos.Rows.Clear()

        lblRegistros.Text = "Registros: 0"
        lblRegistros.Refresh()


        If chkTodasLasFechas.Checked = True Then

            sSQL = "SELECT id, proveedor, (SELECT nombre FROM proveed WHERE proveedor = visitaDeProveedores.proveedor) AS 'nombre', " & _
                   "horaVisita, montoestimado, montocompra, realizolavisita FROM visitaDeProveedores "

            'Condiciones en función de los proveedores
            If chkTodosProveedores.Checked = True Then

                sSQL = sSQL & "ORDER BY fecha"

            Else

                ' Quotes are doubled to keep the supplier text inside the SQL literal. The range
                ' includes both ends.
                sSQL = sSQL & "WHERE proveedor >= '" & txtProveedorInicial.Text.Trim().Replace("'", "''") & "' AND proveedor <= '" & txtProveedorFinal.Text.Trim().Replace("'", "''") & "' ORDER BY fecha"

            End If


        Else

            sSQL = "SELECT id, proveedor, (SELECT nombre FROM proveed WHERE proveedor = visitaDeProveedores.proveedor) AS 'nombre', " & _
                   "horaVisita, montoestimado, montocompra, realizolavisita FROM visitaDeProveedores "

            'Condiciones en función de los proveedores
            If chkTodosProveedores.Checked = True Then

                ' Dates go as yyyyMMdd text and both ends are inclusive. The pickers' time part is
                ' ignored.
                sSQL = sSQL & " WHERE fecha >= '" & dtpFechaInicial.Value.ToString("yyyyMMdd") & "' AND fecha <= '" & dtpFechaFinal.Value.ToString("yyyyMMdd") & "' ORDER BY fecha"

            Else

                sSQL = sSQL & "WHERE proveedor >= '" & txtProveedorInicial.Text.Trim().Replace("'", "''") & "' AND proveedor <= '" & txtProveedorFinal.Text.Trim().Replace("'", "''") & "' AND fecha >= '" & dtpFechaInicial.Value.ToString("yyyyMMdd") & "' AND fecha <= '" & dtpFechaFinal.Value.ToString("yyyyMMdd") & "' ORDER BY fecha"

            End If

        End If

        ' A null table leaves the grid empty with "Registros: 0".
        datos = gf.SQLTable(sSQL, ConnectionString)

        If Not datos Is Nothing Then

            For i = 0 To datos.Rows.Count - 1

                dgvDatos.Rows.Add(1)
                dgvDatos(0, dgvDatos.RowCount - 1).Value = (i + 1)
                dgvDatos(1, dgvDatos.RowCount - 1).Value = datos.Rows(i)("id").ToString()
                dgvDatos(2, dgvDatos.RowCount - 1).Value = datos.Rows(i)("proveedor").ToString()
                dgvDatos(3, dgvDatos.RowCount - 1).Value = datos.Rows(i)("nombre").ToString()
                dgvDatos(4, dgvDatos.RowCount - 1).Value = datos.Rows(i)("horaVisita").ToString()
                ' Two decimals with thousands grouping, e.g. 1234.5 shows as "1,234.50".
                ' Separators follow the current culture.
                dgvDatos(5, dgvDatos.RowCount - 1).Value = Convert.ToDouble(datos.Rows(i)("montoestimado").ToString()).ToString("###,##0.00")
                dgvDatos(6, dgvDatos.RowCount - 1).Value = Convert.ToDouble(datos.Rows(i)("montocompra").ToString()).ToString("###,##0.00")


                'Revisar si realizó la visita o no
                If datos.Rows(i)("realizolavisita").ToString() = "0" Then
                    dgvDatos(7, dgvDatos.RowCount - 1).Value = False
                Else

                    dgvDatos(7, dgvDatos.RowCount - 1).Value = True

                    'Cambiar de color las filas
                    For j = 0 To dgvDatos.ColumnCount - 1

                        'Cambiar el color de fondo
                        dgvDatos(j, dgvDatos.RowCount - 1).Style.BackColor = Color.Green

                        'Cambiar el color de la fuente
                        dgvDatos(j, dgvDatos.RowCount - 1).Style.ForeColor = Color.White

                    Next

                End If

                ' Refreshing per row keeps the counter moving while the loop holds the UI thread.
                lblRegistros.Text = "Registros: " & (i + 1)
                lblRegistros.Refresh()

            Next

        Else
            Exit Sub
        End If

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click


        '********************************************************************************
        'Realizar las ACTUALIZACIONES

        'Validar que tenga registros para actualizar
        If dgvDatos.Rows.Count > 0 Then

            ' ****************************************************
            ' Crea el objeto para hacer la actualizacion, de la hora de la visita y las cantidades estimada y compradas
            ' ****************************************************
            Dim miSQLBuilder = SQLBuilder
            Dim i As Integer, resultado As Object '  Para almacenar resultados

            ' Every listed row is written, changed or not, each with its own UPDATE and audit
            ' stamp.
            For i = 0 To dgvDatos.Rows.Count - 1

                ' Reset clears the previous row's fields so they don't carry into this UPDATE.
                miSQLBuilder.Reset()
                ' The id comes from grid column 1 (the hidden Operacion column). The positions
                ' used here must match those filled in LlenaGrid: 1 id, 4 hora, 5 and 6 amounts, 7
                ' visit flag.
                miSQLBuilder.CreateUpdate("visitaDeProveedores", "id = " & dgvDatos(1, i).Value)

                ' *************************************************
                ' Si como está es correcta
                miSQLBuilder.AddField("horaVisita", dgvDatos(4, i).Value)
                miSQLBuilder.AddField("montoEstimado", dgvDatos(5, i).Value)
                miSQLBuilder.AddField("montoCompra", dgvDatos(6, i).Value)

                'Revisar si se realizó o no la visita
                If dgvDatos(7, i).Value = True Then
                    miSQLBuilder.AddField("realizolavisita", 1)
                Else
                    miSQLBuilder.AddField("realizolavisita", 0)
                End If

                'Agregar los valores del usuario y la fecha
                miSQLBuilder.AddField("usuario", sUsuario)
                miSQLBuilder.AddField("usufecha", Now.ToString("yyyyMMdd"))
                miSQLBuilder.AddField("usuhora", Now.ToString("HH:mm:ss"))

                miSQLBuilder.CreateQuery()
                resultado = gf.ExecSQL(miSQLBuilder.SQL, ConnectionString)
                ' A rejected UPDATE is shown and the form stays open, so nothing closes as saved.
                If resultado <> "Ok." Then
                    MessageBox.Show("Error: " & resultado)
                    Exit Sub
                End If

            Next

            'Cerrar al final las actualizaciones
            Me.Close()

        Else

            'No hay datos para procesar
            EjecutaNetScript("MENSAJEENPANTALLA", "", sUsuario, sEstacion, True, "?Mensaje=No existen datos que cumplan las condiciones, vuelva a inténtarlo?Imagen=1?Titulo=Rol del proveedor")

        End If

    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private bFormateando As Boolean

    'Validar los valores capturados en el grid
    Private Sub dgvDatos_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvDatos.CellValueChanged

        ' Uses CurrentCell, not e, so it acts on the cell being edited. Assigning celda.Value
        ' raises this event again (Mono raises it even for an equal value), so that nested call
        ' returns at once.
        Dim celda As DataGridViewCell = dgvDatos.CurrentCell

        If bFormateando Then Exit Sub
        bFormateando = True
        If celda Is Nothing Then
            'No hay celda seleccionada
        ElseIf celda.ColumnIndex = 4 Then
            'Dar formato de hora
            celda.Value = ConvertirAHora(CStr(celda.Value))
        ElseIf celda.ColumnIndex = 5 Or celda.ColumnIndex = 6 Then
            'Dar formato a los montos
            Dim monto As Decimal
            If Decimal.TryParse(Convert.ToString(celda.Value), monto) Then
                celda.Value = Format(monto, "###,##0.00")
            Else
                celda.Value = "0.00"
            End If
        End If
        bFormateando = False

    End Sub

    'Convierte el texto capturado a una hora válida
    Private Function ConvertirAHora(value As String) As String
        ' Keeps only the time of day and drops any date part, e.g. "14:30" gives "14:30:00". Text
        ' that doesn't parse, empty included, becomes "09:00:00". Only FormatException is caught.
        Dim hora As String
        Try
            hora = Convert.ToDateTime(value).TimeOfDay.ToString()
        Catch ex As FormatException
            hora = "09:00:00"
        End Try
        Return hora
    End Function

    Private Sub dtpFechaInicial_ValueChanged(sender As Object, e As EventArgs) Handles dtpFechaInicial.ValueChanged

        ' Picking a date leaves "all dates" mode. If that box was checked, its own handler refills
        ' the grid as well.
        chkTodasLasFechas.Checked = False

        Try
            LlenaGrid()
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.ToString())
            dgvDatos.Rows.Clear()
            lblRegistros.Text = "Registros: 0"
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub

    Private Sub dtpFechaFinal_ValueChanged(sender As Object, e As EventArgs) Handles dtpFechaFinal.ValueChanged

        chkTodasLasFechas.Checked = False

        LlenaGrid()

    End Sub

    Private Sub chkTodasLasFechas_CheckedChanged(sender As Object, e As EventArgs) Handles chkTodasLasFechas.CheckedChanged

        'Si el evento se dispara, entonces llenar el grid
        LlenaGrid()

    End Sub

    ''' <summary>
    ''' Loads the script named Procedimiento from formatosdelta on the scripts connection and runs
    ''' it. Returns "" when no such script exists. On an exception it returns text starting with
    ''' "Error:", which the supplier search checks for.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, _
                                Optional ByVal NetObject As Object = Nothing) As String
        Try

            Dim miCloudTools As New SQLCloudTools
            Dim dtScript As DataTable

            ' *******************************************************
            ' Validar
            dtScript = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

            If dtScript Is Nothing OrElse dtScript.Rows.Count = 0 Then Return ""

            ' *******************************************************
            ' Existe el script 
            If Referencias <> "" Then
                ' "{app}" in the stored references becomes AppPath. Caller references come first,
                ' joined with ";".
                Referencias = Referencias & ";" & Replace(dtScript.Rows(0)("referencias").ToString(), "{app}", AppPath)
            Else
                Referencias = "" & Replace(dtScript.Rows(0)("referencias").ToString(), "{app}", AppPath)
            End If

            Console.WriteLine(miCloudTools.RunAssembly(dtScript.Rows(0)("codigo").ToString(), Procedimiento, CDate(dtScript.Rows(0)("usufecha").ToString()), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))

            ' The result comes from getReturnValue. RunAssembly's own output only goes to the
            ' console.
            Return miCloudTools.getReturnValue()

        Catch ex As Exception
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

    End Function


    'Función para obtener un valor de Parámetro
    Function ObtieneParametro(ByVal strParametro As String) As String
        ' Reads one value from MyParameters, laid out as "?Name=Value?Name=Value".
        Dim bLoop As Boolean, Actual As Integer, Siguiente As Integer, Encontrado As String
        Dim AuxParameters As String

        AuxParameters = MyParameters
        bLoop = True

        If MyParameters = "" Then
            ObtieneParametro = ""
            Exit Function
        End If

        While bLoop
            Actual = AuxParameters.IndexOf("?")
            Siguiente = AuxParameters.IndexOf("=")

            If Actual >= 0 And Siguiente >= 0 Then

                ' Expects the string to start with "?". Mid is 1-based, so Actual + 2 skips the
                ' "?", and Siguiente - 1 is the name's length only when "?" sits at index 0.
                ' Example "?Usuario=U1?Estacion=E2": Siguiente is 8, so Mid(s, 2, 7) gives
                ' "Usuario".
                Encontrado = Mid(AuxParameters, (Actual + 2), (Siguiente - 1))
                ' Parameter names match case-insensitively.
                If UCase(Encontrado) = UCase(strParametro) Then
                    bLoop = False
                    ' Siguiente + 2 is the 1-based position just past "=", so the value runs from
                    ' there to the next "?" or the end. In the example the result is "U1".
                    Actual = Siguiente + 2
                    AuxParameters = Mid(AuxParameters, Actual)
                    Siguiente = AuxParameters.IndexOf("?")
                    If Siguiente >= 0 Then
                        AuxParameters = Mid(AuxParameters, 1, Siguiente)
                    End If
                Else
                    ' On a mismatch, skip past the "=" and then cut at the next "?", so the next
                    ' pass again starts at a "?". When no further pair exists the result is "",
                    ' the same as for an empty parameter string.
                    AuxParameters = Mid(AuxParameters, (Siguiente + 2))
                    Actual = AuxParameters.IndexOf("?")
                    Siguiente = AuxParameters.IndexOf("=")

                    If Actual >= 0 And Siguiente >= 0 Then
                        AuxParameters = Mid(AuxParameters, (Actual + 1))
                    Else
                        bLoop = False
                        AuxParameters = ""
                    End If
                End If
            Else
                bLoop = False
                AuxParameters = ""
            End If
        End While
        Return AuxParameters

    End Function

    ''' <summary>
    ''' Sends a Down key so the button and the arrow share one search path.
    ''' </summary>
    Private Sub btnBuscarIni_Click(sender As Object, e As EventArgs) Handles btnBuscarIni.Click

        'Obtener el evento de KeyDown
        Dim eventoKeyDown As New KeyEventArgs(Keys.Down)

        'Ejecutar el código del evento Click con KeyDown
        txtProveedorInicial_KeyDown(sender, eventoKeyDown)

    End Sub

    'Buscar el proveedor inicial
    Private Sub txtProveedorInicial_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProveedorInicial.KeyDown

        'OBJETIVO: Buscar en función del nombre del proveedor o el número

        Select Case e.KeyData

            ' KeyData includes modifiers, so only a plain Down arrow starts the search.
            Case Keys.Down
                'Construir el strSQL
                strSQL = "SELECT proveedor, nombre FROM proveed WHERE proveedor LIKE '%" & _
                    Replace(Replace(txtProveedorInicial.Text.Trim(), "'", "''"), " ", "%") & "%' OR nombre LIKE '%" & Replace(Replace(txtProveedorInicial.Text.Trim(), "'", "''"), " ", "%") & _
                    "%' ORDER BY nombre"
                sValue = EjecutaNetScript("BUSCAPROVEEDOR", "", sUsuario, sEstacion, True, strSQL)

                'Si la búsqueda regresa error, entonces quitar el valor
                If sValue.IndexOf("Error:") >= 0 Then

                    'Limpiar el texto
                    txtProveedorInicial.Text = ""

                Else

                    'Asignar el valor si es que no viene vacío
                    If sValue.Trim() <> "" Then

                        'Asignar los nuevos valores en el texto
                        txtProveedorInicial.Text = sValue

                        'Cambiar el enfoque al cuadro de texto
                        txtProveedorInicial.Focus()

                    End If

                End If

        End Select

    End Sub

    Private Sub btnBuscarFin_Click(sender As Object, e As EventArgs) Handles btnBuscarFin.Click

        'Obtener el evento de KeyDown
        Dim eventoKeyDown As New KeyEventArgs(Keys.Down)

        'Ejecutar el código del evento Click con KeyDown
        txtProveedorFinal_KeyDown(sender, eventoKeyDown)


    End Sub


    'Busca el proveedor final
    Private Sub txtProveedorFinal_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProveedorFinal.KeyDown

        'OBJETIVO: Buscar en función del nombre del proveedor o el número

        Select Case e.KeyData

            Case Keys.Down
                'Construir el strSQL
                strSQL = "SELECT proveedor, nombre FROM proveed WHERE proveedor LIKE '%" & _
                        Replace(Replace(txtProveedorFinal.Text.Trim(), "'", "''"), " ", "%") & "%' OR nombre LIKE '%" & Replace(Replace(txtProveedorFinal.Text.Trim(), "'", "''"), " ", "%") & _
                        "%' ORDER BY nombre"
                sValue = EjecutaNetScript("BUSCAPROVEEDOR", "", sUsuario, sEstacion, True, strSQL)

                'Si la búsqueda regresa error, entonces quitar el valor
                If sValue.IndexOf("Error:") >= 0 Then

                    'Limpiar el texto
                    txtProveedorFinal.Text = ""

                Else

                    'Asignar el valor si es que no viene vacío
                    If sValue.Trim() <> "" Then

                        'Asignar los nuevos valores en el texto
                        txtProveedorFinal.Text = sValue

                        'Cambiar el enfoque al cuadro de texto
                        txtProveedorFinal.Focus()

                    End If

                End If

        End Select

    End Sub

    ''' <summary>
    ''' Runs on every keystroke and clears "all suppliers", so each change requeries.
    ''' </summary>
    Private Sub txtProveedorInicial_TextChanged(sender As Object, e As EventArgs) Handles txtProveedorInicial.TextChanged

        chkTodosProveedores.Checked = False

        LlenaGrid()

    End Sub

    Private Sub txtProveedorFinal_TextChanged(sender As Object, e As EventArgs) Handles txtProveedorFinal.TextChanged

        chkTodosProveedores.Checked = False

        LlenaGrid()

    End Sub

    Private Sub chkTodosProveedores_CheckedChanged(sender As Object, e As EventArgs) Handles chkTodosProveedores.CheckedChanged

        'Si el evento se dispara, entonces llenar el grid
        LlenaGrid()

    End Sub
End Class
