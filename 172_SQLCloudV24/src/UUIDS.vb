Imports Microsoft.WindowsAzure.Storage.Table
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Xml
Imports Microsoft.WindowsAzure.Storage
Imports System.Text
''' <summary>
''' Stores invoice records as rows of an Azure Table named UUIDS, keyed by day and by a timestamp
''' joined to the invoice UUID, and reads them back one at a time or as XML pages. The two full
''' constructors fill the properties and open the connection, keeping the account, client and table
''' in fields that insertar, update, insertOrUpdate, obtenerFactura and the paged queries then use,
''' so one of those constructors must run before these methods. The paged queries take an OData
''' filter and an optional continuation string and return one result segment as XML. That XML ends
''' with a ContinuationString element whose Base64 attribute is passed back to fetch the next page.
''' SerializeToken and DeserializeToken turn a continuation token into XML text and back.
''' </summary>
Public Class UUIDS
    Inherits TableEntity
    ''' <summary>
    ''' Connection state set by the full constructors; as private fields rather than public
    ''' properties, these are not written to the table.
    ''' </summary>
    Private Table As CloudTable

    Private tableClient As CloudTableClient

    Private storageAccount As CloudStorageAccount
    ''' <summary>
    ''' Public read-write properties are the columns stored with each row; all are strings, so Total
    ''' and tipoDeCambio keep whatever text the caller passes.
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
    ''' Public fields rather than properties, so the table serializer ignores them; Mensaje reports
    ''' the outcome of obtenerFactura.
    ''' </summary>
    Public Mensaje As String
    Public ContinuationTockenString As String = ""
    Public Sub New(UUID As String, RFC As String, correo As String, folio As String, serie As String, rfcReceptor As String, nombreReceptor As String, fechaTimbrado As String, PAC As String, estado As String, Total As String, Moneda As String, TipoDeCambio As String, tipo As String)


        ' Now is read once so both keys come from the same instant: the day string is the
        ' partition, and the RowKey is the 28-character timestamp followed by the UUID, so rows
        ' within a day sort by creation time. Now is local time, and the Z in the format is
        ' written as literal text.
        Dim ahora As DateTime = Now
        PartitionKey = ahora.ToString("yyyy-MM-dd")
        RowKey = ahora.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + UUID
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
        ' Parse throws if the string built from the RFC by gf.keyString is not a valid storage
        ' connection string.
        Dim cadena = gf.keyString(RFC, "KEY_PLACEHOLDER", "mycfdi")
        storageAccount = CloudStorageAccount.Parse(cadena)
        tableClient = storageAccount.CreateCloudTableClient()

        Me.Table = tableClient.GetTableReference("UUIDS")
        ' CreateIfNotExists costs a round trip on every construction, but it lets insertar run
        ' against an account where the table does not exist yet.
        Me.Table.CreateIfNotExists()
    End Sub

    Public Sub New(MyTimeStamp As String, UUID As String, RFC As String, correo As String, folio As String, serie As String, rfcReceptor As String, nombreReceptor As String, fechaTimbrado As String, PAC As String, estado As String, Total As String, Moneda As String, TipoDeCambio As String, tipo As String)


        ' MyTimeStamp is expected in the first constructor's timestamp format: its first 10
        ' characters (yyyy-MM-dd) become the partition, and MyTimeStamp plus UUID rebuilds the
        ' same RowKey, so this constructor can address a row created earlier. A string shorter
        ' than 10 characters makes Substring throw.
        PartitionKey = MyTimeStamp.Substring(0, 10)
        RowKey = MyTimeStamp + UUID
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
        Dim cadena = gf.keyString(RFC, "KEY_PLACEHOLDER", "mycfdi")
        storageAccount = CloudStorageAccount.Parse(cadena)
        Me.tableClient = storageAccount.CreateCloudTableClient()

        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        Me.Table = tableClient.GetTableReference("UUIDS")
        Me.Table.CreateIfNotExists()
    End Sub

    ''' <summary>
    ''' The storage library needs a parameterless constructor to materialize retrieved rows; it
    ''' leaves the connection fields unset, so the instance methods cannot be called on such an
    ''' object.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub insertar()
        ' Insert fails with a conflict if a row with the same PartitionKey and RowKey already
        ' exists.
        Dim operation As TableOperation = TableOperation.Insert(Me)
        Table.Execute(operation)
    End Sub
    Public Sub update()
        ' An ETag of * makes Replace unconditional, overwriting whatever version is stored;
        ' Replace still fails if the row does not exist, and it replaces every column rather than
        ' merging.
        Me.ETag = "*"
        Dim operation As TableOperation = TableOperation.Replace(Me)
        Me.Table.Execute(operation)
    End Sub

    Public Sub insertOrUpdate()
        ' Looks the row up by its keys first, then replaces it if found or inserts it otherwise.
        ' The lookup and the write are separate requests, so a row added elsewhere in between
        ' makes insertar fail with a conflict.
        Table = tableClient.GetTableReference("UUIDS")

        Dim operation As TableOperation = TableOperation.Retrieve(Of UUIDS)(PartitionKey, RowKey)
        Dim retrievedResult As TableResult = Table.Execute(operation)

        If retrievedResult.Result IsNot Nothing Then

            update()
        Else
            insertar()
        End If
    End Sub

    Public Sub obtenerFactura()
        ' Needs PartitionKey and RowKey already set, typically by the second constructor. On a hit
        ' it copies every stored column onto this object and sets Mensaje to Ok.; on a miss the
        ' properties keep their current values.
        Dim operation As TableOperation = TableOperation.Retrieve(Of UUIDS)(PartitionKey, RowKey)
        Dim retrievedResult As TableResult = Table.Execute(operation)

        If retrievedResult.Result IsNot Nothing Then

            Correo = CType(retrievedResult.Result, UUIDS).Correo
            Folio = CType(retrievedResult.Result, UUIDS).Folio
            Serie = CType(retrievedResult.Result, UUIDS).Serie
            rfcReceptor = CType(retrievedResult.Result, UUIDS).rfcReceptor
            NombreReceptor = CType(retrievedResult.Result, UUIDS).NombreReceptor
            fechaTimbrado = CType(retrievedResult.Result, UUIDS).fechaTimbrado
            Estado = CType(retrievedResult.Result, UUIDS).Estado
            tipo = CType(retrievedResult.Result, UUIDS).tipo
            Total = CType(retrievedResult.Result, UUIDS).Total
            Moneda = CType(retrievedResult.Result, UUIDS).Moneda
            tipoDeCambio = CType(retrievedResult.Result, UUIDS).tipoDeCambio
            PAC = CType(retrievedResult.Result, UUIDS).PAC
            rfc = CType(retrievedResult.Result, UUIDS).rfc
            Mensaje = "Ok."

        Else
            Mensaje = "No se encontro factura"
        End If
    End Sub

    Private Function obtenerTodasLasUUIDS() As String
        ' Reads from the local development storage account, not the RFC's account, and fetches
        ' only the first segment. If the service returns a continuation token, the table did not
        ' fit in one segment and Nothing is returned instead of partial XML.
        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.DevelopmentStorageAccount
        Dim cliente As CloudTable = storageAccount.CreateCloudTableClient().GetTableReference("UUIDS")
        Dim Token As TableContinuationToken = Nothing
        Dim respuesta As TableQuerySegment(Of UUIDS) = cliente.ExecuteQuerySegmented(Of UUIDS)(Nothing, Token, Nothing, Nothing)
        Token = respuesta.ContinuationToken
        If Token IsNot Nothing Then Return Nothing
        Dim xml As String = ""

        For Each UUID As UUIDS In respuesta.Results
            xml += "<factura"
            xml += " PartitionKey='" & UUID.PartitionKey & "'"
            xml += " RowKey='" & UUID.RowKey & "'"
            xml += " Timestamp='" & UUID.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " Correo='" & UUID.Correo & "'"
            xml += " serie='" & UUID.Serie & "'"
            xml += " folio='" & UUID.Folio & "'"
            xml += " rfcReceptor='" & UUID.rfcReceptor & "'"
            xml += " nombreReceptor='" & UUID.NombreReceptor & "'"
            xml += " fechaTimbrado='" & UUID.fechaTimbrado & "'"
            xml += " PAC='" & UUID.PAC & "'"
            xml += " tipo='" & UUID.tipo & "'"
            xml += " />" & vbCrLf
        Next
        xml += "</UUIDS>" & vbCrLf
        Return xml

    End Function
    Public Function obtenerUUIDSCompleto(filtro As String, ContinuationString As String) As String
        ' Uses the storageAccount field, so the object must come from a full constructor; the
        ' table reference is stored back into Me.Table.
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        Me.Table = tableClient.GetTableReference("UUIDS")

        ' filtro is an OData filter expression; when it is empty, the unfiltered query below is
        ' used instead of consulta.
        Dim consulta As TableQuery(Of UUIDS) = New TableQuery(Of UUIDS)().Where(filtro)
        Dim registros As Integer = 0
        Dim xml As String = ""

        Dim Token As TableContinuationToken = Nothing
        ' An empty ContinuationString starts at the first row; otherwise AzureLeeTocken turns the
        ' string from an earlier response into the token for the next segment.
        If ContinuationString <> "" Then
            Token = AzureLeeTocken(ContinuationString)
        End If

        Dim Respuesta As TableQuerySegment(Of UUIDS)
        If String.IsNullOrEmpty(filtro) Then
            ' Only one segment is fetched per call, and the service caps a segment at 1000
            ' entities and may return fewer, so a caller must pass the returned string back to get
            ' the remaining rows.
            Respuesta = Table.ExecuteQuerySegmented(Of UUIDS)(New TableQuery(Of UUIDS)(), Token, Nothing, Nothing)
        Else

            Respuesta = Table.ExecuteQuerySegmented(Of UUIDS)(consulta, Token, Nothing, Nothing)

        End If
        Token = Respuesta.ContinuationToken
        xml += "<UUIDS>" & vbCrLf
        For Each UUID As UUIDS In Respuesta.Results

            xml += "<factura"
            ' Each value is null-coalesced to empty, then escaped for a single-quoted attribute. &
            ' is replaced first so the entities added by later replacements are not escaped again,
            ' e.g. A&B<C becomes A&amp;B&lt;C.
            xml += " PartitionKey='" & If(UUID.PartitionKey, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " RowKey='" & UUID.RowKey & "'"
            xml += " rfc='" & If(UUID.rfc, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " Timestamp='" & UUID.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " Correo='" & If(UUID.Correo, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " serie='" & If(UUID.Serie, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " folio='" & If(UUID.Folio, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " rfcReceptor='" & If(UUID.rfcReceptor, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " nombreReceptor='" & If(UUID.NombreReceptor, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " fechaTimbrado='" & If(UUID.fechaTimbrado, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " estado='" & If(UUID.Estado, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " total='" & If(UUID.Total, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " tipoDeCambio='" & If(UUID.tipoDeCambio, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " moneda='" & If(UUID.Moneda, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " PAC='" & If(UUID.PAC, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " tipo='" & If(UUID.tipo, "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " />" & vbCrLf

        Next

        ' The attribute value starts with a line break, which an XML parser normalizes to a space,
        ' so the reader should trim it; the value is otherwise empty when no segments remain.
        xml += "<ContinuationString tocken='" & vbCrLf

        If Token IsNot Nothing Then

            ' The token is written as XML, encoded as UTF-8 and then as Base64, so it contains no
            ' quotes or angle brackets that would end the attribute early.
            Dim byteSerialize = SerializeToken(Token)
            Dim ToByte = System.Text.Encoding.UTF8.GetBytes(byteSerialize)
            xml += System.Convert.ToBase64String(ToByte)

        End If
        xml += "'>" & vbCrLf
        xml += "</ContinuationString>" & vbCrLf
        xml += "</UUIDS>" & vbCrLf
        Return xml

    End Function
    Public Function obtenerUUIDS(filtro As String, ContinuationString As String) As String
        ' Same paging as obtenerUUIDSCompleto, but each row carries only its keys and Timestamp.
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        Me.Table = tableClient.GetTableReference("UUIDS")

        Dim consulta As TableQuery(Of UUIDS) = New TableQuery(Of UUIDS)().Where(filtro)
        Dim registros As Integer = 0
        Dim xml As String = ""
        xml += "<UUIDS>" & vbCrLf
        Dim Token As TableContinuationToken = Nothing
        If ContinuationString <> "" Then
            Token = AzureLeeTocken(ContinuationString)
        End If

        Dim Respuesta As TableQuerySegment(Of UUIDS)
        If String.IsNullOrEmpty(filtro) Then
            Respuesta = Table.ExecuteQuerySegmented(Of UUIDS)(New TableQuery(Of UUIDS)(), Token, Nothing, Nothing)
        Else

            Respuesta = Table.ExecuteQuerySegmented(Of UUIDS)(consulta, Token, Nothing, Nothing)

        End If
        Token = Respuesta.ContinuationToken
        For Each UUID As UUIDS In Respuesta.Results
            xml += "<factura"
            xml += " PartitionKey='" & UUID.PartitionKey & "'"
            xml += " RowKey='" & UUID.RowKey & "'"
            xml += " Timestamp='" & UUID.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " />" & vbCrLf

        Next


        xml += "<ContinuationString tocken='" & vbCrLf

        If Token IsNot Nothing Then

            Dim byteSerialize = SerializeToken(Token)
            Dim ToByte = System.Text.Encoding.UTF8.GetBytes(byteSerialize)
            xml += System.Convert.ToBase64String(ToByte)

        End If
        xml += "'>" & vbCrLf
        xml += "</ContinuationString>" & vbCrLf
        xml += "</UUIDS>" & vbCrLf
        Return xml

    End Function
    Public Function obtenerCancelaciones(filtro As String, ContinuationString As String) As String
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        ' Reads the Cancelaciones table through a local variable that hides the Table field, so
        ' Me.Table is left unchanged; rows are mapped into UUIDS and only their keys and Timestamp
        ' are emitted.
        Dim Table As CloudTable = tableClient.GetTableReference("Cancelaciones")

        Dim consulta As TableQuery(Of UUIDS) = New TableQuery(Of UUIDS)().Where(filtro)
        Dim registros As Integer = 0
        Dim xml As String = ""
        xml += "<cancelaciones>" & vbCrLf
        Dim Token As New TableContinuationToken
        If ContinuationString <> "" Then
            Token = AzureLeeTocken(ContinuationString)
        End If
        ' The filter is always applied here, with no separate unfiltered branch as in the other
        ' queries.
        Dim Respuesta As TableQuerySegment(Of UUIDS) = Table.ExecuteQuerySegmented(Of UUIDS)(consulta, Token, Nothing, Nothing)
        Token = Respuesta.ContinuationToken
        For Each UUID As UUIDS In Respuesta.Results
            xml += "<cancelacion"
            xml += " PartitionKey='" & UUID.PartitionKey & "'"
            xml += " RowKey='" & UUID.RowKey & "'"
            xml += " Timestamp='" & UUID.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " />" & vbCrLf

        Next


        xml += "<ContinuationString tocken='" & vbCrLf
        If Token IsNot Nothing Then

            Dim byteSerialize = SerializeToken(Token)
            Dim ToByte = System.Text.Encoding.UTF8.GetBytes(byteSerialize)
            xml += System.Convert.ToBase64String(ToByte)

        End If
        xml += "'>" & vbCrLf
        xml += "</ContinuationString>" & vbCrLf
        xml += "</cancelaciones>" & vbCrLf
        Return xml

    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing token; otherwise returns the token's XML as text.
    ''' </summary>
    Public Shared Function SerializeToken(token As TableContinuationToken) As String

        Dim tokenString As String = Nothing

        If token IsNot Nothing Then
            ' The XmlWriter must be disposed before the StringWriter is read, because disposing
            ' flushes its buffered output; reading inside the inner Using could return truncated
            ' XML.
            Using sWriter = New StringWriter()
                Using xWriter = XmlWriter.Create(sWriter)
                    token.WriteXml(xWriter)


                End Using
                tokenString = sWriter.ToString()

            End Using
        End If
        Return tokenString
    End Function

    Public Shared Function DeserializeToken(token As String) As TableContinuationToken

        Dim result As TableContinuationToken = Nothing

        ' Null, empty or whitespace input gives Nothing, which a segmented query treats as
        ' starting from the first segment. The input must be the XML text produced by
        ' SerializeToken, not the Base64 form emitted in the responses; malformed XML makes the
        ' reader throw an XmlException.
        If Not String.IsNullOrWhiteSpace(token) Then

            Using sReader = New StringReader(token)
                result = New TableContinuationToken()

                Using xReader = XmlReader.Create(sReader)

                    result.ReadXml(xReader)

                End Using


            End Using
        End If
        Return result
    End Function
End Class
