' Runs the order screen for one restaurant table. Load reads the table number, fills the form from
' its r_mesas row, attaches Boton_Click to the buttons, sets up the navigation buttons and then
' applies the limits for the user's role. nuevoPlatillo adds dishes to r_comandas with confirmado
' = 0. confirmaOperacion groups the unconfirmed dishes by kitchen printer, builds one ticket text
' per printer and hands it to imprimeComandaEnUnTicket, which prints the ticket and marks those
' ids confirmed. All queries share the sql object and the Mesa field that Load sets.
Imports SQLCloudV24

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    Private Sub MESAS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        sql.SetConnection(ConnectionString)
        Try
            Desing()
            ' Mesa holds the numeric table value, while lblMesa keeps the text form, which the
            ' r_mesas query below filters on.
            Mesa = CInt(gf.Val2(ObtieneParametro("Mesa")))
            lblMesa.Text = gf.Val2(ObtieneParametro("Mesa"))
            Me.Text = "Operacion de mesa: " & lblMesa.Text

            ' The fields are filled only when a row exists for the table; with no row they keep
            ' whatever text they already had.
            dtMesas = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & lblMesa.Text & "'")
            If dtMesas.Rows.Count <> 0 Then
                txtComensales.Text = gf.Val2(dtMesas.Rows(0)("comensales"))
                txtMesero.Text = dtMesas.Rows(0)("mesero")
                txtPropina1.Text = dtMesas.Rows(0)("propina_porcentaje")
                txtPropina2.Text = dtMesas.Rows(0)("propina_importe")
                txtImpresora.Text = dtMesas.Rows(0)("impresora")
                txtUnido.Text = dtMesas.Rows(0)("unionmesa").Trim
            End If

            'color para todo
            nColor1 = System.Drawing.Color.FromArgb(201, 199, 254)
            nColor2 = System.Drawing.Color.FromArgb(253, 193, 247)
            btnConfirmar.BackColor = System.Drawing.Color.FromArgb(0, 184, 148)

            ' Me.Controls lists only controls placed directly on the form, so buttons inside
            ' panels or group boxes do not get Boton_Click. A button that also has a designer
            ' handler runs both handlers.
            For Each controlActual In Me.Controls
                If TypeOf controlActual Is Button Then
                    Dim nItem As Button = controlActual
                    AddHandler nItem.Click, AddressOf Boton_Click
                End If
            Next
            llenaCuenta()

            ' Each image is read from disk under AppPath. Clearing Text afterwards leaves only the
            ' icon on the button.
            btnArriba.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnup2.png")
            btnArriba.Text = ""
            btnAbajo.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btndown2.png")
            btnAbajo.Text = ""

            btnClasificacionUp.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnup2.png")
            btnClasificacionUp.Text = ""
            btnClasificacionDown.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btndown2.png")
            btnClasificacionDown.Text = ""

            btnSubIzquierda.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnleft.png")
            btnSubIzquierda.Text = ""
            btnSubDerecha.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnright.png")
            btnSubDerecha.Text = ""

            btnGridUp.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnleft.png")
            btnGridUp.Text = ""
            btnGridDown.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnright.png")
            btnGridDown.Text = ""

            ' The three category and product tables are set to Nothing right before
            ' barraClasificacion is called with its start key.
            dtClasificacion = Nothing
            dtSubClasificacion = Nothing
            dtProductos = Nothing

            barraClasificacion("btnClasificacionStart")

            ' The sub-category buttons and all twelve product buttons, btnProducto1 to
            ' btnProducto12 (looked up by name), start hidden.
            btnSub1.Visible = False
            btnSub2.Visible = False
            btnSub3.Visible = False
            btnSub4.Visible = False
            For x = 1 To 12
                Me.Controls("btnProducto" & x).Visible = False
            Next
            txtMesero.Enabled = False
            ttxComensal.TextAlign = System.Windows.Forms.HorizontalAlignment.Center

            ttxComensal.Enabled = False
        Catch ex As Exception
            ' Any exception in Load skips every later step. The role
            ' limits are applied below in any case.
            logErrorFile("Error Load: " & ex.ToString)
        End Try
        ' This is a separate Try, so the role limits are still applied after a failure in the
        ' block above.
        Try
            VerificaUsuario()
        Catch ex As Exception
            logErrorFile("Error Load: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the pending sales for Mesa and runs the SELECCTARESTAURANT script only when there is
    ''' at least one. Its parameters are joined with '?', e.g.
    ''' "?Mesa=5?txtPropina1=10?txtPropina2=50?txtMesero=3".
    ''' </summary>
    Public Sub VerificaSiHayCuentasPendientes()
        Dim dtTest As DataTable
        Dim nMesa As Integer = 1
        dtTest = sql.SQLTable("SELECT COUNT(venta) AS 'cuantas' FROM r_ventasPorCobrar WHERE mesa = '" & Mesa & "'")
        If gf.Val2(dtTest.Rows(0)("cuantas")) > 0 Then
            nMesa = Val3(Mesa)
            EjecutaNetScript("SELECCTARESTAURANT", "", Uid, Estacion, True, "?Mesa=" & nMesa & "?txtPropina1=" & txtPropina1.Text & "?txtPropina2=" & txtPropina2.Text & "?txtMesero=" & txtMesero.Text, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Reads row 0 of the user query, so the user must exist in usuarios; otherwise the exception
    ''' is caught by the second Try in Load.
    ''' </summary>
    Public Sub VerificaUsuario()
        'Para verificar que tipo de funciones puede realizar con su perfil
        Dim dtTemporal As DataTable = sql.SQLTable("SELECT area, supervisor FROM usuarios WHERE usuario = '" & Replace(Uid, "'", "''") & "'")

        ' There are three outcomes. A non-cashier who is not a supervisor loses print, close and
        ' list. Any cashier, supervisor or not, loses add and delete-diner, because the ElseIf
        ' tests only the area. A non-cashier supervisor keeps every button.
        If UCase(Trim(cNull(dtTemporal.Rows(0)("area")))) <> "CAJEROS" And gf.Val2(dtTemporal.Rows(0)("supervisor")) <> 1 Then
            btnImprimir.Enabled = False
            btnCerrar.Enabled = False
            btnLista.Enabled = False
        ElseIf UCase(Trim(cNull(dtTemporal.Rows(0)("area")))) = "CAJEROS" Then
            btnAgregar.Enabled = False
            btnBorrarComensal.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Sends every unconfirmed dish of the table to its kitchen printer, one ticket per printer,
    ''' after the user confirms. Each printer's ids are gathered, formatted as header, quantity
    ''' lines and notes, then printed and confirmed by imprimeComandaEnUnTicket.
    ''' </summary>
    Public Sub confirmaOperacion()
        Dim cCadena As String = ""
        Dim cCadena2 As String = ""
        Dim cNotas As String = ""
        Dim cTempIds As String = ""
        ' Holds the ids for the current printer in slots 0 to 1000. It is refilled from index 0
        ' for each printer, and nItemsPorComanda tells how many slots are valid.
        Dim idPlatilloEnComanda(1000) As Integer
        Dim cImpresora As String = ""

        Dim dtTabla, dtTabla2, dtImpresoras, dtNotas As DataTable
        Dim rstImpresoras, rstComando, rstItems, rstNotas As DataRow
        Dim nItemsPorComanda As Integer = 0
        Dim nItemTotales As Integer = 0
        Dim UltimoIdStation As Integer = 0

        If MessageBox.Show("Esta seguro de querer cerrar la operación", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        Try
            ' Returns one row per distinct printer code with its Windows printer name, covering
            ' only printers that have unconfirmed dishes for this table.
            dtImpresoras = sql.SQLTable("SELECT r_menu.impresora, r_impresoras.impresora_windows " & _
                                        "FROM r_comandas, r_menu, r_impresoras " & _
                                        "WHERE mesa = '" & Mesa & "' " & _
                                        "AND confirmado = 0 " & _
                                        "AND r_comandas.articulo = r_menu.articulo " & _
                                        "AND r_impresoras.impresora = r_menu.impresora " & _
                                        "GROUP BY r_menu.impresora, r_impresoras.impresora_windows " & _
                                        "ORDER BY r_menu.impresora")

            For Each rstImpresoras In dtImpresoras.Rows
                'Reinicio variables por impresora
                cTempIds = ""
                nItemsPorComanda = 0
                cCadena = ""
                cCadena2 = ""
                cNotas = ""
                dtTabla = sql.SQLTable("SELECT r_comandas.id " & _
                                        "FROM r_comandas, r_menu " & _
                                        "WHERE mesa = '" & Mesa & "' " & _
                                        "AND confirmado = 0 " & _
                                        "AND r_comandas.articulo = r_menu.articulo " & _
                                        "AND r_menu.impresora = '" & rstImpresoras("impresora") & "' " & _
                                        "ORDER BY r_comandas.id")
                'Barro los IDs de las comandas que se van a procesar y se manda a imprimir
                For Each rstComando In dtTabla.Rows
                    nItemsPorComanda = nItemsPorComanda + 1
                    idPlatilloEnComanda(nItemsPorComanda - 1) = CDec(gf.Val2(rstComando("id")))
                    ' The ids are joined as "12, 15, ". Mid then drops only the final space,
                    ' giving "12, 15,", which appears in the header line.
                    cTempIds = cTempIds & rstComando("id") & ", "
                Next
                If nItemsPorComanda > 0 Then
                    cTempIds = Mid(cTempIds, 1, cTempIds.Length - 1)
                End If

                'Encabezado
                cCadena = vbNewLine
                cCadena = cCadena & "Mesa      : " & Mesa & vbNewLine
                cCadena = cCadena & "Comanda   : " & cTempIds & vbNewLine
                cCadena = cCadena & "Fecha     : " & Format(Now(), "dd-MM-yyyy") & " , " & Format(Now(), "hh:mm:ss") & vbNewLine
                cCadena = cCadena & "Cant. Platillo: " & vbNewLine
                cCadena = cCadena & vbNewLine
                ' Each row gives an article and how many unconfirmed units of it go to this
                ' printer, e.g. 3 for three orders of the same dish.
                dtTabla = sql.SQLTable("SELECT COUNT(r_comandas.articulo) AS 'cantidad', r_comandas.articulo, r_menu.descripcion1 " & _
                                        "FROM r_comandas, r_menu " & _
                                        "WHERE mesa = '" & Mesa & "' " & _
                                        "AND confirmado = 0 " & _
                                        "AND r_comandas.articulo = r_menu.articulo " & _
                                        "AND impresora = '" & rstImpresoras("impresora") & "' " & _
                                        "GROUP BY r_comandas.articulo, " & _
                                        "r_menu.descripcion1")
                'Escribo el platillo
                nItemTotales = 0
                For Each rstItems In dtTabla.Rows
                    cCadena2 = cCadena2 & PadR(rstItems("cantidad"), 4) & "    " & rstItems("descripcion1").Trim & vbNewLine
                    cCadena2 = cCadena2 & "----------------------------------------" & vbNewLine
                    'Obtengo las notas que tiene el Producto
                    dtTabla2 = sql.SQLTable("SELECT Count(r_seleccioncomensal.notas) AS 'cant', r_seleccioncomensal.notas " & _
                                            "FROM r_seleccioncomensal, r_comandas, r_menu " & _
                                            "WHERE mesa = '" & Mesa & "' " & _
                                            "AND confirmado = 0 " & _
                                            "AND impresora = '" & rstImpresoras("impresora") & "' " & _
                                            "AND r_comandas.articulo = '" & rstItems("articulo") & "' " & _
                                            "AND r_comandas.id = r_seleccioncomensal.id_comanda " & _
                                            "AND r_menu.articulo = r_comandas.articulo " & _
                                            "GROUP BY r_comandas.articulo, r_seleccioncomensal.notas")
                    ' The "Notas:" heading is added once, after the last dish line. When the
                    ' printer has no dish rows, no heading is written.
                    nItemTotales = nItemTotales + 1
                    If dtTabla.Rows.Count = nItemTotales Then
                        cCadena2 = cCadena2 & vbNewLine & "Notas: " & vbNewLine
                    End If
                Next

                'Notas del Platillo
                UltimoIdStation = 0
                ' Walks the stored ids in order. For each one it appends every selection row as
                ' "seleccion : notas", so a dish with two selections adds two lines.
                While UltimoIdStation < nItemsPorComanda
                    dtTabla2 = sql.SQLTable("SELECT * FROM r_seleccioncomensal WHERE id_comanda = " & gf.Val2(idPlatilloEnComanda(UltimoIdStation)))
                    For Each rstNotas In dtTabla2.Rows
                        cNotas = cNotas & rstNotas("seleccion") & " : " & rstNotas("notas") & vbNewLine
                    Next
                    UltimoIdStation = UltimoIdStation + 1
                End While

                ' The ticket is printed only when the printer had ids. It ends with "*", and the
                ' id list gets an extra ", " so that every id is followed by a comma for the
                ' parser.
                If nItemsPorComanda > 0 Then
                    imprimeComandaEnUnTicket(cCadena & cCadena2 & cNotas & "*", cTempIds & ", ", nItemsPorComanda, rstImpresoras("impresora_windows"))
                End If
            Next
            ' Shown after the loop even when no printer had pending dishes. An exception stops the
            ' loop, but tickets already printed stay confirmed.
            MyMessage("Orden en proceso")
        Catch ex As Exception
            logErrorFile("Error confirmarOperracion " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the comma-separated ids back into numbers, prints the text on the named Windows
    ''' printer and then confirms each id.
    ''' </summary>
    Public Sub imprimeComandaEnUnTicket(ByVal cCadenaParaImprimir As String, ByVal cIds As String, ByVal numeroDeIDs As Integer, ByVal cImpresora As String)
        Dim dtInfo As DataTable
        Dim cTempValue As String
        Dim i As Integer
        Dim idPlatilloEnComanda(1000) As Integer
        'Obtengo los valores para imprimir
        cTempValue = ""
        ' Each pass takes the text before the next comma. For "12, 15,, " the first pass finds the
        ' comma at index 2 and keeps "12", leaving " 15,, ". The second pass keeps " 15", which
        ' goes through gf.Val2. Text after the last needed id is ignored.
        For i = 0 To numeroDeIDs - 1

            cTempValue = gf.Val2(cIds.IndexOf(",") + 1)
            idPlatilloEnComanda(i) = CDec(gf.Val2(Mid(cIds, 1, cTempValue - 1)))
            cIds = Mid(cIds, cTempValue + 1)

            Console.WriteLine(gf.Val2(idPlatilloEnComanda(i)))
        Next
        ' oPrint is late-bound as Object, so its method names are resolved at run time.
        Dim oPrint As Object = New ReportesCLOUD
        Dim dtEmisor As DataTable
        dtEmisor = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' The report design is loaded only when cfd_datos has at least one row. The variable "s"
        ' carries the whole ticket text.
        If dtEmisor.Rows.Count <> 0 Then
            'Cargo el diseño del reporte
            oPrint.LoadReportByString(reportDesign())
        End If

        oPrint.limpiaDatos()
        oPrint.AddVariable("s", cCadenaParaImprimir)
        oPrint.SincronizaDatos()
        dtInfo = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & Replace(Estacion, "'", "''") & "'")
        oPrint.PrintReport(cImpresora, False)
        ' Each id is marked confirmed only after the report is printed, so a failed print leaves
        ' these dishes in later confirmado = 0 queries.
        For i = 0 To numeroDeIDs - 1
            sql.SQLExec("UPDATE r_comandas SET confirmado = 1 WHERE id = " & gf.Val2(idPlatilloEnComanda(i)))
        Next
    End Sub

    ''' <summary>
    ''' The inner join with r_seleccioncomensal returns rows only for a dish of this table that has
    ''' a selection row. A cancellation text is built only when that dish has eliminado = 1, and the
    ''' message is shown in every case.
    ''' </summary>
    Public Sub eliminaOperacion(ByVal idPlatilloEnComanda As Integer)
        Dim dtComandas = sql.SQLTable("SELECT r_comandas.*, r_seleccioncomensal.notas FROM r_comandas, r_seleccioncomensal WHERE mesa = '" & Mesa & "' AND r_comandas.id = r_seleccioncomensal.id_comanda AND r_comandas.id = " & idPlatilloEnComanda)
        If dtComandas.Rows.Count <> 0 Then
            If gf.Val2(dtComandas.Rows(0)("eliminado")) = 1 Then
                imprimeEliminacionComanda(dtComandas.Rows(0))
            End If
        End If
        MyMessage("Orden en proceso")
    End Sub

    ''' <summary>
    ''' Builds a cancellation notice for one dish and shows it through MyMessage. The menu row
    ''' supplies the dish description, which is added only when the article is found.
    ''' </summary>
    Public Sub imprimeEliminacionComanda(ByVal rstComandas As DataRow)
        Dim dtTabla, dtImpresoras As DataTable
        Dim cCadena As String = ""
        'Busco la informacion por Impresora
        dtTabla = sql.SQLTable("SELECT * FROM r_menu WHERE articulo = '" & rstComandas("articulo") & "'")
        If dtTabla.Rows.Count <> 0 Then
            dtImpresoras = sql.SQLTable("SELECT * FROM r_impresoras WHERE impresora = '" & dtTabla.Rows(0)("impresora") & "'")
        End If
        cCadena = ""
        cCadena = cCadena & "Empresa" & vbNewLine
        cCadena = cCadena & "**********Cancelar Preparacion *********" & vbNewLine
        cCadena = cCadena & "****************************************" & vbNewLine
        cCadena = cCadena & "****************************************" & vbNewLine
        cCadena = cCadena & "Mesa      : " & rstComandas("mesa") & vbNewLine
        cCadena = cCadena & "Comanda   : " & rstComandas("id") & vbNewLine
        cCadena = cCadena & "Fecha     : " & Format(Now(), "dd-MM-yyyy") & " , " & Format(Now(), "hh:mm:ss") & vbNewLine
        If dtTabla.Rows.Count <> 0 Then cCadena = cCadena & "Platillo  : " & dtTabla.Rows(0)("descripcion1") & vbNewLine
        ' The notes block is added only when the trimmed notes are not empty.
        If Trim(rstComandas("notas")) <> "" Then
            cCadena = cCadena & "Notas: " & vbNewLine
            cCadena = cCadena & Trim(rstComandas("notas")) & vbNewLine
        End If
        cCadena = cCadena & "---------------------------------------------" & vbNewLine
        cCadena = cCadena & "**********Cancelar Preparacion *********" & vbNewLine
        cCadena = cCadena & "****************************************" & vbNewLine
        cCadena = cCadena & "****************************************" & vbNewLine
        MyMessage(cCadena)
    End Sub

    ''' <summary>
    ''' Adds one dish for a diner, marks the table in use, records the new row's id and opens the
    ''' options form for that dish.
    ''' </summary>
    Public Sub nuevoPlatillo(ByVal cPlatillo As String, ByVal cComensal As String)
        Dim dtTest As DataTable
        Dim rsTest As Object
        Dim nPos As Integer = 0
        Dim nNumero As Integer = 0

        If cPlatillo = "" Then
            Exit Sub
        End If
        ' IndexOf is zero-based, so the colon's position equals the length of the text before it.
        ' For "25:Tacos" it is 2, and Mid keeps "25", the length being Val3 of that position.
        nPos = cPlatillo.IndexOf(":")
        cPlatillo = Mid(cPlatillo, 1, Val3(nPos))

        rsTest = sql.SQLTable("SELECT * FROM r_menu WHERE id = " & Val3(cPlatillo))
        ' rsTest is late-bound, so Rows is resolved at run time. A menu id that is not found stops
        ' the method before the table state changes.
        If rsTest.Rows.Count = 0 Then
            MyMessage("No existe el platillo indicado")
            Exit Sub
        End If

        'Insertando en tabla de comanda
        cambiaEstado("EN USO")
        ' Reset comes before CreateInsert. Each AddField then adds one column, and Exec runs the
        ' insert. The dish starts with confirmado = 0, so confirmaOperacion will pick it up.
        sql.Reset()
        sql.CreateInsert("r_comandas")
        sql.AddField("articulo", rsTest.Rows(0)("articulo"))
        sql.AddField("comensal", CDbl(gf.Val2(cComensal)))
        sql.AddField("precio", rsTest.Rows(0)("precio"))
        sql.AddField("mesa", Mesa)
        sql.AddField("confirmado", 0)
        sql.AddField("encaja", 0)
        sql.Exec()

        ' The new dish's id is taken as the highest id in the whole r_comandas table. It is stored
        ' in idPlatilloEnComandaSend before llenaCuenta refreshes the bill and the options form is
        ' opened.
        dtTest = sql.SQLTable("SELECT MAX(id) As ID FROM r_comandas")
        nNumero = CInt(dtTest.Rows(0)("ID"))
        idPlatilloEnComandaSend = nNumero
        llenaCuenta()
        preparaFormaDeOpciones(Val3(rsTest.Rows(0)("id")))
    End Sub
End Class
