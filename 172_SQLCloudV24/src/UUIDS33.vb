' Stores invoice records in an Azure table named UUIDS33, one entity per instance, and reads them
' back as XML text. The parameterized constructors fix the keys and open the table from a
' connection string requested for the RFC, so every instance method depends on having been built
' through one of them. insertOrUpdate first retrieves the row with the same keys, then picks
' update or insertar. The listing methods read one result segment per call and leave paging to the
' caller: the next token is serialized by SerializeToken, Base64-encoded into a ContinuationString
' element, and on the next call the caller's string goes through AzureLeeTocken.
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
Imports System.IO
Imports System.Xml

Public Class UUIDS33
    Inherits TableEntity

    ''' <summary>
    ''' Set only by the parameterized constructors. The listing methods build their clients from it,
    ''' so on an instance made with the empty constructor they throw a null reference.
    ''' </summary>
    Private storageAccount As CloudStorageAccount
    ''' <summary>
    ''' TableEntity writes and reads the public read/write properties by reflection as table
    ''' columns. Every value here, including Total and tipoDeCambio, is stored as text.
    ''' </summary>
    Public Property rfc As String
    Public Property Correo As String
    Public Property Folio As String
    Public Property Serie As String
    Public Property rfcReceptor As String
    Public Property NombreReceptor As String
    Public Property fechaTimbrado As String
    Public Property PAC As String
    Public Property Estado As String
    Public Property Total As String
    Public Property Moneda As String
    Public Property tipoDeCambio As String
    Public Property tipo As String
    ''' <summary>
    ''' Mensaje and ContinuationTockenString are fields rather than properties, so TableEntity never
    ''' stores them. Mensaje carries the outcome of obtenerFactura.
    ''' </summary>
    Public Mensaje As String
    Public ContinuationTockenString As String = ""

    Public Sub New(UUID As String, RFC As String, correo As String, folio As String, serie As String, rfcReceptor As String, nombreReceptor As String, fechaTimbrado As String, PAC As String, estado As String, Total As String, Moneda As String, TipoDeCambio As String, tipo As String)
        ' A single Now value feeds both keys, so they agree on the day. PartitionKey is the
        ' yyyy-MM-dd part of that moment. RowKey is the full timestamp text followed by the UUID,
        ' so each day's rows sort by creation time within their partition.
        Dim ahora As DateTime = Now
        MyBase.PartitionKey = ahora.ToString("yyyy-MM-dd")
        MyBase.RowKey = ahora.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + UUID
        Me.rfc = RFC
        Me.Correo = correo
        Me.Folio = folio
        Me.Serie = serie
        Me.rfcReceptor = rfcReceptor
        Me.NombreReceptor = nombreReceptor
        Me.fechaTimbrado = fechaTimbrado
        Me.PAC = PAC
        Me.Estado = estado
        Me.Total = Total
        Me.Moneda = Moneda
        Me.tipoDeCambio = TipoDeCambio
        Me.tipo = tipo

        ' Parse throws if the text returned for this RFC is not a valid storage connection string.
        ' CreateIfNotExists makes a round trip to the service on every construction.
        Dim stringCredenciales = gf.keyString(RFC, "PLACEHOLDER_KEY", "mycfdi")
        storageAccount = CloudStorageAccount.Parse(stringCredenciales)
        tableClient = storageAccount.CreateCloudTableClient
        Table = tableClient.GetTableReference("UUIDS33")
        Table.CreateIfNotExists()
    End Sub

    Public Sub New(MyTimeStamp As String, UUID As String, RFC As String, correo As String, folio As String, serie As String, rfcReceptor As String, nombreReceptor As String, fechaTimbrado As String, PAC As String, estado As String, Total As String, Moneda As String, TipoDeCambio As String, tipo As String)
        ' MyTimeStamp must have at least ten characters, or Substring throws. Its first ten
        ' characters become the PartitionKey, which matches the yyyy-MM-dd prefix that the other
        ' constructor writes, as long as the caller passes the same timestamp format.
        MyBase.PartitionKey = MyTimeStamp.Substring(0, 10)
        MyBase.RowKey = MyTimeStamp + UUID
        Me.rfc = RFC
        Me.Correo = correo
        Me.Folio = folio
        Me.Serie = serie
        Me.rfcReceptor = rfcReceptor
        Me.NombreReceptor = nombreReceptor
        Me.fechaTimbrado = fechaTimbrado
        Me.PAC = PAC
        Me.Estado = estado
        Me.Total = Total
        Me.Moneda = Moneda
        Me.tipoDeCambio = TipoDeCambio
        Me.tipo = tipo

        Dim stringCredenciales = gf.keyString(RFC, "PLACEHOLDER_KEY", "mycfdi")
        storageAccount = CloudStorageAccount.Parse(stringCredenciales)
        tableClient = storageAccount.CreateCloudTableClient
        Table = tableClient.GetTableReference("UUIDS33")
        Table.CreateIfNotExists()
    End Sub

    ''' <summary>
    ''' The storage library needs this constructor to materialize retrieve and query results. Such
    ''' instances have no table or account, so calling the table methods on them fails.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub insertar()
        ' Insert fails with a conflict if a row with the same PartitionKey and RowKey already
        ' exists.
        Dim insertOperation As TableOperation = TableOperation.Insert(Me)
        Me.Table.Execute(insertOperation)
    End Sub

    Public Sub update()
        ' An ETag of * makes Replace unconditional, so it overwrites whatever version is stored.
        ' Replace still fails if no row with these keys exists.
        MyBase.ETag = "*"
        Dim insertOperation As TableOperation = TableOperation.Replace(Me)
        Me.Table.Execute(insertOperation)
    End Sub

    Dim Table As CloudTable
    Dim tableClient As CloudTableClient

    Public Sub insertOrUpdate()
        ' This needs tableClient, which only the parameterized constructors set.
        Table = tableClient.GetTableReference("UUIDS33")

        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of UUIDS33)(MyBase.PartitionKey, MyBase.RowKey)

        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)

        ' Retrieve leaves Result as Nothing when no row has these keys, and that case selects
        ' insertar.
        If Not retrievedResult.Result Is Nothing Then
            update()
        Else
            insertar()
        End If


    End Sub

    Public Sub obtenerFactura()
        ' Only Correo, Folio, Serie, rfcReceptor, NombreReceptor, fechaTimbrado, Estado and tipo
        ' are copied back. rfc, PAC, Total, Moneda and tipoDeCambio keep whatever this instance
        ' already held.
        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of UUIDS33)(MyBase.PartitionKey, MyBase.RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)
        If Not retrievedResult.Result Is Nothing Then
            Correo = CType(retrievedResult.Result, UUIDS33).Correo
            Folio = CType(retrievedResult.Result, UUIDS33).Folio
            Serie = CType(retrievedResult.Result, UUIDS33).Serie
            rfcReceptor = CType(retrievedResult.Result, UUIDS33).rfcReceptor
            NombreReceptor = CType(retrievedResult.Result, UUIDS33).NombreReceptor
            fechaTimbrado = CType(retrievedResult.Result, UUIDS33).fechaTimbrado
            Estado = CType(retrievedResult.Result, UUIDS33).Estado
            tipo = CType(retrievedResult.Result, UUIDS33).tipo
            Mensaje = "Ok."
        Else
            ' A missing row is reported through Mensaje, not by an exception.
            Mensaje = "No se encontro factura"
        End If
    End Sub

    Private Function obtenerTodasLasUUIDS() As String
        ' Reads from the local development storage account, not from the account that this
        ' instance opened. It asks for one segment with no filter.
        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.DevelopmentStorageAccount

        Dim tClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        Dim tUUIDS As CloudTable = tClient.GetTableReference("UUIDS33")

        Dim continuationToken As TableContinuationToken = Nothing

        Dim segmento As TableQuerySegment(Of UUIDS33) = tUUIDS.ExecuteQuerySegmented(Of UUIDS33)(Nothing, continuationToken, Nothing, Nothing)
        continuationToken = segmento.ContinuationToken
        ' The list is built only when that first segment already holds the whole table. If the
        ' service returned a continuation token, the function returns Nothing instead of a partial
        ' list.
        If continuationToken Is Nothing Then
            Dim xmlUUIDS As String = ""

            For Each uuid As UUIDS33 In segmento.Results
                ' Under + with String operands, a Nothing property is added as empty text.
                xmlUUIDS &= "<factura"
                xmlUUIDS += " PartitionKey='" + uuid.PartitionKey + "'"
                xmlUUIDS += " RowKey='" + uuid.RowKey + "'"
                xmlUUIDS += " Timestamp='" + uuid.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + "'"
                xmlUUIDS += " Correo='" + uuid.Correo + "'"
                xmlUUIDS += " serie='" + uuid.Serie + "'"
                xmlUUIDS += " folio='" + uuid.Folio + "'"
                xmlUUIDS += " rfcReceptor='" + uuid.rfcReceptor + "'"
                xmlUUIDS += " nombreReceptor='" + uuid.NombreReceptor + "'"
                xmlUUIDS += " fechaTimbrado='" + uuid.fechaTimbrado + "'"
                xmlUUIDS += " PAC='" + uuid.PAC + "'"
                xmlUUIDS += " tipo='" + uuid.tipo + "'"
                xmlUUIDS &= " />" & vbCrLf
            Next

            xmlUUIDS &= "</UUIDS>" & vbCrLf
            Return xmlUUIDS
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns one segment of the rows that match filtro, each as a factura element with every
    ''' stored column, followed by the token for the next page.
    ''' </summary>
    Public Function obtenerUUIDSCompleto(filtro As String, ContinuationString As String) As String
        Dim tableClient As CloudTableClient
        tableClient = storageAccount.CreateCloudTableClient
        Table = tableClient.GetTableReference("UUIDS33")

        Dim query As TableQuery(Of UUIDS33)
        query = New TableQuery(Of UUIDS33)().Where(filtro)

        Dim total2 As Integer = 0
        Dim xmlUUIDS33 As String = ""
        Dim continuationToken As TableContinuationToken = Nothing
        ' An empty ContinuationString starts at the first row. Otherwise the string from a
        ' previous response is passed to AzureLeeTocken, and the query resumes from its result.
        If Not ContinuationString = "" Then
            continuationToken = AzureLeeTocken(ContinuationString)
        End If

        Dim quotes As TableQuerySegment(Of UUIDS33)
        ' An empty filtro sends a query with no Where clause, so every row in the table is
        ' eligible. The query built above is used only in the other branch.
        If String.IsNullOrEmpty(filtro) Then
            quotes = Table.ExecuteQuerySegmented(Of UUIDS33)(New TableQuery(Of UUIDS33)(), continuationToken, Nothing, Nothing)
        Else
            quotes = Table.ExecuteQuerySegmented(Of UUIDS33)(query, continuationToken, Nothing, Nothing)
        End If
        ' Nothing here means this segment was the last one. A segment holds at most 1000 entities
        ' and may hold fewer even when more rows follow.
        continuationToken = quotes.ContinuationToken
        xmlUUIDS33 = xmlUUIDS33 & "<UUIDS>" & vbCrLf
        For Each r In quotes.Results
            xmlUUIDS33 = xmlUUIDS33 & "<factura"
            ' & is replaced first so the entities added after it are not escaped again; A&B<C
            ' becomes A&amp;B&lt;C. A null property gives an empty attribute.
            xmlUUIDS33 += " PartitionKey='" & (If(r.PartitionKey, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " RowKey='" + r.RowKey + "'"
            xmlUUIDS33 += " rfc='" & (If(r.rfc, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " Timestamp='" + r.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + "'"
            xmlUUIDS33 += " Correo='" & (If(r.Correo, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " serie='" & (If(r.Serie, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " folio='" & (If(r.Folio, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " rfcReceptor='" & (If(r.rfcReceptor, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " nombreReceptor='" & (If(r.NombreReceptor, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " fechaTimbrado='" & (If(r.fechaTimbrado, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " estado='" & (If(r.Estado, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " total='" & (If(r.Total, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " tipoDeCambio='" & (If(r.tipoDeCambio, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " moneda='" & (If(r.Moneda, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " PAC='" & (If(r.PAC, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 += " tipo='" & (If(r.tipo, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")) & "'"
            xmlUUIDS33 &= " />" & vbCrLf
        Next
        ' The attribute value begins with the line break written here. After it comes the Base64
        ' of the token XML, or nothing at all on the last page, so a reader must trim before
        ' decoding.
        xmlUUIDS33 += "<ContinuationString tocken='" & vbCrLf

        If Not continuationToken Is Nothing Then
            ' The token XML is Base64-encoded so that its quotes and angle brackets stay inside
            ' the single-quoted attribute.
            Dim token As String = SerializeToken(continuationToken)
            Dim tokenBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(token)
            xmlUUIDS33 += Convert.ToBase64String(tokenBytes)
        End If

        xmlUUIDS33 += "'>" & vbCrLf
        xmlUUIDS33 += "</ContinuationString>" & vbCrLf
        xmlUUIDS33 += "</UUIDS>" & vbCrLf
        Return xmlUUIDS33
    End Function

    ''' <summary>
    ''' Paging works as in obtenerUUIDSCompleto, but each factura element carries only PartitionKey,
    ''' RowKey and Timestamp.
    ''' </summary>
    Public Function obtenerUUIDS(filtro As String, ContinuationString As String) As String
        Dim tableClient As CloudTableClient
        tableClient = storageAccount.CreateCloudTableClient
        ' Reassigns the instance Table field, which insertar, update and obtenerFactura also use.
        Table = tableClient.GetTableReference("UUIDS33")

        Dim query As TableQuery(Of UUIDS33)
        query = New TableQuery(Of UUIDS33)().Where(filtro)

        Dim total2 As Integer = 0
        Dim xmlUUIDS33 As String = ""

        xmlUUIDS33 = xmlUUIDS33 & "<UUIDS>" & vbCrLf
        Dim continuationToken As TableContinuationToken = Nothing
        If Not ContinuationString = "" Then
            continuationToken = AzureLeeTocken(ContinuationString)
        End If

        Dim quotes As TableQuerySegment(Of UUIDS33)
        If String.IsNullOrEmpty(filtro) Then
            quotes = Table.ExecuteQuerySegmented(Of UUIDS33)(New TableQuery(Of UUIDS33)(), continuationToken, Nothing, Nothing)
        Else
            quotes = Table.ExecuteQuerySegmented(Of UUIDS33)(query, continuationToken, Nothing, Nothing)
        End If
        continuationToken = quotes.ContinuationToken

        For Each r In quotes.Results
            xmlUUIDS33 = xmlUUIDS33 & "<factura"
            xmlUUIDS33 += " PartitionKey='" + r.PartitionKey + "'"
            xmlUUIDS33 += " RowKey='" + r.RowKey + "'"
            xmlUUIDS33 += " Timestamp='" + r.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + "'"
            xmlUUIDS33 &= " />" & vbCrLf
        Next
        xmlUUIDS33 += "<ContinuationString tocken='" & vbCrLf

        If Not continuationToken Is Nothing Then
            Dim token As String = SerializeToken(continuationToken)
            Dim tokenBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(token)
            xmlUUIDS33 += Convert.ToBase64String(tokenBytes)
        End If

        xmlUUIDS33 += "'>" & vbCrLf
        xmlUUIDS33 += "</ContinuationString>" & vbCrLf
        xmlUUIDS33 += "</UUIDS>" & vbCrLf
        Return xmlUUIDS33
    End Function

    ''' <summary>
    ''' Reads the Cancelaciones table of the same account through a local table reference and maps
    ''' its rows to UUIDS33; the Table field keeps pointing at UUIDS33.
    ''' </summary>
    Public Function obtenerCancelaciones(filtro As String, ContinuationString As String) As String
        Dim tableClient As CloudTableClient
        tableClient = storageAccount.CreateCloudTableClient
        Dim Table As CloudTable = tableClient.GetTableReference("Cancelaciones")

        Dim query As TableQuery(Of UUIDS33)
        query = New TableQuery(Of UUIDS33)().Where(filtro)

        Dim total2 As Integer = 0
        Dim xmlUUIDS33 As String = ""

        xmlUUIDS33 = xmlUUIDS33 & "<cancelaciones>" & vbCrLf
        ' When no ContinuationString is given, the starting token is a new empty
        ' TableContinuationToken rather than Nothing as in the UUIDS33 listings.
        Dim continuationToken As TableContinuationToken = New TableContinuationToken()
        If Not ContinuationString = "" Then
            continuationToken = AzureLeeTocken(ContinuationString)
        End If
        ' The query is always sent with the Where clause, even when filtro is empty.
        Dim quotes As TableQuerySegment(Of UUIDS33) = Table.ExecuteQuerySegmented(query, continuationToken, Nothing, Nothing)
        continuationToken = quotes.ContinuationToken

        For Each r In quotes.Results
            xmlUUIDS33 = xmlUUIDS33 & "<cancelacion"
            xmlUUIDS33 += " PartitionKey='" + r.PartitionKey + "'"
            xmlUUIDS33 += " RowKey='" + r.RowKey + "'"
            xmlUUIDS33 += " Timestamp='" + r.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + "'"
            xmlUUIDS33 &= " />" & vbCrLf
        Next
        xmlUUIDS33 += "<ContinuationString tocken='" & vbCrLf

        If Not continuationToken Is Nothing Then
            Dim token As String = SerializeToken(continuationToken)
            Dim tokenBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(token)
            xmlUUIDS33 += Convert.ToBase64String(tokenBytes)
        End If

        xmlUUIDS33 += "'>" & vbCrLf
        xmlUUIDS33 += "</ContinuationString>" & vbCrLf
        xmlUUIDS33 += "</cancelaciones>" & vbCrLf
        Return xmlUUIDS33
    End Function

    ''' <summary>
    ''' Turns the token into text through its own WriteXml, and Nothing gives Nothing. The XmlWriter
    ''' is disposed before the StringWriter is read, so its buffered output has been flushed into
    ''' the string.
    ''' </summary>
    Public Shared Function SerializeToken(token As TableContinuationToken) As String
        Dim serializedToken As String = Nothing
        If token IsNot Nothing Then
            Using escritor As New StringWriter()
                Using escritorXml As XmlWriter = XmlWriter.Create(escritor)
                    token.WriteXml(escritorXml)
                End Using
                serializedToken = escritor.ToString()
            End Using
        End If
        Return serializedToken
    End Function

    ''' <summary>
    ''' Reverses SerializeToken by reading token XML through ReadXml. Nothing, empty or whitespace
    ''' input gives Nothing, which makes a segmented query start at the first row. It expects the
    ''' XML text itself, not the Base64 form found in the listings.
    ''' </summary>
    Public Shared Function DeserializeToken(token As String) As TableContinuationToken
        Dim continuationToken As TableContinuationToken = Nothing
        If Not String.IsNullOrWhiteSpace(token) Then
            Using lector As New StringReader(token)
                continuationToken = New TableContinuationToken()
                Using lectorXml As XmlReader = XmlReader.Create(lector)
                    continuationToken.ReadXml(lectorXml)
                End Using
            End Using
        End If
        Return continuationToken
    End Function

End Class
