Imports CFDI
Imports System.IO
Imports System.Net
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports DPUruNet


Partial Public Class SQLCloud


    ''' <summary>
    ''' Pages through the billing RFC's invoice rows: only RowKeys sorting after the given one
    ''' match, so passing the last RowKey received fetches just the newer rows. Without a started
    ''' session, or on failure, it returns Nothing and the reason is left in MensajeError.
    ''' </summary>
    Function obtieneFacturas32(ByVal RowKey As String) As List(Of descargaFactura)

        ' MensajeError is shared by every method here, so it is cleared on entry; otherwise a
        ' stale error from an earlier call would look like this call's result.
        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If

        ' Single quotes are doubled as OData string literals require; RowKey ab'c becomes RowKey
        ' gt 'ab''c'. The partition is the upper-cased RFC.
        Dim s As String = "PartitionKey eq '" + rfcFacturacion().Trim.ToUpper() + "' and RowKey gt '" + RowKey.Replace("'", "''") + "'"

        Try
            Dim l As New descargaFactura
            Return l.obtenerFacturas32(s)
        Catch ex As Exception
            MensajeError = "Error: " + ex.ToString
            Return Nothing
        End Try

    End Function

    Function obtieneFacturas(ByVal timeStamp As String) As List(Of Facturasporfecha33)

        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If

        ' The timestamp goes verbatim inside the datetime'...' literal, so the caller must pass a
        ' form the Table service parses, such as an ISO 8601 UTC time.
        Dim s As String = "Timestamp gt datetime'" + timeStamp + "'"

        Try
            Dim l As New Facturasporfecha33(Me)
            Return l.obtenerFacturasPorFecha(s)
        Catch ex As Exception
            MensajeError = "Error: " + ex.ToString
            Return Nothing
        End Try

    End Function


    Function obtienePedidos(ByVal RowKey As String) As List(Of downloadPedidos)

        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If

        ' Unlike the invoice filter, the partition here is the lower-cased account, and RowKey is
        ' inserted as given.
        Dim s As String = "PartitionKey eq '" + getAccount().Trim.ToLower + "' and RowKey gt '" + RowKey + "'"

        Try
            Dim l As New downloadPedidos("", "")
            Return l.obtenerPedidos(s)
        Catch ex As Exception
            MensajeError = "Error: " + ex.ToString
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads blob pedido-&lt;guid&gt;.xml from container pedidos-&lt;account&gt;, both lowercased,
    ''' and deserialises it with restorePedido. insertaPedido names the container after the order's
    ''' RFC, so the blob is found here when that RFC equals the account.
    ''' </summary>
    Function obtienePedido(ByVal RowKey As String) As pedido

        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If

        Dim Guid As String = RowKey

        Try

            Dim s As New POSStorage(getAccount(), "pedidos-" + getAccount.Trim.ToLower)
            Dim data As String = s.downloadString("pedido-" + Guid.Trim.ToLower() + ".xml")
            Return restorePedido(data)

        Catch ex As Exception
            MensajeError = "Error: " + ex.ToString
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fetches the same order blob as raw XML over its public HTTPS address, with the storage
    ''' account picked by storageName. On failure it returns the error text itself, not Nothing, so
    ''' callers must check for the "Error: " prefix.
    ''' </summary>
    Function obtienePedidoXML(ByVal RowKey As String) As String

        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If

        Dim Guid As String = RowKey

        Try

            ' WebClient sends no storage credentials, so the request carries no account key.
            Dim myClient As WebClient = New WebClient
            Dim STORAGE As String = storageName(getAccount())
            Dim url As String = "https://" + STORAGE + ".blob.core.windows.net/pedidos-" + getAccount().Trim.ToLower + "/pedido-" + Guid.Trim.ToLower + ".xml"
            Return myClient.DownloadString(url)

        Catch ex As Exception
            MensajeError = "Error: " + ex.ToString
            Return MensajeError
        End Try

    End Function

    Private Function storageName(ByVal account As String) As String

        ' An empty account makes Substring throw; obtienePedidoXML catches this and returns the
        ' error text.
        Dim block As String = account.Trim.ToUpper.Substring(0, 1).ToUpper
        ' Example: account acme gives A, which maps to ventas1; 5shop gives 5, which matches no
        ' case and falls through to ventas9.
        Select Case block
            Case "0", "A", "B", "C"
                Return "ventas1"
            Case "1", "D", "E", "F"
                Return "ventas2"
            Case "G", "H", "I"
                Return "ventas3"
            Case "J", "K", "L"
                Return "ventas4"
            Case "M", "N", "O"
                Return "ventas5"
            Case "P", "Q", "R"
                Return "ventas6"
            Case "S", "T", "U"
                Return "ventas7"
            Case "V", "W", "X"
                Return "ventas8"
            Case "Y", "Z"
                Return "ventas9"
        End Select

        Return "ventas9"

    End Function

    ''' <summary>
    ''' Stores an order in three steps: the raw XML blob, a pedidoazure row holding the summary
    ''' fields, and a downloadPedidos row. Each step runs only if the one before succeeded. A
    ''' failure partway leaves the earlier writes in place and returns "Error: " plus the exception.
    ''' </summary>
    Function insertaPedido(ByVal xmlData As String) As String

        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If

        Try

            ' Deserialising first means malformed XML fails before anything is written, and it
            ' supplies the RFC and GUID used to build every key below.
            Dim p As pedido = restorePedido(xmlData)
            Dim pos As New POS
            Dim s As New POSStorage(getAccount(), "pedidos-" + p.RFC.Trim.ToLower)
            ' Blob names use the lowercased RFC and GUID, while the table rows below use
            ' upper-cased keys; readers must apply the same casing.
            s.upload("pedido-" + p.GUID.Trim.ToLower + ".xml", xmlData)
            Dim azure As New pedidoazure(p.RFC.Trim.ToUpper, p.GUID.Trim.ToUpper)

            azure.status = p.status
            azure.fechaEmision = p.fechaEmision
            azure.horaEmision = p.horaEmision
            azure.cliente = p.cliente
            azure.nombreDeCliente = p.nombreDeCliente
            azure.email = p.email
            azure.vendedor = p.vendedor
            azure.moneda = p.moneda
            azure.tipodecambio = p.tipodecambio
            azure.serieDocumento = p.serieDocumento
            azure.folio = p.folio
            azure.estacion = p.estacion
            azure.usuario = p.usuario
            azure.usufecha = p.usufecha
            azure.usuhora = p.usuhora
            azure.areadenegocio = p.areadenegocio
            azure.dispositivo = p.dispositivo
            azure.importe = p.importe
            azure.impuesto = p.impuesto
            azure.total = p.total
            azure.insertOrUpdate()

            ' A second row with the same upper-cased RFC and GUID pair is written after the
            ' summary row.
            Dim downloadPedido As New downloadPedidos(p.RFC.Trim.ToUpper, p.GUID.Trim.ToUpper)
            downloadPedido.insertOrUpdate()

        Catch ex As Exception
            Return "Error: " + ex.ToString
        End Try

        Return "Ok."
    End Function

    ''' <summary>
    ''' Writes a pagos row and a matching downloadPagos row, both keyed by the upper-cased rfc and
    ''' guid. importe, fecha and hora are stored as the strings received, without parsing.
    ''' </summary>
    Function insertaPago(ByVal rfc As String, ByVal guid As String, ByVal guidPedido As String, ByVal formaDePago As String, ByVal descripcion As String, ByVal usuario As String, ByVal fecha As String, ByVal hora As String, ByVal importe As String) As String

        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If

        Try

            Dim azure As New pagos(rfc.Trim.ToUpper, guid.Trim.ToUpper)

            ' guidPedido is upper-cased to match the RowKey casing insertaPedido gives pedidoazure
            ' rows.
            azure.guidPedido = guidPedido.Trim.ToUpper
            azure.formaDePago = formaDePago
            azure.descripcion = descripcion
            azure.usuario = usuario
            azure.fecha = fecha
            azure.hora = hora
            azure.importe = importe
            azure.insertOrUpdate()

            Dim downloadPago As New downloadPagos(rfc.Trim.ToUpper, guid.Trim.ToUpper)
            downloadPago.insertOrUpdate()

        Catch ex As Exception
            Return "Error: " + ex.ToString
        End Try

        Return "Ok."
    End Function

    ''' <summary>
    ''' A read-modify-write: only status changes. Unlike the other writers, errors return only
    ''' exc.Message.
    ''' </summary>
    Function cambiaStatusPedido(ByVal [key] As String, ByVal rfc As String, ByVal guidPedidos As String, ByVal status As String) As String

        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If

        Try
            Dim azure As New pedidoazure(rfc.Trim.ToUpper, guidPedidos.Trim.ToUpper)
            ' The stored fields are loaded first, so the write carries them along with the new
            ' status instead of sending a row that holds only keys and status.
            azure.getPedido()
            azure.status = status
            azure.insertOrUpdate()
        Catch exc As Exception
            Return "Error: " + exc.Message
        End Try

        Return "Ok."
    End Function

    ''' <summary>
    ''' XmlSerializer throws InvalidOperationException on XML that does not match pedido. There is
    ''' no Try here, so the exception reaches the caller, whose own Try turns it into an error
    ''' result.
    ''' </summary>
    Public Function restorePedido(ByVal xmlData As String) As pedido
        Dim STR As XmlSerializer = New XmlSerializer(GetType(pedido))
        Dim TR As IO.StringReader = New IO.StringReader(xmlData)
        Return DirectCast(STR.Deserialize(TR), pedido)
    End Function

    Function obtieneFacturaFromRowKey(ByVal RowKey As String) As CFDI.CFDI40
        ' Everything from character index 28 on is taken as the UUID. A RowKey shorter than 28
        ' characters makes Substring throw ArgumentOutOfRangeException outside any Try.
        Return obtieneFactura(RowKey.Substring(28))
    End Function

    ''' <summary>
    ''' Loads an invoice of the billing RFC from container cfdis-&lt;rfc&gt;: the CFDI XML from
    ''' &lt;rfc&gt;-&lt;UUID&gt;.xml and its addenda from &lt;rfc&gt;-&lt;UUID&gt;-Addenda.xml. The
    ''' RFC is lowercased but the UUID is used as given, so its case must match the stored name.
    ''' </summary>
    Function obtieneFactura(ByVal UUID As String) As CFDI.CFDI40

        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If


        Try
            Dim sct As New SQLCloudTools
            Dim xmlCFDI As String = sct.obtieneString("cfdis-" + rfcFacturacion.Trim.ToLower, rfcFacturacion.Trim.ToLower + "-" + UUID + ".xml")
            Dim AddendaCFDI As String = sct.obtieneString("cfdis-" + rfcFacturacion.Trim.ToLower, rfcFacturacion.Trim.ToLower + "-" + UUID + "-Addenda.xml")

            Dim comprobante As New CFDI.CFDI40
            Dim res As String = comprobante.restauraString(xmlCFDI)


            ' restauraString reports failure through its return value rather than an exception, so
            ' anything other than "Ok." is copied into MensajeError and Nothing is returned.
            If res <> "Ok." Then

                MensajeError = "Error: " + res
                Return Nothing

            End If

            comprobante.Addenda(AddendaCFDI)
            ' The addenda text is attached first and then inserted into the restored comprobante.
            comprobante.InsertAddenda()

            ' Success sets MensajeError to "Ok.", whereas the list methods leave it empty on
            ' success.
            MensajeError = "Ok."
            Return comprobante

        Catch ex As Exception
            MensajeError = "Error: " + ex.ToString
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Does the same as obtieneFactura for any RFC. It is gated by comparing key with a fixed
    ''' string instead of AccessGranted, so it works without a started session.
    ''' </summary>
    Function obtieneCFDI(ByVal [key] As String, ByVal rfc As String, ByVal UUID As String) As CFDI.CFDI40

        MensajeError = ""

        If [key] <> "<CFDI_ACCESS_KEY>" Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If


        Try
            Dim sct As New SQLCloudTools
            Dim xmlCFDI As String = sct.obtieneString("cfdis-" + rfc.Trim.ToLower, rfc.Trim.ToLower + "-" + UUID + ".xml")
            Dim AddendaCFDI As String = sct.obtieneString("cfdis-" + rfc.Trim.ToLower, rfc.Trim.ToLower + "-" + UUID + "-Addenda.xml")

            Dim comprobante As New CFDI.CFDI40
            Dim res As String = comprobante.restauraString(xmlCFDI)


            If res <> "Ok." Then

                MensajeError = "Error: " + res
                Return Nothing

            End If

            comprobante.Addenda(AddendaCFDI)
            comprobante.InsertAddenda()

            MensajeError = "Ok."
            Return comprobante

        Catch ex As Exception
            MensajeError = "Error: " + ex.ToString
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Does the same as obtieneFactura, but the container and blob names use the issuer's RFC, for
    ''' invoices received from another party.
    ''' </summary>
    Function obtieneFacturaCompra(ByVal UUID As String, ByVal emisor As String) As CFDI.CFDI40

        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If


        Try
            Dim sct As New SQLCloudTools
            Dim xmlCFDI As String = sct.obtieneString("cfdis-" + emisor.Trim.ToLower, emisor.Trim.ToLower + "-" + UUID + ".xml")
            Dim AddendaCFDI As String = sct.obtieneString("cfdis-" + emisor.Trim.ToLower, emisor.Trim.ToLower + "-" + UUID + "-Addenda.xml")

            Dim comprobante As New CFDI.CFDI40
            Dim res As String = comprobante.restauraString(xmlCFDI)


            If res <> "Ok." Then

                MensajeError = "Error: " + res
                Return Nothing

            End If

            comprobante.Addenda(AddendaCFDI)
            comprobante.InsertAddenda()

            MensajeError = "Ok."
            Return comprobante

        Catch ex As Exception
            MensajeError = "Error: " + ex.ToString
            Return Nothing
        End Try

    End Function

    Function obtienePagos(ByVal RowKey As String) As List(Of downloadPagos)

        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If

        ' Paging works as in obtienePedidos: lower-cased account partition, with RowKey greater
        ' than the last one seen.
        Dim s As String = "PartitionKey eq '" + getAccount.Trim.ToLower + "' and RowKey gt '" + RowKey + "'"

        Try
            Dim l As New downloadPagos
            Return l.obtenerPagos(s)
        Catch ex As Exception
            MensajeError = "Error: " + ex.ToString
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns one payment as a small hand-built XML document, or the storage message when the
    ''' lookup did not report "Ok.". Callers can tell the two apart by the leading &lt;pago&gt;.
    ''' </summary>
    Function obtenerPago(ByVal GuidPago As String) As String

        MensajeError = ""

        If Not AccessGranted Then

            MensajeError = "Errror: No se ha iniciado con el metodo StartSQLCloud"
            Return Nothing

        End If

        Dim r As New pagos(getAccount, GuidPago)
        r.getPago()

        If r.Mensaje = "Ok." Then

            Dim s As String = ""
            s += "<pago>" + vbCrLf
            s += "   <cuenta>" + r.PartitionKey + "</cuenta>" + vbCrLf
            s += "   <guid>" + r.RowKey + "</guid>" + vbCrLf
            ' descripcion goes through SecurityElement.Escape, so &, <, > and quotes in free text
            ' keep the XML well formed; the other fields are written as stored.
            s += "   <descripcion>" + System.Security.SecurityElement.Escape(r.descripcion) + "</descripcion>" + vbCrLf
            s += "   <fecha>" + r.fecha + "</fecha>" + vbCrLf
            s += "   <hora>" + r.hora + "</hora>" + vbCrLf
            s += "   <importe>" + r.importe + "</importe>" + vbCrLf
            s += "   <usuario>" + r.usuario + "</usuario>" + vbCrLf
            s += "   <guidPedido>" + r.guidPedido + "</guidPedido>" + vbCrLf
            s += "   <formaDePago>" + r.formaDePago + "</formaDePago>" + vbCrLf
            s += "</pago>" + vbCrLf

            Return s
        Else

            Return r.Mensaje

        End If


    End Function

    Function getGUIDVentaFromUUIDEgreso(ByVal cuenta As String, ByVal uuid As String) As String

        ' These three lookups each build ventasfacturadas from the same account and id pair they
        ' query with.
        Dim v As New ventasfacturadas(cuenta, uuid)
        Return v.getGUIDVentaFromUUIDEgreso(cuenta, uuid)

    End Function

    Function getGUIDVentaFromUUID(ByVal cuenta As String, ByVal uuid As String) As String

        Dim v As New ventasfacturadas(cuenta, uuid)
        Return v.getGUIDVentaFromUUIDFactura(cuenta, uuid)

    End Function

    Function getUUIDFromGuidVenta(ByVal cuenta As String, ByVal uuid As String) As String

        Dim v As New ventasfacturadas(cuenta, uuid)
        Return v.getUUIDFromGuidVenta(cuenta, uuid)

    End Function

    Function insertPOSString(ByVal guid As String, ByVal xmlVenta As String) As String
        Dim p As New POS
        ' Example: account AB&C and guid 1234 give container ventas-ab&c and blob
        ' ab0-0c-123433.xml. The ampersand is replaced in the blob name only. No session check is
        ' made before uploading.
        Return p.insertarPOSString("ventas-" + getAccount.Trim.ToLower, getAccount.ToLower.Trim.Replace("&", "0-0") + "-" + guid.Trim.ToLower + "33.xml", xmlVenta)
    End Function

    Function getPOSString(ByVal guid As String) As String
        If Not AccessGranted Then

            Return "No se ha activado la session de SQLCloud por favor use antes SQLCloud.StartSQLCloud"

        End If

        Dim Pos As New POS
        ' Builds the same names as insertPOSString, so a sale written there is read back here.
        Return Pos.obtienePOSString("ventas-" + getAccount.Trim.ToLower, getAccount.ToLower.Trim.Replace("&", "0-0") + "-" + guid.Trim.ToLower + "33.xml")
    End Function

    ''' <summary>
    ''' Takes the account as an argument and checks no session, so it can read another account's
    ''' sale.
    ''' </summary>
    Function getGlobalPOSString(ByVal account As String, ByVal guid As String) As String
        Dim Pos As New POS
        Return Pos.obtienePOSString("ventas-" + account.Trim.ToLower, account.ToLower.Trim.Replace("&", "0-0") + "-" + guid.Trim.ToLower + "33.xml")
    End Function

    ''' <summary>
    ''' Finds the invoice UUID of a sale: the ventasfacturadas row keyed by billing RFC and sale
    ''' GUID, returned as XML. The UUID attribute of the first venta node is the answer, or "Venta
    ''' no facturada" when there is none.
    ''' </summary>
    Function obtenerFacturaMedianteGUIDDeVenta(ByVal guid As String) As String


        If Not AccessGranted Then

            Return "No se ha activado la session de SQLCloud por favor use antes SQLCloud.StartSQLCloud"

        End If

        Dim ventas As New ventasfacturadas
        Dim rfc_facturacion As String = rfcFacturacion()

        Console.WriteLine("PartitionKey eq '" & rfc_facturacion & "' and RowKey eq '" + guid + "'")
        Dim data As String = ventas.obtenerventas("PartitionKey eq '" & rfc_facturacion & "' and RowKey eq '" + guid.Replace("'", "''") + "'", "")

        ' Any occurrence of Error: in the returned text, not just at the start, passes the text
        ' straight back.
        If data.IndexOf("Error:") >= 0 Then

            Return data

        End If

        Dim xml As New XmlDocument
        xml.LoadXml(data)

        Dim n As XmlNodeList = xml.SelectNodes("ventasfacturadas/venta")

        If n.Count > 0 Then

            Return n.Item(0).Attributes("UUID").InnerText
        End If

        Return "Venta no facturada"

    End Function

    ''' <summary>
    ''' Uses the class's AppPath, and a missing file still counts as success.
    ''' </summary>
    Function deleteParametersFile() As String

        Try

            Dim filePath As String = AppPath + "\configuracion\sqlcloud.xml"
            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If

            Return "Ok."

        Catch ex As Exception

            Return "Error: " + ex.ToString

        End Try

    End Function

    Function internetEnabled() As Boolean
        Return My.Computer.Network.IsAvailable
    End Function

    ''' <summary>
    ''' Saves the session state as XML in &lt;AppPath&gt;\configuracion\sqlcloud.xml. The AppPath
    ''' parameter shadows the class field, so this writes to the file deleteParametersFile removes
    ''' only when both paths are the same. A missing configuracion folder makes WriteAllText throw,
    ''' which returns "Error: ".
    ''' </summary>
    Function salvaParametros(ByVal AppPath As String) As String

        Try
            Dim xml As New StringBuilder
            xml.AppendLine("<sqlcloud>")
            xml.AppendLine("<account>" + System.Security.SecurityElement.Escape(getAccount()) + "</account>")
            ' Boolean values concatenated with & are written as True or False.
            xml.AppendLine("<AccessWebMi>" & AccessWebMi & "</AccessWebMi>")
            xml.AppendLine("<AccessWebMiAdmin>" & AccessWebMiAdmin & "</AccessWebMiAdmin>")
            xml.AppendLine("<rfc>" + System.Security.SecurityElement.Escape(rfc) + "</rfc>")
            xml.AppendLine("<AccessGranted>" & AccessGranted & "</AccessGranted>")
            xml.AppendLine("<url>" + System.Security.SecurityElement.Escape(m_url) + "</url>")
            xml.AppendLine("<ServidorCassandra>" + ServidorCassandra + "</ServidorCassandra>")
            xml.AppendLine("<servidorAzure>" + servidorAzure + "</servidorAzure>")
            xml.AppendLine("<POSServer>" + POSServer + "</POSServer>")
            xml.AppendLine("<machineId>" + m_machineId + "</machineId>")
            xml.AppendLine("<machineName>" + m_machineName + "</machineName>")
            xml.AppendLine("</sqlcloud>")

            Dim filePath As String = AppPath + "\configuracion\sqlcloud.xml"
            ' Deleting first and then writing replaces the whole file, so no content from an older
            ' save remains.
            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If

            File.WriteAllText(filePath, xml.ToString)


            Return "Ok."

        Catch ex As Exception

            Return "Error: " + ex.ToString

        End Try

    End Function



End Class
