' Drives an ordering screen by filling fixed banks of buttons (classifications,
' subclassifications, products and the current table's ordered dishes) from DataTables, and shows
' the table's bill total. Shared offsets var, varSub, varProd and varPlati hold each bank's scroll
' position. barraClasificacion changes one offset per navigation button and then redraws that
' bank. Each redraw maps button i to row i minus the offset and hides any button without a row.
' llenaCuenta loads dtPlatillos and sets varPlati to 1, which llenaBotones needs before it can
' show dishes.
Partial Public Class MainClass
    Inherits Form

    ''' <summary>
    ''' Collects the bill for table Mesa, together with the table joined to it if there is one. If
    ''' there is no total, it disables the confirm, print and close buttons and returns before any
    ''' dish rows are loaded. Otherwise it formats the total, loads the dish rows together with
    ''' their menu descriptions, fills the diner count and draws the dish buttons.
    ''' </summary>
    Public Sub llenaCuenta()
        Dim dt2, dt3 As DataTable


        Try
            dt3 = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Mesa & "'")

            dt2 = sql.SQLTable("SELECT SUM(precio) As Precio FROM r_comandas WHERE mesa = '" & Mesa & "'")
            ' A non-empty unionmesa means this table is joined to another one, so the sum is
            ' queried again with both table numbers.
            If cNull(CStr(dt3.Rows(0).Item("unionmesa"))) <> "" Then
                dt2 = sql.SQLTable("SELECT SUM(precio) As Precio FROM r_comandas WHERE mesa = '" & Mesa & "' OR mesa = '" & dt3.Rows(0).Item("unionmesa") & "'")
            End If

            ' SUM returns NULL when no order rows match, so a NULL total means there is nothing to
            ' bill.
            If IsDBNull(dt2.Rows(0).Item("Precio")) = True Or dt2.Rows.Count = 0 Then

                btnConfirmar.Enabled = False
                btnImprimir.Enabled = False
                btnCerrar.Enabled = False
                Exit Sub
            Else
                btnConfirmar.Enabled = True
                btnImprimir.Enabled = True
                btnCerrar.Enabled = True
            End If
            ' Starts dish paging at the top: with varPlati = 1, button 1 shows row 0.
            varPlati = 1
            txtImporte.Text = Format(dt2.Rows(0).Item("Precio"), "$ ##,##0.00")
            dtPlatillos = sql.SQLTable("SELECT r_comandas.*, r_menu.descripcion1 FROM r_comandas INNER JOIN r_menu ON r_comandas.articulo = r_menu.articulo WHERE mesa = '" & Mesa & "'")
            If cNull(CStr(dt3.Rows(0).Item("unionmesa"))) <> "" Then
                dtPlatillos = sql.SQLTable("SELECT r_comandas.*, r_menu.descripcion1 FROM r_comandas INNER JOIN r_menu ON r_comandas.articulo = r_menu.articulo WHERE mesa = '" & Mesa & "' OR mesa = '" & dt3.Rows(0).Item("unionmesa") & "'")
            End If

            ' Sorting comensal in descending order puts the largest value in row 0, and that value
            ' becomes the diner count. The count stays 0 when there are no rows.
            Dim dts As DataTable = sql.SQLTable("SELECT comensal FROM r_comandas ORDER BY comensal DESC")
            txtComensales.Text = 0
            If dts.Rows.Count > 0 Then
                txtComensales.Text = Trim(dts.Rows(0).Item("comensal"))
            End If
            llenaBotones()
        Catch ex As Exception
            logErrorFile("Error: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a navigation button name to a change in one offset and then redraws that bank.
    ''' Classification, subclassification and dish lists move by 1, and products move by 12, one
    ''' full grid. Unknown names do nothing. Offsets have no bounds here; the redraw methods hide
    ''' buttons whose row falls outside the table. dtClasificacion is loaded only once, on the first
    ''' call.
    ''' </summary>
    Public Sub barraClasificacion(strBoton As String)
        If dtClasificacion Is Nothing Then
            dtClasificacion = sql.SQLTable("SELECT * FROM r_clasificacion WHERE incluirencarta = 1 ORDER BY clasificacion ")
        End If
        If strBoton = "btnClasificacionStart" Then
            var = 1
            llenaClasificacion()
        ElseIf strBoton = "btnClasificacionUp" Then
            var += 1
            llenaClasificacion()
        ElseIf strBoton = "btnClasificacionDown" Then
            var -= 1
            llenaClasificacion()
        ElseIf strBoton = "btnSubStart" Then
            varSub = 1
            ' Passing 0 as the color keeps the buttons' current back colors.
            llenaSubClasificacion(0)
        ElseIf strBoton = "btnSubIzquierda" Then
            varSub += 1
            llenaSubClasificacion(0)
        ElseIf strBoton = "btnSubDerecha" Then
            varSub -= 1
            llenaSubClasificacion(0)
        ElseIf strBoton = "btnGridUp" Then
            ' Button i shows row i - varProd. Going from varProd 1 to 13 turns button 1's row 0
            ' into -12, which hides it. Going down to -11 makes button 1 show row 12, the next
            ' page.
            varProd += 12
            llenaProductos(0)
        ElseIf strBoton = "btnGridDown" Then
            varProd -= 12
            llenaProductos(0)
        ElseIf strBoton = "btnArriba" Then
            varPlati += 1
            llenaBotones()
        ElseIf strBoton = "btnAbajo" Then
            varPlati -= 1
            llenaBotones()
        Else
        End If

    End Sub

    ''' <summary>
    ''' Draws up to seven dish buttons from dtPlatillos. Button i shows row i - varPlati and is
    ''' hidden when that row does not exist. Back colors alternate between nColor1 and nColor2
    ''' through nCambio. nCambio is not reset here, so each call continues the alternation from
    ''' wherever the last call left off.
    ''' </summary>
    Public Sub llenaBotones()
        Dim n As Integer
        Dim i As Integer


        Try

            If dtPlatillos Is Nothing Then
                Exit Sub
            End If
            n = 0
            For i = 1 To 7

                Me.Controls("btnPlatillo" & i).ForeColor = Color.FromArgb(251, 251, 251)

                n = i - varPlati
                If n < dtPlatillos.Rows.Count And n >= 0 Then
                    If nCambio = 0 Then
                        Me.Controls("btnPlatillo" & i).BackColor = nColor1
                        nCambio = 1
                    Else
                        Me.Controls("btnPlatillo" & i).BackColor = nColor2
                        nCambio = 0
                    End If
                    ' Button text is id, articulo, comensal, descripcion1 and the formatted price,
                    ' separated by commas.
                    Me.Controls("btnPlatillo" & i).Text = dtPlatillos.Rows(i - varPlati).Item("id") _
                    & ", " & dtPlatillos.Rows(i - varPlati).Item("articulo").Trim() & ", " & dtPlatillos.Rows(i - varPlati).Item("comensal") _
                    & ", " & dtPlatillos.Rows(i - varPlati).Item("descripcion1").Trim() & ", " & Format(dtPlatillos.Rows(i - varPlati).Item("precio"), "$##,##0.00")
                    Me.Controls("btnPlatillo" & i).Visible = True
                Else
                    Me.Controls("btnPlatillo" & i).Visible = False
                End If
            Next
        Catch ex As Exception
            logErrorFile("Error en llenaBotones: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Draws up to twelve product buttons from dtProductos, using the same row = i - varProd
    ''' mapping. An intColor of 0 leaves back colors unchanged; any other value is read as a packed
    ''' ARGB integer. All buttons are hidden first, so buttons without rows stay hidden.
    ''' </summary>
    Public Sub llenaProductos(intColor As Object)

        Dim varProducto As Integer
        Dim varRow As Integer
        Dim varColor As Color
        Dim i As Integer


        Try

            If dtProductos Is Nothing Then
                Exit Sub
            End If
            For i = 1 To 12
                Me.Controls("btnProducto" & i).Visible = False
            Next
            varColor = Color.FromArgb(intColor)


            varRow = 0
            varProducto = 0

            For i = 1 To 12

                varRow = i - varProd

                If intColor <> 0 Then
                    Me.Controls("btnProducto" & i).BackColor = varColor
                End If

                If varRow < dtProductos.Rows.Count And varRow >= 0 Then
                    varProducto = dtProductos.Rows(i - varProd).Item("id")
                    Me.Controls("btnProducto" & i).Visible = True
                    ' The id is formatted with fmt and followed by a colon and the description.
                    Me.Controls("btnProducto" & i).Text = varProducto.ToString(fmt) & ":" & dtProductos.Rows(i - varProd).Item("descripcion1")
                Else
                    Me.Controls("btnProducto" & i).Visible = False
                End If
            Next

        Catch ex As Exception
            logErrorFile("Error en llenaProductos: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Draws up to four subclassification buttons, where button i shows row i - varSub. The
    ''' intColor rule is the same as in llenaProductos.
    ''' </summary>
    Public Sub llenaSubClasificacion(intColor As Object)

        Dim varRow As Integer
        Dim varColor As Color
        Dim i As Integer


        Try

            If dtSubClasificacion Is Nothing Then
                Exit Sub
            End If

            varColor = Color.FromArgb(intColor)

            For i = 1 To 4
                varRow = i - varSub
                If intColor <> 0 Then
                    Me.Controls("btnSub" & i).BackColor = varColor
                End If
                If varRow < dtSubClasificacion.Rows.Count And varRow >= 0 Then
                    If dtSubClasificacion.Rows.Count <> 0 Then
                        Me.Controls("btnSub" & i).Visible = True
                        Me.Controls("btnSub" & i).Text = dtSubClasificacion.Rows(i - varSub).Item("subclasificacion")
                    End If
                Else
                    Me.Controls("btnSub" & i).Visible = False
                End If

            Next

        Catch ex As Exception
            logErrorFile("Error en llenaProductos: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Draws up to four classification buttons, where button i shows row i - var, and returns early
    ''' when the table is empty. Each position has its own fixed color, so the color belongs to the
    ''' slot and not to the classification. The method reads dtClasificacion without a Nothing
    ''' check, so it relies on barraClasificacion having loaded it.
    ''' </summary>
    Public Sub llenaClasificacion()
        Dim n As Integer
        Dim i As Integer

        If dtClasificacion.Rows.Count = 0 Then
            Exit Sub
        End If
        n = 0
        For i = 1 To 4
            n = i - var
            If n < dtClasificacion.Rows.Count And n >= 0 Then
                If i = 1 Then
                    Me.Controls("btnClasificacion" & i).BackColor = Color.FromArgb(255, 118, 117)
                ElseIf i = 2 Then
                    Me.Controls("btnClasificacion" & i).BackColor = Color.FromArgb(220, 118, 51)
                ElseIf i = 3 Then
                    Me.Controls("btnClasificacion" & i).BackColor = Color.FromArgb(93, 173, 226)
                ElseIf i = 4 Then
                    Me.Controls("btnClasificacion" & i).BackColor = Color.FromArgb(141, 110, 99)
                End If

                If dtClasificacion.Rows.Count <> 0 Then
                    Me.Controls("btnClasificacion" & i).Visible = True
                    Me.Controls("btnClasificacion" & i).Text = dtClasificacion.Rows(i - var).Item("clasificacion")
                End If
            Else
                Me.Controls("btnClasificacion" & i).Visible = False
            End If

        Next
    End Sub

    ''' <summary>
    ''' Sets fixed colors on the main form and its toolbar: dark text on the lighter buttons and
    ''' near-white text on the two dark join and separate buttons.
    ''' </summary>
    Public Sub Desing()
        Me.BackColor = Color.FromArgb(255, 255, 255)
        btnSalir.BackColor = Color.FromArgb(205, 97, 85)
        btnImpresora.BackColor = Color.FromArgb(109, 122, 138)
        btnBorrarComensal.BackColor = Color.FromArgb(204, 142, 53)
        btnAgregar.BackColor = Color.FromArgb(0, 177, 105)
        btnUnir.BackColor = Color.FromArgb(44, 58, 71)
        btnSepararMesa.BackColor = Color.FromArgb(44, 58, 71)

        btnSalir.ForeColor = Color.FromArgb(0, 0, 0)
        btnImpresora.ForeColor = Color.FromArgb(0, 0, 0)
        btnBorrarComensal.ForeColor = Color.FromArgb(0, 0, 0)
        btnAgregar.ForeColor = Color.FromArgb(0, 0, 0)
        btnUnir.ForeColor = Color.FromArgb(251, 251, 251)
        btnSepararMesa.ForeColor = Color.FromArgb(251, 251, 251)

    End Sub

    ''' <summary>
    ''' Turns a date into a quoted eight-digit year-month-day literal for embedding in SQL, with
    ''' zero-padded month and day.
    ''' </summary>
    Private Function FechaSQL(ByVal dato As Date) As String


        FechaSQL = "'" + dato.ToString("yyyyMMdd") + "'"

    End Function


End Class
