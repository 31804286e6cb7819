Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

' XML pieces shared by the table listings (those below, Facturas, Facturas33, Facturasporfecha, UUIDS, UUIDS33, VentasDescarga): attribute escaping and the Base64 "tocken" of the next page.
Friend Module AzureListados
    ''' <summary>
    ''' Escapes the five XML special characters so the value can sit inside an attribute quoted with
    ''' either kind of quote. &amp; goes first; done later, it would turn the &amp;lt; just written
    ''' into &amp;amp;lt;. For example, a&lt;b &amp; 'c' becomes a&amp;lt;b &amp;amp;
    ''' &amp;apos;c&amp;apos;. Concatenating with "" turns Nothing into an empty string before
    ''' Replace runs.
    ''' </summary>
    Friend Function AzureXmlAtributo(valor As String) As String
        Return (valor & "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")
    End Function

    ''' <summary>
    ''' Writes the next-page token as an element whose attribute value starts with a line break.
    ''' With no token, the attribute holds only that break.
    ''' </summary>
    Friend Function AzureXmlTocken(token As TableContinuationToken) As String
        Dim s As String = "<ContinuationString tocken='" & vbCrLf
        ' Base64 output uses only letters, digits, +, / and =, so the serialized token can sit
        ' between single quotes without escaping.
        If token IsNot Nothing Then s &= Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(Facturas.SerializeToken(token)))
        Return s & "'>" & vbCrLf & "</ContinuationString>" & vbCrLf
    End Function

    ''' <summary>
    ''' Inverse of AzureXmlTocken: the caller passes back the tocken attribute. A whitespace-only
    ''' value means the first page, so an empty token element round-trips to Nothing. Trim drops the
    ''' leading line break, and text that is not Base64 makes Convert throw FormatException.
    ''' </summary>
    Friend Function AzureLeeTocken(tocken As String) As TableContinuationToken
        If String.IsNullOrWhiteSpace(tocken) Then Return Nothing
        Return Facturas.DeserializeToken(System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(tocken.Trim)))
    End Function
End Module

' Download feed of CFDI 3.2 invoices (table descargafactura): PartitionKey = RFC, RowKey = 28-char timestamp & UUID.
Public Class descargaFactura
    Inherits TableEntity
    ''' <summary>
    ''' Plain field, not stored, that holds the position of the next page between calls on the same
    ''' instance; Nothing asks for the first page.
    ''' </summary>
    Public ContinuationTocken As TableContinuationToken = Nothing

    Public Function obtenerFacturas32(filtro As String) As List(Of descargaFactura)
        Dim Table As CloudTable = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString).CreateCloudTableClient().GetTableReference("descargafactura")
        ' Returns at most one page. The caller repeats the call on the same instance until
        ' ContinuationTocken comes back Nothing.
        Dim segment = Table.ExecuteQuerySegmented(New TableQuery(Of descargaFactura)().Where(filtro), ContinuationTocken)
        ContinuationTocken = segment.ContinuationToken
        Return segment.Results
    End Function
End Class

