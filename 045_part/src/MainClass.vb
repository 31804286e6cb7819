' Collects pending order rows grouped by mesa, builds one text ticket per mesa and menu printer,
' prints it through a report loaded from a fixed design string, then marks the printed rows as
' done. Main sets the connection and calls iniciaProceso, which hands each mesa to
' confirmaOperacion. That method groups the pending items by r_menu.impresora, formats a header,
' one line per article and diner, and the diner selections, then passes the text and a
' comma-terminated id list to imprimeComandaEnUnTicket. Rows are picked while confirmado = 0 and
' confComandera = 1, and the update to confirmado = 1, confComandera = 2 after printing keeps them
' out of later runs. The empty case and errors go to a dated log file under AppPath and to the
' console.
Imports SQLCloudV24
Imports System.IO

Public Class MainClass

    ''' <summary>
    ''' Must be assigned before Main runs, because Main passes it to sql.SetConnection before any
    ''' query is made.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Every query and update in this class goes through this object: SQLTable returns a DataTable
    ''' and SQLExec runs an update statement.
    ''' </summary>
    Public sql As New SQLServerTools()
    Public sq As New SQLCloud
    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Folder of the log file; logErrorFile joins it to the file name with a backslash, so it
    ''' should not end in one.
    ''' </summary>
    Public AppPath As String = ""
    Public Uid As String = ""
    ''' <summary>
    ''' Key of the estaciones row whose pticket column names the printer used for every ticket,
    ''' whatever menu printer the items belong to.
    ''' </summary>
    Public Estacion As String = ""
    Public MyParameters As String = ""

    Public nPlatillo As Integer = 0
    Public idPlatillo As Integer = 0


    ''' <summary>
    ''' Entry point: the connection must be set first, since iniciaProceso and everything below it
    ''' query through sql.
    ''' </summary>
    Public Sub Main()
        sql.SetConnection(ConnectionString)

        iniciaProceso()

    End Sub

    Private Sub iniciaProceso()
        ' GROUP BY returns each mesa once even when it has many flagged rows, so each mesa is
        ' handled by a single confirmaOperacion call per run.
        Dim tDatos As DataTable = sql.SQLTable("SELECT mesa FROM r_comandas WHERE confComandera = 1 GROUP BY mesa")

        ' With nothing flagged, the run only writes the log line and returns without printing.
        If tDatos.Rows.Count = 0 Then
            logErrorFile("Sin comandas por imprimir")
            Return
        End If

        For Each fila As DataRow In tDatos.Rows
            ' Each mesa runs in turn; confirmaOperacion catches its own errors after the r_mesas
            ' lookup, so one failing mesa does not stop the rest.
            confirmaOperacion(CStr(fila("mesa")))
        Next
        tDatos.Dispose()

    End Sub

    ''' <summary>
    ''' Prints one ticket per menu printer that has pending items for this mesa (or its joined
    ''' mesa), then marks those items through imprimeComandaEnUnTicket.
    ''' </summary>
    Public Sub confirmaOperacion(Mesa As String)
        Dim staxt As String = ""
        Dim mensaje As String = ""
        Dim seleccion As String = ""
        Dim ids As String = ""

        Dim intFila As Integer = 0
        Dim cantidadIDs As Integer = 0
        Dim id(1000) As Integer
        Dim indice As Integer = 0
        Dim Impresora As String = ""

        Dim alert As String = "La orden ya se confirmo"

        ' Precondition: r_mesas must hold a row for Mesa, because Rows(0) is read below, before
        ' the Try, so a missing row raises out to iniciaProceso.
        Dim tMesas As DataTable = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" + SqlTexto(Mesa) + "'")
        Dim sUnionMesa As String = ""

        ' A DBNull unionmesa turns into an empty string through ToString, and cNull trims it, so
        ' blank or null values add no extra condition.
        If cNull(tMesas.Rows(0)("unionmesa").ToString()) <> "" Then
            ' Example: mesa 5 joined to 6 gives "OR mesa = '6'", and each later WHERE wraps it as
            ' (mesa = '5' OR mesa = '6') so the OR cannot escape the AND conditions after it.
            sUnionMesa = "OR mesa = '" + SqlTexto(tMesas.Rows(0)("unionmesa")) + "'"
        End If

        ' An exception anywhere below ends the remaining printers for this mesa; tickets already
        ' printed and rows already updated stay as they are.
        Try

            ' One row per menu printer that has pending items for this mesa; the ORDER BY fixes
            ' the order in which the tickets come out.
            Dim tCategorias As DataTable = sql.SQLTable("SELECT r_menu.impresora, r_impresoras.impresora_windows FROM r_comandas, r_menu, r_impresoras WHERE (mesa = '" + SqlTexto(Mesa) + "' " + sUnionMesa + ") AND confirmado = 0 AND confComandera = 1" +
                                                        "AND r_comandas.articulo = r_menu.articulo AND r_impresoras.impresora = r_menu.impresora " +
                                                        "GROUP BY r_menu.impresora, r_impresoras.impresora_windows ORDER BY r_menu.impresora")

            For Each CategoriaF As DataRow In tCategorias.Rows
                ' Reset per printer so ids, counts and text from the previous ticket never leak
                ' into this one.
                ids = ""
                cantidadIDs = 0
                indice = 0
                mensaje = ""
                staxt = ""
                seleccion = ""

                ' Ids of the pending items routed to this printer, ascending; they are the rows
                ' that will be marked once the ticket prints.
                Dim tComanda As DataTable = sql.SQLTable("SELECT r_comandas.id FROM r_comandas, r_menu WHERE (mesa = '" + SqlTexto(Mesa) + "' " + sUnionMesa + ") AND confirmado = 0 AND confComandera = 1" +
                                                        "AND r_comandas.articulo = r_menu.articulo AND r_menu.impresora = '" + SqlTexto(CategoriaF("impresora")) + "' ORDER BY r_comandas.id")


                For Each FilaID As DataRow In tComanda.Rows

                    cantidadIDs = cantidadIDs + 1

                    id(cantidadIDs - 1) = CInt(gf.Val2(FilaID("id")))
                    ' Builds the list shown on the ticket and later parsed for the update, each id
                    ' followed by ", ".
                    ids = ids & FilaID("id") & ", "
                Next

                If cantidadIDs > 0 Then
                    ' Removes only the final space. Example: "12, 13, " becomes "12, 13,", so
                    ' every id still ends with a comma, which the parsing in
                    ' imprimeComandaEnUnTicket relies on.
                    ids = Mid(ids, 1, ids.Length - 1)
                End If

                mensaje = vbCrLf & "Mesa      : " + Mesa + vbCrLf
                mensaje += "Comanda   : " + ids + vbCrLf
                mensaje += "Fecha     : " & Format(Now(), "dd-MM-yyyy") & " , " & Format(Now(), "hh:mm:ss") & vbCrLf
                mensaje += "Cant. Platillo: " + vbCrLf
                mensaje += vbCrLf
                Dim tControl As DataTable = sql.SQLTable("SELECT COUNT(r_comandas.articulo) AS 'cantidad', r_comandas.articulo, r_menu.descripcion1, r_comandas.comensal FROM r_comandas, r_menu WHERE (mesa = '" + SqlTexto(Mesa) + "' " + sUnionMesa + ") AND confirmado = 0 AND confComandera = 1" +
                                                         "AND r_comandas.articulo = r_menu.articulo AND impresora = '" + SqlTexto(Trim(CategoriaF("impresora"))) + "' GROUP BY r_comandas.articulo, r_menu.descripcion1, r_comandas.comensal ORDER BY r_comandas.comensal DESC")
                intFila = 0

                ' Ticket header: mesa, id list, current date as dd-MM-yyyy and time as hh:mm:ss
                ' (12-hour clock), then a column title.
                mensaje = vbCrLf & "Mesa      : " + Mesa + vbCrLf
                mensaje += "Comanda   : " + ids + vbCrLf
                mensaje += "Fecha     : " & Format(Now(), "dd-MM-yyyy") & " , " & Format(Now(), "hh:mm:ss") & vbCrLf
                mensaje += "Cant. Platillo: " + vbCrLf
                mensaje += vbCrLf
                ' One row per article, description and diner, with cantidad counting how many
                ' pending items share them; rows are ordered by diner ascending.
                Dim tDatos As DataTable = sql.SQLTable("SELECT COUNT(r_comandas.articulo) AS 'cantidad', r_comandas.articulo, r_menu.descripcion1, r_comandas.comensal FROM r_comandas, r_menu WHERE (mesa = '" + SqlTexto(Mesa) + "' " + sUnionMesa + ") AND confirmado = 0 AND confComandera = 1 " +
                                                         "AND r_comandas.articulo = r_menu.articulo AND impresora = '" + SqlTexto(Trim(CategoriaF("impresora"))) + "' GROUP BY r_comandas.articulo, r_menu.descripcion1, r_comandas.comensal ORDER BY r_comandas.comensal")

                intFila = 0
                For Each fila As DataRow In tDatos.Rows

                    ' Example: cantidad 2 is padded to "2   ", then four spaces, the description,
                    ' " C. " and the diner number, one line per group.
                    staxt = staxt & PadR(CStr(fila("cantidad")), 4) & "    " & fila("descripcion1") & " C. " & fila("comensal") & vbCrLf

                    ' Counts distinct notes for this article under this printer across the mesa,
                    ' not only for the current diner; only used to decide whether the heading is
                    ' printed.
                    Dim tNotas As DataTable = sql.SQLTable("SELECT Count(r_seleccioncomensal.notas) AS 'cant', r_seleccioncomensal.notas FROM r_seleccioncomensal, r_comandas, r_menu WHERE (mesa = '" + SqlTexto(Mesa) + "' " + sUnionMesa + ")" +
                                                          "AND confirmado = 0 AND impresora = '" + SqlTexto(CategoriaF("impresora")) + "' " +
                                                          "AND r_comandas.articulo = '" + SqlTexto(fila("articulo")) + "' " +
                                                          "AND r_comandas.id = r_seleccioncomensal.id_comanda " +
                                                          "AND r_menu.articulo = r_comandas.articulo " +
                                                          "GROUP BY r_comandas.articulo, r_seleccioncomensal.notas")

                    ' The "Notas:" heading appears only when that count query returned at least
                    ' one row.
                    If tNotas.Rows.Count > 0 Then
                        staxt += vbCrLf + "Notas: " + vbCrLf
                    End If

                    ' AND binds tighter than OR, so this reads as idcomanda2 = x OR (id_comanda =
                    ' x AND seleccion <> ''), where x is each pending order id of this dish and diner.
                    tNotas = sql.SQLTable("SELECT r_seleccioncomensal.* FROM r_seleccioncomensal, r_comandas WHERE (r_seleccioncomensal.idcomanda2 = r_comandas.id OR r_seleccioncomensal.id_comanda = r_comandas.id AND (r_seleccioncomensal.seleccion <> '')) " +
                                          "AND (mesa = '" + SqlTexto(Mesa) + "' " + sUnionMesa + ") AND confirmado = 0 AND r_comandas.confComandera = 1 " +
                                          "AND r_comandas.articulo = '" + SqlTexto(fila("articulo")) + "' AND r_comandas.comensal = '" + SqlTexto(fila("comensal")) + "' ORDER BY r_comandas.id")

                    Dim sNota As String
                    ' Each row is a selection record linked to a pending item of this article and
                    ' diner, following the condition explained above.
                    For Each ComensalF As DataRow In tNotas.Rows

                        sNota = ""

                        ' The literal "Notas" is treated as no note and printed as "Sin notas";
                        ' any other value is printed after " : ".
                        If ComensalF("notas") <> "Notas" Then
                            sNota = " : " & ComensalF("notas")
                        Else
                            sNota = " : Sin notas"
                        End If

                        ' Example: selection "Sin cebolla" with note "Notas" adds the line "Sin
                        ' cebolla : Sin notas".
                        staxt = staxt & ComensalF("seleccion") & sNota & vbCrLf
                    Next

                    indice += 1
                    ' Separator of 40 dashes closes each article and diner group on the ticket.
                    staxt += "----------------------------------------" + vbCrLf
                Next
                ' When no ids were found nothing is printed or updated, so those rows stay pending
                ' for the next run.
                If cantidadIDs > 0 Then
                    ' The extra ", " keeps every id comma-terminated when parsed; the text passed
                    ' for printing ends with "*".
                    imprimeComandaEnUnTicket(mensaje & staxt & seleccion & "*", ids + ", ", cantidadIDs, CategoriaF("impresora_windows"))
                    alert = "Orden en proceso"
                End If
            Next
        Catch ex As Exception
            ' Logged with the full exception text; control returns to iniciaProceso, which moves
            ' to the next mesa.
            logErrorFile("Error confirmarOperracion " & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Makes a value fit inside a quoted SQL literal: Nothing and DBNull become "", and each single
    ''' quote is doubled, e.g. a'b becomes a''b.
    ''' </summary>
    Private Function SqlTexto(valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Trims the value; if trimming throws, as it does for Nothing, an empty string is returned
    ''' instead.
    ''' </summary>
    Private Function cNull(dato As String) As String
        Try
            Return dato.Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Pads on the right to the given width and never cuts: "2" with 4 gives "2   ", while "12345"
    ''' with 4 comes back unchanged.
    ''' </summary>
    Public Function PadR(ByVal cadena As String, ByVal longitud As Integer) As String
        If Len(cadena) >= longitud Then Return cadena
        Return cadena.PadRight(longitud)
    End Function

    ''' <summary>
    ''' Prints the ticket text to the station printer, then parses cIds and marks each of the first
    ''' numeroDeIDs ids as confirmed.
    ''' </summary>
    Public Sub imprimeComandaEnUnTicket(cCadenaParaImprimir As String, cIds As String, numeroDeIDs As Integer, cImpresora As String)

        Dim caracteristicasImpresora As DataTable
        Dim indexComas As String = ""

        Dim indice As Integer
        Dim IDsConfirmados(1000) As Integer

        Dim rd As Object
        ' Declared as Object, so the report calls below are bound late and resolved only at run
        ' time.
        rd = New ReportesCLOUD
        ' The design comes from reportDesign; data is cleared before the single variable is added
        ' and synchronized.
        rd.LoadReportByString(reportDesign())
        rd.limpiaDatos()
        ' The whole ticket text goes in as the single report variable "s".
        rd.AddVariable("s", cCadenaParaImprimir)
        rd.SincronizaDatos()

        ' Precondition: estaciones must hold a row for Estacion, because Rows(0) is read on the
        ' next line.
        caracteristicasImpresora = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" + SqlTexto(Estacion) + "'")
        ' Printing comes before the updates: if PrintReport throws, the loop never runs and the
        ' rows stay pending to be picked up again.
        rd.PrintReport(caracteristicasImpresora.Rows(0)("pticket").ToString.Trim(), False)

        ' Trace with cIds "12, 13,, " and 2 ids: the first pass reads "12" and leaves " 13,, ",
        ' the second reads " 13" (converted to 13) and leaves ", ". The loop runs exactly
        ' numeroDeIDs times, so leftover text is never read.
        For indice = 0 To numeroDeIDs - 1
            ' indexComas is a String holding comma position plus one; the arithmetic in Mid
            ' converts it back to a number.
            indexComas = cIds.IndexOf(",") + 1

            ' Takes the characters before the first comma; assigning them to the Integer array
            ' converts them, dropping the leading space that follows the previous comma.
            IDsConfirmados(indice) = Mid(cIds, 1, indexComas - 1)
            ' Drops the id and its comma; the space after it stays and is absorbed by the next
            ' conversion.
            cIds = Mid(cIds, indexComas + 1)
            Console.WriteLine(IDsConfirmados(indice))
            ' Sets confirmado = 1 and confComandera = 2, taking the item out of every pending
            ' query in this class.
            sql.SQLExec("UPDATE r_comandas SET confirmado = 1, confComandera = 2 WHERE id = " & gf.Val2(IDsConfirmados(indice)))
        Next

    End Sub

    ''' <summary>
    ''' Returns a fixed string built from chunks appended in order; LoadReportByString receives the
    ''' joined result, so any change to one chunk's content or order changes the whole design text.
    ''' </summary>
    Public Function reportDesign() As String

        Dim ming As String = ""


        ming += "PD94bWwgdmVyc2lvbj0iMS4wIiBlbmNvZGluZz0idXRmLTgiIHN0YW5kYWxvbmU9InllcyI/Pg0KPFN0aVNlcmlhbGl6ZXIgdmVy"
        ming += "c2lvbj0iMS4wMiIgdHlwZT0iTmV0IiBhcHBsaWNhdGlvbj0iU3RpUmVwb3J0Ij4NCiAgPERpY3Rpb25hcnkgUmVmPSIxIiB0eXBl"
        ming += "PSJEaWN0aW9uYXJ5IiBpc0tleT0idHJ1ZSI+DQogICAgPEJ1c2luZXNzT2JqZWN0cyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAv"
        ming += "Pg0KICAgIDxEYXRhYmFzZXMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIgLz4NCiAgICA8RGF0YVNvdXJjZXMgaXNMaXN0PSJ0cnVl"
        ming += "IiBjb3VudD0iMSI+DQogICAgICA8Q29tYW5kYXMgUmVmPSIyIiB0eXBlPSJEYXRhVGFibGVTb3VyY2UiIGlzS2V5PSJ0cnVlIj4N"
        ming += "CiAgICAgICAgPEFsaWFzPkNvbWFuZGFzPC9BbGlhcz4NCiAgICAgICAgPENvbHVtbnMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iOCI+"
        ming += "DQogICAgICAgICAgPHZhbHVlPmlkLFN5c3RlbS5JbnQzMjwvdmFsdWU+DQogICAgICAgICAgPHZhbHVlPm1lc2EsU3lzdGVtLlN0"
        ming += "cmluZzwvdmFsdWU+DQogICAgICAgICAgPHZhbHVlPmFydGljdWxvLFN5c3RlbS5TdHJpbmc8L3ZhbHVlPg0KICAgICAgICAgIDx2"
        ming += "YWx1ZT5jb21lbnNhbCxTeXN0ZW0uSW50MzI8L3ZhbHVlPg0KICAgICAgICAgIDx2YWx1ZT5wcmVjaW8sU3lzdGVtLkRlY2ltYWw8"
        ming += "L3ZhbHVlPg0KICAgICAgICAgIDx2YWx1ZT5jb25maXJtYWRvLFN5c3RlbS5JbnQzMjwvdmFsdWU+DQogICAgICAgICAgPHZhbHVl"
        ming += "PmVuY2FqYSxTeXN0ZW0uSW50MzI8L3ZhbHVlPg0KICAgICAgICAgIDx2YWx1ZT5lbGltaW5hZG8sU3lzdGVtLkludDE2PC92YWx1"
        ming += "ZT4NCiAgICAgICAgPC9Db2x1bW5zPg0KICAgICAgICA8RGljdGlvbmFyeSBpc1JlZj0iMSIgLz4NCiAgICAgICAgPE5hbWU+Q29t"
        ming += "YW5kYXM8L05hbWU+DQogICAgICAgIDxOYW1lSW5Tb3VyY2U+RGF0b3NNeUJ1c2luZXNzLkNvbWFuZGFzPC9OYW1lSW5Tb3VyY2U+"
        ming += "DQogICAgICA8L0NvbWFuZGFzPg0KICAgIDwvRGF0YVNvdXJjZXM+DQogICAgPFJlbGF0aW9ucyBpc0xpc3Q9InRydWUiIGNvdW50"
        ming += "PSIwIiAvPg0KICAgIDxSZXBvcnQgaXNSZWY9IjAiIC8+DQogICAgPFZhcmlhYmxlcyBpc0xpc3Q9InRydWUiIGNvdW50PSIxMCI+"
        ming += "DQogICAgICA8dmFsdWU+TXlWYXJpYWJsZXMsVXN1YXJpbyxVc3VhcmlvLFN5c3RlbS5TdHJpbmcsU1VQLEZhbHNlLEZhbHNlPC92"
        ming += "YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxQcm9waW5hLFByb3BpbmEsU3lzdGVtLlN0cmluZyxfeDAwMzBfLEZhbHNl"
        ming += "LEZhbHNlPC92YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxFbXByZXNhLEVtcHJlc2EsU3lzdGVtLlN0cmluZyxFTVBS"
        ming += "RVNBLEZhbHNlLEZhbHNlPC92YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxNZXNhLE1lc2EsU3lzdGVtLlN0cmluZyxf"
        ming += "eDAwMzBfLEZhbHNlLEZhbHNlPC92YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxGZWNoYSxGZWNoYSxTeXN0ZW0uU3Ry"
        ming += "aW5nLF94MDAzMV8yX3gwMDJGXzAxX3gwMDJGXzIwMjMsRmFsc2UsRmFsc2U8L3ZhbHVlPg0KICAgICAgPHZhbHVlPk15VmFyaWFi"
        ming += "bGVzLE1lc2VybyxNZXNlcm8sU3lzdGVtLlN0cmluZyxKb3JnZSxGYWxzZSxGYWxzZTwvdmFsdWU+DQogICAgICA8dmFsdWU+TXlW"
        ming += "YXJpYWJsZXMscyxzLFN5c3RlbS5TdHJpbmcsQWRvYmFkYV94MDAyMF86X3gwMDIwX194MDAyNF8xMjAuMDBfeDAwMERfX3gwMDBB"
        ming += "X0FycmFjaGVyYV94MDAyMF86X3gwMDIwX194MDAyNF8yNTAuMDBfeDAwMERfX3gwMDBBX1F1ZXNvX3gwMDIwX2Z1bmRpZG9feDAw"
        ming += "MjBfOl94MDAyMF9feDAwMjRfNjAuMDBfeDAwMERfX3gwMDBBXyxGYWxzZSxGYWxzZTwvdmFsdWU+DQogICAgICA8dmFsdWU+TXlW"
        ming += "YXJpYWJsZXMsSW1wb3J0ZSxJbXBvcnRlLFN5c3RlbS5TdHJpbmcsX3gwMDI0XzQzMC4wMCxGYWxzZSxGYWxzZTwvdmFsdWU+DQog"
        ming += "ICAgICA8dmFsdWU+TXlWYXJpYWJsZXMsRGVzY3VlbnRvLERlc2N1ZW50byxTeXN0ZW0uU3RyaW5nLF94MDAyNF84Ni4wMCxGYWxz"
        ming += "ZSxGYWxzZTwvdmFsdWU+DQogICAgICA8dmFsdWU+TXlWYXJpYWJsZXMsVG90YWwsVG90YWwsU3lzdGVtLlN0cmluZyxfeDAwMjRf"
        ming += "MzQ0LjAwLEZhbHNlLEZhbHNlPC92YWx1ZT4NCiAgICA8L1ZhcmlhYmxlcz4NCiAgPC9EaWN0aW9uYXJ5Pg0KICA8RW5naW5lVmVy"
        ming += "c2lvbj5FbmdpbmVWMjwvRW5naW5lVmVyc2lvbj4NCiAgPEdsb2JhbGl6YXRpb25TdHJpbmdzIGlzTGlzdD0idHJ1ZSIgY291bnQ9"
        ming += "IjAiIC8+DQogIDxNZXRhVGFncyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICA8UGFnZXMgaXNMaXN0PSJ0cnVlIiBjb3Vu"
        ming += "dD0iMSI+DQogICAgPFBhZ2UxIFJlZj0iMyIgdHlwZT0iUGFnZSIgaXNLZXk9InRydWUiPg0KICAgICAgPEJvcmRlcj5Ob25lO0Js"
        ming += "YWNrOzI7U29saWQ7RmFsc2U7NDtCbGFjazwvQm9yZGVyPg0KICAgICAgPEJydXNoPlRyYW5zcGFyZW50PC9CcnVzaD4NCiAgICAg"
        ming += "IDxDb21wb25lbnRzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjEiPg0KICAgICAgICA8UGFnZUhlYWRlckJhbmQzIFJlZj0iNCIgdHlw"
        ming += "ZT0iUGFnZUhlYWRlckJhbmQiIGlzS2V5PSJ0cnVlIj4NCiAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAg"
        ming += "ICAgICAgIDxDbGllbnRSZWN0YW5nbGU+MCwwLjQsNy42LDIuODwvQ2xpZW50UmVjdGFuZ2xlPg0KICAgICAgICAgIDxDb21wb25l"
        ming += "bnRzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjMiPg0KICAgICAgICAgICAgPFRleHQ1MCBSZWY9IjUiIHR5cGU9IlRleHQiIGlzS2V5"
        ming += "PSJ0cnVlIj4NCiAgICAgICAgICAgICAgPEJvcmRlcj5Ub3A7QmxhY2s7MTtTb2xpZDtGYWxzZTs0O0JsYWNrPC9Cb3JkZXI+DQog"
        ming += "ICAgICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+DQogICAgICAgICAgICAgIDxDbGllbnRSZWN0YW5nbGU+MCww"
        ming += "LDcuNiwwLjg8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAgICAgICAgPENvbmRpdGlvbnMgaXNMaXN0PSJ0cnVlIiBjb3VudD0i"
        ming += "MCIgLz4NCiAgICAgICAgICAgICAgPEZvbnQ+QXJpYWwsMjAsQm9sZDwvRm9udD4NCiAgICAgICAgICAgICAgPEd1aWQ+OTVhNzQ1"
        ming += "ZmNlOTRmNGYyZGIyZjhjMzVhNDI0NDlhYTY8L0d1aWQ+DQogICAgICAgICAgICAgIDxIb3JBbGlnbm1lbnQ+Q2VudGVyPC9Ib3JB"
        ming += "bGlnbm1lbnQ+DQogICAgICAgICAgICAgIDxNYXJnaW5zPjAsMCwwLDA8L01hcmdpbnM+DQogICAgICAgICAgICAgIDxOYW1lPlRl"
        ming += "eHQ1MDwvTmFtZT4NCiAgICAgICAgICAgICAgPFBhZ2UgaXNSZWY9IjMiIC8+DQogICAgICAgICAgICAgIDxQYXJlbnQgaXNSZWY9"
        ming += "IjQiIC8+DQogICAgICAgICAgICAgIDxUZXh0PntFbXByZXNhfTwvVGV4dD4NCiAgICAgICAgICAgICAgPFRleHRCcnVzaD5CbGFj"
        ming += "azwvVGV4dEJydXNoPg0KICAgICAgICAgICAgPC9UZXh0NTA+DQogICAgICAgICAgICA8VGV4dDUxIFJlZj0iNiIgdHlwZT0iVGV4"
        ming += "dCIgaXNLZXk9InRydWUiPg0KICAgICAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAgICAgICAgICAgICA8"
        ming += "Q2xpZW50UmVjdGFuZ2xlPjAsMC44LDcuNiwwLjY8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAgICAgICAgPENvbmRpdGlvbnMg"
        ming += "aXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIgLz4NCiAgICAgICAgICAgICAgPEZvbnQ+QXJpYWwsOCxCb2xkPC9Gb250Pg0KICAgICAg"
        ming += "ICAgICAgICA8R3VpZD43M2IzZmE4Y2FjMTc0OTIxYjE2ZjBhYjg2MjgzYjRkNTwvR3VpZD4NCiAgICAgICAgICAgICAgPE1hcmdp"
        ming += "bnM+MCwwLDAsMDwvTWFyZ2lucz4NCiAgICAgICAgICAgICAgPE5hbWU+VGV4dDUxPC9OYW1lPg0KICAgICAgICAgICAgICA8UGFn"
        ming += "ZSBpc1JlZj0iMyIgLz4NCiAgICAgICAgICAgICAgPFBhcmVudCBpc1JlZj0iNCIgLz4NCiAgICAgICAgICAgICAgPFRleHQ+LS0t"
        ming += "LS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0t"
        ming += "LS0tLTwvVGV4dD4NCiAgICAgICAgICAgICAgPFRleHRCcnVzaD5CbGFjazwvVGV4dEJydXNoPg0KICAgICAgICAgICAgICA8VHlw"
        ming += "ZT5FeHByZXNzaW9uPC9UeXBlPg0KICAgICAgICAgICAgICA8VmVydEFsaWdubWVudD5DZW50ZXI8L1ZlcnRBbGlnbm1lbnQ+DQog"
        ming += "ICAgICAgICAgICA8L1RleHQ1MT4NCiAgICAgICAgICAgIDxQYW5lbDEgUmVmPSI3IiB0eXBlPSJQYW5lbCIgaXNLZXk9InRydWUi"
        ming += "Pg0KICAgICAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAgICAgICAgICAgICA8Q2FuQnJlYWs+VHJ1ZTwv"
        ming += "Q2FuQnJlYWs+DQogICAgICAgICAgICAgIDxDYW5Hcm93PlRydWU8L0Nhbkdyb3c+DQogICAgICAgICAgICAgIDxDYW5TaHJpbms+"
        ming += "VHJ1ZTwvQ2FuU2hyaW5rPg0KICAgICAgICAgICAgICA8Q2xpZW50UmVjdGFuZ2xlPjAsMS4yLDcuNiwxMzwvQ2xpZW50UmVjdGFu"
        ming += "Z2xlPg0KICAgICAgICAgICAgICA8Q29tcG9uZW50cyBpc0xpc3Q9InRydWUiIGNvdW50PSIxIj4NCiAgICAgICAgICAgICAgICA8"
        ming += "VGV4dDggUmVmPSI4IiB0eXBlPSJUZXh0IiBpc0tleT0idHJ1ZSI+DQogICAgICAgICAgICAgICAgICA8QXV0b1dpZHRoPlRydWU8"
        ming += "L0F1dG9XaWR0aD4NCiAgICAgICAgICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+DQogICAgICAgICAgICAgICAg"
        ming += "ICA8Q2FuQnJlYWs+VHJ1ZTwvQ2FuQnJlYWs+DQogICAgICAgICAgICAgICAgICA8Q2FuR3Jvdz5UcnVlPC9DYW5Hcm93Pg0KICAg"
        ming += "ICAgICAgICAgICAgICAgPENhblNocmluaz5UcnVlPC9DYW5TaHJpbms+DQogICAgICAgICAgICAgICAgICA8Q2xpZW50UmVjdGFu"
        ming += "Z2xlPjAsMC4yLDcuNiwxMi44PC9DbGllbnRSZWN0YW5nbGU+DQogICAgICAgICAgICAgICAgICA8Q29uZGl0aW9ucyBpc0xpc3Q9"
        ming += "InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgICAgICAgICAgICAgPEZvbnQ+QXJpYWwsOCxCb2xkPC9Gb250Pg0KICAgICAgICAg"
        ming += "ICAgICAgICAgPEd1aWQ+NWQ4NDAyYmY2MTdlNDVkZDk0MDZlYmYyNDNiNjg2YTU8L0d1aWQ+DQogICAgICAgICAgICAgICAgICA8"
        ming += "TWFyZ2lucz4wLDAsMCwwPC9NYXJnaW5zPg0KICAgICAgICAgICAgICAgICAgPE5hbWU+VGV4dDg8L05hbWU+DQogICAgICAgICAg"
        ming += "ICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAgICAgICAgICAgICAgICAgIDxQYXJlbnQgaXNSZWY9IjciIC8+DQogICAgICAg"
        ming += "ICAgICAgICAgICA8VGV4dD57c308L1RleHQ+DQogICAgICAgICAgICAgICAgICA8VGV4dEJydXNoPkJsYWNrPC9UZXh0QnJ1c2g+"
        ming += "DQogICAgICAgICAgICAgICAgICA8VHlwZT5FeHByZXNzaW9uPC9UeXBlPg0KICAgICAgICAgICAgICAgIDwvVGV4dDg+DQogICAg"
        ming += "ICAgICAgICAgIDwvQ29tcG9uZW50cz4NCiAgICAgICAgICAgICAgPENvbmRpdGlvbnMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIg"
        ming += "Lz4NCiAgICAgICAgICAgICAgPE5hbWU+UGFuZWwxPC9OYW1lPg0KICAgICAgICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAg"
        ming += "ICAgICAgICAgICAgPFBhcmVudCBpc1JlZj0iNCIgLz4NCiAgICAgICAgICAgIDwvUGFuZWwxPg0KICAgICAgICAgIDwvQ29tcG9u"
        ming += "ZW50cz4NCiAgICAgICAgICA8Q29uZGl0aW9ucyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgICAgIDxHdWlkPmZm"
        ming += "NDJiZDQ4YjgxMDQ2YjA4ZDljNjRkNzZkZTIxYWM2PC9HdWlkPg0KICAgICAgICAgIDxOYW1lPlBhZ2VIZWFkZXJCYW5kMzwvTmFt"
        ming += "ZT4NCiAgICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAgICAgICAgICA8UGFyZW50IGlzUmVmPSIzIiAvPg0KICAgICAgICA8"
        ming += "L1BhZ2VIZWFkZXJCYW5kMz4NCiAgICAgIDwvQ29tcG9uZW50cz4NCiAgICAgIDxDb25kaXRpb25zIGlzTGlzdD0idHJ1ZSIgY291"
        ming += "bnQ9IjAiIC8+DQogICAgICA8R3VpZD41NTg0NjVmNmE1NGU0YzljYmNkNjUyMzk4NGE1NzI1ZjwvR3VpZD4NCiAgICAgIDxNYXJn"
        ming += "aW5zPjAuMiwwLjIsMC4yLDAuMjwvTWFyZ2lucz4NCiAgICAgIDxOYW1lPlBhZ2UxPC9OYW1lPg0KICAgICAgPFBhZ2VIZWlnaHQ+"
        ming += "MTU8L1BhZ2VIZWlnaHQ+DQogICAgICA8UGFnZVdpZHRoPjg8L1BhZ2VXaWR0aD4NCiAgICAgIDxSZXBvcnQgaXNSZWY9IjAiIC8+"
        ming += "DQogICAgICA8V2F0ZXJtYXJrIFJlZj0iOSIgdHlwZT0iU3RpbXVsc29mdC5SZXBvcnQuQ29tcG9uZW50cy5TdGlXYXRlcm1hcmsi"
        ming += "IGlzS2V5PSJ0cnVlIj4NCiAgICAgICAgPEZvbnQ+QXJpYWwsMTAwPC9Gb250Pg0KICAgICAgICA8VGV4dEJydXNoPls1MDowOjA6"
        ming += "MF08L1RleHRCcnVzaD4NCiAgICAgIDwvV2F0ZXJtYXJrPg0KICAgIDwvUGFnZTE+DQogIDwvUGFnZXM+DQogIDxQcmludGVyU2V0"
        ming += "dGluZ3MgUmVmPSIxMCIgdHlwZT0iU3RpbXVsc29mdC5SZXBvcnQuUHJpbnQuU3RpUHJpbnRlclNldHRpbmdzIiBpc0tleT0idHJ1"
        ming += "ZSIgLz4NCiAgPFJlZmVyZW5jZWRBc3NlbWJsaWVzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjgiPg0KICAgIDx2YWx1ZT5TeXN0ZW0u"
        ming += "RGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVtLkRyYXdpbmcuRGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVtLldpbmRv"
        ming += "d3MuRm9ybXMuRGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVtLkRhdGEuRGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVt"
        ming += "LlhtbC5EbGw8L3ZhbHVlPg0KICAgIDx2YWx1ZT5TdGltdWxzb2Z0LkNvbnRyb2xzLkRsbDwvdmFsdWU+DQogICAgPHZhbHVlPlN0"
        ming += "aW11bHNvZnQuQmFzZS5EbGw8L3ZhbHVlPg0KICAgIDx2YWx1ZT5TdGltdWxzb2Z0LlJlcG9ydC5EbGw8L3ZhbHVlPg0KICA8L1Jl"
        ming += "ZmVyZW5jZWRBc3NlbWJsaWVzPg0KICA8UmVwb3J0QWxpYXM+UmVwb3J0PC9SZXBvcnRBbGlhcz4NCiAgPFJlcG9ydENhY2hlTW9k"
        ming += "ZT5PbjwvUmVwb3J0Q2FjaGVNb2RlPg0KICA8UmVwb3J0Q2hhbmdlZD4xLzEzLzIwMjMgMToyNTowOSBQTTwvUmVwb3J0Q2hhbmdl"
        ming += "ZD4NCiAgPFJlcG9ydENyZWF0ZWQ+Ni8xNi8yMDExIDEyOjMxOjI0IEFNPC9SZXBvcnRDcmVhdGVkPg0KICA8UmVwb3J0RmlsZT5D"
        ming += "OlxVc2Vyc1xkZXNhclxEb3dubG9hZHNcQ29tYW5kYS5tcnQ8L1JlcG9ydEZpbGU+DQogIDxSZXBvcnRHdWlkPmFjNzIyODIxMzUw"
        ming += "MjRlMzk5MzAwMWZkNzc2N2NmMmU4PC9SZXBvcnRHdWlkPg0KICA8UmVwb3J0TmFtZT5SZXBvcnQ8L1JlcG9ydE5hbWU+DQogIDxS"
        ming += "ZXBvcnRVbml0PkNlbnRpbWV0ZXJzPC9SZXBvcnRVbml0Pg0KICA8UmVwb3J0VmVyc2lvbj4yMDE1LjEuMDwvUmVwb3J0VmVyc2lv"
        ming += "bj4NCiAgPFNjcmlwdD5JbXBvcnRzIFN5c3RlbQ0KSW1wb3J0cyBTeXN0ZW0uRHJhd2luZw0KSW1wb3J0cyBTeXN0ZW0uV2luZG93"
        ming += "cy5Gb3Jtcw0KSW1wb3J0cyBTeXN0ZW0uRGF0YQ0KSW1wb3J0cyBTdGltdWxzb2Z0LkNvbnRyb2xzDQpJbXBvcnRzIFN0aW11bHNv"
        ming += "ZnQuQmFzZS5EcmF3aW5nDQpJbXBvcnRzIFN0aW11bHNvZnQuUmVwb3J0DQpJbXBvcnRzIFN0aW11bHNvZnQuUmVwb3J0LkRpYWxv"
        ming += "Z3MNCkltcG9ydHMgU3RpbXVsc29mdC5SZXBvcnQuQ29tcG9uZW50cw0KDQpOYW1lc3BhY2UgUmVwb3J0cw0KICAgIFB1YmxpYyBD"
        ming += "bGFzcyBSZXBvcnQNCiAgICAgICAgSW5oZXJpdHMgU3RpbXVsc29mdC5SZXBvcnQuU3RpUmVwb3J0DQoNCiAgICAgICAgUHVibGlj"
        ming += "IFN1YiBOZXcoKQ0KICAgICAgICAgICAgTXlCYXNlLk5ldw0KICAgICAgICAgICAgTWUuSW5pdGlhbGl6ZUNvbXBvbmVudA0KICAg"
        ming += "ICAgICBFbmQgU3ViDQoNCiAgICAgICAgI1JlZ2lvbiAiU3RpUmVwb3J0IERlc2lnbmVyIGdlbmVyYXRlZCBjb2RlIC0gZG8gbm90"
        ming += "IG1vZGlmeSINCgkJI0VuZCBSZWdpb24gJ1N0aVJlcG9ydCBEZXNpZ25lciBnZW5lcmF0ZWQgY29kZSAtIGRvIG5vdCBtb2RpZnkN"
        ming += "CiAgICBFbmQgQ2xhc3MNCkVuZCBOYW1lc3BhY2UNCjwvU2NyaXB0Pg0KICA8U2NyaXB0TGFuZ3VhZ2U+VkI8L1NjcmlwdExhbmd1"
        ming += "YWdlPg0KICA8U3R5bGVzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjAiIC8+DQo8L1N0aVNlcmlhbGl6ZXI+"

        Return ming

    End Function

    ''' <summary>
    ''' Appends a timestamped line to a per-day log file under AppPath and also echoes it to the
    ''' console.
    ''' </summary>
    Sub logErrorFile(ByVal sData As String)

        sData += vbNewLine
        ' The name ends with the date as yyyyMMdd, so each day gets its own file and entries from
        ' the same day share it.
        Dim logfilename = $"{AppPath}\LogRES_SERVICIOIMPRESION{Now:yyyyMMdd}.txt"

        Try
            ' AppendAllText creates the file when missing; any write failure is swallowed so
            ' logging never interrupts printing.
            File.AppendAllText(logfilename, Now.ToString() & " --- " & sData)
        Catch
        End Try


        ' Runs even when the file write failed, so the message is at least shown on the console.
        Console.Write(sData)

    End Sub

End Class
