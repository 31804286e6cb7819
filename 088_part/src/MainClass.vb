' Runs the window for a single restaurant table, identified by Mesa. The window lets staff set the
' table's state, join or separate tables, add dishes for diners, print the bill and close the
' account. Boton_Click receives a button click and chooses what to do from the button's Name. Most
' branches read or change rows in r_comandas, r_mesas or r_cuentasPorComensal for the current
' Mesa, or hand work to named scripts through EjecutaNetScript. Sub New does nothing, so a caller
' must set the public fields and then call Main, which builds the controls and shows the form
' modally.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports SQLCloudV24.SQLServerTools
Imports SQLCloudV24.SQLCloudTools
Imports SQLCloudV24.GlobalFunctions
Imports SQLCloudV24.SQLCloud

Partial Public Class MainClass
   Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' Starts empty; none of the members below read it, because they query through the sql helper
   ''' instead.
   ''' </summary>
   Public ConnectionString As String = ""
   Public scriptsConnectionString As String
   ''' <summary>
   ''' Helper objects are created with the form and shared by every handler; sql runs every query
   ''' and statement below.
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

   ''' <summary>
   ''' Tables loaded elsewhere for the table, category, subcategory, product and dish listings.
   ''' </summary>
   Public dtMesas, dtClasificacion, dtSubClasificacion, dtProductos, dtPlatillos As DataTable
   Public Mesero As String = ""
   Public bActiva As Integer = 0
   ''' <summary>
   ''' Table number that scopes nearly every query here; it is written into the SQL text as a quoted
   ''' string, for example mesa = '5'.
   ''' </summary>
   Public Mesa As Integer = 0
   Public nColor1, nColor2 As System.Drawing.Color
   Public nCambio As Integer = 0
   Public var As Integer = 0
   Public varSub As Integer = 0
   Public varProd As Integer = 0
   Public varPlati As Integer = 0
   ''' <summary>
   ''' Holds the dish id taken from the clicked dish button's text; it is used unquoted in the
   ''' r_comandas id filters.
   ''' </summary>
   Public idPlatilloEnComandaSend As Integer = 0
   ''' <summary>
   ''' Custom numeric format with six forced digits before the point and up to two optional
   ''' decimals, so 12.5 formats as 000012.5.
   ''' </summary>
   Public fmt As String = "000000.##"
   Public sEmpresa, sImprimir As String
   Public nVenta As Integer = 0
   ''' <summary>
   ''' Receives the string returned by the SELECDESC script, converted to an integer when it is
   ''' stored.
   ''' </summary>
   Private selected As Integer = 0

   Private components As System.ComponentModel.IContainer

   Friend WithEvents Label1 As System.Windows.Forms.Label
   Friend WithEvents btnLista As System.Windows.Forms.Button
   Friend WithEvents btnSucia As System.Windows.Forms.Button
   Friend WithEvents btnEnUso As System.Windows.Forms.Button
   Friend WithEvents Label2 As System.Windows.Forms.Label
   Friend WithEvents txtComensales As System.Windows.Forms.TextBox
   Friend WithEvents txtMesero As System.Windows.Forms.TextBox
   Friend WithEvents Label3 As System.Windows.Forms.Label
   Friend WithEvents lblMesa As System.Windows.Forms.Label
   Friend WithEvents txtUnido As System.Windows.Forms.TextBox
   Friend WithEvents Label5 As System.Windows.Forms.Label
   Friend WithEvents btnUnir As System.Windows.Forms.Button
   Friend WithEvents btnSepararMesa As System.Windows.Forms.Button
   Friend WithEvents txtImpresora As System.Windows.Forms.TextBox
   Friend WithEvents Label6 As System.Windows.Forms.Label
   Friend WithEvents btnPlatillo1 As System.Windows.Forms.Button
   Friend WithEvents btnPlatillo2 As System.Windows.Forms.Button
   Friend WithEvents btnPlatillo3 As System.Windows.Forms.Button
   Friend WithEvents btnPlatillo4 As System.Windows.Forms.Button
   Friend WithEvents btnPlatillo5 As System.Windows.Forms.Button
   Friend WithEvents btnPlatillo6 As System.Windows.Forms.Button
   Friend WithEvents btnAbajo As System.Windows.Forms.Button
   Friend WithEvents btnConfirmar As System.Windows.Forms.Button
   Friend WithEvents btnImprimir As System.Windows.Forms.Button
   Friend WithEvents btnCerrar As System.Windows.Forms.Button
   Friend WithEvents btnPlatillo7 As System.Windows.Forms.Button
   Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
   Friend WithEvents Label7 As System.Windows.Forms.Label
   Friend WithEvents txtImporte As System.Windows.Forms.TextBox
   Friend WithEvents Label8 As System.Windows.Forms.Label
   Friend WithEvents Label9 As System.Windows.Forms.Label
   Friend WithEvents txtPropina1 As System.Windows.Forms.TextBox
   Friend WithEvents txtPropina2 As System.Windows.Forms.TextBox
   Friend WithEvents btnImpresora As System.Windows.Forms.Button
   Friend WithEvents btnSalir As System.Windows.Forms.Button
   Friend WithEvents btnAgregar As System.Windows.Forms.Button
   Friend WithEvents btnBorrarComensal As System.Windows.Forms.Button
   Friend WithEvents btnComensal0 As System.Windows.Forms.Button
   Friend WithEvents btnComensal5 As System.Windows.Forms.Button
   Friend WithEvents btnComensal1 As System.Windows.Forms.Button
   Friend WithEvents btnComensal6 As System.Windows.Forms.Button
   Friend WithEvents btnComensal2 As System.Windows.Forms.Button
   Friend WithEvents btnComensal3 As System.Windows.Forms.Button
   Friend WithEvents btnComensal4 As System.Windows.Forms.Button
   Friend WithEvents btnComensal7 As System.Windows.Forms.Button
   Friend WithEvents btnComensal8 As System.Windows.Forms.Button
   Friend WithEvents btnComensal9 As System.Windows.Forms.Button
   Friend WithEvents ttxComensal As System.Windows.Forms.TextBox
   Friend WithEvents Label10 As System.Windows.Forms.Label
   Friend WithEvents txtPlatilloSeleccionado As System.Windows.Forms.TextBox
   Friend WithEvents Label11 As System.Windows.Forms.Label
   Friend WithEvents btnArriba As System.Windows.Forms.Button
   Friend WithEvents btnClasificacion4 As System.Windows.Forms.Button
   Friend WithEvents btnClasificacion3 As System.Windows.Forms.Button
   Friend WithEvents btnClasificacion2 As System.Windows.Forms.Button
   Friend WithEvents btnClasificacion1 As System.Windows.Forms.Button
   Friend WithEvents btnClasificacionUp As System.Windows.Forms.Button
   Friend WithEvents btnClasificacionDown As System.Windows.Forms.Button
   Friend WithEvents btnGridUp As System.Windows.Forms.Button
   Friend WithEvents btnGridDown As System.Windows.Forms.Button
   Friend WithEvents btnSubIzquierda As System.Windows.Forms.Button
   Friend WithEvents btnSub1 As System.Windows.Forms.Button
   Friend WithEvents btnSub2 As System.Windows.Forms.Button
   Friend WithEvents btnSub3 As System.Windows.Forms.Button
   Friend WithEvents btnSub4 As System.Windows.Forms.Button
   Friend WithEvents btnSubDerecha As System.Windows.Forms.Button
   Friend WithEvents txtClasificacion As System.Windows.Forms.TextBox
   Friend WithEvents Label12 As System.Windows.Forms.Label
   Friend WithEvents txtSubClasificacion As System.Windows.Forms.TextBox
   Friend WithEvents Label13 As System.Windows.Forms.Label
   Friend WithEvents btnProducto1 As System.Windows.Forms.Button
   Friend WithEvents btnProducto4 As System.Windows.Forms.Button
   Friend WithEvents btnProducto7 As System.Windows.Forms.Button
   Friend WithEvents btnProducto10 As System.Windows.Forms.Button
   Friend WithEvents btnProducto11 As System.Windows.Forms.Button
   Friend WithEvents btnProducto8 As System.Windows.Forms.Button
   Friend WithEvents btnProducto5 As System.Windows.Forms.Button
   Friend WithEvents btnProducto2 As System.Windows.Forms.Button
   Friend WithEvents btnProducto12 As System.Windows.Forms.Button
   Friend WithEvents btnProducto9 As System.Windows.Forms.Button
   Friend WithEvents btnProducto6 As System.Windows.Forms.Button
   Friend WithEvents btnProducto3 As System.Windows.Forms.Button

   ''' <summary>
   ''' Builds no controls; they exist only after Main calls InitializeComponent.
   ''' </summary>
   Public Sub New()
   End Sub

   ''' <summary>
   ''' The controls must be built before ShowDialog; the call returns only when the form closes.
   ''' </summary>
   Public Sub Main()
      InitializeComponent()
      ShowDialog()
   End Sub

   ''' <summary>
   ''' Shared click handler that branches on the sender's Name, so renaming a button changes which
   ''' branch it takes.
   ''' </summary>
   Public Sub Boton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      ' CType throws if the sender is not a Button.
      Dim nBoton As System.Windows.Forms.Button = CType(sender, Button)

      Dim dt, dtCuenta As DataTable

      Dim x As Integer
      Select Case nBoton.Name
         Case "btnLista"
            ' A table that still has comanda rows cannot be marked ready; any row at all blocks
            ' the change.
            dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'")
            If dt.Rows.Count() <> 0 Then
               MyMessage("No se puede desactivar una mesa cuando esta en uso")
               Exit Sub
            End If
            ' The state changes first, then the waiter is cleared and activa is reset to 0, and
            ' only then does the form close.
            cambiaEstado("LISTA")
            sql.Reset()
            sql.SQLExec("UPDATE r_mesas SET mesero = '', activa = 0 WHERE mesa = '" & Mesa & "'")
            dt = Nothing
            Me.Close()
         Case "btnEnUso"
            cambiaEstado("EN USO")
            Me.Close()
         Case "btnSucia"
            ' A dirty mark is refused while comandas remain, in the same way as the ready check.
            dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'")
            If dt.Rows.Count() <> 0 Then
               MyMessage("La mesa esta en uso")
               Exit Sub
            End If
            cambiaEstado("SUCIA")
            dt = Nothing
            Me.Close()
         Case "btnBorrarComensal"
            ttxComensal.Text = ""
         Case "btnCerrar"
            cierraCuenta()
         Case "btnSalir"
            salvaCambios()
         Case "btnAgregar"
            ' The dish and the diner text must both be filled in before nuevoPlatillo runs; the
            ' diner text is then cleared for the next entry.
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
            Dim sImpresora As String

            ' Whatever text the IMPRESORAS script returns is shown as the chosen printer.
            sImpresora = EjecutaNetScript("IMPRESORAS", "", Uid, Estacion, True, "", Nothing)
            txtImpresora.Text = sImpresora
         Case "btnLista"
            dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'")
            If dt.Rows.Count() <> 0 Then
               MyMessage("No se puede desactivar una mesa cuando esta en uso")
               Exit Sub
            End If
            cambiaEstado("LISTA")
            sql.Reset()
            sql.SQLExec("UPDATE r_mesas SET mesero = '', activa = 0 WHERE mesa = '" & Mesa & "'")
            dt = Nothing
            Me.Close()
         Case "btnUnir"
            ' A blank or zero join target stops the join before the table is set in use.
            If gf.Val2(txtUnido.Text.Trim()) = 0 Then
               MyMessage("Es necesario que indique la mesa a la que se desea unir")
               Exit Sub
            End If
            cambiaEstado("EN USO")
            MyMessage("Mesas unidas")
         Case "btnSepararMesa"
            ' This table's link is cleared first, then the partner named in txtUnido is handled
            ' and unlinked; txtUnido is emptied last because the earlier steps read it.
            sql.SQLExec("UPDATE r_mesas SET unionmesa = '' WHERE mesa = '" & Mesa & "'")
            cambiaEstadoMesasUnidas("LISTA", Me.txtUnido.Text)
            sql.Reset()
            sql.SQLExec("UPDATE r_mesas SET unionmesa = '' WHERE mesa ='" & gf.Val2(Me.txtUnido.Text) & "'")
            txtUnido.Text = ""
            MyMessage("Mesas separadas")
         Case "btnImprimir"
            ' COUNT always returns one row, so Rows(0) is present; a count above zero means bills
            ' were already printed per diner.
            dt = sql.SQLTable("SELECT COUNT(comensal) AS 'cuantos' FROM r_cuentasPorComensal WHERE mesa = '" & Mesa & "'")
            If gf.Val2(dt.Rows(0)("cuantos")) > 0 Then
               ' Answering No stops the whole print; answering Yes deletes the earlier per-diner
               ' bills before reprinting.
               Dim Mes As MsgBoxResult = MessageBox.Show("Se eliminarán las cuentas impresas anteriormente" & vbCrLf & "Desea continuar", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
               If Mes = Windows.Forms.DialogResult.Yes Then
                  sql.SQLExec("DELETE FROM r_cuentasPorComensal WHERE mesa = '" & Mesa & "'")
               Else
                  Exit Sub
               End If
            End If
            Dim bo As MsgBoxResult = MessageBox.Show("Desea imprimir por comensal", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ' The per-diner path prints and then passes the table, tips and waiter to a script as
            ' ?name=value pairs; the other path stores the SELECDESC choice and then calls
            ' imprimeCuenta(0).
            If bo = Windows.Forms.DialogResult.Yes Then
               imprimePorComensal()
               EjecutaNetScript("SELECCTARESTAURANT", "", Uid, Estacion, True, "?Mesa=" & Mesa & "?txtPropina1=" & txtPropina1.Text & "?txtPropina2=" & txtPropina2.Text & "?txtMesero=" & txtMesero.Text, Nothing)
            Else
               selected = EjecutaNetScript("SELECDESC", "", Uid, Estacion, True, "", Nothing)
               imprimeCuenta(0)
            End If
         Case "btnConfirmar"
            confirmaOperacion()
         Case "btnClasificacionUp"
            ' The arrow buttons all go to barraClasificacion, which receives the button's own name
            ' as the direction.
            barraClasificacion(nBoton.Name.Trim)
         Case "btnClasificacionDown"
            barraClasificacion(nBoton.Name.Trim)
         Case "btnSubIzquierda"
            barraClasificacion(nBoton.Name.Trim)
         Case "btnSubDerecha"
            barraClasificacion(nBoton.Name.Trim)
         Case "btnGridUp"
            barraClasificacion(nBoton.Name.Trim)
         Case "btnGridDown"
            barraClasificacion(nBoton.Name.Trim)
         Case "btnArriba"
            barraClasificacion(nBoton.Name.Trim)
         Case "btnAbajo"
            barraClasificacion(nBoton.Name.Trim)
         Case Else
            ' These prefix tests also match the arrow buttons, such as btnClasificacionUp and
            ' btnSubIzquierda, but those names are caught by the cases above first, so those cases
            ' must stay ahead of Case Else.
            If nBoton.Name.StartsWith("btnClasificacion") Then lenarDatos(nBoton.Text.Trim, "Clasi", nBoton.BackColor.ToArgb)
            If nBoton.Name.StartsWith("btnSub") Then lenarDatos(nBoton.Text.Trim, "Sub", nBoton.BackColor.ToArgb)
            If nBoton.Name.StartsWith("btnProducto") Then lenarDatos(nBoton.Text.Trim, "Prod", nBoton.BackColor.ToArgb)
            ' The diner number builds up one digit per press: pressing 1 and then 2 gives "12",
            ' until btnBorrarComensal clears it.
            If nBoton.Name.StartsWith("btnComensal") Then ttxComensal.Text = ttxComensal.Text & nBoton.Text
            If nBoton.Name.StartsWith("btnPlatillo") Then

               ' A zero from clAt ends the click; otherwise Mid takes the first cual characters of
               ' the button text, and that leading part becomes the dish id.
               Dim cual = clAt(",", nBoton.Text)
               If cual = 0 Then
                  Exit Sub
               End If
               idPlatilloEnComandaSend = (gf.Val2(Mid(nBoton.Text, 1, cual)))
               Console.WriteLine(idPlatilloEnComandaSend)

               Dim ans As String
               ' The options script answers with the name of the button chosen there; any other
               ' answer does nothing.
               ans = EjecutaNetScript("R_OPCIONESPLATILLO", "", Uid, Estacion, True, "?R_IDPLATILLOCOMANDA=" & idPlatilloEnComandaSend, Nothing)
               Select Case ans
                  Case "btnCambiar"
                     ' A missing comanda ends the change silently.
                     dt = sql.SQLTable("SELECT * FROM r_comandas WHERE id = " & idPlatilloEnComandaSend)
                     If dt.Rows.Count = 0 Then
                        Exit Sub
                     End If
                     ' Single quotes in the article name are doubled before the lookup, and the
                     ' matching menu id opens the options form.
                     dtCuenta = sql.SQLTable("SELECT * FROM r_menu WHERE articulo = '" & dt.Rows(0)("articulo").ToString().Replace("'", "''") & "'")
                     If dtCuenta.Rows.Count() <> 0 Then
                        preparaFormaDeOpciones(dtCuenta.Rows(0)("id"))
                     End If
                  Case "btnEliminar"
                     'Eliminar el platillo y volver a llenar la cuenta
                     dt = sql.SQLTable("SELECT confirmado FROM r_comandas WHERE id = " & idPlatilloEnComandaSend)
                     ' Only unconfirmed comandas can be removed; confirmed ones only show a
                     ' message.
                     If gf.Val2(dt.Rows(0)("confirmado")) = 0 Then
                        Dim dia As MsgBoxResult = MessageBox.Show("Desea eliminar la orden", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If dia = Windows.Forms.DialogResult.No Then Exit Sub
                        ' The row is flagged eliminado, and the seven dish buttons are hidden
                        ' before llenaCuenta rebuilds the listing.
                        sql.SQLExec("UPDATE r_comandas SET eliminado = 1 WHERE id = " & idPlatilloEnComandaSend)
                        x = 1
                        Do While x <= 7
                           Controls("btnPlatillo" & x).Visible = False
                           x = x + 1
                        Loop
                        ' The diner-selection rows that point at the comanda are deleted before
                        ' the comanda row itself.
                        sql.SQLExec("DELETE FROM r_seleccioncomensal WHERE id_comanda = " & idPlatilloEnComandaSend)
                        sql.SQLExec("DELETE FROM r_comandas WHERE id = " & idPlatilloEnComandaSend)
                        llenaCuenta()
                     Else
                        MyMessage("No se puede eliminar una comanda confirmada")
                     End If
               End Select
            End If
      End Select
   End Sub

   ''' <summary>
   ''' Closes the table's account either as one sale or as one sale per diner, and then may print
   ''' and release the table.
   ''' </summary>
   Public Sub cierraCuenta()
      Dim dt As DataTable
      Dim cuantos, x As Integer
      Dim r As DataRow
      x = 0
      cuantos = 0
      dt = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'")
      ' With no comandas there is nothing to bill, so only VerificaSiHayCuentasPendientes runs.
      If dt.Rows.Count() = 0 Then
         VerificaSiHayCuentasPendientes()
      Else
         dt = Nothing
         Dim a As MsgBoxResult = MessageBox.Show("Desea cerrar la cuenta", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
         If a = Windows.Forms.DialogResult.No Then Exit Sub
         ' Counts distinct diners, so comandas for diners 1, 1 and 2 give cuantos = 2, which
         ' offers split billing.
         dt = sql.SQLTable("SELECT COUNT(DISTINCT comensal) AS 'cuantos' FROM r_comandas WHERE mesa = '" & Mesa & "'")
         cuantos = gf.Val2(dt.Rows(0)("cuantos"))
         dt = Nothing
         If cuantos > 1 Then
            Dim ans As MsgBoxResult = MessageBox.Show("La cuenta sera cobrada por comensal?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If ans = Windows.Forms.DialogResult.Yes Then
               dt = sql.SQLTable("SELECT DISTINCT comensal FROM r_comandas WHERE mesa = '" & Mesa & "'")
               For Each r In dt.Rows
                  ' Each diner gets its own CreaVenta call, with a filter such as " AND comensal =
                  ' 2" plus the diner total and that diner's number; with two diners it runs
                  ' twice.
                  CreaVenta(" AND comensal = " & gf.Val2(r("comensal")), cuantos, gf.Val2(r("comensal")))
               Next
               VerificaSiHayCuentasPendientes()
            Else
               ' With an empty filter and 1, 1, a single sale covers the whole table.
               CreaVenta("", 1, 1)
               cambiaEstado("LIMPIA")
               Dim Mes As MsgBoxResult = MessageBox.Show("Cuenta cerrada" & vbCrLf & "Desea cobrar en este momento la venta", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
               If Mes = Windows.Forms.DialogResult.Yes Then
                  ' If the user chooses to collect now, the bill prints and the table is released;
                  ' if not, the table stays active but the form still closes.
                  imprimeCuenta()
                  sql.SQLExec("UPDATE r_mesas SET activa = 0, mesero = '' WHERE mesa = '" & Mesa & "'")
               End If
               Me.Close()
            End If
         ElseIf cuantos = 1 Then
            ' With one diner there is no split question, and the table is closed as one sale the
            ' same way.
            CreaVenta("", 1, 1)
            cambiaEstado("LIMPIA")
            Dim Mes As MsgBoxResult = MessageBox.Show("Cuenta cerrada" & vbCrLf & "Desea cobrar en este momento la venta", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If Mes = Windows.Forms.DialogResult.Yes Then
               imprimeCuenta()
               sql.SQLExec("UPDATE r_mesas SET activa = 0, mesero = '' WHERE mesa = '" & Mesa & "'")
            End If
            Me.Close()
         End If
      End If
   End Sub

End Class