' CFDI 3.3 invoices by date (table facturasporfecha33), read for the RFC of the session: PartitionKey = RFC.
Public Class Facturasporfecha33
    Inherits TableEntity
    Public Property Correo As String
    Public Property Folio As String
    Public Property Serie As String
    Public Property rfcEmisor As String
    Public Property NombreEmisor As String
    Public Property rfcReceptor As String
    Public Property NombreReceptor As String
    Public Property fechaTimbrado As String
    Public Property fechaFactura As String
    Public Property PAC As String
    Public Property Estado As String
    Public Property tipo As String
    Public Property importe As String
    Public Property impuesto As String
    Public Property total As String
    Public Property moneda As String
    Public Property tipoDeCambio As String
    Public Property correoenviado As String
    Public ContinuationTocken As TableContinuationToken = Nothing
    Dim Table As CloudTable
    ''' <summary>
    ''' Every query of this instance is restricted to this partition.
    ''' </summary>
    Dim rfcSesion As String

    ''' <summary>
    ''' The RFC is trimmed and upper-cased so it matches the PartitionKey. CreateIfNotExists makes
    ''' each construction cost a request to storage.
    ''' </summary>
    Public Sub New(sqlcloud As SQLCloud)
        rfcSesion = sqlcloud.rfcFacturacion.Trim.ToUpper
        Table = CloudStorageAccount.Parse(gf.keyString(rfcSesion, "YOUR_KEY_HERE", "zaldatra")).CreateCloudTableClient().GetTableReference("facturasporfecha33")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    Public Function obtenerFacturasPorFecha(filtro As String) As List(Of Facturasporfecha33)
        Dim f As String = TableQuery.GenerateFilterCondition("PartitionKey", QueryComparisons.Equal, rfcSesion)
        ' An extra condition is ANDed onto the partition condition: filtro "tipo eq 'I'" with RFC
        ' X gives (PartitionKey eq 'X') and (tipo eq 'I'). A null or empty filtro leaves only the
        ' partition condition.
        If Not String.IsNullOrEmpty(filtro) Then f = TableQuery.CombineFilters(f, TableOperators.And, filtro)
        Dim segment = Table.ExecuteQuerySegmented(New TableQuery(Of Facturasporfecha33)().Where(f), ContinuationTocken)
        ContinuationTocken = segment.ContinuationToken
        Return segment.Results
    End Function
End Class

' Purchase of the receiver of an invoice (table comprascloud): PartitionKey = receiver RFC, RowKey = UUID.
Public Class ComprasCloud
    Inherits TableEntity
    Dim Table As CloudTable

    ''' <summary>
    ''' Keys are stored exactly as passed, with no trimming or change of case, so callers must pass
    ''' them in the form already stored.
    ''' </summary>
    Public Sub New(rfcReceptor As String, uuid As String)
        PartitionKey = rfcReceptor
        RowKey = uuid
        Table = CloudStorageAccount.Parse(gf.keyString(rfcReceptor, "<KEY_PLACEHOLDER>", "mycfdi")).CreateCloudTableClient().GetTableReference("comprascloud")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        Table.Execute(TableOperation.InsertOrReplace(Me))
    End Sub
End Class

' UUID of an invoice by serie and folio (table seriesfolios): PartitionKey = RFC, RowKey = serie & folio.
Public Class seriesfolios
    Inherits TableEntity
    Public Property uuid As String

    ''' <summary>
    ''' Returns one page per call, as XML. The caller sends the tocken attribute of the returned
    ''' ContinuationString back as ContinuationString to get the next page. Exceptions are not
    ''' caught here and reach the caller.
    ''' </summary>
    Public Function obtenerseriesfolios(filtro As String, ContinuationString As String) As String
        Dim Table As CloudTable = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString).CreateCloudTableClient().GetTableReference("seriesfolios")
        Dim segment = Table.ExecuteQuerySegmented(New TableQuery(Of seriesfolios)().Where(filtro), AzureLeeTocken(ContinuationString))
        Dim xml As String = "<seriesfolios>" & vbCrLf
        For Each r In segment.Results
            xml &= "<factura PartitionKey='" & AzureXmlAtributo(r.PartitionKey) & "' RowKey='" & AzureXmlAtributo(r.RowKey) & "'"
            ' Timestamp is written in the same yyyy-MM-ddTHH:mm:ss.fffffffZ form that Despues
            ' parses, so a caller can feed it back as a lower bound.
            xml &= " Timestamp='" & r.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "' uuid='" & AzureXmlAtributo(r.uuid) & "' />" & vbCrLf
        Next
        Return xml & AzureXmlTocken(segment.ContinuationToken) & "</seriesfolios>" & vbCrLf
    End Function
End Class

