' Uploads finished sales from the local database to a cloud service as XML, one document per sale.
' Main wraps salvaVentaEnAzure, which opens the connection, reads the account row from cfd_datos,
' starts the SQLCloud session and stops early if it reports an error or no authorization. It then
' takes up to 100 unsent sales and builds a venta33 document for each, with header attributes, a
' partidas block from the sale lines, and text escaped by xmlCodes. It sends the document with
' insertPOSString and marks the sale as sent only on an "Ok." reply. logErrorFile writes problems
' to a daily text file and to the console, and ConnectionString and AppPath must be set before
' Main is called.
Imports SQLCloudV24

Public Class MainClass
    Public ConnectionString As String = ""
    Public sq As New SQLCloud
    Public sql As New SQLServerTools()
    Public pos
    Public AppPath As String
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Callers read the outcome from ReturnValue, which holds "Ok." or the full exception text; any
    ''' exception from the upload ends the whole batch here.
    ''' </summary>
    Public Sub Main()
        Try
            salvaVentaEnAzure()
            ReturnValue = "Ok."
        Catch ex As Exception
            logErrorFile("Error en salvaVentaEnAzure 0: " & ex.ToString)
            Console.WriteLine(ex.ToString)
            ReturnValue = ex.ToString
        End Try

    End Sub

    Public Sub salvaVentaEnAzure()
        ' Set first because the next query passes no connection string of its own.
        sql.SetConnection(ConnectionString)
        Dim dAzure As DataTable = sql.SQLTable("SELECT * FROM cfd_datos")
        If dAzure.Rows.Count = 0 Then
            logErrorFile("No se han capturado los datos de la cuenta de la nube")
            Exit Sub
        End If
        ' Only the first cfd_datos row is used for the account credentials.
        sq.StartSQLCloud(dAzure.Rows(0)("usuarioAzure"), dAzure.Rows(0)("passwordazure"))

        ' The error message is checked before the authorization flag, so a service error is logged
        ' in preference to a refusal.
        If Not String.IsNullOrEmpty(sq.errorMensaje) Then
            logErrorFile("Error en servicio: " & sq.errorMensaje)
            Exit Sub
        End If

        If Not sq.authorizedAccess Then
            logErrorFile("Error no se autorizo el acceso a la cuenta")
            Exit Sub
        End If
        Dim tools As New GlobalFunctions

        '***************************************************************************************************************************************
        Dim dv As DataTable = sql.SQLTable("SELECT TOP 100 * FROM ventas WHERE statusazure IS NULL AND GUID IS NOT NULL AND ( tipo_doc = 'REM' OR tipo_doc = 'DEV' OR tipo_doc = 'FAC' ) AND estado = 'CO' AND cierre = 0", ConnectionString)
        Dim dAzure2 As DataTable = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If dAzure2.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim xml As String, dCliente As DataTable, fecha As Date, vence As Date

        ' Each sale is sent on its own, so one failed upload does not stop the rest of the batch.
        For Each rw As DataRow In dv.Rows
            xml = ""
            '                                                           ----------------------->  conversion de azure-123
            Dim azure As String = dAzure2.Rows(0).Item("rfcazure").ToString.Trim
            xml = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf

            xml &= "<venta33" & vbCrLf

            xml &= " RFC='" & azure & "'" & vbCrLf
            xml &= " GUID='" & rw.Item("GUID").ToString.Trim.ToUpper & "'" & vbCrLf
            xml &= " dispositivo='" & dAzure2.Rows(0).Item("iddispositivo") & "'" & vbCrLf
            xml &= " sucursal='" & dAzure2.Rows(0).Item("areadenegocio") & "'" & vbCrLf
            xml &= " venta='" & rw.Item("venta") & "'" & vbCrLf
            xml &= " cliente='" & rw.Item("cliente") & "'" & vbCrLf

            ' Without a matching client the name is written empty rather than failing the sale.
            dCliente = sql.SQLTable("SELECT * FROM clients WHERE cliente = '" & rw.Item("cliente").ToString.Replace("'", "''") & "'", ConnectionString)
            If dCliente.Rows.Count > 0 Then
                xml &= " nombreDeCliente='" & xmlCodes(dCliente.Rows(0).Item("nombre").ToString) & "'" & vbCrLf

            Else

                xml &= " nombreDeCliente=''" & vbCrLf

            End If
            xml &= " seguimiento=''" & vbCrLf

            xml &= " observaciones=''" & vbCrLf
            ' Written empty as a placeholder; it is filled in further down once the cheque number
            ' is known.
            xml &= " numeroDeCuenta=''" & vbCrLf

            xml &= " banco=''" & vbCrLf

            xml &= " cuenta=''" & vbCrLf
            xml &= " email=''" & vbCrLf

            '------------------------------------------------------------------------------------------------------- poner vendedore
            xml &= " vendedor='" & rw.Item("vend") & "'" & vbCrLf
            Dim strm As String = ""
            ' Concatenating with an empty string turns a DBNull value into "", so IsNullOrEmpty
            ' treats a null column as empty.
            If Not String.IsNullOrEmpty(strm & dAzure2.Rows(0).Item("dominios")) Then
                xml &= " dominios='" & dAzure2.Rows(0).Item("dominios") & "'" & vbCrLf

            Else
                xml &= " dominios=''" & vbCrLf

            End If
            '                             ---------------------->resatuar fechas "yyyy-MM-dd"
            fecha = rw.Item("f_Emision")
            vence = rw.Item("f_venc")
            xml &= " fechaEmision='" & fecha.ToString("yyyy-MM-dd") & "'" & vbCrLf
            xml &= " vencimiento='" & vence.ToString("yyyy-MM-dd") & "'" & vbCrLf

            xml &= " horaEmision='" & rw.Item("usuhora") & "'" & vbCrLf
            xml &= " moneda='MXN'" & vbCrLf
            xml &= " tipodecambio='1'" & vbCrLf
            xml &= " serieDocumento='" & rw.Item("serieDocumento") & "'" & vbCrLf
            xml &= " folio='" & rw.Item("no_referen") & "'" & vbCrLf
            xml &= " estacion='" & rw.Item("estacion") & "'" & vbCrLf
            xml &= " usuario='" & rw.Item("usuario") & "'" & vbCrLf
            xml &= " usufecha='" & rw.Item("usufecha") & "'" & vbCrLf
            xml &= " usuhora='" & rw.Item("usuhora") & "'" & vbCrLf

            xml &= " impuesto='" & tools.FormatoDecimal(rw.Item("impuesto")) & "'" & vbCrLf
            ' The total is net amount plus tax, for example importe 100 and impuesto 16 give
            ' FormatoDecimal(116).
            xml &= " total='" & tools.FormatoDecimal(rw.Item("importe") + rw.Item("impuesto")) & "'" & vbCrLf

            xml &= " importePagado='" & rw.Item("importe") + rw.Item("impuesto") & "'" & vbCrLf

            xml &= " tipodoc='" & rw.Item("tipo_doc") & "'" & vbCrLf
            ' The payment form uses the concept's description when concxc has it, otherwise the
            ' raw concept code.
            Dim dBanco As DataTable = sql.SQLTable("SELECT * FROM concxc WHERE CLAVE_CON = '" & rw.Item("concepto1").ToString.Replace("'", "''") & "'", ConnectionString)

            If dBanco.Rows.Count > 0 Then
                xml &= " formadepago='" & xmlCodes(dBanco.Rows(0).Item("descrip").ToString) & "'" & vbCrLf
            Else
                xml &= " formadepago='" & xmlCodes(rw.Item("concepto1").ToString) & "'" & vbCrLf
            End If
            If Not String.IsNullOrEmpty("" & rw.Item("numerocheque")) Then
                ' Replaces the empty placeholder written earlier; the pattern includes the line
                ' break, so it matches only that attribute line.
                xml = xml.Replace(" numeroDeCuenta=''" & vbCrLf, " numeroDeCuenta='" & xmlCodes(rw.Item("numerocheque").ToString) & "'" & vbCrLf)

            End If
            xml &= " latitud='" & dAzure2.Rows(0).Item("latitud") & "'" & vbCrLf
            xml &= " longitud='" & dAzure2.Rows(0).Item("longitud") & "'" & vbCrLf

            xml &= ">" & vbCrLf

            xml &= "<partidas>" & vbCrLf
            ' The inner join leaves out any sale line whose article has no row in prods.
            Dim part As DataTable = sql.SQLTable("SELECT partvta.*, prods.costo as costopromedio, prods.costo_u as costoUltimo, prods.impuesto as cimpuesto, prods.unidad as unidad, prods.claveprodserv, prods.claveunidad FROM partvta INNER JOIN prods ON partvta.articulo = prods.articulo WHERE partvta.venta = " & rw.Item("venta"), ConnectionString)

            Dim subtotal As Decimal = 0
            Dim impuestoPartida As Decimal = 0
            For Each rp As DataRow In part.Rows
                xml &= "<partida " & vbCrLf
                xml &= " id='" & rp.Item("id_salida") & "'" & vbCrLf
                xml &= " sku='" & xmlCodes(rp.Item("articulo").ToString.Trim.ToUpper) & "'" & vbCrLf
                xml &= " idpartida='" & rp.Item("puid").ToString.Trim.ToUpper & "'" & vbCrLf
                xml &= " descripcion='" & xmlCodes(rp.Item("observ").ToString.Trim) & "'" & vbCrLf
                xml &= " precio='" & tools.FormatoDecimal(rp.Item("precio")) & "'" & vbCrLf
                xml &= " cantidad='" & tools.FormatoDecimal(rp.Item("cantidad")) & "'" & vbCrLf

                fecha = rp.Item("usufecha")
                xml &= " fecha='" & fecha.ToString("yyyy-MM-dd") & "'" & vbCrLf
                xml &= " hora='" & rp.Item("usuhora") & "'" & vbCrLf
                ' A null or empty unit is written as NA.
                If String.IsNullOrEmpty("" & rp.Item("unidad")) Then
                    xml &= " unidad='NA'" & vbCrLf
                Else
                    xml &= " unidad='" & xmlCodes(rp.Item("unidad")) & "'" & vbCrLf
                End If

                xml &= " descuento='" & tools.FormatoDecimal(rp.Item("descuento")) & "'" & vbCrLf
                xml &= " costoPromedio='" & tools.FormatoDecimal(rp.Item("costopromedio")) & "'" & vbCrLf

                xml &= " costoUltimo='" & tools.FormatoDecimal(rp.Item("costoUltimo")) & "'" & vbCrLf

                xml &= " sku2='" & xmlCodes(rp.Item("clave").ToString.Trim.ToUpper) & "'" & vbCrLf
                xml &= " descripcion2='" & xmlCodes(rp.Item("prdescrip").ToString.Trim.ToUpper) & "'" & vbCrLf
                xml &= " cantidad2='" & tools.FormatoDecimal(rp.Item("prcantidad")) & "'" & vbCrLf
                xml &= " cuentaPredial=''" & vbCrLf
                xml &= " almacen='" & rp.Item("almacen") & "'" & vbCrLf


                ' The tax of the line, as a percentage of price times quantity, less the percentage
                ' discount: for example, 100 * 2 * (16 / 100) * (1 - 10 / 100) = 28.8.
                impuestoPartida = ((rp.Item("precio") * rp.Item("cantidad")) * (rp.Item("impuesto") / 100)) * (1 - (rp.Item("descuento") / 100))

                subtotal = subtotal + impuestoPartida
                xml &= " importeImpuesto='" & tools.FormatoDecimal(impuestoPartida) & "'" & vbCrLf
                xml &= " ClaveProdServ='" & rp.Item("claveprodserv") & "'" & vbCrLf

                xml &= " claveUnidadSAT='" & rp.Item("claveunidad") & "'" & vbCrLf
                xml &= " impuestoCalculado='0'" & vbCrLf

                xml &= ">" & vbCrLf

                ' Each line carries a single tax element, reusing the product's tax name and the
                ' line's percentage and amount.
                xml &= "<impuestos>"
                xml &= " <impuesto "
                xml &= " nombreImpuesto='" & xmlCodes(rp.Item("cimpuesto")) & "'" & vbCrLf
                xml &= " porcentajeImpuesto='" & xmlCodes(rp.Item("impuesto")) & "'" & vbCrLf
                xml &= " tipoImpuesto='traslado'" & vbCrLf
                xml &= " ambito='federal'" & vbCrLf
                xml &= " importeImpuesto='" & tools.FormatoDecimal(impuestoPartida) & "'" & vbCrLf
                xml &= " >"
                xml &= " </impuesto>"
                xml &= "</impuestos>"
                xml &= "</partida>" & vbCrLf
            Next
            xml &= "</partidas>" & vbCrLf


            ' The closing tag matches the root opened above; the document is complete only after
            ' the lines loop.
            xml &= "</venta33>" & vbCrLf

            ' The sale GUID is passed as the key alongside the document text.
            Dim resultado As String = sq.insertPOSString(rw.Item("GUID"), xml)
            Console.WriteLine("-->" & resultado)
            ' Prints the derived file name: the RFC in lower case with each ampersand changed to
            ' 0-0, a dash, the GUID in lower case, then .xml.
            Console.WriteLine(azure.ToLower.Trim.Replace("&", "0-0") & "-" & rw.Item("GUID").ToString.Trim.ToLower & ".xml")
            Console.WriteLine(resultado)
            ' A failed sale is logged and left unflagged, so its statusazure stays NULL and the
            ' next run picks it up again.
            If resultado <> "Ok." Then
                logErrorFile("Error al subir venta -->" & rw.Item("GUID").ToString.Trim.ToLower & resultado)
                Console.WriteLine("Error al subir venta -->" & rw.Item("GUID").ToString.Trim.ToLower & resultado)
                Continue For
            End If
            ' Flagging here, after a successful reply, is what keeps a sale from being sent twice.
            sql.SQLExec("UPDATE ventas SET statusazure = 1 WHERE venta = " & rw.Item("venta"))
        Next


    End Sub

    ''' <summary>
    ''' Ampersands must be escaped first; otherwise the entities added by later replacements would
    ''' be escaped again. For example A&amp;B's becomes A&amp;amp;B&amp;apos;s.
    ''' </summary>
    Function xmlCodes(ByVal s As String) As String
        s = s.Replace("&", "&amp;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        s = s.Replace("'", "&apos;")
        s = s.Replace("""", "&quot;")
        Return s
    End Function

    Public Sub logErrorFile(ByVal sData As String)
        sData += vbCrLf
        Dim sql As New SQLCloudTools
        ' One log file per day under AppPath\Temp, named SalvaVentasLog plus the current date in
        ' yyyyMMdd form.
        Dim filePath = String.Format("{0}\SalvaVentasLog{1:yyyyMMdd}.txt", AppPath & "\Temp", Now)
        Try
            ' A failed file write is ignored, so the message still reaches the console below.
            System.IO.File.AppendAllText(filePath, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
