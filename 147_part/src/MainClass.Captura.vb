' Builds the capture side of a branch-to-branch inventory transfer form. It prepares the schema,
' lets the user pick a concept, destination branch, source warehouse and articles, and collects
' validated line items in dgvDatos. Text boxes are keyboard driven: Enter loads data for the typed
' key and moves focus to the next field, while Down (or the matching search button) opens a search
' dialog through EjecutaNetScript("BUSQUEDA"). Lines flow from LlenaDatosDelArticulo2 and
' txtCant2_TextChanged into ValidaPartida and then AgregaPartida, which refreshes totals and
' resets the inputs through LimpiaCaptura. The shared fields strSQL, sValue and prCant2 carry
' state between these handlers.
Imports SQLCloudV24

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Station identifier. ValidaPartida uses it to decide whether stock must be checked, and the
    ''' warehouse search passes it to the dialog.
    ''' </summary>
    Public Estacion As String
    Private a As Single

    ''' <summary>
    ''' Brings the schema up to date before transfers are captured. It returns False when a table
    ''' creation fails or any exception is thrown, and True otherwise.
    ''' </summary>
    Public Function ActualizaBasesDeDatos()
        Try
            AsignarAlmacen()

            ' These statements go through ExecSQL against ConnectionString. The transfer tables
            ' below are checked and created through sc, which is queried with sqlite_master, so
            ' they live in a separate SQLite store.
            ExecSQL("ALTER TABLE salidas ADD traspasonube tinyint NOT NULL DEFAULT((0))", ConnectionString, False)
            ExecSQL("ALTER TABLE salidas ADD sincronizado tinyint NOT NULL DEFAULT((0))", ConnectionString, False)
            ExecSQL("ALTER TABLE salidas ALTER COLUMN sucursal nvarchar(50) NULL", ConnectionString, True)

            Dim dtConsulta As DataTable
            ' Looking the table up in sqlite_master makes the CREATE run only the first time, so
            ' calling this method again is harmless for the traspasos table.
            dtConsulta = sc.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='traspasos'")

            If dtConsulta.Rows.Count = 0 Then
                ' SQLExec reports success with the exact text "Ok.". Any other returned text is
                ' treated as a failed creation and aborts the update.
                If sc.SQLExec("CREATE TABLE traspasos (id INTEGER PRIMARY KEY, sucursalOrigen TEXT, salida NUMERIC, descargado NUMERIC, tipo_doc TEXT, f_emision NUMERIC, importe NUMERIC, costo NUMERIC, almacen NUMERIC, observ TEXT, datos TEXT, usuario TEXT, usufecha NUMERIC, usuhora TEXT, sucursal TEXT, entSucursal NUMERIC, folio NUMERIC, estacion TEXT)") <> "Ok." Then
                    dtConsulta = Nothing
                    Return False
                End If
            End If

            dtConsulta = Nothing
            ' This is the same create-if-missing check for the transfer detail table. Its
            ' id_salida, claveAdd, prCantidad and prDescrip columns match values kept in the grid
            ' columns that AgregaPartida fills.
            dtConsulta = sc.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='partidasTraspasos'")

            If dtConsulta.Rows.Count = 0 Then
                If sc.SQLExec("CREATE TABLE partidasTraspasos (id INTEGER PRIMARY KEY, idTraspaso NUMERIC, articulo TEXT, cantidad NUMERIC, precio NUMERIC, observ TEXT, id_salida NUMERIC, prCantidad NUMERIC, prDescrip TEXT, claveAdd TEXT, costo NUMERIC)") <> "Ok." Then
                    dtConsulta = Nothing
                    Return False
                End If
            End If

            dtConsulta = Nothing

            Return True
        Catch ex As Exception
            logErrorFile("Error en función ActualizaBasesDeDatos: " + ex.Message)
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Enter resolves the typed concept directly, and Down opens a search restricted to outbound
    ''' movement types (ent_sal = 'S').
    ''' </summary>
    Private Sub txtConcepto_KeyDown(sender As Object, e As KeyEventArgs) Handles txtConcepto.KeyDown

        If e.KeyCode = Keys.Enter Then
            LlenaTiposDeMovimientos(Trim(txtConcepto.Text))
            txtSucursal.Focus()
        Else
            Select Case e.KeyData
                Case Keys.Down
                    ' Single quotes are doubled and spaces become % wildcards, so typing "sal dev"
                    ' matches descriptions like "%sal%dev%" by either description or code.
                    strSQL = "SELECT tipo_movim, descrip FROM tipominv WHERE ent_sal = 'S' AND (descrip LIKE '%" + Replace(txtConcepto.Text.Trim.Replace("'", "''"), " ", "%") + "%' OR tipo_movim LIKE '%" + Replace(txtConcepto.Text.Trim.Replace("'", "''"), " ", "%") + "%') ORDER BY descrip"
                    ' Dialog options travel as one "?Key=Value" string. The returned text is the
                    ' chosen key, an empty string when nothing was picked, or text containing
                    ' "Error:".
                    sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" + strSQL + "?Titulo=Conceptos de salidas de inventario?Ancho=500", Nothing)

                    ' An error clears the field. An empty result leaves the typed text untouched
                    ' and focus where it was.
                    If sValue.IndexOf("Error:") >= 0 Then
                        txtConcepto.Text = ""
                    Else
                        If Not sValue.Trim = "" Then
                            txtConcepto.Text = sValue
                            LlenaTiposDeMovimientos(Trim(txtConcepto.Text))
                            txtSucursal.Focus()
                        End If
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' The Enter chains walk the line-entry fields in order: article, quantity, price, tax, then
    ''' the add button.
    ''' </summary>
    Private Sub txtCant2_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCant2.KeyDown
        If e.KeyCode = Keys.Enter Then
            txtPrecio.Focus()
        Else
        End If
    End Sub
    ''' <summary>
    ''' Selecting all on entry lets a new key overwrite the old one instead of being appended to it.
    ''' </summary>
    Private Sub txtConcepto_Enter(sender As Object, e As EventArgs) Handles txtConcepto.Enter
        txtConcepto.SelectAll()
    End Sub
    ''' <summary>
    ''' A synthetic KeyEventArgs(Keys.Down) has KeyData = Down and is not Enter, so the call lands
    ''' in the search branch of the KeyDown handler. The other search buttons reuse the same trick.
    ''' </summary>
    Private Sub btnBuscarConcepto_Click(sender As Object, e As EventArgs) Handles btnBuscarConcepto.Click
        Dim evt As KeyEventArgs

        evt = New KeyEventArgs(Keys.Down)
        txtConcepto_KeyDown(sender, evt)
    End Sub
    Private Sub txtSucursal_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSucursal.KeyDown
        If e.KeyCode = Keys.Enter Then
            LlenaDatosDeSucursal(Trim(txtSucursal.Text))
            txtAlmacenO.Focus()
        Else
            Select Case e.KeyData
                Case Keys.Down
                    ' The origin branch is excluded with sucursal <> sSucursalOrigen, so a
                    ' transfer cannot target the branch it leaves from.
                    strSQL = "SELECT sucursal, descrip, almacen FROM sucursal WHERE (descrip LIKE '%" + Replace(txtSucursal.Text.Trim.Replace("'", "''"), " ", "%") + "%' OR sucursal LIKE '%" + Replace(txtSucursal.Text.Trim.Replace("'", "''"), " ", "%") + "%') AND sucursal <> '" + sSucursalOrigen + "' ORDER BY sucursal"
                    sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" + strSQL + "?Titulo=Búsqueda de sucursales?Ancho=500?BusquedaSQLite=No", Nothing)

                    If sValue.IndexOf("Error:") >= 0 Then
                        txtSucursal.Text = ""
                    Else
                        If Not sValue.Trim = "" Then
                            txtSucursal.Text = sValue
                            LlenaDatosDeSucursal(Trim(txtSucursal.Text))
                            txtAlmacenO.Focus()
                        End If
                    End If
            End Select
        End If
    End Sub
    Private Sub txtSucursal_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtSucursal.KeyPress

        ' Typed characters are forced to upper case before they reach the text box.
        e.KeyChar = Char.ToUpper(e.KeyChar)
    End Sub
    ''' <summary>
    ''' Enter validates the warehouse by its numeric value from gf.Val2. When no row matches, Exit
    ''' Sub keeps focus here. If the lookup throws, the error is only logged and focus still
    ''' advances to the date.
    ''' </summary>
    Private Sub txtAlmacenO_KeyDown(sender As Object, e As KeyEventArgs) Handles txtAlmacenO.KeyDown
        Select Case e.KeyData

            Case Keys.Enter
                Try
                    Dim dt As DataTable = sql.SQLTable("SELECT almacen, descrip FROM almacen WHERE almacen = " & gf.Val2(txtAlmacenO.Text.Trim))
                    If dt.Rows.Count = 0 Then
                        Exit Sub
                    End If
                    dt.Dispose()
                Catch ex As Exception
                    logErrorFile("Error al llenar el almacen: " & ex.ToString)
                End Try
                dtpFecha.Focus()
            Case Keys.Down
                ' The warehouse code is matched as text with LIKE, and single quotes are doubled
                ' so the typed value stays inside the SQL literal.
                Dim strSQL As String = "SELECT almacen, descrip FROM almacen WHERE almacen Like '%" & txtAlmacenO.Text.Trim.Replace("%", "%").Replace("'", "''") & "%' OR almacen LIKE '%" & txtAlmacenO.Text.Trim.Replace("%", "%").Replace("'", "''") & "%' ORDER BY almacen"
                Dim rValue As String = EjecutaNetScript("BUSQUEDA", "", uid, Estacion, True, "?ConsultaSQL=" & strSQL & "?Titulo=FenriBex?Ancho=500", Nothing)

                If rValue.IndexOf("Error:") >= 0 Then
                    txtAlmacenO.Text = ""
                Else
                    If Not rValue.Trim = "" Then
                        txtAlmacenO.Text = rValue
                        dtpFecha.Focus()
                    End If
                End If
        End Select
    End Sub
    Private Sub btnAlmacen_Click(sender As Object, e As EventArgs) Handles btnAlmacen.Click
        Dim evt As KeyEventArgs

        evt = New KeyEventArgs(Keys.Down)
        txtAlmacenO_KeyDown(sender, evt)
    End Sub
    Private Sub txtSucursal_Enter(sender As Object, e As EventArgs) Handles txtSucursal.Enter
        txtSucursal.SelectAll()
    End Sub
    Private Sub btnBuscarSucursal_Click(sender As Object, e As EventArgs) Handles btnBuscarSucursal.Click
        Dim evt As KeyEventArgs

        evt = New KeyEventArgs(Keys.Down)
        txtSucursal_KeyDown(sender, evt)
    End Sub
    ''' <summary>
    ''' Enter loads the article for the typed code. Down searches prods by code or description and
    ''' fills the box with the selected article code.
    ''' </summary>
    Private Sub txtArticulo_KeyDown(sender As Object, e As KeyEventArgs) Handles txtArticulo.KeyDown
        If e.KeyCode = Keys.Enter Then
            LlenaDatosDelArticulo(Trim(txtArticulo.Text))
            txtCantidad.Focus()
        Else
            Select Case e.KeyData
                Case Keys.Down
                    strSQL = "SELECT articulo, descrip, precio1 FROM prods WHERE articulo LIKE '%" + Replace(txtArticulo.Text.Trim.Replace("'", "''"), " ", "%") + "%' OR descrip LIKE '%" + Replace(txtArticulo.Text.Trim.Replace("'", "''"), " ", "%") + "%' ORDER BY descrip"
                    sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" + strSQL + "?Titulo=Búsqueda de sucursales?Ancho=800", Nothing)

                    If sValue.IndexOf("Error:") >= 0 Then
                        txtArticulo.Text = ""
                    Else
                        If Not sValue.Trim = "" Then
                            txtArticulo.Text = sValue
                            LlenaDatosDelArticulo(Trim(txtArticulo.Text))
                            txtCantidad.Focus()
                        End If
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' A presentation is an additional key from clavesadd. Searches match its key, article or dato1
    ''' description, and the chosen key is resolved by LlenaDatosDelArticulo2.
    ''' </summary>
    Private Sub txtPresentacion_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPresentacion.KeyDown
        If e.KeyCode = Keys.Enter Then
            LlenaDatosDelArticulo2(Trim(txtPresentacion.Text))
            txtPRDescrip.Focus()
        Else
            Select Case e.KeyData
                Case Keys.Down
                    strSQL = "SELECT clave, dato1, articulo FROM clavesadd WHERE clave LIKE '%" + Replace(txtPresentacion.Text.Trim.Replace("'", "''"), " ", "%") + "%' OR articulo LIKE '%" + Replace(txtPresentacion.Text.Trim.Replace("'", "''"), " ", "%") + "%' OR dato1 LIKE '%" + Replace(txtPresentacion.Text.Trim.Replace("'", "''"), " ", "%") + "%' ORDER BY dato1"
                    sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" + strSQL + "?Titulo=Búsqueda de productos?Ancho=800", Nothing)

                    If sValue.IndexOf("Error:") >= 0 Then
                        txtPresentacion.Text = ""
                    Else
                        If Not sValue.Trim = "" Then
                            txtPresentacion.Text = sValue
                            LlenaDatosDelArticulo2(Trim(txtPresentacion.Text))
                            txtPRDescrip.Focus()
                        End If
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Resolves an additional key into the article it stands for and fills the line-entry fields.
    ''' It works in two queries: clavesadd gives the article, presentation text and units per
    ''' presentation, then prods joined to impuestos gives description, price and tax rate.
    ''' Exceptions are logged and leave the fields as they were.
    ''' </summary>
    Public Sub LlenaDatosDelArticulo2(ByVal cClave As String)
        Dim dt As DataTable
        Try
            dt = sql.SQLTable("SELECT * FROM clavesadd WHERE clave = '" & cClave.Replace("'", "''") & "'", ConnectionString)

            ' The "ARTICULO NO LOCALIZADO" marker written here is what ValidaPartida later
            ' rejects, so a failed lookup can't be added as a line.
            If dt.Rows.Count = 0 Then
                txtDescripcion.Text = "ARTICULO NO LOCALIZADO"
                txtCantidad.Text = "0"
                txtPrecio.Text = "0.00"
                txtImpPartida.Text = "0.00"

                txtPRDescrip.Text = ""
                txtCant2.Text = "0"
            Else
                txtArticulo.Text = cNull(dt.Rows(0).Item("Articulo"))
                txtPRDescrip.Text = cNull(dt.Rows(0).Item("dato1"))
                txtCantidad.Text = gf.Val2(dt.Rows(0).Item("cantidad"))
                ' prCant2 must be set before txtCant2 changes, because that change fires
                ' txtCant2_TextChanged, which multiplies by prCant2. For a key with cantidad 12,
                ' txtCant2 = "1" yields txtCantidad "12".
                prCant2 = gf.Val2(dt.Rows(0).Item("cantidad"))
                txtCant2.Text = "1"

                dt.Dispose()

                ' The implicit inner join needs a matching impuestos row. An article whose tax
                ' code has no match is treated as not found, even though clavesadd resolved it.
                Dim dl As DataTable = gf.SQLTable("SELECT prods.descrip, prods.precio1, impuestos.valor AS 'impuesto' FROM prods, impuestos WHERE impuestos.impuesto = prods.impuesto AND prods.articulo = '" & txtArticulo.Text.Replace("'", "''") & "'", ConnectionString)

                If dl Is Nothing OrElse dl.Rows.Count = 0 Then
                    txtDescripcion.Text = "ARTICULO NO LOCALIZADO"
                    txtCantidad.Text = "0"
                    txtPrecio.Text = "0.00"
                    txtImpPartida.Text = "0.00"
                Else
                    txtDescripcion.Text = dl.Rows(0).Item("descrip").ToString
                    txtPrecio.Text = Format(Val2(dl.Rows(0).Item("precio1").ToString), strFormatoDecimal)
                    txtImpPartida.Text = Format(Val2(dl.Rows(0).Item("impuesto").ToString), strFormatoDecimal)
                End If
                dl = Nothing
            End If
        Catch ex As Exception
            logErrorFile("Error al buscar la clave: " & ex.ToString)
        End Try
    End Sub
    Private Sub btnBuscarP_Click(sender As Object, e As EventArgs) Handles btnBuscarP.Click
        Dim evt As KeyEventArgs

        evt = New KeyEventArgs(Keys.Down)
        txtPresentacion_KeyDown(sender, evt)
    End Sub
    Private Sub txtCant2_TextChanged(sender As Object, e As EventArgs) Handles txtCant2.TextChanged
        ' Quantity equals presentations times units per presentation, rounded to 4 decimals. For
        ' example, "2.5" presentations of 6 units gives 15. Text that does not parse (including
        ' empty) counts as 1 presentation through val3.
        txtCantidad.Text = Math.Round((val3(txtCant2.Text) * prCant2), 4).ToString
    End Sub
    ''' <summary>
    ''' Parses with Decimal.Parse under the current culture and returns 1 rather than 0 on any
    ''' failure. A bad multiplier therefore leaves the base quantity unchanged instead of zeroing
    ''' it.
    ''' </summary>
    Private Function val3(ByVal dato) As Decimal
        Try
            val3 = Decimal.Parse(dato.ToString)
        Catch
            val3 = 1
        End Try
    End Function
    Private Sub txtArticulo_Enter(sender As Object, e As EventArgs) Handles txtArticulo.Enter
        txtArticulo.SelectAll()
    End Sub
    Private Sub txtDescripcion_KeyDown(sender As Object, e As KeyEventArgs) Handles txtDescripcion.KeyDown
        If e.KeyCode = Keys.Enter Then
            txtCantidad.Focus()
        Else
        End If
    End Sub
    Private Sub txtDescripcion_Enter(sender As Object, e As EventArgs) Handles txtDescripcion.Enter
        txtDescripcion.SelectAll()
    End Sub
    Private Sub txtCantidad_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCantidad.KeyDown
        If e.KeyCode = Keys.Enter Then
            txtPrecio.Focus()
        Else
        End If
    End Sub
    Private Sub txtCantidad_Enter(sender As Object, e As EventArgs) Handles txtCantidad.Enter
        txtCantidad.SelectAll()
    End Sub
    Private Sub txtPrecio_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPrecio.KeyDown
        If e.KeyCode = Keys.Enter Then
            txtImpPartida.Focus()
        Else
        End If
    End Sub
    Private Sub txtPrecio_Enter(sender As Object, e As EventArgs) Handles txtPrecio.Enter
        txtPrecio.SelectAll()
    End Sub
    Private Sub txtImpPartida_KeyDown(sender As Object, e As KeyEventArgs) Handles txtImpPartida.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnAddPartida.Focus()
        Else
        End If
    End Sub
    Private Sub txtImpPartida_Enter(sender As Object, e As EventArgs) Handles txtImpPartida.Enter
        txtImpPartida.SelectAll()
    End Sub
    Private Sub txtObservaciones_Enter(sender As Object, e As EventArgs) Handles txtObservaciones.Enter
        txtObservaciones.SelectAll()
    End Sub
    Private Sub btnBuscarArticulo_Click(sender As Object, e As EventArgs) Handles btnBuscarArticulo.Click
        Dim evt As KeyEventArgs
        evt = New KeyEventArgs(Keys.Down)
        txtArticulo_KeyDown(sender, evt)
    End Sub
    ''' <summary>
    ''' The warehouse is checked before ValidaPartida runs. The id_salida column receives "0", and
    ''' the presentation count is parsed through val3, so it falls back to 1.
    ''' </summary>
    Private Sub btnAddPartida_Click(sender As Object, e As EventArgs) Handles btnAddPartida.Click
        If txtAlmacenO.Text = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Seleccione un almnacen valido?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtArticulo.Focus()
            Exit Sub
        End If

        If ValidaPartida() Then
            AgregaPartida(txtCantidad.Text.Trim, txtArticulo.Text.Trim, txtDescripcion.Text.Trim, txtPrecio.Text.Trim, Val2(txtImpPartida.Text.Trim), "0", txtPresentacion.Text.Trim, val3(txtCant2.Text), txtPRDescrip.Text.Trim, prCant2)
        End If
    End Sub
    ''' <summary>
    ''' Escapes text for XML. &amp; is replaced first so the ampersands in the entities added
    ''' afterwards are not escaped again: "a&lt;b" becomes "a&amp;lt;b", and "&amp;lt;" becomes
    ''' "&amp;amp;lt;".
    ''' </summary>
    Public Function xmlCodes(s As String) As String
        s = s.Replace("&", "&amp;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        s = s.Replace("'", "&apos;")
        s = s.Replace(Chr(34), "&quot;")
        s = s.Replace(Chr(34), "")
        Return s
    End Function
    Private Sub dgvDatos_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDatos.CellClick
        ' RowIndex >= 0 ignores clicks on the column header. Only the painted "Eliminar" column
        ' removes rows, and only after the user confirms.
        If e.ColumnIndex = dgvDatos.Columns("Eliminar").Index AndAlso e.RowIndex >= 0 Then
            Dim result As DialogResult = MessageBox.Show("¿Está seguro de que desea eliminar esta fila?", "Confirmación de eliminación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.Yes Then
                dgvDatos.Rows.RemoveAt(e.RowIndex)
            End If
        End If
    End Sub

    Private Sub dgvDatos_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvDatos.CellPainting
        ' Draws each "Eliminar" cell as a red button. Every part except the content foreground is
        ' painted first, so the cell's own value is never drawn. The fill is inset 1 pixel per
        ' side so the grid border stays visible.
        If e.ColumnIndex = dgvDatos.Columns("Eliminar").Index AndAlso e.RowIndex >= 0 Then
            e.Paint(e.CellBounds, DataGridViewPaintParts.Background Or DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentBackground Or DataGridViewPaintParts.ErrorIcon Or DataGridViewPaintParts.Focus Or DataGridViewPaintParts.SelectionBackground)
            Dim rectangle As New Rectangle(e.CellBounds.Left + 1, e.CellBounds.Top + 1, e.CellBounds.Width - 2, e.CellBounds.Height - 2)
            Dim buttonText As String = "Eliminar"
            Dim buttonBackColor As Color = Color.Red
            Using brush As New SolidBrush(buttonBackColor)
                e.Graphics.FillRectangle(brush, rectangle)
            End Using
            TextRenderer.DrawText(e.Graphics, buttonText, dgvDatos.Font, rectangle, Color.White, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            ' Handled = True stops the grid's default painting from drawing over the custom
            ' button.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Gates each line before it reaches the grid. Checks run in this order: warehouse present,
    ''' stock (only for stations with existenciapunto &lt;&gt; 0), article chosen and found,
    ''' quantity above zero, price above zero. The first failure shows a message, focuses the
    ''' offending field and returns False.
    ''' </summary>
    Function ValidaPartida() As Boolean
        If txtAlmacenO.Text = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Seleccione un almnacen valido?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtArticulo.Focus()
            Return False
        End If

        Try
            ' A station row with nonzero existenciapunto turns stock control on. When no row
            ' matches, the stock checks are skipped entirely.
            Dim dt = gf.SQLTable("SELECT * FROM estaciones WHERE Estacion = '" & Estacion.Replace("'", "''") & "' AND existenciapunto <> 0 ", ConnectionString)

            Dim dtExistencia = gf.SQLTable("SELECT existencia FROM existenciaalmacen WHERE articulo = '" & txtArticulo.Text.Replace("'", "''") & "' AND almacen = " & gf.Val2(txtAlmacenO.Text), ConnectionString)

            If dt.Rows.count <> 0 Then
                If dtExistencia.Rows.Count = 0 Then
                    EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El articulo no está dado de alta en ese almacen?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
                    txtArticulo.Focus()
                    Return False
                End If
                Dim dCantidad As Decimal = gf.Val2(txtCantidad.Text)
                ' With stock 5 in the source warehouse, a quantity of 7 is rejected and a quantity
                ' of 5 passes.
                If dCantidad > gf.Val2(dtExistencia.Rows(0)("existencia")) Then
                    EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=La cantidad es mayor a la existencia?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
                    txtArticulo.Focus()
                    Return False
                End If
            End If

        Catch ex As Exception
            logErrorFile("Error al validar la existencia: " & ex.ToString)
        End Try

        If txtArticulo.Text.Trim = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe seleccionar un artículo?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtArticulo.Focus()
            Return False
        End If

        ' This catches the marker left by LlenaDatosDelArticulo2 when a key didn't resolve.
        If txtDescripcion.Text.Trim = "ARTICULO NO LOCALIZADO" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe seleccionar un artículo?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtArticulo.Focus()
            Return False
        End If

        If txtCantidad.Text.Trim = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=La cantidad de artículos debe ser mayor a cero?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtCantidad.Focus()
            Return False
        End If

        If Val2(txtCantidad.Text) <= 0 Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=La cantidad de artículos debe ser mayor a cero?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtCantidad.Focus()
            Return False
        End If

        If txtPrecio.Text.Trim = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El precio del artículo debe ser mayor a cero?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtPrecio.Focus()
            Return False
        End If

        If Val2(txtPrecio.Text) <= 0 Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El precio del artículo debe ser mayor a cero?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtPrecio.Focus()
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Appends one line to dgvDatos using a fixed column layout. Columns 0 to 4 hold quantity,
    ''' article, description, price and tax. Columns 5 to 9 hold the source output id, additional
    ''' key, presentation count, presentation description and units per presentation. Totals are
    ''' then recomputed and the inputs cleared.
    ''' </summary>
    Sub AgregaPartida(ByVal dCantidad As String, ByVal strArticulo As String, ByVal strDescripcion As String, ByVal dPrecio As String, ByVal dImpuesto As String, ByVal iIdSalida As String, ByVal strClaveAdd As String, ByVal dPrCantidad As String, ByVal strPrDescrip As String, ByVal prC As Decimal)
        dgvDatos.Rows.Add(1)

        dgvDatos.Item(0, dgvDatos.RowCount - 1).Value = dCantidad
        dgvDatos.Item(1, dgvDatos.RowCount - 1).Value = strArticulo
        dgvDatos.Item(2, dgvDatos.RowCount - 1).Value = strDescripcion
        ' Price and tax are normalised with Val2 and shown with strFormatoDecimal, so the grid
        ' holds formatted text, not raw input.
        dgvDatos.Item(3, dgvDatos.RowCount - 1).Value = Format(Val2(dPrecio), strFormatoDecimal)
        dgvDatos.Item(4, dgvDatos.RowCount - 1).Value = Format(Val2(dImpuesto), strFormatoDecimal)
        dgvDatos.Item(5, dgvDatos.RowCount - 1).Value = iIdSalida
        dgvDatos.Item(6, dgvDatos.RowCount - 1).Value = strClaveAdd
        dgvDatos.Item(7, dgvDatos.RowCount - 1).Value = dPrCantidad
        dgvDatos.Item(8, dgvDatos.RowCount - 1).Value = strPrDescrip

        dgvDatos.Item(9, dgvDatos.RowCount - 1).Value = prC

        ObtieneTotales()
        LimpiaCaptura()
    End Sub
    ''' <summary>
    ''' Resets every line-entry field and returns focus to the article box, ready for the next line.
    ''' </summary>
    Sub LimpiaCaptura()
        txtArticulo.Text = ""
        txtDescripcion.Text = ""
        txtCantidad.Text = ""
        txtPrecio.Text = ""
        txtImpPartida.Text = ""
        ' prCant2 goes back to 1 before txtCant2 is cleared. Clearing txtCant2 fires TextChanged,
        ' which rewrites txtCantidad from prCant2, so the recalculation uses the neutral factor
        ' instead of the previous presentation's units.
        prCant2 = 1
        txtPresentacion.Text = ""
        txtPRDescrip.Text = ""
        txtCant2.Text = ""

        txtArticulo.Focus()
    End Sub


End Class
