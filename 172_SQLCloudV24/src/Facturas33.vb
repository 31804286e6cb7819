' Stores invoice records as Azure Table storage entities and lists them as XML text, one query
' segment per call. Facturas33 holds one invoice under the issuer RFC as PartitionKey and a UUID,
' optionally prefixed by a timestamp, as RowKey. Its keyed constructors open the account and table
' that insertar, update, insertOrUpdate and obtenerFactura use, so those calls need a keyed
' constructor rather than the empty one. Each listing function hands the next page back either as
' Base64 of the token's XML inside its output or in the public ContinuationTocken field.
' facturasglobales follows the same keyed read and write pattern for a second table holding serie
' and folio.
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
Imports System.IO
Imports System.Xml


''' <summary>
''' All stored columns are String properties, so amounts and dates are saved and compared as text,
''' not as numbers or dates.
''' </summary>
Public Class Facturas33
    Inherits TableEntity
    ''' <summary>
    ''' Set only by the keyed constructors; after New() it stays Nothing and every method that uses
    ''' it would fail.
    ''' </summary>
    Private storageAccount As CloudStorageAccount

    Public Property Correo As String
    Public Property Folio As String
    Public Property Serie As String
    Public Property rfcReceptor As String
    Public Property NombreReceptor As String
    Public Property fechaTimbrado As String
    Public Property PAC As String
    Public Property Estado As String
    Public Property tipo As String
    Public Property importe As String
    Public Property impuesto As String
    Public Property total As String
    Public Property moneda As String
    Public Property tipoDeCambio As String
    Public Property correoenviado As String
    ''' <summary>
    ''' Mensaje and the continuation members below are fields, not properties, so TableEntity's
    ''' reflection-based serialization neither writes nor reads them.
    ''' </summary>
    Public Mensaje As String

    Public ContinuationTockenString As String = ""
    ''' <summary>
    ''' Used by obtenerFacturas(filtro) as both input and output: Nothing asks for the first
    ''' segment, and a Nothing left after a call means there are no more segments.
    ''' </summary>
    Public ContinuationTocken As TableContinuationToken = Nothing
    Private Table As CloudTable
    Private tableClient As CloudTableClient

    ''' <summary>
    ''' The connection string returned by gf.keyString is parsed here, so a malformed value throws
    ''' before any table call.
    ''' </summary>
    Sub New(ByVal RFC As String, ByVal UUID As String)
        PartitionKey = RFC
        RowKey = UUID
        Dim key2 As String = gf.keyString(RFC, "KEY_PLACEHOLDER", "mycfdi")
        storageAccount = CloudStorageAccount.Parse(key2)
        tableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("Facturas33")
        ' Run on every construction, so each new instance costs a round trip to the service, but
        ' the table exists before insertar writes to it.
        Table.CreateIfNotExists()
    End Sub

    ''' <summary>
    ''' The stored RowKey is the plain concatenation, e.g. MyTimeStamp "A1" and UUID "X" give "A1X",
    ''' and later lookups must use that same combined key. Rows in a partition come back in RowKey
    ''' order, so a fixed-width prefix orders them by it.
    ''' </summary>
    Sub New(ByVal RFC As String, ByVal UUID As String, ByVal MyTimeStamp As String)
        PartitionKey = RFC
        RowKey = MyTimeStamp + UUID
        Dim key2 As String = gf.keyString(RFC, "KEY_PLACEHOLDER", "mycfdi")
        storageAccount = CloudStorageAccount.Parse(key2)
        tableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("Facturas33")
        Table.CreateIfNotExists()
    End Sub

    ''' <summary>
    ''' Retrieve(Of Facturas33) and TableQuery(Of Facturas33) need a parameterless constructor to
    ''' build entities from stored rows.
    ''' </summary>
    Sub New()

    End Sub


    ''' <summary>
    ''' Insert fails with a conflict when a row with the same PartitionKey and RowKey already
    ''' exists.
    ''' </summary>
    Public Sub insertar()
        Dim insertOperation As TableOperation = TableOperation.Insert(Me)
        Table.Execute(insertOperation)
    End Sub

    Public Sub update()
        ' With ETag "*" the replace is unconditional and overwrites any concurrent change. Replace
        ' still fails when the row does not exist.
        ETag = "*"
        Dim replaceOperation As TableOperation = TableOperation.Replace(Me)
        Table.Execute(replaceOperation)
    End Sub

    Public Sub insertOrUpdate()

        ' This sets Table to Facturas33 before the read. The read and
        ' the write are two separate calls: if another writer inserts the same keys between them,
        ' insertar fails with a conflict.
        Table = tableClient.GetTableReference("Facturas33")
        ' A missing row gives a TableResult whose Result is Nothing, which chooses insertar below.
        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of Facturas33)(PartitionKey, RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)
        If Not retrievedResult.Result Is Nothing Then
            update()
        Else
            insertar()
        End If
    End Sub

    ''' <summary>
    ''' Only the eight listed columns are copied. PAC, the amounts, the currency and correoenviado
    ''' keep whatever values this instance already had.
    ''' </summary>
    Public Sub obtenerFactura()
        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of Facturas33)(PartitionKey, RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)
        Dim factura As Facturas33
        If Not retrievedResult.Result Is Nothing Then
            factura = DirectCast(retrievedResult.Result, Facturas33)
            Correo = factura.Correo
            Folio = factura.Folio
            Serie = factura.Serie
            rfcReceptor = factura.rfcReceptor
            NombreReceptor = factura.NombreReceptor
            fechaTimbrado = factura.fechaTimbrado
            Estado = factura.Estado
            tipo = factura.tipo
            Mensaje = "Ok."
        Else
            Mensaje = "No se encontro factura"
        End If

    End Sub

    ''' <summary>
    ''' Reads from the local development storage emulator, not from the account opened by the
    ''' constructors, and takes a single segment. When the service reports more segments it returns
    ''' Nothing instead of partial XML.
    ''' </summary>
    Private Function obtenerTodasLasFacturas() As String

        Dim storageAccountLocal As CloudStorageAccount = CloudStorageAccount.DevelopmentStorageAccount
        Dim TableLocal As CloudTable = storageAccountLocal.CreateCloudTableClient().GetTableReference("Facturas33")
        Dim token As TableContinuationToken = Nothing

        Dim tabla As TableQuerySegment(Of Facturas33) = TableLocal.ExecuteQuerySegmented(Of Facturas33)(Nothing,
                                                                                         token, Nothing, Nothing)
        token = tabla.ContinuationToken
        If Not token Is Nothing Then
            Return Nothing
        End If


        Dim xml As String = ""
        For Each c As Facturas33 In tabla.Results
            xml += "<factura"
            xml += " PartitionKey='" & c.PartitionKey & "'"
            xml += " RowKey='" & c.RowKey & "'"
            ' In this custom format T and Z are written as literal characters, and the seven f's
            ' give the fractional second to one tick.
            xml += " Timestamp='" & c.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " Correo='" & c.Correo & "'"
            xml += " serie='" & c.Serie & "'"
            xml += " folio='" & c.Folio & "'"
            xml += " rfcReceptor='" & c.rfcReceptor & "'"
            xml += " nombreReceptor='" & c.NombreReceptor & "'"
            xml += " fechaTimbrado='" & c.fechaTimbrado & "'"
            xml += " PAC='" & c.PAC & "'"
            xml += " tipo='" & c.tipo & "'"
            xml += " />" + vbCrLf

        Next

        xml += "</facturas>" + vbCrLf

        Return xml

    End Function
    ''' <summary>
    ''' Returns one page. An empty filtro queries the whole table. ContinuationString is the
    ''' Base64 text this method writes out for the next page. Nothing compares equal to "" in
    ''' Visual Basic, so it also means the first page.
    ''' </summary>
    Public Function obtenerFacturasCompleto(filtro As String, ContinuationString As String) As String
        ' This local tableClient shadows the field, while Table is the instance field, so this
        ' call also repoints Table at Facturas33.
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("Facturas33")
        ' Built even for an empty filtro, but it is used only in the branch below where filtro has
        ' text.
        Dim rangeQuery As TableQuery(Of Facturas33) = New TableQuery(Of Facturas33)().Where(filtro)

        'Linea de codigo para hacer que 
        'el XML de salida sea estableze en 0 el contador.
        'Esto es para la migracion
        Dim xmlCounter As Integer = 0

        Dim xml As String = ""
        xml += "<facturas>" + vbCrLf
        Dim token As TableContinuationToken = Nothing
        If ContinuationString <> "" Then
            token = AzureLeeTocken(ContinuationString)
        End If
        Dim tabla As TableQuerySegment(Of Facturas33)
        If String.IsNullOrEmpty(filtro) Then
            tabla = Table.ExecuteQuerySegmented(Of Facturas33)(New TableQuery(Of Facturas33)(), token, Nothing, Nothing)
        Else
            tabla = Table.ExecuteQuerySegmented(Of Facturas33)(rangeQuery, token, Nothing, Nothing)
        End If
        ' Replaced by the segment's own token, which is Nothing when this segment is the last one.
        ' That Nothing leaves the tocken attribute empty.
        token = tabla.ContinuationToken

        For Each c As Facturas33 In tabla.Results
            xml += "<factura"
            ' "&" is replaced first so the entities added by the later replacements are not
            ' escaped again. Values sit inside single quotes, which is why the apostrophe must
            ' become &apos;.
            xml += " PartitionKey='" & (If(c.PartitionKey, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xml += " RowKey='" & c.RowKey & "'"
            ' The Timestamp is set by the service, not by the properties above, so every row has
            ' one.
            xml += " Timestamp='" & c.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " Correo='" & (If(c.Correo, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xml += " serie='" & (If(c.Serie, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xml += " folio='" & (If(c.Folio, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xml += " rfcReceptor='" & (If(c.rfcReceptor, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xml += " nombreReceptor='" & (If(c.NombreReceptor, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xml += " fechaTimbrado='" & (If(c.fechaTimbrado, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xml += " PAC='" & (If(c.PAC, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xml += " tipo='" & (If(c.tipo, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xml += " />" + vbCrLf
        Next

        ' The Base64 text goes into the tocken attribute with line breaks around it. An XML parser
        ' turns those breaks into spaces, and the Base64 alphabet itself needs no escaping inside
        ' quotes.
        xml += "<ContinuationString tocken='" + vbCrLf
        If Not token Is Nothing Then
            ' The token's XML is encoded as UTF-8 and then Base64 so that its angle brackets and
            ' quotes cannot break the surrounding attribute.
            Dim serialized As String = SerializeToken(token)
            Dim toTransfer() As Byte = System.Text.Encoding.UTF8.GetBytes(serialized)
            xml += Convert.ToBase64String(toTransfer)
        End If
        xml += "'>" + vbCrLf
        xml += "</ContinuationString>" + vbCrLf + "</facturas>" + vbCrLf

        Return xml
    End Function

    ''' <summary>
    ''' Pages exactly as obtenerFacturasCompleto does: a non-empty ContinuationString resumes, and a
    ''' segment that ends the table leaves the attribute empty.
    ''' </summary>
    Public Function obtenerFacturas(filtro As String, ContinuationString As String) As String

        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        ' FacturasNew is read through a local table; the instance's Table keeps its own table.
        ' Only the keys and the Timestamp are listed.
        Dim Table As CloudTable = tableClient.GetTableReference("FacturasNew")
        Dim rangeQuery As TableQuery(Of Facturas33) = New TableQuery(Of Facturas33)().Where(filtro)

        'Linea de codigo para hacer que 
        'el XML de salida sea estableze en 0 el contador.
        'Esto es para la migracion
        Dim xmlCounter As Integer = 0

        Dim xml As String = ""
        xml += "<facturas>" + vbCrLf
        Dim token As TableContinuationToken = Nothing
        If ContinuationString <> "" Then
            token = AzureLeeTocken(ContinuationString)
        End If
        Dim tabla As TableQuerySegment(Of Facturas33)
        If String.IsNullOrEmpty(filtro) Then
            tabla = Table.ExecuteQuerySegmented(Of Facturas33)(New TableQuery(Of Facturas33)(), token, Nothing, Nothing)
        Else
            tabla = Table.ExecuteQuerySegmented(Of Facturas33)(rangeQuery, token, Nothing, Nothing)
        End If
        ' A segment may hold fewer rows than the query matches. The service can stop early and
        ' still return a token, so callers loop until the attribute is empty, not until a page
        ' comes back short.
        token = tabla.ContinuationToken

        For Each c As Facturas33 In tabla.Results
            xml += "<factura"
            xml += " PartitionKey='" & (If(c.PartitionKey, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xml += " RowKey='" & c.RowKey & "'"
            xml += " Timestamp='" & c.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " />" + vbCrLf
        Next

        xml += "<ContinuationString tocken='" + vbCrLf
        If Not token Is Nothing Then
            Dim serialized As String = SerializeToken(token)
            Dim toTransfer() As Byte = System.Text.Encoding.UTF8.GetBytes(serialized)
            xml += Convert.ToBase64String(toTransfer)
        End If
        xml += "'>" + vbCrLf
        xml += "</ContinuationString>" + vbCrLf + "</facturas>" + vbCrLf

        Return xml
    End Function

    ''' <summary>
    ''' Unlike the two functions above, it always runs rangeQuery, even when filtro is empty. The
    ''' output root and element names are cancelaciones and cancelacion.
    ''' </summary>
    Public Function obtenerCancelaciones(filtro As String, ContinuationString As String) As String
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        ' CancelacionesNew is read through a local table; the instance's Table keeps its own table.
        Dim Table As CloudTable = tableClient.GetTableReference("CancelacionesNew")
        Dim rangeQuery As TableQuery(Of Facturas33) = New TableQuery(Of Facturas33)().Where(filtro)

        'Linea de codigo para hacer que 
        'el XML de salida sea estableze en 0 el contador.
        'Esto es para la migracion
        Dim xmlCounter As Integer = 0

        Dim xml As String = ""
        xml += "<cancelaciones>" + vbCrLf
        Dim token As New TableContinuationToken
        If ContinuationString <> "" Then
            token = AzureLeeTocken(ContinuationString)
        End If
        Dim tabla As TableQuerySegment(Of Facturas33) = Table.ExecuteQuerySegmented(Of Facturas33)(rangeQuery, token, Nothing, Nothing)
        ' The resulting token is serialized below the same way as for invoices, so a page of
        ' cancellations resumes through the same ContinuationString convention.
        token = tabla.ContinuationToken

        For Each c As Facturas33 In tabla.Results
            xml += "<cancelacion"
            xml += " PartitionKey='" & (If(c.PartitionKey, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xml += " RowKey='" & c.RowKey & "'"
            xml += " Timestamp='" & c.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " />" + vbCrLf
        Next

        xml += "<ContinuationString tocken='" + vbCrLf
        If Not token Is Nothing Then
            Dim serialized As String = SerializeToken(token)
            Dim toTransfer() As Byte = System.Text.Encoding.UTF8.GetBytes(serialized)
            xml += Convert.ToBase64String(toTransfer)
        End If
        xml += "'>" + vbCrLf
        xml += "</ContinuationString>" + vbCrLf + "</cancelaciones>" + vbCrLf

        Return xml
    End Function

    ''' <summary>
    ''' Returns entities instead of XML. Paging state lives in the ContinuationTocken field, so
    ''' repeated calls on one instance walk through the segments, and setting the field back to
    ''' Nothing starts again from the first.
    ''' </summary>
    Public Function obtenerFacturas(filtro As String) As List(Of Facturas33)
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        ' This also repoints the instance's Table at Facturas33, the same table the keyed
        ' constructors open.
        Table = tableClient.GetTableReference("Facturas33")
        Dim rangeQuery As TableQuery(Of Facturas33) = New TableQuery(Of Facturas33)().Where(filtro)

        Dim xmlCounter As Integer = 0
        Dim xml As String = ""
        ' Each call fetches exactly one segment, so a caller that needs every row loops until
        ' ContinuationTocken comes back Nothing.
        Dim tabla As TableQuerySegment(Of Facturas33) = Table.ExecuteQuerySegmented(Of Facturas33)(rangeQuery, ContinuationTocken, Nothing, Nothing)
        ContinuationTocken = tabla.ContinuationToken

        Return tabla.Results

    End Function

    ''' <summary>
    ''' A Nothing token gives Nothing back. The XmlWriter is disposed before sw.ToString is read,
    ''' which flushes its buffered output, so the token's XML text is complete.
    ''' </summary>
    Shared Function SerializeToken(token As TableContinuationToken) As String
        Dim serialized As String = Nothing
        If Not token Is Nothing Then

            Using sw As New StringWriter()
                Using writer As XmlWriter = XmlWriter.Create(sw)
                    token.WriteXml(writer)
                End Using
                serialized = sw.ToString()
            End Using
        End If
        Return serialized
    End Function
    ''' <summary>
    ''' Reverses SerializeToken: null, empty or whitespace text gives Nothing, and anything else
    ''' must be the token's XML, not the Base64 form that the listing functions emit.
    ''' </summary>
    Shared Function DeserializeToken(token As String) As TableContinuationToken
        Dim deserializedToken As TableContinuationToken = Nothing
        If Not String.IsNullOrWhiteSpace(token) Then

            Using sr As New StringReader(token)
                deserializedToken = New TableContinuationToken
                Using reader As XmlReader = XmlReader.Create(sr)
                    deserializedToken.ReadXml(reader)
                End Using
            End Using
        End If
        Return deserializedToken
    End Function

