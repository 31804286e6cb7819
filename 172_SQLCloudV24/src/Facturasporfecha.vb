' Stores and reads invoice records in an Azure table named facturasporfecha, each keyed by an RFC
' as partition and a UUID as row, and renders query pages as XML text. The parameterized
' constructor opens the account and table, and it must run before any instance method that touches
' storage. The empty constructor is what the storage client calls when it builds entities from
' rows, and it leaves every storage field empty. Single-row methods read or write through the
' shared Table field. The listing methods each run one query segment and return a continuation
' token, either Base64-encoded in the XML or kept in ContinuationTocken, so callers get later
' pages by calling again.
Imports System.IO
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
Imports System.Xml

Public Class Facturasporfecha : Inherits TableEntity
    ''' <summary>
    ''' Set only by obtenerFactura, to "Ok." or a not-found message. Public fields are not entity
    ''' properties, so neither this nor the token fields below is written to the table.
    ''' </summary>
    Public Mensaje As String
    Dim storageAccount As CloudStorageAccount
    ''' <summary>
    ''' Paging position for obtenerFacturas(filtro). Nothing means start from the first row, and the
    ''' method writes the next position back here after each call.
    ''' </summary>
    Public ContinuationTocken As TableContinuationToken = Nothing
    Public ContinuationTockenString As String = ""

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

    ''' <summary>
    ''' Set only by the parameterized constructor, so after New() any storage call on this instance
    ''' fails with a null reference.
    ''' </summary>
    Dim Table As CloudTable
    Dim tableClient As CloudTableClient

    Sub New(ByVal RFC As String, ByVal UUID As String)
        ' The RFC groups all of one party's invoices in a single partition, and the UUID makes
        ' each row unique within it.
        Me.PartitionKey = RFC
        Me.RowKey = UUID
        Dim constr = gf.keyString(RFC, "YOUR_KEY_HERE", "zaldatra")
        storageAccount = CloudStorageAccount.Parse(constr)
        tableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("facturasporfecha")
        ' Runs on every construction, so each new instance costs one extra round trip to the table
        ' service.
        Table.CreateIfNotExists()
    End Sub

    Sub New()

    End Sub

    Sub insertar()
        ' Insert fails with a conflict if a row with the same PartitionKey and RowKey already
        ' exists; insertOrUpdate checks first to avoid that.
        Dim insertOp As TableOperation = TableOperation.Insert(Me)
        Table.Execute(insertOp)
    End Sub

    Sub update()
        ' A wildcard ETag makes Replace overwrite the stored row whatever version it holds,
        ' instead of requiring the ETag from an earlier read.
        Me.ETag = "*"
        Dim insertOp As TableOperation = TableOperation.Replace(Me)
        Table.Execute(insertOp)
    End Sub

    Sub insertOrUpdate()
        Table = Me.tableClient.GetTableReference("facturasporfecha")
        ' A retrieve by both keys either finds the row or returns a Nothing Result. That choice
        ' picks Replace for an existing row and Insert for a new one.
        Dim retrieve As TableOperation = TableOperation.Retrieve(Of Facturasporfecha)(Me.PartitionKey, Me.RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieve)
        If (Not retrievedResult.Result Is Nothing) Then 'existe registro
            Me.update()
        Else
            Me.insertar()
        End If
    End Sub

    Sub obtenerFactura()
        Dim retrieve As TableOperation = TableOperation.Retrieve(Of Facturasporfecha)(Me.PartitionKey, Me.RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieve)
        If (Not retrievedResult.Result Is Nothing) Then 'existe registro
            ' Copies each stored business field onto this instance, leaving the keys unchanged.
            ' Fields absent from the stored row come back as Nothing.
            Me.Correo = CType(retrievedResult.Result, Facturasporfecha).Correo
            Me.Folio = CType(retrievedResult.Result, Facturasporfecha).Folio
            Me.Serie = CType(retrievedResult.Result, Facturasporfecha).Serie
            Me.rfcEmisor = CType(retrievedResult.Result, Facturasporfecha).rfcEmisor
            Me.NombreEmisor = CType(retrievedResult.Result, Facturasporfecha).NombreEmisor
            Me.rfcReceptor = CType(retrievedResult.Result, Facturasporfecha).rfcReceptor
            Me.NombreReceptor = CType(retrievedResult.Result, Facturasporfecha).NombreReceptor
            Me.fechaTimbrado = CType(retrievedResult.Result, Facturasporfecha).fechaTimbrado
            Me.Estado = CType(retrievedResult.Result, Facturasporfecha).Estado
            Me.tipo = CType(retrievedResult.Result, Facturasporfecha).tipo
            Me.correoenviado = CType(retrievedResult.Result, Facturasporfecha).correoenviado
            Me.fechaFactura = CType(retrievedResult.Result, Facturasporfecha).fechaFactura
            Me.PAC = CType(retrievedResult.Result, Facturasporfecha).PAC
            Me.importe = CType(retrievedResult.Result, Facturasporfecha).importe
            Me.impuesto = CType(retrievedResult.Result, Facturasporfecha).impuesto
            Me.total = CType(retrievedResult.Result, Facturasporfecha).total
            Me.moneda = CType(retrievedResult.Result, Facturasporfecha).moneda
            Me.tipoDeCambio = CType(retrievedResult.Result, Facturasporfecha).tipoDeCambio
            Me.Mensaje = "Ok."
        Else
            Me.Mensaje = "No se encontro factura"
        End If
    End Sub

    Private Function obtenerTodasLasFacturas() As String
        ' Reads from the local development emulator account, not the account parsed in the
        ' constructor.
        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.DevelopmentStorageAccount
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        Dim tabla As CloudTable = tableClient.GetTableReference("facturasporfecha")
        Dim token As TableContinuationToken = Nothing

        ' Fetches a single segment only. If the service reports a continuation token, more rows
        ' remain and the method returns Nothing instead of partial XML.
        Dim queryResult As TableQuerySegment(Of Facturasporfecha) = tabla.ExecuteQuerySegmented(Of Facturasporfecha)(Nothing, token)
        token = queryResult.ContinuationToken
        If (Not token Is Nothing) Then
            Return Nothing
        End If
        Dim xml As String = ""
        For Each entidad As Facturasporfecha In queryResult.Results
            xml += "<factura"
            xml += " PartitionKey='" & EscaparAtributo(entidad.PartitionKey) & "'"
            xml += " RowKey='" & EscaparAtributo(entidad.RowKey) & "'"
            ' Formats the service timestamp as a sortable ISO-like string, with T and Z copied
            ' literally into the output.
            xml += " Timestamp='" & entidad.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " Correo='" & EscaparAtributo(entidad.Correo) & "'"
            xml += " serie='" & EscaparAtributo(entidad.Serie) & "'"
            xml += " folio='" & EscaparAtributo(entidad.Folio) & "'"
            xml += " rfcReceptor='" & EscaparAtributo(entidad.rfcReceptor) & "'"
            xml += " nombreReceptor='" & EscaparAtributo(entidad.NombreReceptor) & "'"
            xml += " fechaTimbrado='" & EscaparAtributo(entidad.fechaTimbrado) & "'"
            xml += " PAC='" & EscaparAtributo(entidad.PAC) & "'"
            xml += " tipo='" & EscaparAtributo(entidad.tipo) & "'"
            xml += " />" & vbCrLf
        Next
        xml += "</facturas>" & vbCrLf
        Return xml
    End Function


    ''' <summary>
    ''' Returns one page of invoices as XML, with the main identifying fields per row. Calls
    ''' AzureLeeTocken on a non-empty ContinuationString to resume where an earlier page ended.
    ''' Requires the parameterized constructor to have run.
    ''' </summary>
    Public Function obtenerFacturasCompleto(ByVal filtro As String, ByVal ContinuationString As String) As String
        Dim cliente As CloudTableClient = storageAccount.CreateCloudTableClient()
        Me.Table = cliente.GetTableReference("facturasporfecha")
        Dim peticion As New TableQuery(Of Facturasporfecha)
        peticion = peticion.Where(filtro)
        Dim contador As Integer = 0
        Dim xml As String = ""
        xml += "<facturas>" & vbCrLf
        Dim token As TableContinuationToken = Nothing
        If (ContinuationString <> "") Then
            token = AzureLeeTocken(ContinuationString)
        End If
        Dim queryResult As TableQuerySegment(Of Facturasporfecha)
        ' An empty filter runs an unfiltered query, so the Where clause built above is used only
        ' when a filter string is given.
        If String.IsNullOrEmpty(filtro) Then
            queryResult = Me.Table.ExecuteQuerySegmented(Of Facturasporfecha)(New TableQuery(Of Facturasporfecha)(), token)
        Else
            queryResult = Me.Table.ExecuteQuerySegmented(Of Facturasporfecha)(peticion, token)
        End If
        ' Nothing here means this segment was the last. A segment holds at most 1000 entities, and
        ' it can hold fewer even when more remain.
        token = queryResult.ContinuationToken

        For Each entidad As Facturasporfecha In queryResult.Results
            xml += "<factura"
            ' The inline Replace chain does the same job as EscaparAtributo, including turning
            ' Nothing into an empty string.
            xml += " PartitionKey='" & (entidad.PartitionKey &
                "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " RowKey='" & EscaparAtributo(entidad.RowKey) & "'"
            xml += " Timestamp='" & entidad.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " Correo='" & (entidad.Correo &
                "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " serie='" & (entidad.Serie &
                "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " folio='" & EscaparAtributo(entidad.Folio) & "'"
            xml += " rfcReceptor='" & (entidad.rfcReceptor &
                "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " nombreReceptor='" & (entidad.NombreReceptor &
                "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " fechaTimbrado='" & (entidad.fechaTimbrado &
                "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;") & "'"
            xml += " PAC='" & EscaparAtributo(entidad.PAC) & "'"
            xml += " tipo='" & EscaparAtributo(entidad.tipo) & "'"
            xml += " />" & vbCrLf
        Next
        xml += "<ContinuationString tocken='" & vbCrLf

        ' The token is serialized to XML, then UTF-8 encoded and Base64-encoded. The Base64
        ' alphabet holds no quotes or angle brackets, so the text can sit inside the single-quoted
        ' attribute. When there are no more pages, the attribute carries no Base64 text.
        If token IsNot Nothing Then
            Dim contenidoTocken As String = SerializeToken(token)
            Dim bytes = System.Text.Encoding.UTF8.GetBytes(contenidoTocken)
            xml += System.Convert.ToBase64String(bytes)
        End If
        xml += "'>" & vbCrLf
        xml += "</ContinuationString>" & vbCrLf
        xml += "</facturas>" & vbCrLf
        Return xml
    End Function

    ''' <summary>
    ''' Same paging as obtenerFacturasCompleto, but each row carries only PartitionKey, RowKey and
    ''' Timestamp.
    ''' </summary>
    Public Function obtenerFacturas(ByVal filtro As String, ByVal ContinuationString As String) As String
        Dim cliente As CloudTableClient = storageAccount.CreateCloudTableClient()
        Me.Table = cliente.GetTableReference("facturasporfecha")
        Dim peticion As New TableQuery(Of Facturasporfecha)
        peticion = peticion.Where(filtro)
        Dim contador As Integer = 0
        Dim xml As String = ""
        xml += "<facturas>" & vbCrLf
        Dim token As TableContinuationToken = Nothing
        If (ContinuationString <> "") Then
            token = AzureLeeTocken(ContinuationString)
        End If
        Dim queryResult As TableQuerySegment(Of Facturasporfecha)
        If String.IsNullOrEmpty(filtro) Then
            queryResult = Me.Table.ExecuteQuerySegmented(Of Facturasporfecha)(New TableQuery(Of Facturasporfecha)(), token)
        Else
            queryResult = Me.Table.ExecuteQuerySegmented(Of Facturasporfecha)(peticion, token)
        End If
        token = queryResult.ContinuationToken

        For Each entidad As Facturasporfecha In queryResult.Results
            xml += "<factura"
            xml += " PartitionKey='" & EscaparAtributo(entidad.PartitionKey) & "'"
            xml += " RowKey='" & EscaparAtributo(entidad.RowKey) & "'"
            xml += " Timestamp='" & entidad.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " />" & vbCrLf
        Next
        xml += "<ContinuationString tocken='" & vbCrLf

        If token IsNot Nothing Then
            Dim contenidoTocken As String = SerializeToken(token)
            Dim bytes = System.Text.Encoding.UTF8.GetBytes(contenidoTocken)
            xml += System.Convert.ToBase64String(bytes)
        End If
        xml += "'>" & vbCrLf
        xml += "</ContinuationString>" & vbCrLf
        xml += "</facturas>" & vbCrLf
        Return xml
    End Function

    ''' <summary>
    ''' Pages through the CancelacionesNew table, reading its rows with this same entity type. Only
    ''' the keys and timestamp are read out, so the type's other fields need not match that table.
    ''' </summary>
    Public Function obtenerCancelaciones(ByVal filtro As String, ByVal ContinuationString As String) As String
        Dim cliente As CloudTableClient = storageAccount.CreateCloudTableClient()
        Dim tabla As CloudTable = cliente.GetTableReference("CancelacionesNew")
        Dim peticion As New TableQuery(Of Facturasporfecha)
        peticion = peticion.Where(filtro)
        Dim contador As Integer = 0
        Dim xml As String = ""
        xml += "<cancelaciones>" & vbCrLf
        ' Starts from an empty token object rather than Nothing, and AzureLeeTocken replaces it
        ' when a ContinuationString is given.
        Dim token As TableContinuationToken = New TableContinuationToken
        If (ContinuationString <> "") Then
            token = AzureLeeTocken(ContinuationString)
        End If
        Dim queryResult As TableQuerySegment(Of Facturasporfecha)
        ' The filter is always applied here, with no separate branch for an empty filter string.
        queryResult = tabla.ExecuteQuerySegmented(Of Facturasporfecha)(peticion, token)
        token = queryResult.ContinuationToken
        For Each entidad As Facturasporfecha In queryResult.Results
            xml += "<cancelacion"
            xml += " PartitionKey='" & EscaparAtributo(entidad.PartitionKey) & "'"
            xml += " RowKey='" & EscaparAtributo(entidad.RowKey) & "'"
            xml += " Timestamp='" & entidad.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "'"
            xml += " />" & vbCrLf
        Next
        xml += "<ContinuationString tocken='" & vbCrLf
        If token IsNot Nothing Then
            Dim contenidoTocken As String = SerializeToken(token)
            Dim bytes = System.Text.Encoding.UTF8.GetBytes(contenidoTocken)
            xml += System.Convert.ToBase64String(bytes)
        End If
        xml += "'>" & vbCrLf
        xml += "</ContinuationString>" & vbCrLf
        xml += "</cancelaciones>" & vbCrLf
        Return xml
    End Function
    ''' <summary>
    ''' Appending "" turns Nothing into an empty string. Ampersand is replaced first so the entities
    ''' added later are not escaped twice; for example A&amp;B&lt;'x' becomes
    ''' A&amp;amp;B&amp;lt;&amp;apos;x&amp;apos;.
    ''' </summary>
    Private Shared Function EscaparAtributo(ByVal valor As String) As String
        Return (valor & "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")
    End Function
    ''' <summary>
    ''' Returns Nothing for a Nothing token, otherwise the token's own XML form as written by
    ''' WriteXml.
    ''' </summary>
    Public Shared Function SerializeToken(ByVal token As TableContinuationToken) As String
        Dim contenidoTocken As String = Nothing
        If token IsNot Nothing Then
            Using ms As New StringWriter()
                Using xw As XmlWriter = XmlWriter.Create(ms)
                    token.WriteXml(xw)
                End Using
                ' Read only after the XmlWriter is disposed, because disposal flushes its buffered
                ' output into the StringWriter.
                contenidoTocken = ms.ToString()
            End Using
        End If
        Return contenidoTocken
    End Function
    ''' <summary>
    ''' Reverse of SerializeToken. A Nothing, empty or whitespace-only string yields Nothing, which
    ''' storage queries treat as starting from the first row.
    ''' </summary>
    Public Shared Function DeserializeToken(ByVal token As String) As TableContinuationToken
        Dim contenidoTocken As TableContinuationToken = Nothing
        If Not String.IsNullOrWhiteSpace(token) Then
            Using ms As New StringReader(token)
                contenidoTocken = New TableContinuationToken()
                Using xr As XmlReader = XmlReader.Create(ms)
                    contenidoTocken.ReadXml(xr)
                End Using

            End Using
        End If
        Return contenidoTocken
    End Function
    ''' <summary>
    ''' Returns one segment as a list and advances ContinuationTocken. Repeated calls walk through
    ''' all pages until ContinuationTocken becomes Nothing, and the next call after that starts over
    ''' from the first row.
    ''' </summary>
    Function obtenerFacturas(ByVal filtro As String) As List(Of Facturasporfecha)
        Dim cliente As CloudTableClient = storageAccount.CreateCloudTableClient()
        Me.Table = cliente.GetTableReference("facturasporfecha")
        Dim peticion As New TableQuery(Of Facturasporfecha)
        peticion = peticion.Where(filtro)
        Dim contador As Integer = 0
        Dim xml As String = ""
        ' The two Nothing arguments leave request options and operation context at the client
        ' defaults.
        Dim queryResult As TableQuerySegment(Of Facturasporfecha) = Me.Table.ExecuteQuerySegmented(Of Facturasporfecha)(peticion, Me.ContinuationTocken, Nothing, Nothing)
        Me.ContinuationTocken = queryResult.ContinuationToken
        Return queryResult.Results
    End Function
End Class
