Imports System.IO

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds and exports one sale's ticket as a PDF. It reads the sale number from sVenta and
    ''' passes encabezado through as a report variable. It stops without a ticket when the sale, a
    ''' mapped branch or the branch row cannot be found; the first case shows a message, and the
    ''' other two only log.
    ''' </summary>
    Private Sub GeneraTicket(ByVal encabezado As String)
        Dim sQuery As String = ""
        Dim rsNew As DataTable

        sQuery = ""

        Dim sSql As String
        sSql = ""
        Dim rsPartidas As DataTable

        Dim sWhere, sIDRH As String
        Dim nImporte, nImporteOri, nImporteOriPartida As Decimal
        sWhere = ""
        sIDRH = ""
        nImporte = 0
        nImporteOri = 0
        nImporteOriPartida = 0

        Dim nDescuentoTot, nDescuento, nDescuentoTotParcial, nDescuentoTotParcial2, nDescuentoPromo As Decimal
        nDescuentoTot = 0
        nDescuento = 0
        nDescuentoTotParcial = 0
        nDescuentoTotParcial2 = 0
        nDescuentoPromo = 0

        ' These texts go to the report as variables even when nothing below fills them, so the
        ' design receives an empty string rather than a missing value.
        Dim GanadorMuffin As String = ""
        Dim bbva As String = ""
        Dim Condicion As String = ""
        Dim CodigoDescuento As String = ""
        Dim promocion As String = ""

        'Primero las variables
        r.limpiaDatos()


        ' Row 0 of this table is the sale header, and later code reads ganador, cliente, sucursal,
        ' filiales, f_emision, estacion and no_referen from it, so an unknown sale must stop here.
        rsNew = sql.SQLTable("SELECT * FROM ventas WHERE venta = " & sVenta, ConnectionString)
        If rsNew.Rows.Count = 0 Then
            MessageBox.Show("No existe la venta seleccionada" & sVenta)
            Exit Sub
        End If

        ' The LEFT JOIN keeps lines whose article is not in prods, and ISNULL turns their missing
        ' iepslitro2 into 0, so the per-unit subtraction further down leaves their price
        ' unchanged.
        rsPartidas = sql.SQLTable("SELECT partvta.*, ISNULL(prods.iepslitro2, 0) As 'iepslitro2' FROM partvta LEFT JOIN prods ON partvta.articulo = prods.articulo WHERE partvta.venta = " & sVenta, ConnectionString)
        For Each row As DataRow In rsPartidas.Rows
            If sSql <> "" Then sSql = sSql & " UNION " & vbCrLf
            sSql = sSql & "SELECT " & vbCrLf
            sSql = sSql & row("VENTA") & " As VENTA,  " & vbCrLf
            sSql = sSql & "'" & row("tipo_DOC") & "' As TIPO_DOC,  " & vbCrLf
            sSql = sSql & "'" & row("serieDocumento") & "' As serieDocumento,  " & vbCrLf
            sSql = sSql & "'" & row("articulo") & "' As ARTICULO,  " & vbCrLf
            sSql = sSql & row("CANTIDAD") & " As CANTIDAD,  " & vbCrLf
            sSql = sSql & row("PRECIO") & " As PRECIO,  " & vbCrLf
            sSql = sSql & row("COSTO") & " As COSTO,  " & vbCrLf
            sSql = sSql & row("DESCUENTO") & " As DESCUENTO,  " & vbCrLf
            sSql = sSql & row("IMPUESTO") & " As IMPUESTO,  " & vbCrLf
            sSql = sSql & "'" & row("OBSERV") & "' As OBSERV,  " & vbCrLf
            sSql = sSql & row("PARTIDA") & " As PARTIDA,  " & vbCrLf
            sSql = sSql & row("ID_SALIDA") & " As ID_SALIDA,  " & vbCrLf
            sSql = sSql & "'" & row("USUARIO") & "' As Usuario,  " & vbCrLf
            sSql = sSql & "'" & row("USUFECHA") & "' As UsuFecha,  " & vbCrLf
            sSql = sSql & "'" & row("usuhora") & "' As UsuHora,  " & vbCrLf
            sSql = sSql & row("ALMACEN") & " As ALMACEN,  " & vbCrLf
            sSql = sSql & row("LISTA") & " As LISTA,  " & vbCrLf
            sSql = sSql & "'" & row("Clave") & "' As Clave,  " & vbCrLf
            sSql = sSql & row("PRCANTIDAD") & " As PRCANTIDAD,  " & vbCrLf
            sSql = sSql & "'" & row("PRDEsCRIP") & "' As PRDESCRIP,  " & vbCrLf
            sSql = sSql & "'" & row("ESTADO") & "' As estado,  " & vbCrLf
            sSql = sSql & row("precioBase") & " As PrecioBase,  " & vbCrLf
            sSql = sSql & "'" & row("Autorizado") & "' As Autorizado,  " & vbCrLf
            sSql = sSql & "'" & row("caja") & "' As Caja,  " & vbCrLf
            sSql = sSql & row("devolucion") & " As Devolucion,  " & vbCrLf
            sSql = sSql & row("DevConf") & " As DevConf,  " & vbCrLf
            sSql = sSql & row("Id_entrada") & " As ID_entrada,  " & vbCrLf
            sSql = sSql & row("Invent") & " As Invent,  " & vbCrLf
            sSql = sSql & row("kit") & " As kit,  " & vbCrLf
            sSql = sSql & row("costo_u") & " As costo_u,  " & vbCrLf
            sSql = sSql & row("iespecial") & " As iespecial,  " & vbCrLf
            sSql = sSql & row("puntadas") & " As puntadas,  " & vbCrLf
            sSql = sSql & row("colores") & " As colores,  " & vbCrLf
            sSql = sSql & row("verificado") & " As verificado,  " & vbCrLf
            sSql = sSql & row("donativo") & " As donativo,  " & vbCrLf
            sSql = sSql & row("A01") & " As A01,  " & vbCrLf
            sSql = sSql & row("venta3") & " As venta3,  " & vbCrLf
            sSql = sSql & "'" & row("idrh") & "' As idrh,  " & vbCrLf
            sSql = sSql & "'" & row("nombre") & "' As nombre,  " & vbCrLf
            sSql = sSql & "'" & cNull(row("tipoDescuento")) & "' As tipodescuento,  " & vbCrLf

            Dim rsOpciones As DataTable
            Dim row2 As DataRow
            Dim sOpciones As String

            rsOpciones = sql.SQLTable("SELECT partvtaopciones.articulo, prods.descrip FROM partvtaopciones INNER JOIN prods ON partvtaopciones.articulo = prods.articulo WHERE id_salida = " & row("id_salida"))
            sOpciones = ""
            For Each row2 In rsOpciones.Rows
                sOpciones = sOpciones & "Opción: " & cNull(row2("descrip")) & ". "
            Next
            sSql = sSql & "'" & sOpciones & "' As descrip2  "

            ' sIDRH and promocion are overwritten line by line, so the last matching line decides
            ' them, and a line that matches neither branch keeps the earlier value. An idrh other
            ' than empty or "Ok." prints that id and name with a signature line, while the named
            ' discount type prints blank fields to be filled in by hand.
            If cNull(row("idrh")) <> "Ok." And cNull(row("idrh")) <> "" Then
                sIDRH = "Id R.H.: " & cNull(row("idrh")) & "<br><br>"
                sIDRH = sIDRH & "Nombre: " & cNull(row("nombre")) & "<br><br>"
                sIDRH = sIDRH & "Firma: ____________________________ <br>"
                promocion = "Descuento: "
            ElseIf UCase(cNull(row("tipoDescuento"))) = "COLABORADOR GRUPO BIMBO" Then

                sIDRH = "Id R.H.: ____________________________<br><br>"
                sIDRH = sIDRH & "Nombre: ____________________________<br><br>"
                sIDRH = sIDRH & "Firma: ____________________________ <br>"
                promocion = "Descuento: "
            End If
            ' A promotion id on any line sets "Promoción: ", but a later line that takes one of
            ' the branches above sets it back to "Descuento: ".
            If gf.Val2(row("idPromo")) <> 0 Then
                promocion = "Promoción: "
            End If
            'Corregimos la obtención de importe original
            nDescuento = gf.Val2(row("Precio")) * (1 - row("Descuento") / 100) * (1 + row("impuesto") / 100)
            ' Descuento and impuesto are percentages. With PrecioBase 20, Precio 18, Descuento 0,
            ' impuesto 16 and Cantidad 2, the discounted taxed price is 18 × 1 × 1.16 = 20.88 and
            ' the original taxed price is 20 × 1.16 = 23.2, so the line's promotion discount is
            ' (23.2 − 20.88) × 2 = 4.64.
            nImporteOriPartida = row("PrecioBase") * (1 + row("impuesto") / 100)
            nDescuentoPromo = (nImporteOriPartida - nDescuento) * row("Cantidad")

            'Ponemos el descuento normal para asignarlo a n-ésima partida, en caso de existir descuentos en otras partidas
            If gf.Val2(row("Precio")) > 0 Then
                ' Here the per-unit iepslitro2 amount comes off before the percentage discount,
                ' and no tax is added. With Precio 50, iepslitro2 5, cantidad 2 and Descuento 10,
                ' nImporte is 45 and the partial discount is 45 × 2 × 0.10 = 9. A line priced at 0
                ' or less adds nothing to either total.
                nImporte = gf.Val2(row("Precio")) - gf.Val2(row("iepslitro2"))
                nDescuentoTotParcial = ((gf.Val2(row("Precio")) - gf.Val2(row("iepslitro2"))) * gf.Val2(row("cantidad"))) * (row("Descuento") / 100)
            Else
                nImporte = 0
                nDescuentoTotParcial = 0
            End If


            ' nDescuentoTot only decides ObtieneFiliales, while nImporteOri and
            ' nDescuentoTotParcial2 are printed as formatted amounts.
            nDescuentoTot = nDescuentoTot + nDescuentoPromo
            nImporteOri = nImporteOri + (nImporte * gf.Val2(row("cantidad")))
            nDescuentoTotParcial2 = nDescuentoTotParcial2 + nDescuentoTotParcial
        Next

        ' The winner block is built only when the sale's ganador is nonzero and ganadorarticulo
        ' exists in prods; otherwise GanadorMuffin stays empty. Each line ends in "<br>", like the
        ' sIDRH text.
        If gf.Val2(cNull(rsNew.Rows(0)("ganador"))) <> 0 Then
            Dim rsDonita As DataTable
            rsDonita = sql.SQLTable("SELECT articulo, descrip FROM prods WHERE articulo = '" & Replace(cNull(rsNew.Rows(0)("ganadorarticulo")), "'", "''") & "'")
            If rsDonita.Rows.Count > 0 Then
                GanadorMuffin = "**************************************" & "<br>"
                GanadorMuffin = GanadorMuffin & "¡¡¡¡¡¡¡¡¡¡¡¡¡FELICIDADES!!!!!!!!!!!!!!" & "<br>"
                GanadorMuffin = GanadorMuffin & "GANASTE UN MES DE DONAS O MUFFINS GRATIS" & "<br>"
                GanadorMuffin = GanadorMuffin & "¡¡CONTESTA CORRECTAMENTE LA PREGUNTA!!" & "<br>"
                GanadorMuffin = GanadorMuffin & "¡¡¡¡¡¡¡QUE TE HARÁN EN CAJA!!!!!!!!!!!" & "<br>"
                GanadorMuffin = GanadorMuffin & "¡¡¡¡¡¡¡¡¡¡¡¡CODIGO GANADOR!!!!!!!!!!!!" & "<br>"
                GanadorMuffin = GanadorMuffin & "¡¡¡¡¡¡¡¡¡¡¡¡¡ " & cNull(rsNew.Rows(0)("ganadorcodigo")) & " !!!!!!!!!!!!!!" & "<br>"
                GanadorMuffin = GanadorMuffin & cNull(rsDonita.Rows(0)("articulo")) & " " & cNull(rsDonita.Rows(0)("descrip")) & "<br>"
                GanadorMuffin = GanadorMuffin & "Recibe gratis durante un mes " & "<br>"
                GanadorMuffin = GanadorMuffin & "¡¡¡¡¡ 1 dona o 1 muffin al dia!!!!!" & "<br>"
                GanadorMuffin = GanadorMuffin & " NO APLICA CON OTRAS PROMOCIONES" & "<br>"
                GanadorMuffin = GanadorMuffin & "VIGENCIA: 1 AL 30 DE SEPTIEMBRE 2019" & "<br>"
                GanadorMuffin = GanadorMuffin & "Consulta bases y condiciones" & "<br>"
                GanadorMuffin = GanadorMuffin & "en Facebook / @TiendaEjemploOficial" & "<br>"
                GanadorMuffin = GanadorMuffin & "PFC.C.A./001949-2019" & "<br>"
            End If
        End If

        Dim rsTemp As DataTable
        ' Only the first distinct non-null coddesc is printed, so a sale whose lines carry several
        ' codes shows just one of them.
        rsTemp = sql.SQLTable("SELECT Distinct(coddesc) As 'coddesc' FROM partvta WHERE venta = " & sVenta & " AND coddesc IS NOT NULL")

        If rsTemp.Rows.Count > 0 Then
            CodigoDescuento = vbCrLf
            CodigoDescuento = CodigoDescuento & "¡¡¡¡¡¡¡¡¡¡¡¡¡FELICIDADES!!!!!!!!!!!!!!" & "<br>"
            CodigoDescuento = CodigoDescuento & "GANASTE UN DESCUENTO EN TU PROXIMA COMPRA" & "<br>"
            CodigoDescuento = CodigoDescuento & "CODIGO GANADOR: " & cNull(rsTemp.Rows(0)("coddesc")) & "<br>"
        End If

        'Cargamos las cadenas
        Dim sCadena As String = ""
        Dim rs As Object

        sCadena = "SELECT 'SYS' AS 'usuario', 'SYS' AS 'nombre'"
        ' Each query runs only while the previous one returned "Ok.". The first other value stays
        ' in rs and becomes the text shown by the error branch at the end.
        rs = r.ReportQuery("venta", "SELECT * FROM ventas WHERE venta = " & sVenta, ConnectionString)
        If rs = "Ok." Then rs = r.ReportQuery("pedidos", "SELECT pedcli, cliente FROM pedidos WHERE pedido =  " & sVenta, ConnectionString)
        ' The LEFT JOIN with partvtaopciones repeats a line once per option, each copy carrying
        ' that option's description in descrip2. A line without options is kept once, with
        ' descrip2 ''.
        If rs = "Ok." Then rs = r.ReportQuery("partidas", "SELECT partvta.*, ISNULL(prods.descrip, '') As 'descrip2' FROM partvta LEFT JOIN partvtaopciones ON partvta.id_salida = partvtaopciones.Id_salida LEFT JOIN prods ON partvtaopciones.articulo = prods.articulo WHERE partvta.venta = " & sVenta, ConnectionString)
        If rs = "Ok." Then rs = r.ReportQuery("clientes", "SELECT * FROM clients WHERE cliente = '" & Replace(rsNew.Rows(0)("cliente").ToString.Trim, "'", "''") & "'", ConnectionString)
        If rs = "Ok." Then rs = r.ReportQuery("usuario", sCadena, ConnectionString)

        Dim rsSuc As DataTable
        Dim rsClaveSuc As DataTable
        Dim sucursal As String = rsNew.Rows(0)("sucursal").ToString.Trim
        ' Branch codes starting with "3" are replaced by SucursalNueva from ClaveSucursales. The
        ' replacement code is used for the branch lookup, the header and the PDF folder and file
        ' name.
        If sucursal.StartsWith("3") Then

            rsClaveSuc = sql.SQLTable("SELECT * FROM ClaveSucursales WHERE sucursal = '" & Replace(rsNew.Rows(0)("sucursal").ToString, "'", "''") & "'")
            If rsClaveSuc.Rows.Count = 0 Then
                LogErrorFile("Error: Sucursal no existe: " & sucursal)
                Exit Sub
            End If
            sucursal = rsClaveSuc.Rows(0)("SucursalNueva")
        End If
        rsSuc = sql.SQLTable("SELECT * FROM sucursal WHERE sucursal = '" & Replace(sucursal, "'", "''") & "'")
        ' Without a branch row the header cannot be built, so the sale is logged and no PDF is
        ' written.
        If rsSuc.Rows.Count = 0 Then
            LogErrorFile("Error: Sucursal no existe: " & sucursal)
            Exit Sub
        End If

        'Agregamos cabecera
        Dim TextHeader As Object
        ' The header begins with the branch code, description and address, then a blank line and
        ' the fixed issuer lines, each ending in vbCrLf.
        TextHeader = sucursal & " " & rsSuc.Rows(0)("descrip") & vbCrLf &
                     rsSuc.Rows(0)("direccion") & vbCrLf &
                     vbCrLf
        TextHeader = TextHeader & "PANADERIA EJEMPLO, S.A. DE C.V." & vbCrLf
        TextHeader = TextHeader & "RFC: XAXX010101000" & vbCrLf
        TextHeader = TextHeader & "CALLE MUESTRA No. 100" & vbCrLf
        TextHeader = TextHeader & "COL. CENTRO, C.P. 00000" & vbCrLf
        TextHeader = TextHeader & "CIUDAD MODELO." & vbCrLf
        TextHeader = TextHeader & vbCrLf
        TextHeader = TextHeader & "REGIMEN GENERAL DE LEY PERSONAS MORALES" & vbCrLf


        ' The header travels as a string literal in a one-row SELECT, so its single quotes are
        ' doubled; otherwise a branch description containing an apostrophe would end the literal
        ' early.
        sQuery = "SELECT '" & Replace(TextHeader, "'", "''") & "' AS 'TextHeader', '*** GRACIAS POR SU COMPRA ***' AS 'Textend'"
        If rs = "Ok." Then rs = r.ReportQuery("encabezadoypie", sQuery, ConnectionString)
        ' Variables are added and the PDF exported only when every query in the chain returned
        ' "Ok.".
        If rs = "Ok." Then
            'Imprimimos solo si todo salio OK
            r.AddVariable("Empresa", sEmpresa)
            r.AddVariable("encabezado", encabezado)
            r.AddVariable("DesglosarImpuesto", sDesglosarImpuesto)
            r.AddVariable("totalConLetra", sTotalConLetra)
            r.AddVariable("idrh", sIDRH)
            r.AddVariable("lms", sWhere)
            ' ObtieneFiliales is "1" only for a sale with cliente "SYS", an empty filiales and a
            ' promotion discount above 1. With the 4.64 total from the example above it is "1",
            ' and with 0.50 it would be "0".
            If cNull(rsNew.Rows(0)("filiales")) = "" And cNull(rsNew.Rows(0)("cliente")) = "SYS" Then
                If nDescuentoTot > 1 Then
                    r.AddVariable("ObtieneFiliales", "1")
                Else
                    r.AddVariable("ObtieneFiliales", "0")

                End If
            Else
                r.AddVariable("ObtieneFiliales", "0")
            End If

            ' The "$ ##,##0.00" pattern gives "$ 1,234.50" for 1234.5 and "$ 0.00" for 0.
            r.AddVariable("nDescuentoTotal2", Format(nDescuentoTotParcial2, "$ ##,##0.00"))
            r.AddVariable("nImporteOrigen", Format(nImporteOri, "$ ##,##0.00"))
            r.AddVariable("GanadorMuffin", GanadorMuffin)
            r.AddVariable("CodigoDescuento", CodigoDescuento)

            r.AddVariable("bbva", bbva)
            r.AddVariable("Condicion", Condicion)
            r.AddVariable("promocion", promocion)
            r.AddVariable("cuenta", "")
            r.AddVariable("linkautofactura", "")
            r.SincronizaDatos()
            Dim sFolder As String
            Dim sFecha As Date
            sFecha = rsNew.Rows(0)("f_emision")
            ' Tickets are filed by issue date and branch under C:/Tickets/{yyyyMMdd}/{branch}/,
            ' and the folder is created on first use. The file name joins branch, station and
            ' no_referen, for example "101-CAJA1-55.pdf".
            sFolder = "C:/Tickets/" & sFecha.ToString("yyyyMMdd") & "/" & sucursal & "/"
            If Directory.Exists(sFolder) = False Then Directory.CreateDirectory(sFolder)
            Dim sArchivo As String
            sArchivo = sFolder & sucursal & "-" & rsNew.Rows(0)("estacion").ToString.Trim & "-" & rsNew.Rows(0)("no_referen") & ".pdf"
            ConsoleWrite("Generando Ticket: " & sFecha & "-->" & sArchivo)
            ' An existing PDF is left as it is and nothing is exported, so generating the same
            ' sale again does not overwrite its ticket.
            If File.Exists(sArchivo) Then
                Exit Sub
            End If


            r.ExportToPDF(sArchivo)
        Else
            ' The failing value from the chain goes into the message text, packed as "?Name=value"
            ' parameters for the MENSAJE script. EjecutaNetScript reports its own failures in its
            ' return value, which is not used here.
            EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=Error, no se puede mostrar el reporte" & vbCrLf & vbCrLf & rs & "?Imagen=4?Titulo=FenriBex POS", Nothing)
        End If
    End Sub

End Class
