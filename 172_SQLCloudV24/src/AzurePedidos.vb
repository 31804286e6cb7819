Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

' An order as the host sends it: XML read and written with XmlSerializer (element <pedido>).
Public Class pedido
    ''' <summary>
    ''' Every property starts as "" rather than Nothing, so XmlSerializer writes an empty element
    ''' for an unset value instead of leaving the element out.
    ''' </summary>
    Public Property RFC As String = ""
    Public Property GUID As String = ""
    Public Property status As String = ""
    Public Property fechaEmision As String = ""
    Public Property horaEmision As String = ""
    Public Property cliente As String = ""
    Public Property nombreDeCliente As String = ""
    Public Property email As String = ""
    Public Property vendedor As String = ""
    Public Property moneda As String = ""
    Public Property tipodecambio As String = ""
    Public Property serieDocumento As String = ""
    Public Property folio As String = ""
    Public Property estacion As String = ""
    Public Property usuario As String = ""
    Public Property usufecha As String = ""
    Public Property usuhora As String = ""
    Public Property areadenegocio As String = ""
    Public Property dispositivo As String = ""
    Public Property importe As String = ""
    Public Property impuesto As String = ""
    Public Property total As String = ""
End Class

' Download feed of orders (table downloadpedidos): PartitionKey = account in lower case, RowKey = 28-char timestamp & GUID.
Public Class downloadPedidos
    Inherits TableEntity
    ''' <summary>
    ''' Paging position kept between calls of obtenerPedidos on one instance; Nothing means the
    ''' first page or no more pages.
    ''' </summary>
    Public ContinuationTocken As TableContinuationToken = Nothing
    Dim Table As CloudTable

    ''' <summary>
    ''' The timestamp prefix is fixed at 28 characters, so within an account the string order of
    ''' RowKeys follows the time the object was built, and the GUID starts at character 28. The time
    ''' is taken at construction, not when insertOrUpdate runs.
    ''' </summary>
    Public Sub New(rfc As String, guid As String)
        PartitionKey = rfc.Trim.ToLower
        RowKey = Now.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + guid.Trim.ToUpper
        Table = CloudStorageAccount.Parse(gf.keyString(rfc, "PLACEHOLDER_KEY", "ventas0")).CreateCloudTableClient().GetTableReference("downloadpedidos")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        ' InsertOrReplace, so saving the same object twice writes one row, not two.
        Table.Execute(TableOperation.InsertOrReplace(Me))
    End Sub

    ''' <summary>
    ''' Uses the table set by the constructor with arguments and returns one page per call.
    ''' </summary>
    Public Function obtenerPedidos(filtro As String) As List(Of downloadPedidos)
        Dim segment = Table.ExecuteQuerySegmented(New TableQuery(Of downloadPedidos)().Where(filtro), ContinuationTocken)
        ContinuationTocken = segment.ContinuationToken
        Return segment.Results
    End Function
End Class

' Download feed of payments (table downloadpagos): PartitionKey = account in lower case, RowKey = 28-char timestamp & GUID.
Public Class downloadPagos
    Inherits TableEntity
    Public ContinuationTocken As TableContinuationToken = Nothing
    Dim Table As CloudTable

    Public Sub New(rfc As String, guid As String)
        PartitionKey = rfc.Trim.ToLower
        ' Same key layout as downloadPedidos: a 28-character time prefix, then the GUID
        ' upper-cased.
        RowKey = Now.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + guid.Trim.ToUpper
        Table = CloudStorageAccount.Parse(gf.keyString(rfc, "PLACEHOLDER_KEY", "ventas0")).CreateCloudTableClient().GetTableReference("downloadpagos")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        Table.Execute(TableOperation.InsertOrReplace(Me))
    End Sub

    Public Function obtenerPagos(filtro As String) As List(Of downloadPagos)
        ' A parameterless instance falls back to the table in the storage of
        ' My.Settings.AzureStorageConnectionString and keeps it for the later pages.
        If Table Is Nothing Then Table = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString).CreateCloudTableClient().GetTableReference("downloadpagos")
        Dim segment = Table.ExecuteQuerySegmented(New TableQuery(Of downloadPagos)().Where(filtro), ContinuationTocken)
        ContinuationTocken = segment.ContinuationToken
        Return segment.Results
    End Function
End Class

' A sale uploaded to the cloud (table ventas): PartitionKey = RFC, RowKey = sale GUID, both in lower case.
Public Class iVentas
    Inherits TableEntity
    Dim Table As CloudTable

    Public Sub New(rfc As String, guid As String)
        ' Both keys are lower-cased here, so a reader has to lower-case them too to find the sale.
        PartitionKey = rfc.Trim.ToLower
        RowKey = guid.Trim.ToLower
        Table = CloudStorageAccount.Parse(gf.keyString(rfc, "PLACEHOLDER_KEY", "ventas0")).CreateCloudTableClient().GetTableReference("ventas")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        Table.Execute(TableOperation.InsertOrReplace(Me))
    End Sub
End Class

' Published upgrades (table upgrades), listed as <upgrades><upgrades RowKey=... /></upgrades>.
Public Class upgrades
    Inherits TableEntity

    ''' <summary>
    ''' ExecuteQuery follows every continuation itself, so all matching rows go into one XML string
    ''' and no ContinuationString is written. Errors are returned as "Error: " text.
    ''' </summary>
    Public Function getUpgrades(filtro As String) As String
        Try
            Dim Table As CloudTable = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString).CreateCloudTableClient().GetTableReference("upgrades")
            Dim xml As String = "<upgrades>" & vbCrLf
            For Each r In Table.ExecuteQuery(New TableQuery(Of upgrades)().Where(filtro))
                xml &= "<upgrades PartitionKey='" & AzureXmlAtributo(r.PartitionKey) & "' RowKey='" & AzureXmlAtributo(r.RowKey) & "'"
                xml &= " Timestamp='" & r.Timestamp.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") & "' />" & vbCrLf
            Next
            Return xml & "</upgrades>" & vbCrLf
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function
End Class