' Invoiced sales (table ventasfacturadas): PartitionKey = RFC, RowKey = sale GUID, UUID of the invoice and of its credit note.
Public Class ventasfacturadas
    Inherits TableEntity
    Public Property UUID As String
    Public Property UUIDEgreso As String
    Dim Table As CloudTable

    ''' <summary>
    ''' Whatever is passed as uuid becomes the RowKey, which the header comment calls the sale GUID.
    ''' CreateIfNotExists costs a request on each construction.
    ''' </summary>
    Public Sub New(cuenta As String, uuid As String)
        PartitionKey = cuenta
        RowKey = uuid
        Table = CloudStorageAccount.Parse(gf.keyString(cuenta, "PLACEHOLDER_KEY", "ventas0")).CreateCloudTableClient().GetTableReference("ventasfacturadas")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns the table set by the constructor with arguments. On a parameterless instance it
    ''' opens ventasfacturadas in the storage of My.Settings.AzureStorageConnectionString and keeps
    ''' it for later calls.
    ''' </summary>
    Private Function tabla() As CloudTable
        If Table Is Nothing Then Table = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString).CreateCloudTableClient().GetTableReference("ventasfacturadas")
        Return Table
    End Function

    ''' <summary>
    ''' Looks up a non-key column, so the service scans the partition. It returns the RowKey of the
    ''' first matching row, or "" when none matches. Returning inside For Each stops the
    ''' enumeration, so no further pages are fetched.
    ''' </summary>
    Private Function ventaDe(cuenta As String, campo As String, uuid As String) As String
        Dim f As String = TableQuery.CombineFilters(TableQuery.GenerateFilterCondition("PartitionKey", QueryComparisons.Equal, cuenta),
            TableOperators.And, TableQuery.GenerateFilterCondition(campo, QueryComparisons.Equal, uuid))
        For Each v In tabla().ExecuteQuery(New TableQuery(Of ventasfacturadas)().Where(f))
            Return v.RowKey
        Next
        Return ""
    End Function

    Public Function getGUIDVentaFromUUIDFactura(cuenta As String, uuid As String) As String
        Return ventaDe(cuenta, "UUID", uuid)
    End Function

    Public Function getGUIDVentaFromUUIDEgreso(cuenta As String, uuid As String) As String
        Return ventaDe(cuenta, "UUIDEgreso", uuid)
    End Function

    Public Function getUUIDFromGuidVenta(cuenta As String, guid As String) As String
        ' Point read by both keys; a missing row gives a Nothing Result rather than an exception.
        Dim result As TableResult = tabla().Execute(TableOperation.Retrieve(Of ventasfacturadas)(cuenta, guid))
        If result.Result Is Nothing Then Return ""
        Return DirectCast(result.Result, ventasfacturadas).UUID
    End Function

    ''' <summary>
    ''' Unlike obtenerseriesfolios, failures are returned as "Error: " text rather than thrown. This
    ''' includes a ContinuationString that is not Base64.
    ''' </summary>
    Public Function obtenerventas(filtro As String, ContinuationString As String) As String
        Try
            Dim segment = tabla().ExecuteQuerySegmented(New TableQuery(Of ventasfacturadas)().Where(filtro), AzureLeeTocken(ContinuationString))
            Dim xml As String = "<ventasfacturadas>" & vbCrLf
            For Each r In segment.Results
                xml &= "<venta PartitionKey='" & AzureXmlAtributo(r.PartitionKey) & "' RowKey='" & AzureXmlAtributo(r.RowKey) & "'"
                xml &= " Timestamp='" & r.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "' UUID='" & AzureXmlAtributo(r.UUID) & "'"
                xml &= " UUIDEgreso='" & AzureXmlAtributo(r.UUIDEgreso) & "' />" & vbCrLf
            Next
            Return xml & AzureXmlTocken(segment.ContinuationToken) & "</ventasfacturadas>" & vbCrLf
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function
End Class
