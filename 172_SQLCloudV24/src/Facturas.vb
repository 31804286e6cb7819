' Facturas is an Azure table entity for invoice rows, with PartitionKey holding the RFC and RowKey
' holding the UUID, optionally prefixed by a stamp. The RFC constructors parse a storage account,
' keep a client, and point the private Table field at FacturasNew, creating the table if needed.
' Instance methods insert, replace, upsert or reload this one row through that field. The listing
' methods each read one query segment and return it as an XML string, with a Base64 continuation
' token that the caller passes back to get the next page. Every method except the static token
' helpers and the private listing needs an instance built with an RFC constructor.
Imports System.IO
Imports System.Xml

Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Auth
Imports Microsoft.WindowsAzure.Storage.Blob
Imports Microsoft.WindowsAzure.Storage.Table
Public Class Facturas
    Inherits TableEntity

    ''' <summary>
    ''' Set only by the RFC constructors and used by the public listing methods to build a fresh
    ''' table client; it stays Nothing on instances made with the parameterless constructor.
    ''' </summary>
    Dim storageAccount As CloudStorageAccount


    ''' <summary>
    ''' Insert is rejected by the service with a conflict error if a row with the same PartitionKey
    ''' and RowKey already exists, and the SDK surfaces it as a StorageException.
    ''' </summary>
    Public Sub insertar()
        Dim insertOperation = TableOperation.Insert(Me)

        ' Execute the insert operation.
        Table.Execute(insertOperation)
    End Sub

    Public Sub update()

        ' An ETag of "*" makes Replace unconditional, so it overwrites whatever version is stored
        ' instead of requiring the ETag from an earlier read; Replace still fails when the row
        ' does not exist.
        Me.ETag = "*"

        ' Replace writes this instance as the whole entity rather than merging it with the stored
        ' properties.
        Dim updateOperation As TableOperation = TableOperation.Replace(Me)

        ' Execute the operation.
        Table.Execute(updateOperation)
    End Sub


    ''' <summary>
    ''' Chooses between update and insert with a point read first, costing two round trips; for
    ''' example, an existing RFC/UUID pair goes to update(), and an unknown pair goes to insertar().
    ''' </summary>
    Public Sub insertOrUpdate()
        ' Table is set to FacturasNew here before the read.
        Table = tableClient.GetTableReference("FacturasNew")

        ' Retrieve by both keys is a single-entity lookup whose Result is Nothing when no row
        ' matches.
        Dim getOperation As TableOperation = TableOperation.Retrieve(Of Facturas)(Me.PartitionKey, Me.RowKey)

        Dim result As TableResult = Table.Execute(getOperation)

        ' Result is typed Object, so this assignment relies on an implicit narrowing conversion to
        ' Facturas.
        Dim existingUpdate As Facturas = result.[Result]

        If existingUpdate IsNot Nothing Then
            ' update.
            update()
        Else
            ' insert.
            insertar()
        End If
    End Sub

    ''' <summary>
    ''' Reloads this instance in place from the stored row with the same keys, using the Table field
    ''' as it stands, and reports the outcome only through Mensaje rather than a return value.
    ''' </summary>
    Public Sub obtenerFactura()
        Dim query As TableOperation = TableOperation.Retrieve(Of Facturas)(Me.PartitionKey, Me.RowKey)
        Dim results As TableResult = Table.Execute(query)
        If results.Result IsNot Nothing Then
            ' All stored properties are copied.
            Me.Correo = DirectCast(results.Result, Facturas).Correo
            Me.Folio = DirectCast(results.Result, Facturas).Folio
            Me.Serie = DirectCast(results.Result, Facturas).Serie
            Me.rfcReceptor = DirectCast(results.Result, Facturas).rfcReceptor
            Me.NombreReceptor = DirectCast(results.Result, Facturas).NombreReceptor
            Me.fechaTimbrado = DirectCast(results.Result, Facturas).fechaTimbrado
            Me.Estado = DirectCast(results.Result, Facturas).Estado
            Me.tipo = DirectCast(results.Result, Facturas).tipo
            Me.correoenviado = DirectCast(results.Result, Facturas).correoenviado
            Me.PAC = DirectCast(results.Result, Facturas).PAC
            Me.importe = DirectCast(results.Result, Facturas).importe
            Me.impuesto = DirectCast(results.Result, Facturas).impuesto
            Me.total = DirectCast(results.Result, Facturas).total
            Me.moneda = DirectCast(results.Result, Facturas).moneda
            Me.tipoDeCambio = DirectCast(results.Result, Facturas).tipoDeCambio

            Mensaje = "Ok."
        Else
            ' On a miss the entity properties keep whatever values they already had.
            Mensaje = "No se encontro factura"
        End If
    End Sub

    ''' <summary>
    ''' Works against the local development storage account rather than this instance's account, and
    ''' returns Nothing whenever the table needs more than one segment, so it produces XML only when
    ''' all rows fit in the first segment.
    ''' </summary>
    Private Function obtenerTodasLasFacturas() As String

        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.DevelopmentStorageAccount
        Dim tableClient = storageAccount.CreateCloudTableClient()
        Dim Table As CloudTable = tableClient.GetTableReference("FacturasNew")

        Dim continuationToken As TableContinuationToken = Nothing
        Dim segment = Table.ExecuteQuerySegmented(Of Facturas)(Nothing, continuationToken)
        continuationToken = segment.ContinuationToken
        If continuationToken IsNot Nothing Then
            ' The segment.ContinuationToken is not null which indicates that there are still more results
            Return Nothing
        End If

        Dim salida As String = ""
        salida &= "<facturas>" & vbCrLf

        For Each update As Facturas In segment.Results
            salida &= "<factura"
            salida &= " PartitionKey='" & update.PartitionKey & "'"
            salida &= " RowKey='" & update.RowKey & "'"
            ' T and Z are not format specifiers and are printed literally, and the seven f's give
            ' ten-millionths of a second; the digits come from the value's own offset, with no
            ' conversion.
            salida &= " Timestamp='" & update.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            salida &= " Correo='" & update.Correo & "'"
            salida &= " serie='" & update.Serie & "'"
            salida &= " folio='" & update.Folio & "'"
            salida &= " rfcReceptor='" & update.rfcReceptor & "'"
            salida &= " nombreReceptor='" & update.NombreReceptor & "'"
            salida &= " fechaTimbrado='" & update.fechaTimbrado & "'"
            salida &= " PAC='" & update.PAC & "'"
            salida &= " tipo='" & update.tipo & "'"
            salida &= " />" & vbCrLf

        Next
        salida &= "</facturas>" & vbCrLf
        Return salida

    End Function


    ''' <summary>
    ''' Returns one segment only, as XML. The token it emits is Base64 of UTF-8 XML, and the
    ''' same text passed back as ContinuationString gives the next segment.
    ''' </summary>
    Public Function obtenerFacturasCompleto(filtro As String, ContinuationString As String) As String

        ' Create the table client.
        Dim tableClient = storageAccount.CreateCloudTableClient()

        ' Retrieve a reference to the table.
        Table = tableClient.GetTableReference("FacturasNew")
        Dim sTable As TableQuery(Of Facturas)
        ' When filtro is empty, the bare query below is used instead of this one.
        sTable = New TableQuery(Of Facturas)().Where(filtro)
        Dim contador As Integer = 0
        Dim salida As String = ""
        salida &= "<facturas>" & vbCrLf
        ' When ContinuationString is empty, this blank token is what the first call sends.
        Dim continuationToken As New TableContinuationToken()
        If ContinuationString <> "" Then
            ' The caller's text is handed to AzureLeeTocken to rebuild the token, so it should be
            ' exactly the tocken text from an earlier response.
            continuationToken = AzureLeeTocken(ContinuationString)
        End If
        Dim segment As TableQuerySegment(Of Facturas)
        ' A query without a filter reads every row of the table.
        If String.IsNullOrEmpty(filtro) Then
            segment = Table.ExecuteQuerySegmented(Of Facturas)(New TableQuery(Of Facturas)(), continuationToken)
        Else
            segment = Table.ExecuteQuerySegmented(Of Facturas)(sTable, continuationToken)
        End If

        ' The token is Nothing once the last segment has been read, which leaves the tocken
        ' attribute holding only the line break.
        continuationToken = segment.ContinuationToken
        For Each update As Facturas In segment.Results
            salida &= "<factura"
            ' Ampersand is replaced first so the entities added by later replacements are not
            ' escaped again; for example A&B<C becomes A&amp;B&lt;C.
            salida &= " PartitionKey='" & (If(update.PartitionKey, "")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            salida &= " RowKey='" & update.RowKey & "'"
            salida &= " Timestamp='" & update.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            ' If(x, "") turns a missing property into an empty attribute, because calling Replace
            ' on Nothing would throw.
            salida &= " Correo='" & (If(update.Correo, "")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            salida &= " serie='" & (If(update.Serie, "")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            salida &= " folio='" & (If(update.Folio, "")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            salida &= " rfcReceptor='" & (If(update.rfcReceptor, "")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            salida &= " nombreReceptor='" & (If(update.NombreReceptor, "")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"


            salida &= " fechaTimbrado='" & (If(update.fechaTimbrado, "")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"

            salida &= " PAC='" & (If(update.PAC, "")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            salida &= " tipo='" & (If(update.tipo, "")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            salida &= " />" & vbCrLf

        Next


        ' The attribute value opens with a line break, so a reader that parses this XML gets
        ' leading whitespace before the Base64 text.
        salida &= "<ContinuationString tocken='" & vbCrLf
        If continuationToken IsNot Nothing Then
            ' The token is written as XML text, then encoded as UTF-8 bytes and then as Base64, so
            ' it contains no quotes or angle brackets that would break the attribute.
            Dim str As String = SerializeToken(continuationToken)
            Dim buf() As Byte = System.Text.Encoding.UTF8.GetBytes(str)
            salida &= Convert.ToBase64String(buf)
        End If
        salida &= "'>" & vbCrLf
        salida &= "</ContinuationString>" & vbCrLf

        salida &= "</facturas>" & vbCrLf
        Return salida

    End Function

    ''' <summary>
    ''' Same paging and token handling as obtenerFacturasCompleto, but each element carries only the
    ''' keys and Timestamp.
    ''' </summary>
    Public Function obtenerFacturas(filtro As String, ContinuationString As String) As String

        ' Create the table client.
        Dim tableClient = storageAccount.CreateCloudTableClient()

        ' Retrieve a reference to the table.
        Table = tableClient.GetTableReference("FacturasNew")
        Dim sTable As TableQuery(Of Facturas)
        sTable = New TableQuery(Of Facturas)().Where(filtro)
        Dim contador As Integer = 0
        Dim salida As String = ""
        salida &= "<facturas>" & vbCrLf
        Dim continuationToken As New TableContinuationToken()
        If ContinuationString <> "" Then
            continuationToken = AzureLeeTocken(ContinuationString)
        End If
        Dim segment As TableQuerySegment(Of Facturas)
        If String.IsNullOrEmpty(filtro) Then
            segment = Table.ExecuteQuerySegmented(Of Facturas)(New TableQuery(Of Facturas)(), continuationToken)
        Else
            segment = Table.ExecuteQuerySegmented(Of Facturas)(sTable, continuationToken)
        End If

        continuationToken = segment.ContinuationToken
        For Each update As Facturas In segment.Results
            salida &= "<factura"
            salida &= " PartitionKey='" & (If(update.PartitionKey, "")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            salida &= " RowKey='" & update.RowKey & "'"
            salida &= " Timestamp='" & update.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"

            salida &= " />" & vbCrLf

        Next


        salida &= "<ContinuationString tocken='" & vbCrLf
        If continuationToken IsNot Nothing Then
            Dim str As String = SerializeToken(continuationToken)
            Dim buf() As Byte = System.Text.Encoding.UTF8.GetBytes(str)
            salida &= Convert.ToBase64String(buf)
        End If
        salida &= "'>" & vbCrLf
        salida &= "</ContinuationString>" & vbCrLf

        salida &= "</facturas>" & vbCrLf
        Return salida

    End Function

    ''' <summary>
    ''' Reads CancelacionesNew through a local table reference; the Table field of this instance
    ''' keeps pointing at its own table.
    ''' </summary>
    Public Function obtenerCancelaciones(filtro As String, ContinuationString As String) As String

        ' Create the table client.
        Dim tableClient = storageAccount.CreateCloudTableClient()

        ' Retrieve a reference to the table.
        Dim Table As CloudTable = tableClient.GetTableReference("CancelacionesNew")
        ' Cancellation rows are read into Facturas objects; only the keys and Timestamp of each
        ' are written out.
        Dim sTable As TableQuery(Of Facturas)
        sTable = New TableQuery(Of Facturas)().Where(filtro)
        Dim contador As Integer = 0
        Dim salida As String = ""
        salida &= "<cancelaciones>" & vbCrLf
        Dim continuationToken As New TableContinuationToken()
        If ContinuationString <> "" Then
            continuationToken = AzureLeeTocken(ContinuationString)
        End If
        Dim segment As TableQuerySegment(Of Facturas)

        ' Unlike the invoice listings, this has no separate branch for an empty filter; filtro
        ' always goes through Where.
        segment = Table.ExecuteQuerySegmented(Of Facturas)(sTable, continuationToken)


        continuationToken = segment.ContinuationToken
        For Each update As Facturas In segment.Results
            salida &= "<cancelacion"
            salida &= " PartitionKey='" & (If(update.PartitionKey, "")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            salida &= " RowKey='" & update.RowKey & "'"
            salida &= " Timestamp='" & update.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            salida &= " />" & vbCrLf

        Next


        salida &= "<ContinuationString tocken='" & vbCrLf
        If continuationToken IsNot Nothing Then
            Dim str As String = SerializeToken(continuationToken)
            Dim buf() As Byte = System.Text.Encoding.UTF8.GetBytes(str)
            salida &= Convert.ToBase64String(buf)
        End If
        salida &= "'>" & vbCrLf
        salida &= "</ContinuationString>" & vbCrLf

        salida &= "</cancelaciones>" & vbCrLf
        Return salida

    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing token; otherwise the token writes itself through its WriteXml
    ''' method.
    ''' </summary>
    Public Shared Function SerializeToken(token As TableContinuationToken) As String
        Dim result As String = Nothing
        If token IsNot Nothing Then
            Using sw As New StringWriter()
                Using writer As XmlWriter = XmlWriter.Create(sw)
                    token.WriteXml(writer)
                End Using
                ' Read only after the inner Using has disposed the XmlWriter, which flushes it;
                ' reading earlier could lose buffered output.
                result = sw.ToString()
            End Using
        End If
        Return result
    End Function

    ' Utility routine to reconstruct a TableContinuationToken from a string.
    Public Shared Function DeserializeToken(token As String) As TableContinuationToken

        Dim result As TableContinuationToken = Nothing
        ' Empty or whitespace-only input yields Nothing, so no XmlReader is created for it.
        If Not String.IsNullOrWhiteSpace(token) Then
            Using sr As New StringReader(token)
                result = New TableContinuationToken()
                Using reader As XmlReader = XmlReader.Create(sr)
                    result.ReadXml(reader)
                End Using
            End Using
        End If
        Return result
    End Function

    ''' <summary>
    ''' Needed by Retrieve(Of Facturas) and TableQuery(Of Facturas), which create entities with it;
    ''' such instances have no account, client or table, so calling their instance methods fails.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal RFC As String, ByVal UUID As String)
        MyBase.PartitionKey = RFC
        MyBase.RowKey = UUID
        ' The connection string comes from gf.keyString with the RFC as its first argument, so the
        ' storage account used depends on the RFC.
        Dim clave As String = gf.keyString(RFC, "<KEY_PLACEHOLDER>", "mycfdi")
        storageAccount = CloudStorageAccount.Parse(clave)

        ' Create the table client

        tableClient = storageAccount.CreateCloudTableClient()
        ' Create the CloudTable object that represents the FacturasNew table.
        Table = tableClient.GetTableReference("FacturasNew")
        ' CreateIfNotExists makes a service call each time an instance is built with an RFC.
        Table.CreateIfNotExists()

    End Sub
    Public Sub New(ByVal RFC As String, ByVal UUID As String, ByVal MyTimeStamp As String)
        MyBase.PartitionKey = RFC
        ' The stamp is put in front of the UUID because row keys sort as strings; for example
        ' "0001" and "abc" give "0001abc", so rows in one RFC partition order by stamp.
        MyBase.RowKey = MyTimeStamp & UUID
        Dim clave As String = gf.keyString(RFC, "<KEY_PLACEHOLDER>", "mycfdi")
        storageAccount = CloudStorageAccount.Parse(clave)

        ' Create the table client

        tableClient = storageAccount.CreateCloudTableClient()
        ' Create the CloudTable object that represents the FacturasNew table.
        Table = tableClient.GetTableReference("FacturasNew")
        Table.CreateIfNotExists()

    End Sub


    ''' <summary>
    ''' Written only by obtenerFactura: "Ok." when the row was found, otherwise the not-found text.
    ''' </summary>
    Public Mensaje As String
    Public ContinuationTockenString As String = ""



    ''' <summary>
    ''' TableEntity stores public read/write properties as table columns, so these are the persisted
    ''' fields; amounts and dates are all kept as text.
    ''' </summary>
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
    ''' Private fields are not persisted by TableEntity; Table is shared by insertar, update and
    ''' obtenerFactura, and it is reassigned to FacturasNew by insertOrUpdate,
    ''' obtenerFacturasCompleto and obtenerFacturas.
    ''' </summary>
    Dim Table As CloudTable
    Dim tableClient As CloudTableClient


End Class
