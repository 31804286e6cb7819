' Runs the screen for one restaurant table, with shared state in public fields and every button
' click routed through one handler. Main builds the controls and shows the form modally, so the
' caller waits until a handler closes it. Boton_Click picks an action from the sender's Name: it
' changes the table's state, joins or splits tables, adds or edits order lines, prints the bill,
' or moves through the category and product button bars. Most actions first check r_comandas for
' the current Mesa, then write to r_mesas, r_comandas or r_cuentasPorComensal, or hand off to
' named scripts through EjecutaNetScript.
Imports SQLCloudV24

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    Public ConnectionString As String = ""
    ''' <summary>
    ''' The four helper objects are created with the form, and every handler below shares them.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools
    Public sq As New SQLCloudV24.SQLCloud
    Public gf As New SQLCloudV24.GlobalFunctions
    Public tools As New SQLCloudV24.SQLCloudTools
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public ReturnValue As String = ""
    Public MyParameters As String = ""


    Public dtMesas As DataTable
    Public dtClasificacion As DataTable
    Public dtSubClasificacion As DataTable
    Public dtProductos As DataTable
    Public dtPlatillos As DataTable
    Public Mesero As String = ""
    Public bActiva As Integer = 0
    ''' <summary>
    ''' The table number used in every query below; it is put into the SQL text as a quoted literal,
    ''' as in mesa = '12'.
    ''' </summary>
    Public Mesa As Integer = 0
    Public nColor1 As Color
    Public nColor2 As Color
    Public nCambio As Integer = 0
    Public var As Integer = 0
    Public varSub As Integer = 0
    Public varProd As Integer = 0
    Public varPlati As Integer = 0
    Public idPlatilloEnComandaSend As Integer = 0
    ''' <summary>
    ''' A .NET custom numeric format: six zero-padded integer digits and at most two decimals, so
    ''' 12.5 formats as "000012.5" and 7 as "000007".
    ''' </summary>
    Public fmt As String = "000000.##"
    Public sEmpresa As String
    Public sImprimir As String
    Public nVenta As Integer = 0
    ''' <summary>
    ''' Filled from the RES_SELECTDESC script reply just before imprimeCuenta(0) runs on the
    ''' single-bill print path.
    ''' </summary>
    Public selected As Double = 0.0
    Public scriptsConnectionString As String

    Private components As System.ComponentModel.IContainer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnLista As System.Windows.Forms.Button
    Friend WithEvents btnSucia As System.Windows.Forms.Button
    Friend WithEvents btnEnUso As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtComensales As System.Windows.Forms.TextBox
    Friend WithEvents txtMesero As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents lblMesa As Label
    Friend WithEvents txtUnido As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents btnUnir As Button
    Friend WithEvents btnSepararMesa As Button
    Friend WithEvents txtImpresora As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents btnPlatillo1 As Button
    Friend WithEvents btnPlatillo2 As Button
    Friend WithEvents btnPlatillo3 As Button
    Friend WithEvents btnPlatillo4 As Button
    Friend WithEvents btnPlatillo5 As Button
    Friend WithEvents btnPlatillo6 As Button
    Friend WithEvents btnAbajo As Button
    Friend WithEvents btnConfirmar As Button
    Friend WithEvents btnImprimir As Button
    Friend WithEvents btnCerrar As Button
    Friend WithEvents btnPlatillo7 As Button
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtImporte As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents txtPropina1 As TextBox
    Friend WithEvents txtPropina2 As TextBox
    Friend WithEvents btnImpresora As Button
    Friend WithEvents btnSalir As Button
    Friend WithEvents btnAgregar As Button
    Friend WithEvents btnBorrarComensal As Button
    Friend WithEvents btnComensal0 As Button
    Friend WithEvents btnComensal5 As Button
    Friend WithEvents btnComensal1 As Button
    Friend WithEvents btnComensal6 As Button
    Friend WithEvents btnComensal2 As Button
    Friend WithEvents btnComensal3 As Button
    Friend WithEvents btnComensal4 As Button
    Friend WithEvents btnComensal7 As Button
    Friend WithEvents btnComensal8 As Button
    Friend WithEvents btnComensal9 As Button
    Friend WithEvents ttxComensal As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents txtPlatilloSeleccionado As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents btnArriba As Button
    Friend WithEvents btnClasificacion4 As Button
    Friend WithEvents btnClasificacion3 As Button
    Friend WithEvents btnClasificacion2 As Button
    Friend WithEvents btnClasificacion1 As Button
    Friend WithEvents btnClasificacionUp As Button
    Friend WithEvents btnClasificacionDown As Button
    Friend WithEvents btnGridUp As Button
    Friend WithEvents btnGridDown As Button
    Friend WithEvents btnSubIzquierda As Button
    Friend WithEvents btnSub1 As Button
    Friend WithEvents btnSub2 As Button
    Friend WithEvents btnSub3 As Button
    Friend WithEvents btnSub4 As Button
    Friend WithEvents btnSubDerecha As Button
    Friend WithEvents txtClasificacion As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents txtSubClasificacion As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents btnProducto1 As Button
    Friend WithEvents btnProducto4 As Button
    Friend WithEvents btnProducto7 As Button
    Friend WithEvents btnProducto10 As Button
    Friend WithEvents btnProducto11 As Button
    Friend WithEvents btnProducto8 As Button
    Friend WithEvents btnProducto5 As Button
    Friend WithEvents btnProducto2 As Button
    Friend WithEvents btnProducto12 As Button
    Friend WithEvents btnProducto9 As Button
    Friend WithEvents btnProducto6 As Button
    Friend WithEvents btnProducto3 As Button

    Public Sub Main()
        InitializeComponent()
        ' ShowDialog blocks until a handler calls Me.Close, so Main returns only after the table's
        ' action is finished.
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Sender is converted to Button implicitly, so this handler expects only Button senders.
    ''' </summary>
    Public Sub Boton_Click(sender As System.Object, e As System.EventArgs)
        Dim Boton As Button = sender

        Select Case Boton.Name
            Case "btnLista"
                ' Any r_comandas row for this table, confirmed or not, blocks setting it back to
                ' LISTA.
                Dim dtx As DataTable = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'")
                If dtx.Rows.Count <> 0 Then
                    MyMessage("No se puede desactivar una mesa cuando esta en uso")
                    Exit Sub
                Else
                    cambiaEstado("LISTA")
                    sql.Reset()
                    ' Runs only after cambiaEstado("LISTA"), and clears the waiter and the active
                    ' flag for this table.
                    sql.SQLExec("UPDATE r_mesas SET mesero = '', activa = 0 WHERE mesa = '" & Mesa & "'")
                    dtx = Nothing
                    Me.Close()
                End If

            Case "btnEnUso"
                cambiaEstado("EN USO")
                Me.Close()

            Case "btnSucia"
                Dim dtx As DataTable = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'")
                If dtx.Rows.Count <> 0 Then
                    MyMessage("La mesa esta en uso")
                    Exit Sub
                Else
                    cambiaEstado("SUCIA")
                    dtx = Nothing
                    Me.Close()
                End If

            Case "btnBorrarComensal"
                ttxComensal.Text = ""

            Case "btnCerrar"
                ' Closing the account needs every order line to be confirmed; one row with
                ' confirmado = 0 stops it.
                Dim dtx As DataTable = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "' AND confirmado = 0")
                If dtx.Rows.Count > 0 Then
                    MyMessage("Existencia de órdenes sin confirmar. Revise la comandera")
                    Exit Sub
                End If
                dtx.Dispose()
                cierraCuenta()


            Case "btnSalir"
                salvaCambios()

            Case "btnAgregar"

                ' Both checks must pass before nuevoPlatillo is called; the diner number is then
                ' cleared for the next entry.
                If txtPlatilloSeleccionado.Text = "" Then
                    MyMessage("Necesita seleccionar el platillo antes")
                    Exit Sub
                End If
                If ttxComensal.Text = "" Then
                    MyMessage("Necesita indicar el numero de comensales")
                    Exit Sub
                End If
                nuevoPlatillo(txtPlatilloSeleccionado.Text, ttxComensal.Text)
                ttxComensal.Text = ""

            Case "btnImpresora"
                ' The script's return value goes straight into the printer box, so an empty reply
                ' clears it.
                txtImpresora.Text = EjecutaNetScript("RES_IMPRESORAS", "", Uid, Estacion, True, "", Nothing)

            Case "btnUnir"
                ' The join goes ahead only when gf.Val2 gives a non-zero result for the trimmed
                ' partner-table text.
                If gf.Val2(txtUnido.Text.Trim) = 0 Then
                    MyMessage("Es necesario que indique la mesa a la que se desea unir")
                    Exit Sub
                Else
                    cambiaEstado("EN USO")
                End If

            Case "btnSepararMesa"
                ' Tables can be split only while the current table has no r_comandas rows.
                Dim dt As DataTable = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'")
                If dt.Rows.Count > 0 Then
                    MyMessage("Las mesas no pueden ser separadas mientras estén asociadas con platillos")
                    dt.Dispose()
                    Exit Sub
                Else
                    sql.SQLExec("UPDATE r_mesas SET unionmesa = '' WHERE mesa = '" & Mesa & "'")
                    ' txtUnido still holds the partner number here and in the next UPDATE, so it
                    ' must be emptied only after both have used it.
                    cambiaEstadoMesasUnidas("LISTA", txtUnido.Text)
                    sql.Reset()
                    sql.SQLExec("UPDATE r_mesas SET unionmesa = '' WHERE mesa ='" & gf.Val2(txtUnido.Text) & "'")
                    txtUnido.Text = ""
                    MyMessage("Mesas separadas")
                    dt.Dispose()
                End If

            Case "btnImprimir"
                Dim dtx As DataTable
                ' Rows(0) below assumes this table has a row in r_mesas.
                Dim dtUnionMesa As DataTable = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Mesa & "'")
                dtx = sql.SQLTable("SELECT COUNT(comensal) AS 'cuantos' FROM r_cuentasPorComensal WHERE mesa = '" & Mesa & "'")
                If cNull(dtUnionMesa.Rows(0)("unionmesa")) <> "" Then
                    ' When the table is joined, this count replaces the first one and covers both
                    ' tables' per-diner accounts.
                    dtx = sql.SQLTable("SELECT COUNT(comensal) AS 'cuantos' FROM r_cuentasPorComensal WHERE (mesa = '" & Mesa & "' OR mesa = '" & dtUnionMesa.Rows(0)("unionmesa") & "')")
                End If
                If gf.Val2(dtx.Rows(0)("cuantos")) > 0 Then
                    ' Only a reply of exactly "Si" continues; any other reply ends the print
                    ' action. The delete removes only rows for the current Mesa.
                    If EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=Se eliminarán las cuentas impresas anteriormente" & vbCrLf & "Desea continuar", Nothing) = "Si" Then
                        sql.SQLExec("DELETE FROM r_cuentasPorComensal WHERE mesa = '" & Mesa & "'")
                    Else
                        Exit Sub
                    End If
                End If


                ' "Si" prints per diner and then calls RES_SELECCTARESTAURANT with the table, the
                ' two tips and the waiter as ?key=value pairs; any other reply prints one bill.
                If EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=Desea imprimir por comensal?", Nothing) = "Si" Then
                    imprimePorComensal()
                    EjecutaNetScript("RES_SELECCTARESTAURANT", "", Uid, Estacion, True, "?Mesa=" & Mesa & "?txtPropina1=" & txtPropina1.Text & "?txtPropina2=" & txtPropina2.Text & "?txtMesero=" & txtMesero.Text, Nothing)
                Else
                    Dim selectedDesc As String = ""
                    selectedDesc = EjecutaNetScript("RES_SELECTDESC", "", Uid, Estacion, True, "", Nothing)
                    selected = gf.Val2(selectedDesc)
                    imprimeCuenta(0)
                End If

            Case "btnConfirmar"
                confirmaOperacion()

            ' Each scrolling button passes its own name, so barraClasificacion decides the
            ' direction from that name.
            Case "btnClasificacionUp"
                barraClasificacion(Boton.Name.Trim)

            Case "btnClasificacionDown"
                barraClasificacion(Boton.Name.Trim)

            Case "btnSubIzquierda"
                barraClasificacion(Boton.Name.Trim)

            Case "btnSubDerecha"
                barraClasificacion(Boton.Name.Trim)

            Case "btnGridUp"
                barraClasificacion(Boton.Name.Trim)

            Case "btnGridDown"
                barraClasificacion(Boton.Name.Trim)

            Case "btnArriba"
                barraClasificacion(Boton.Name.Trim)

            Case "btnAbajo"
                barraClasificacion(Boton.Name.Trim)
            ' The fixed cases above are matched first, so btnClasificacionUp/Down and
            ' btnSubIzquierda/Derecha never get here even though they share these prefixes.
            Case Else
                If Boton.Name.StartsWith("btnClasificacion") Then
                    ' The button's caption and its color as an ARGB integer tell lenarDatos which
                    ' category, subcategory or product was chosen.
                    lenarDatos(Boton.Text.Trim, "Clasi", Boton.BackColor.ToArgb)
                End If
                If Boton.Name.StartsWith("btnSub") Then
                    lenarDatos(Boton.Text.Trim, "Sub", Boton.BackColor.ToArgb)
                End If
                If Boton.Name.StartsWith("btnProducto") Then
                    lenarDatos(Boton.Text.Trim, "Prod", Boton.BackColor.ToArgb)
                End If
                If Boton.Name.StartsWith("btnComensal") Then
                    ' Digit buttons add their caption to the end, so pressing 1 and then 2 gives
                    ' "12"; btnBorrarComensal empties it.
                    ttxComensal.Text = ttxComensal.Text & Boton.Text
                End If
                If Boton.Name.StartsWith("btnPlatillo") Then
                    ' An order-line button caption must start with the id and a comma; a caption
                    ' with no comma does nothing.
                    Dim ind As Integer = Boton.Text.IndexOf(","c)
                    If ind = -1 Then Exit Sub
                    Console.WriteLine(ind)
                    Dim rIDPlatillox As String = Boton.Text.Substring(0, ind)
                    Console.WriteLine(rIDPlatillox)
                    Dim idPlatilloNum As Integer
                    ' The prefix must parse as an integer; re-formatting it turns " 007" into "7"
                    ' before it goes into the SQL.
                    If Not Integer.TryParse(rIDPlatillox.Trim, idPlatilloNum) Then Exit Sub
                    rIDPlatillox = idPlatilloNum.ToString
                    ' Only lines that are unconfirmed both here and at the kitchen device
                    ' (confComandera = 0) can be changed or deleted.
                    Dim dtx As DataTable = sql.SQLTable("SELECT id FROM r_comandas WHERE confirmado = 0 AND confComandera = 0  AND id = '" & rIDPlatillox & "'")
                    If dtx.Rows.Count = 0 Then
                        dtx.Dispose()
                        MyMessage("La comanda ya fue confirmada, no se puede modificar")
                        Exit Sub
                    End If
                    dtx.Dispose()

                    ' The script returns the name of the option chosen; an empty string (the last
                    ' case) does nothing.
                    Dim forma As String = EjecutaNetScript("RES_ROPCIONESPLATILLO", "", Uid, Estacion, True, "?R_IDPLATILLOCOMANDA=" & rIDPlatillox, Nothing)

                    Select Case forma
                        Case "btnCambiar"
                            Dim dt As DataTable = sql.SQLTable("SELECT * FROM r_comandas WHERE id = " & rIDPlatillox)
                            If dt.Rows.Count = 0 Then
                                Exit Sub
                            End If
                            Dim dtMenu As DataTable = sql.SQLTable("SELECT * FROM r_menu WHERE articulo = '" & dt.Rows(0)("articulo") & "'")
                            If dtMenu.Rows.Count = 0 Then
                                Exit Sub
                            End If
                            ' Only an explicit "No" cancels; any other reply goes on to the
                            ' options form for the same menu item.
                            If EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=Seguro de cambiar la orden?", Nothing) = "No" Then Exit Sub
                            preparaFormaDeOpciones(dtMenu.Rows(0)("id"), rIDPlatillox)
                        Case "btnEliminar"
                            ' Confirmation is checked again because it may have changed since the
                            ' check above; Rows(0) assumes the line still exists.
                            Dim dtvalid As DataTable = sql.SQLTable("SELECT confirmado FROM r_comandas WHERE id = " & rIDPlatillox)
                            If gf.Val2(dtvalid.Rows(0)("confirmado")) = 0 Then
                                If EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=Desea eliminar la orden? " & rIDPlatillox, Nothing) = "No" Then Exit Sub
                                sql.SQLExec("UPDATE r_comandas SET eliminado = 1 WHERE id = " & rIDPlatillox)
                                ' Lookup by name needs btnPlatillo1 to btnPlatillo7 to sit
                                ' directly in the form's Controls collection, or the indexer finds
                                ' nothing.
                                For i As Integer = 1 To 7
                                    Me.Controls("btnPlatillo" & i).Visible = False
                                Next
                                ' eliminaOperacion runs while the r_comandas row still exists and
                                ' is marked eliminado = 1; diner links are deleted before the
                                ' order line, and llenaCuenta then rebuilds the list.
                                eliminaOperacion(rIDPlatillox)
                                sql.SQLExec("DELETE FROM r_seleccioncomensal WHERE id_comanda = " & rIDPlatillox)
                                sql.SQLExec("DELETE FROM r_comandas WHERE id = " & rIDPlatillox)
                                llenaCuenta()
                            Else
                                MyMessage("No se puede eliminar una comanda confirmada")
                            End If
                        Case ""
                    End Select


                End If

        End Select
    End Sub

End Class
