Imports System
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.IO 'archivos
Imports SQLCloudV24
Imports Microsoft.Win32

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Assigns a waiter to a table that has none. The user is asked for the waiter's credentials
    ''' unless they are both in area CAJEROS and a supervisor. Once those credentials check out, the
    ''' uppercased user name is stored in r_mesas.mesero. A table that already has a waiter is left
    ''' as it is, and Rows(0) needs the table's row in r_mesas to exist.
    ''' </summary>
    Private Sub ObtieneMesero()
        Dim rstMesas As DataTable
        Dim cUser As String
        Dim cPass As String

        rstMesas = sql.SQLTable("SELECT * FROM r_mesas WHERE mesa = '" & Replace(Me.lblMesa.Text, "'", "''") & "'")

        Using rst As DataTable = sql.SQLTable("SELECT area, supervisor FROM usuarios WHERE usuario = '" & Replace(Uid, "'", "''") & "'")
            If cNull(rstMesas.Rows(0)("mesero")) = "" Then
                ' Because this test uses Or, only a user who is both a cashier and a supervisor
                ' skips the prompt; for example, a cashier with supervisor 0 is still asked.
                If UCase(cNull(rst.Rows(0)("area"))) <> "CAJEROS" Or gf.Val2(rst.Rows(0)("supervisor")) <> 1 Then
                    Dim strMesero As String = EjecutaNetScript("RES_VALIDAUSUARIO", "", Me.Uid, Me.Estacion, True, "?Titulo=Ingrese cuenta de Mesero?Mensaje=Datos del Mesero", Nothing)

                    If String.IsNullOrEmpty(strMesero) = True Then
                        MyMessage("El usuario ingresado no existe")
                        Me.Close()
                        Exit Sub
                    End If

                    cUser = ""
                    cPass = ""

                    ' The script returns user and password in one string, split at the first
                    ' space. For example, "mesero1 abc" gives valor 7, cUser "mesero1" and cPass
                    ' "abc"; everything after that first space, any later spaces included, is
                    ' taken as the password.
                    Dim valor As Integer = strMesero.IndexOf(" ")

                    If valor = -1 Then
                        MyMessage("El usuario ingresado no existe, valide los datos")
                        Me.Close()
                        Exit Sub
                    End If

                    cUser = strMesero.Substring(0, valor)
                    cPass = strMesero.Substring(valor + 1)

                    Using rst2 As DataTable = sql.SQLTable("SELECT clave FROM usuarios WHERE usuario = '" & Replace(cUser, "'", "''") & "'")

                        If rst2.Rows.Count = 0 Then
                            MyMessage("El usuario ingresado no existe")
                            Me.Close()
                            Exit Sub
                        End If

                        ' The password is compared trimmed and without case against the stored
                        ' clave as decoded by Decrypta. A mismatch returns with no message and
                        ' leaves the form open, unlike the missing-user cases above, which close
                        ' it.
                        If UCase(Trim(cPass)) <> UCase(Decrypta(Trim(rst2.Rows(0)("clave")), 777)) Then
                            Exit Sub
                        End If

                        Using sql.SQLTable("SELECT ISNULL(mesero, '') As mesero FROM r_mesas WHERE mesa = " & Mesa & "")
                            Console.WriteLine("Usuario: " + sql.SQLExec("UPDATE r_mesas SET mesero = '" & Replace(cUser.ToUpper, "'", "''") & "' WHERE mesa = " & Mesa))
                        End Using
                    End Using
                End If
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Opens the pending-sale selector when this table, or the table joined to it, has at least one
    ''' row in r_ventasPorCobrar. The table goes to the script through Val3, so "12" passes 12, and
    ''' a name with no leading digits passes 0.
    ''' </summary>
    Public Sub VerificaSiHayCuentasPendientes()
        Dim rstMesas As DataTable, rstOrdenes As DataTable

        rstMesas = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Me.Mesa & "'")
        rstOrdenes = sql.SQLTable("SELECT COUNT(venta) AS 'cuantas' FROM r_ventasPorCobrar WHERE mesa = '" & Me.Mesa & "'")

        If cNull(rstMesas.Rows(0)("unionmesa")) <> "" Then
            rstOrdenes = sql.SQLTable("SELECT COUNT(venta) AS 'cuantas' FROM r_ventasPorCobrar WHERE (mesa = '" & Me.Mesa & "' OR mesa = '" & Replace(cNull(rstMesas.Rows(0)("unionmesa")), "'", "''") & "')")
        End If


        If gf.Val2(rstOrdenes.Rows(0)("cuantas")) > 0 Then

            Dim iMesa As Integer = 1
            iMesa = Val3(Me.Mesa)

            EjecutaNetScript("RES_SELECTVENTARESTAURANT", "", Me.Uid, Me.Estacion, True, "?Mesa=" & iMesa, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Sets the buttons from the user's area and supervisor flag. A user who is neither a cashier
    ''' nor a supervisor loses print, close and list. A cashier, supervisor or not, loses add and
    ''' delete-diner. A supervisor outside CAJEROS keeps every button.
    ''' </summary>
    Public Sub VerificaUsuario()
        Dim rst As DataTable

        rst = sql.SQLTable("SELECT area, supervisor FROM usuarios WHERE usuario = '" & Replace(Me.Uid, "'", "''") & "'")

        'mandar llamar ventana en caso de ser cajero
        If UCase(Trim(cNull(rst.Rows(0)("area")))) <> "CAJEROS" And gf.Val2(rst.Rows(0)("supervisor")) <> 1 Then
            Me.btnImprimir.Enabled = False
            Me.btnCerrar.Enabled = False
            Me.btnLista.Enabled = False
        ElseIf UCase(Trim(cNull(rst.Rows(0)("area")))) = "CAJEROS" Then
            Me.btnAgregar.Enabled = False
            Me.btnBorrarComensal.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Sends each kitchen printer the orders not yet confirmed (confirmado = 0 and confComandera =
    ''' 0) for this table and its joined one. For each printer it gathers the comanda IDs and builds
    ''' a header plus one line per comanda, with that comanda's selections and notes. It then hands
    ''' both to imprimeComandaEnUnTicket, which marks the IDs and prints. If no printer has pending
    ''' orders, the message stays "La orden ya se confirmo".
    ''' </summary>
    Public Sub confirmaOperacion()
        Dim cTexto As String = "", siID As String = ""
        Dim cInstrucciones As String = ""
        Dim rstAux, rstAux2, rstAux3, rstAux5, rstMesa As DataTable
        Dim Bandera As Integer = 0, cont As Integer = 0
        ' Holds the current printer's IDs in id order, indices 0 to 1000; a printer with more
        ' pending comandas raises an out-of-range error, which ends in the Catch below.
        Dim aComandaIDS(1000) As Integer
        Dim strMensaje As String

        Dim reim As String = ""
        Dim cConUnionMesa As String

        Dim cIds As String = ""
        Dim Nota As String

        strMensaje = "La orden ya se confirmo"

        rstMesa = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Mesa & "'")
        cConUnionMesa = ""

        If cNull(rstMesa.Rows(0)("unionmesa")) <> "" Then
            ' This clause is spliced into every WHERE below as "(mesa = 'X' OR mesa = 'Y')", so a
            ' joined table's orders go on the same tickets.
            cConUnionMesa = "OR mesa = '" & Replace(cNull(rstMesa.Rows(0)("unionmesa")), "'", "''") & "'"
        End If

        Try
            'Cuando esta unida realiza consulta para la OP de ambas mesas
            rstAux = sql.SQLTable("SELECT r_menu.impresora, r_impresoras.impresora_windows FROM r_comandas, r_menu, r_impresoras WHERE (mesa = '" & Me.Mesa & "' " & cConUnionMesa & ") " &
                                    "AND confirmado = 0 AND confComandera = 0 AND r_comandas.articulo = r_menu.articulo AND r_impresoras.impresora = r_menu.impresora " &
                                    "GROUP BY r_menu.impresora, r_impresoras.impresora_windows " &
                                    "ORDER BY r_menu.impresora")

            For Each rstAuxDR As DataRow In rstAux.Rows
                cIds = ""
                Bandera = 0
                cTexto = ""
                cInstrucciones = ""
                reim = ""

                rstAux2 = sql.SQLTable("SELECT r_comandas.id FROM r_comandas, r_menu WHERE (mesa = '" & Me.Mesa & "' " & cConUnionMesa & ") AND confirmado = 0 AND confComandera = 0 " &
                                        "AND r_comandas.articulo = r_menu.articulo AND r_menu.impresora = '" & Replace(cNull(rstAuxDR("impresora")), "'", "''") & "' ORDER BY r_comandas.id")

                For Each rstAux2DR As DataRow In rstAux2.Rows
                    Bandera += 1
                    aComandaIDS(Bandera - 1) = Convert.ToInt32(gf.Val2(rstAux2DR("id")))
                    cIds = cIds & rstAux2DR("id") & ", "
                Next

                If Bandera > 0 Then
                    ' Only the trailing space is cut, so "5, 7, " becomes "5, 7,". The ", " added
                    ' at the call then gives "5, 7,, ", which the printing method reads only
                    ' Bandera times, so the extra comma is never parsed.
                    cIds = Mid(cIds, 1, Len(cIds) - 1)
                End If

                cTexto = vbNewLine
                cTexto = cTexto & "Mesa      : " & Me.Mesa & vbNewLine
                cTexto = cTexto & "Mesero    : " & Me.txtMesero.Text & vbNewLine
                cTexto = cTexto & "Fecha     : " & Format(Now, "dd-MM-yyyy") & " , " & Format(Now, "hh:mm:ss") & vbNewLine
                cTexto = cTexto & "Cant. Platillo: " & vbNewLine
                cTexto = cTexto & vbNewLine

                ' With r_comandas.id in the grouping and the same id ordering as rstAux2, each
                ' comanda gets its own line in the order of aComandaIDS, which lets cont pair each
                ' line with its ID below.
                rstAux3 = sql.SQLTable("SELECT COUNT(r_comandas.articulo) AS 'cantidad', " &
                                        "r_comandas.articulo, " &
                                        "r_menu.descripcion1, " &
                                        "r_comandas.comensal " &
                                        "FROM r_comandas, r_menu " &
                                        "WHERE (mesa = '" & Me.Mesa & "' " & cConUnionMesa & ") AND " &
                                        "confirmado = 0 AND confComandera = 0 AND " &
                                        "r_comandas.articulo = r_menu.articulo AND " &
                                        "impresora = '" & Replace(Trim(cNull(rstAuxDR("impresora"))), "'", "''") & "' " &
                                        "GROUP BY r_comandas.articulo, r_menu.descripcion1, r_comandas.comensal, r_comandas.id " &
                                        "ORDER BY r_comandas.id ")
                cont = 0

                For Each rstAux3DR As DataRow In rstAux3.Rows
                    cInstrucciones = cInstrucciones + PadR(rstAux3DR("cantidad"), 4) & "    " & rstAux3DR("descripcion1") & " C. " & rstAux3DR("comensal") & vbNewLine

                    ' Only the row count of this query is used: any note among this article's
                    ' pending comandas at this printer adds a "Notas:" heading. The table is then
                    ' replaced by the query below.
                    rstAux5 = sql.SQLTable("SELECT Count(r_seleccioncomensal.notas) AS 'cant', r_seleccioncomensal.notas " &
                                           "FROM r_seleccioncomensal, r_comandas, r_menu " &
                                           "WHERE (mesa = '" & Me.Mesa & "' " & cConUnionMesa & ")" &
                                           "AND confirmado = 0 AND confComandera = 0 AND impresora = '" & Replace(cNull(rstAuxDR("impresora")), "'", "''") & "' " &
                                           "AND r_comandas.articulo = '" & Replace(cNull(rstAux3DR("articulo")), "'", "''") & "' " &
                                           "AND r_comandas.id = r_seleccioncomensal.id_comanda " &
                                           "AND r_menu.articulo = r_comandas.articulo " &
                                           "GROUP BY r_comandas.articulo, r_seleccioncomensal.notas")

                    If rstAux5.Rows.Count > 0 Then
                        cInstrucciones = cInstrucciones & vbNewLine & "Notas: " & vbNewLine
                    End If

                    ' Reads the selections of the comanda at position cont, matched on either
                    ' idcomanda2 or id_comanda, and skips empty ones. A note stored as the text
                    ' "Notas" prints as "Sin notas".
                    rstAux5 = sql.SQLTable("SELECT * FROM r_seleccioncomensal WHERE (idcomanda2 = " & gf.Val2(aComandaIDS(cont)) & " OR id_comanda = " & gf.Val2(aComandaIDS(cont)) & ") AND (seleccion <> '') ")

                    For Each rstSelect As DataRow In rstAux5.Rows
                        Nota = ""
                        If rstSelect("notas") <> "Notas" Then
                            Nota = " : " & rstSelect("notas")
                        Else
                            Nota = " : Sin notas"
                        End If

                        cInstrucciones = cInstrucciones & rstSelect("seleccion") & Nota & vbNewLine
                    Next

                    cont += 1

                    cInstrucciones = cInstrucciones & "----------------------------------------" & vbNewLine
                Next

                If Bandera > 0 Then
                    Call imprimeComandaEnUnTicket(cTexto & cInstrucciones & reim & "*", cIds & ", ", Bandera, rstAuxDR("impresora_windows"))
                    strMensaje = "Orden en proceso"
                End If
            Next

            ' Runs even when nothing was printed. An exception skips it, logs the error and shows
            ' the printer message instead.
            cambiaEstado("EN USO")
            MyMessage(strMensaje)
        Catch ex As Exception
            logErrorFile("Error confirmarOperracion " & ex.ToString())
            MyMessage("No se pudo confirmar la orden, verifique la impresora")
        End Try
    End Sub
    Public Sub imprimeComandaEnUnTicket(ByVal cCadenaParaImprimir As String, cIds As String, numeroDeIDs As Integer, cImpresora As String)
        Dim rstEstaciones As DataTable
        Dim MiPos As String
        Dim i As Integer
        Dim aIDS(1000) As Integer
        Dim oGF As Object
        MiPos = ""
        ' Each pass takes the text before the first comma as an ID and keeps what follows it. For
        ' "5, 7,, ", MiPos is 2, giving "5" and leaving " 7,, "; the next pass reads " 7", which
        ' converts to 7.
        For i = 0 To numeroDeIDs - 1
            MiPos = cIds.IndexOf(",") + 1
            aIDS(i) = Mid(cIds, 1, MiPos - 1)
            cIds = Mid(cIds, MiPos + 1)
            Console.WriteLine(aIDS(i))
            ' IDs are marked before the ticket is printed, so a print that throws still leaves
            ' them out of confirmaOperacion's next pass.
            sql.SQLExec("UPDATE r_comandas SET confirmado = 1, confComandera = 2 WHERE id = " & gf.Val2(aIDS(i)))
        Next

        ' The whole text goes to the Comanda.mrt layout as its single variable s, and is printed
        ' without a dialog on the printer the caller named.
        oGF = New SQLCloudV24.ReportesCLOUD()

        With oGF
            .LoadReportByString(reportDesign())
            .limpiaDatos()
            .AddVariable("s", cCadenaParaImprimir)
            .SincronizaDatos()

            rstEstaciones = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & Replace(Estacion, "'", "''") & "'")

            .PrintReport(cImpresora, False)
        End With
    End Sub
    ''' <summary>
    ''' Prints a cancellation ticket for a comanda of this table or its joined one, but only when
    ''' its row already has eliminado = 1; an unknown ID or one not yet marked prints nothing. The
    ''' LEFT JOIN can return one row per selection, and only the first row and its notes are used.
    ''' </summary>
    Public Sub eliminaOperacion(idPlatilloEnComanda As Integer)
        Dim rstComandas As DataTable
        Dim cConUnionMesa As String
        Dim rstUnionMesa As DataTable

        rstUnionMesa = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Me.Mesa & "'")
        cConUnionMesa = ""

        If cNull(rstUnionMesa.Rows(0)("unionmesa")) <> "" Then
            cConUnionMesa = "OR rc.mesa = '" & Replace(cNull(rstUnionMesa.Rows(0)("unionmesa")), "'", "''") & "'"
        End If

        rstComandas = sql.SQLTable("SELECT rc.*, rs.notas FROM r_comandas rc LEFT JOIN r_seleccioncomensal rs ON rs.id_comanda = rc.id WHERE (rc.mesa = '" & Me.Mesa & "' " & cConUnionMesa & ") AND (rc.id = " & idPlatilloEnComanda & ")")

        If rstComandas.Rows.Count() = 0 Then
            Exit Sub
        End If

        If gf.Val2(rstComandas.Rows(0)("eliminado")) = 1 Then

            imprimeEliminacionComanda(rstComandas.Rows(0))
        End If

    End Sub
    ''' <summary>
    ''' Finds the article's printer through r_menu and r_impresoras and prints a cancellation notice
    ''' there. An article missing from r_menu ends without printing. A printer code with no row in
    ''' r_impresoras makes Rows(0) fail at the print.
    ''' </summary>
    Public Sub imprimeEliminacionComanda(rstComandas As DataRow)
        Dim cInstrucciones As String = ""
        Dim rst As DataTable, rst2 As DataTable
        Dim rstImp As DataTable = Nothing

        rst = sql.SQLTable("SELECT * FROM r_menu WHERE articulo = '" & Replace(cNull(rstComandas("articulo")), "'", "''") & "'")

        If rst.Rows.Count() <> 0 Then
            rstImp = sql.SQLTable("SELECT * FROM r_impresoras WHERE impresora = '" & Replace(cNull(rst.Rows(0)("impresora")), "'", "''") & "'")
        Else
            Exit Sub
        End If

        cInstrucciones = ""
        cInstrucciones = cInstrucciones & "Empresa" & vbNewLine
        cInstrucciones = cInstrucciones & "**********Cancelar Preparacion *********" & vbNewLine
        cInstrucciones = cInstrucciones & "****************************************" & vbNewLine
        cInstrucciones = cInstrucciones & "****************************************" & vbNewLine
        cInstrucciones = cInstrucciones & "Mesa      : " & cNull(rstComandas("mesa")) & vbNewLine
        cInstrucciones = cInstrucciones & "Comanda   : " & cNull(rstComandas("id")) & vbNewLine
        cInstrucciones = cInstrucciones & "Fecha     : " & Format(Now, "dd-MM-yyyy") & " , " & Format(Now, "hh:mm:ss") & vbNewLine
        cInstrucciones = cInstrucciones & "Platillo  : " & cNull(rst.Rows(0)("descripcion1")) & vbNewLine

        ' notes is DBNull when the LEFT JOIN found no selection row, so the notes block is left
        ' out.
        If Not IsDBNull(rstComandas("notas")) Then
            cInstrucciones = cInstrucciones & "Notas: " & vbNewLine
            cInstrucciones = cInstrucciones & Trim(rstComandas("notas")) & vbNewLine
        End If

        cInstrucciones = cInstrucciones & "---------------------------------------------" & vbNewLine
        cInstrucciones = cInstrucciones & "**********Cancelar Preparacion *********" & vbNewLine
        cInstrucciones = cInstrucciones & "****************************************" & vbNewLine
        cInstrucciones = cInstrucciones & "****************************************" & vbNewLine

        Dim oGF As Object
        oGF = New SQLCloudV24.ReportesCLOUD

        With oGF
            .LoadReportByString(reportDesign())
            .limpiaDatos()
            .AddVariable("s", cInstrucciones)
            .SincronizaDatos()

            rst2 = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & Replace(Estacion, "'", "''") & "'")

            .PrintReport(rstImp.Rows(0)("impresora_windows"), False)
        End With
    End Sub

End Class
