' Records sale download entries in the ventasdescarga table of the account requested for an RFC,
' one entity per instance, and lists them as paged XML. Each entity is keyed by the lowercased RFC
' plus a timestamp followed by the GUID. The parameterized constructor opens the table into the
' Table field, and every write method executes against that field. obtenerVentas returns one
' segment with the next token Base64-encoded in a ContinuationString element, using this class's
' own copy of the token serializers.
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

Imports System.IO
Imports System.Xml

Public Class VentasDescarga
    Inherits TableEntity

    ''' <summary>
    ''' Set only by the parameterized constructor. obtenerVentas builds its client from it, so it
    ''' fails on an instance made with the empty constructor.
    ''' </summary>
    Private storageAccount As CloudStorageAccount
    Public Mensaje As String

    Public Sub New(RFC As String, GUID As String)
        ' Lowercasing lets keys built from differently cased input match. For example, RFC ABC and
        ' GUID " X1 " give PartitionKey abc and a RowKey ending in x1, because Trim removes the
        ' spaces only from the GUID.
        MyBase.PartitionKey = RFC.ToLower
        MyBase.RowKey = Now.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + GUID.ToLower.Trim

        ' Parse throws if the returned text is not a valid storage connection string.
        ' CreateIfNotExists calls the service on every construction.
        Dim stringCredenciales = gf.keyString(RFC, "PLACEHOLDER_KEY", "ventas0")
        storageAccount = CloudStorageAccount.Parse(stringCredenciales)
        tableClient = storageAccount.CreateCloudTableClient
        Table = tableClient.GetTableReference("ventasdescarga")
        Table.CreateIfNotExists()
    End Sub

    Public Sub New()

    End Sub

    Public Sub insertar()
        Dim insertOperation As TableOperation = TableOperation.Insert(Me)
        Me.Table.Execute(insertOperation)
    End Sub

    Public Sub marcarComoFacturado(uuid As String)
        ' An ETag of * makes Replace overwrite the stored row unconditionally. Replace fails if no
        ' row with these keys exists.
        MyBase.ETag = "*"
        Dim insertOperation As TableOperation = TableOperation.Replace(Me)
        Me.Table.Execute(insertOperation)
    End Sub

    Public Sub marcarComoCancelado()
        MyBase.ETag = "*"
        ' obtenerVenta only sets Mensaje and copies nothing back, so the Replace below writes this
        ' instance as it is, whatever the lookup found.
        obtenerVenta()
        Dim insertOperation As TableOperation = TableOperation.Replace(Me)
        Me.Table.Execute(insertOperation)
    End Sub

    Public Sub update()
        MyBase.ETag = "*"
        Dim insertOperation As TableOperation = TableOperation.Replace(Me)
        Me.Table.Execute(insertOperation)
    End Sub

    Dim Table As CloudTable
    Dim tableClient As CloudTableClient

    Public Sub insertOrUpdate()
        Table = tableClient.GetTableReference("ventasdescarga")

        ' Only whether Result is Nothing matters here: a found row leads to update, a missing one
        ' to insertar.
        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of iVentas)(MyBase.PartitionKey, MyBase.RowKey)

        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)

        If Not retrievedResult.Result Is Nothing Then
            update()
        Else
            insertar()
        End If


    End Sub

    Public Sub obtenerVenta()
        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of VentasDescarga)(MyBase.PartitionKey, MyBase.RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)
        If Not retrievedResult.Result Is Nothing Then
            Mensaje = "Ok."
        Else
            Mensaje = "No se encontro factura"
        End If
    End Sub

    Public Function obtenerVentas(filtro As String, ContinuationString As String) As String
        Dim tableClient As CloudTableClient
        tableClient = storageAccount.CreateCloudTableClient
        ' Azure table names are case-insensitive, so this refers to the same table as
        ' ventasdescarga in the constructor.
        Table = tableClient.GetTableReference("VentasDescarga")

        Dim query As TableQuery(Of VentasDescarga)

        query = New TableQuery(Of VentasDescarga)().Where(filtro)

        Dim total2 As Integer = 0
        Dim xmlFacturasComprador As String = ""

        xmlFacturasComprador = xmlFacturasComprador & "<ventas>" & vbCrLf
        ' Without a ContinuationString, the query starts from a new empty token. It is always sent
        ' with the Where clause, even when filtro is empty.
        Dim continuationToken As TableContinuationToken = New TableContinuationToken()
        If Not ContinuationString = "" Then
            continuationToken = AzureLeeTocken(ContinuationString)
        End If
        Dim quotes As TableQuerySegment(Of VentasDescarga) = Table.ExecuteQuerySegmented(query, continuationToken, Nothing, Nothing)
        continuationToken = quotes.ContinuationToken

        For Each r In quotes.Results
            xmlFacturasComprador = xmlFacturasComprador & "<venta"
            xmlFacturasComprador += " PartitionKey='" + r.PartitionKey + "'"
            xmlFacturasComprador += " RowKey='" + r.RowKey + "'"
            xmlFacturasComprador += " Timestamp='" + r.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + "'"
            xmlFacturasComprador &= " />" & vbCrLf
        Next
        ' The attribute value begins with this line break and then holds the Base64 token text,
        ' which is empty on the last page.
        xmlFacturasComprador += "<ContinuationString tocken='" & vbCrLf

        If Not continuationToken Is Nothing Then
            Dim token As String = SerializeToken(continuationToken)
            Dim tokenBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(token)
            xmlFacturasComprador += Convert.ToBase64String(tokenBytes)
        End If

        xmlFacturasComprador += "'>" & vbCrLf
        xmlFacturasComprador += "</ContinuationString>" & vbCrLf
        xmlFacturasComprador += "</ventas>" & vbCrLf
        Return xmlFacturasComprador

    End Function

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