End Class
''' <summary>
''' A separate entity stored in the facturasglobales table. serie and folio start as empty strings,
''' so they are never Nothing when the entity is written.
''' </summary>
Public Class facturasglobales
    Inherits TableEntity
    Private storageAccount As CloudStorageAccount
    Public Property serie As String = ""
    Public Property folio As String = ""
    Public Mensaje As String
    Private Table As CloudTable
    Private tableClient As CloudTableClient
    Sub New(ByVal RFC As String, ByVal UUID As String)
        ' The RFC is trimmed and upper-cased for the key, unlike in Facturas33, but gf.keyString
        ' below still receives it as passed in.
        PartitionKey = RFC.Trim.ToUpper
        ' The property initializer for serie has already run, so RowKey is copied from serie's
        ' current value once, here. Assigning serie later does not change RowKey.
        RowKey = serie.Trim.ToUpper
        Dim key2 As String = gf.keyString(RFC, "KEY_PLACEHOLDER", "mycfdi")
        storageAccount = CloudStorageAccount.Parse(key2)
        tableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("facturasglobales")
        Table.CreateIfNotExists()
    End Sub
    Sub New()

    End Sub
    Public Sub insertar()
        Dim insertOperation As TableOperation = TableOperation.Insert(Me)
        Table.Execute(insertOperation)
    End Sub
    Public Sub update()
        ETag = "*"
        Dim replaceOperation As TableOperation = TableOperation.Replace(Me)
        Table.Execute(replaceOperation)
    End Sub
    ''' <summary>
    ''' With ETag "*" the delete is unconditional. It still fails when no row has these keys.
    ''' </summary>
    Public Sub delete()
        ETag = "*"
        Dim replaceOperation As TableOperation = TableOperation.Delete(Me)
        Table.Execute(replaceOperation)
    End Sub
    ''' <summary>
    ''' Same read-then-write choice as Facturas33.insertOrUpdate, against facturasglobales.
    ''' </summary>
    Public Sub insertOrUpdate()
        Table = tableClient.GetTableReference("facturasglobales")
        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of facturasglobales)(PartitionKey, RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)
        If Not retrievedResult.Result Is Nothing Then
            update()
        Else
            insertar()
        End If
    End Sub
    ''' <summary>
    ''' On success only serie and folio are refreshed from the stored row. Mensaje reports whether a
    ''' row was found.
    ''' </summary>
    Public Sub obtenerFactura()
        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of facturasglobales)(PartitionKey, RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)
        Dim factura As facturasglobales
        If Not retrievedResult.Result Is Nothing Then
            factura = DirectCast(retrievedResult.Result, facturasglobales)
            serie = factura.serie
            folio = factura.folio
            Mensaje = "Ok."
        Else
            Mensaje = "No se encontro factura"
        End If
    End Sub
End Class
