' Stores orders, payments and per-account storage keys as Azure Table Storage entities. Each
' nested class is both the row shape and its own data-access object, holding a table client and a
' target table. The two-argument constructor sets the keys and makes sure the table exists.
' insertar, update, insertOrUpdate and the get methods then run single-row operations against that
' table. Read results are copied into the calling instance and reported through Mensaje instead of
' being returned. Most monetary and date values are kept as strings, so callers do any parsing.
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

Partial Public Class SQLCloud

    ''' <summary>
    ''' Order entity for table "pedidoscloud", where PartitionKey is the lowercased RFC and RowKey
    ''' is the uppercased, trimmed GUID; each property below becomes a stored column.
    ''' </summary>
    Private Class pedidoazure
        Inherits TableEntity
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
        ''' <summary>
        ''' Each instance parses the configured connection string when it is created, including
        ''' instances the table library materializes during Retrieve.
        ''' </summary>
        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)
        Public Mensaje As String
        Dim Table As CloudTable
        Dim tableClient As CloudTableClient


        ''' <summary>
        ''' Builds a ready-to-use order handle; for RFC "Abc" and GUID " a1-b2 " the keys become
        ''' "abc" and "A1-B2", so lookups only match when callers pass values that normalize the
        ''' same way.
        ''' </summary>
        Public Sub New(RFC As String, GUID As String)
            tableClient = storageAccount.CreateCloudTableClient()
            Me.PartitionKey = RFC.ToLower()
            Me.RowKey = GUID.ToUpper().Trim()
            Table = tableClient.GetTableReference("pedidoscloud")
            ' Ensures the table exists before the first insert or read, which insertar and
            ' getPedido rely on since they use Table as set here.
            Table.CreateIfNotExists()
        End Sub
        ''' <summary>
        ''' Parameterless constructor required by Retrieve(Of pedidoazure); it leaves Table and the
        ''' keys unset, so only insertOrUpdate, which reassigns Table, can be used after it once
        ''' keys are set.
        ''' </summary>
        Public Sub New()
            tableClient = storageAccount.CreateCloudTableClient()
        End Sub
        ''' <summary>
        ''' Insert fails with a storage exception if a row with the same PartitionKey and RowKey
        ''' already exists.
        ''' </summary>
        Public Sub insertar()
            Dim insertOperation As TableOperation = TableOperation.Insert(Me)
            Table.Execute(insertOperation)
        End Sub
        Public Sub update()
            ' A wildcard ETag makes Replace unconditional, overwriting whatever version is stored
            ' instead of failing on a concurrency mismatch.
            Me.ETag = "*"
            Dim insertOperation As TableOperation = TableOperation.Replace(Me)
            Table.Execute(insertOperation)
        End Sub
        ''' <summary>
        ''' Probes for the row first and then chooses Replace or Insert; two callers racing between
        ''' the probe and the write can still make the Insert fail.
        ''' </summary>
        Public Sub insertOrUpdate()
            Table = tableClient.GetTableReference("pedidoscloud")
            Dim Operation As TableOperation = TableOperation.Retrieve(Of pedidoazure)(Me.PartitionKey, Me.RowKey)
            Dim result As TableResult = Table.Execute(Operation)
            ' A Retrieve that finds no row yields a Nothing Result rather than throwing, which
            ' sends control to insertar.
            If Not result.Result Is Nothing Then
                Me.update()
            Else
                Me.insertar()
            End If
        End Sub
        ''' <summary>
        ''' Loads the stored row for the current keys into this instance's properties and sets
        ''' Mensaje to "Ok." or to the not-found text; callers check Mensaje rather than a return
        ''' value.
        ''' </summary>
        Public Sub getPedido()
            Dim Operation As TableOperation = TableOperation.Retrieve(Of pedidoazure)(Me.PartitionKey, Me.RowKey)
            Dim result As TableResult = Table.Execute(Operation)
            If Not result.Result Is Nothing Then
                status = DirectCast(result.Result, pedidoazure).status
                fechaEmision = DirectCast(result.Result, pedidoazure).fechaEmision
                horaEmision = DirectCast(result.Result, pedidoazure).horaEmision
                cliente = DirectCast(result.Result, pedidoazure).cliente
                nombreDeCliente = DirectCast(result.Result, pedidoazure).nombreDeCliente
                email = DirectCast(result.Result, pedidoazure).email
                vendedor = DirectCast(result.Result, pedidoazure).vendedor
                moneda = DirectCast(result.Result, pedidoazure).moneda
                tipodecambio = DirectCast(result.Result, pedidoazure).tipodecambio
                serieDocumento = DirectCast(result.Result, pedidoazure).serieDocumento
                folio = DirectCast(result.Result, pedidoazure).folio
                estacion = DirectCast(result.Result, pedidoazure).estacion
                usuario = DirectCast(result.Result, pedidoazure).usuario
                usufecha = DirectCast(result.Result, pedidoazure).usufecha
                usuhora = DirectCast(result.Result, pedidoazure).usuhora
                areadenegocio = DirectCast(result.Result, pedidoazure).areadenegocio
                dispositivo = DirectCast(result.Result, pedidoazure).dispositivo
                importe = DirectCast(result.Result, pedidoazure).importe
                impuesto = DirectCast(result.Result, pedidoazure).impuesto
                total = DirectCast(result.Result, pedidoazure).total
                Mensaje = "Ok."
            Else
                Mensaje = "No se encontro venta"
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Payment entity for table "pagos", with guidPedido holding the order GUID as plain data; here
    ''' the keys use the opposite casing from pedidoazure, so RFC "Abc" becomes PartitionKey "ABC"
    ''' and GUID " A1-B2 " becomes RowKey "a1-b2".
    ''' </summary>
    Private Class pagos
        Inherits TableEntity
        Public Property guidPedido As String = ""
        Public Property formaDePago As String = ""
        Public Property descripcion As String = ""
        Public Property usuario As String = ""
        Public Property fecha As String = ""
        Public Property hora As String = ""
        Public Property importe As String = ""

        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)
        Public Mensaje As String
        Dim Table As CloudTable
        Dim tableClient As CloudTableClient

        Public Sub New(RFC As String, GUID As String)
            tableClient = storageAccount.CreateCloudTableClient()
            ' RFC is trimmed here as well as uppercased, so surrounding spaces do not change the
            ' partition.
            Me.PartitionKey = RFC.ToUpper().Trim()
            Me.RowKey = GUID.ToLower().Trim()
            Table = tableClient.GetTableReference("pagos")
            Table.CreateIfNotExists()
        End Sub
        Public Sub New()
            tableClient = storageAccount.CreateCloudTableClient()
        End Sub
        Public Sub insertar()
            Dim insertOperation As TableOperation = TableOperation.Insert(Me)
            Table.Execute(insertOperation)
        End Sub
        Public Sub update()
            Me.ETag = "*"
            Dim insertOperation As TableOperation = TableOperation.Replace(Me)
            Table.Execute(insertOperation)
        End Sub
        ''' <summary>
        ''' Same probe-then-write flow as for orders, against "pagos".
        ''' </summary>
        Public Sub insertOrUpdate()
            Table = tableClient.GetTableReference("pagos")
            Dim Operation As TableOperation = TableOperation.Retrieve(Of pagos)(Me.PartitionKey, Me.RowKey)
            Dim result As TableResult = Table.Execute(Operation)
            If Not result.Result Is Nothing Then
                Me.update()
            Else
                Me.insertar()
            End If
        End Sub
        ''' <summary>
        ''' Copies the stored payment into this instance; the not-found text in Mensaje matches the
        ''' order lookup's.
        ''' </summary>
        Public Sub getPago()
            Dim Operation As TableOperation = TableOperation.Retrieve(Of pagos)(Me.PartitionKey, Me.RowKey)
            Dim result As TableResult = Table.Execute(Operation)
            If Not result.Result Is Nothing Then
                guidPedido = DirectCast(result.Result, pagos).guidPedido
                formaDePago = DirectCast(result.Result, pagos).formaDePago
                descripcion = DirectCast(result.Result, pagos).descripcion
                usuario = DirectCast(result.Result, pagos).usuario
                fecha = DirectCast(result.Result, pagos).fecha
                hora = DirectCast(result.Result, pagos).hora
                importe = DirectCast(result.Result, pagos).importe
                Mensaje = "Ok."
            Else
                Mensaje = "No se encontro venta"
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Per-account key entry in table "storageKeys", with PartitionKey from sqlcloud.getAccount()
    ''' and RowKey equal to the key name, so each account sees only its own partition.
    ''' </summary>
    Private Class storageKeys
        Inherits TableEntity
        Public Property storageKey As String = ""
        Public Mensaje As String
        Dim Table As CloudTable
        Dim tableClient As CloudTableClient
        Dim storageAccount As CloudStorageAccount

        Public Sub New(sqlcloud As SQLCloud, storakeName As String)
            ' When access is denied the constructor stops here, leaving storageAccount,
            ' tableClient and Table as Nothing and only Mensaje set; later calls on such an
            ' instance cannot reach storage.
            If sqlcloud.authorizedAccess() = False Then
                Mensaje = "Unauthorized access"
                Exit Sub
            End If
            ' The storage connection comes from sqlcloud.getAzure when it returns a non-empty
            ' string, otherwise from the application setting.
            Dim strconec As String = sqlcloud.getAzure("&88asdfaf5778767687")
            If Not String.IsNullOrEmpty(strconec) Then
                storageAccount = CloudStorageAccount.Parse(strconec)
            Else
                storageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)
            End If

            tableClient = storageAccount.CreateCloudTableClient()
            Me.PartitionKey = (sqlcloud.getAccount())
            Me.RowKey = storakeName
            Table = tableClient.GetTableReference("storageKeys")
            Table.CreateIfNotExists()
        End Sub
        ''' <summary>
        ''' Empty constructor for library materialization during Retrieve and query; it sets no
        ''' client or account, so instances built this way are for data only.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub insertar()
            Dim insertOperation As TableOperation = TableOperation.Insert(Me)
            Table.Execute(insertOperation)
        End Sub
        Public Sub update()
            Me.ETag = "*"
            Dim insertOperation As TableOperation = TableOperation.Replace(Me)
            Table.Execute(insertOperation)
        End Sub
        ''' <summary>
        ''' The wildcard ETag deletes the row regardless of its stored version; Table is re-fetched
        ''' through tableClient, which the constructor must have set.
        ''' </summary>
        Public Sub delete()
            Me.ETag = "*"
            Table = tableClient.GetTableReference("storageKeys")
            Dim insertOperation As TableOperation = TableOperation.Delete(Me)
            Table.Execute(insertOperation)
        End Sub

        ''' <summary>
        ''' Upserts by probing the row and then running Replace or Insert.
        ''' </summary>
        Public Sub insertOrUpdate()
            Table = tableClient.GetTableReference("storageKeys")
            Dim Operation As TableOperation = TableOperation.Retrieve(Of storageKeys)(Me.PartitionKey, Me.RowKey)
            Dim result As TableResult = Table.Execute(Operation)
            If Not result.Result Is Nothing Then
                Me.update()
            Else
                Me.insertar()
            End If
        End Sub
        ''' <summary>
        ''' Fills only storageKey from the stored row and reports through Mensaje.
        ''' </summary>
        Public Sub getItem()
            Dim Operation As TableOperation = TableOperation.Retrieve(Of storageKeys)(Me.PartitionKey, Me.RowKey)
            Dim result As TableResult = Table.Execute(Operation)
            If Not result.Result Is Nothing Then
                Me.storageKey = DirectCast(result.Result, storageKeys).storageKey
                Mensaje = "Ok."
            Else
                Mensaje = "No se encontro registro"
            End If
        End Sub
        ''' <summary>
        ''' Holds the position between getItems calls, so repeated calls on the same instance walk
        ''' the account's rows one segment at a time.
        ''' </summary>
        Public ContinuationTocken As TableContinuationToken = Nothing
        ''' <summary>
        ''' Returns one server-sized page of rows in the caller's account partition, or Nothing with
        ''' Mensaje set when access is denied; storageAccount must already have been set by the
        ''' two-argument constructor.
        ''' </summary>
        Public Function getItems(sqlcloud As SQLCloud) As List(Of storageKeys)
            If sqlcloud.authorizedAccess() = False Then
                Mensaje = "You do not have authorized access"
                Return Nothing
            End If

            Dim accountPartition = sqlcloud.getAccount()
            Dim filter As String
            filter = TableQuery.GenerateFilterCondition("PartitionKey", QueryComparisons.Equal, accountPartition)

            Dim TableClientx As CloudTableClient = storageAccount.CreateCloudTableClient()
            Dim query As TableQuery(Of storageKeys) = New TableQuery(Of storageKeys)().Where(filter)

            Me.Table = TableClientx.GetTableReference("storageKeys")
            Dim MaxRec As Integer = 0
            Dim Tocken As String = ""
            ' A Nothing token starts at the first segment, and each call stores the next token.
            Dim tableResult As TableQuerySegment(Of storageKeys) = Me.Table.ExecuteQuerySegmented(query, Me.ContinuationTocken, Nothing, Nothing)
            ' After the last segment the stored token is Nothing, so the following call restarts
            ' from the beginning.
            Me.ContinuationTocken = tableResult.ContinuationToken
            getItems = tableResult.Results

        End Function
    End Class

End Class
