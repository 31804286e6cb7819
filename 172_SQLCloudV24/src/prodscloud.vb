Imports System.Data.SqlClient
Imports Microsoft.WindowsAzure.Storage.Table
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Blob
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Holds one product's catalog fields and writes them to cloud table and blob storage for an
''' authorized account. A caller sets the properties, then calls insertProduct, which copies them
''' onto a prods record, saves it, logs the change in two download tables, and uploads the product's
''' HTML page as a public blob. insertSku2Add and eliminaSku first load an existing prods record,
''' then add an alternate code for it or mark it blocked and log a removal. Each public method
''' checks SQLCloud.authorizedAccess again and reports its outcome as a string starting with "Ok."
''' or "Error:" instead of throwing. The nested downloadprods and storageTool classes wrap the
''' table-log and blob operations.
''' </summary>
Public Class prodscloud
    Property descripcion As String = ""
    Property linea As String = ""
    Property lineaDescripcion As String = ""
    Property marca As String = ""
    Property marcaDescripcion As String = ""
    Property precio1 As Decimal = 0
    Property precio2 As Decimal = 0
    Property precio3 As Decimal = 0
    Property precio4 As Decimal = 0
    Property precio5 As Decimal = 0
    Property precio6 As Decimal = 0
    Property precio7 As Decimal = 0
    Property precio8 As Decimal = 0
    Property precio9 As Decimal = 0
    Property precio10 As Decimal = 0
    Property WebPrice As Decimal = 0
    Property ubicacion As String = ""
    Property familia As String = ""
    Property subfamilia As String = ""
    Property subfam1 As String = ""
    Property subfam2 As String = ""
    Property costo As Decimal = 0
    Property costo_u As Decimal = 0
    Property unidad As String = ""
    Property impuestos As String = ""
    Property minimo As Decimal = 0
    Property maximo As Decimal = 0
    Property observ As String = ""
    Property kit As String = ""
    Property serie As String = ""
    Property lote As String = ""
    Property invent As String = ""
    Property imagen As String = ""
    Property paraventa As String = ""
    Property url As String = ""
    Property usuario As String = ""
    Property usufecha As String = ""
    Property usuhora As String = ""
    Property granel As String = ""
    Property bajocosto As String = ""
    Property bloqueado As String = ""
    Property u1 As Decimal = 0
    Property u2 As Decimal = 0
    Property u3 As Decimal = 0
    Property u4 As Decimal = 0
    Property u5 As Decimal = 0
    Property u6 As Decimal = 0
    Property u7 As Decimal = 0
    Property u8 As Decimal = 0
    Property u9 As Decimal = 0
    Property u10 As Decimal = 0
    Property modificaprecio As String = ""
    Property fraccionario As String = ""
    Property c2 As Decimal = 0
    Property c3 As Decimal = 0
    Property c4 As Decimal = 0
    Property c5 As Decimal = 0
    Property c6 As Decimal = 0
    Property c7 As Decimal = 0
    Property c8 As Decimal = 0
    Property c9 As Decimal = 0
    Property c10 As Decimal = 0
    Property modelo As String = ""
    Property talla As String = ""
    Property color As String = ""
    Property autor As String = ""
    Property tema As String = ""
    Property editorial As String = ""
    Property fabricante As String = ""
    Property fabricanteNombre As String = ""
    Property guid As String = ""
    Property claveprodser As String = ""
    Property claveunidad As String = ""
    Property forwebmi As String = ""
    ''' <summary>
    ''' Supplies the access check and the account name that becomes table partition keys and part of
    ''' the blob container name.
    ''' </summary>
    Public SQLCloud As SQLCloud
    ''' <summary>
    ''' Set to "Ok." at construction and at the start of insertProduct. On failure insertProduct
    ''' stores the full exception text here but returns only ex.Message.
    ''' </summary>
    Public message As String = ""
    Public fijoEnLaWeb As String = ""
    ''' <summary>
    ''' A failed access check only sets message; the object is still built. Callers should read
    ''' message afterwards, and every method repeats the check anyway.
    ''' </summary>
    Public Sub New(SQLCloud As SQLCloud)
        Me.SQLCloud = SQLCloud
        Me.message = "Ok."
        If Not SQLCloud.authorizedAccess() Then
            Me.message = "Error: You can not enter this application you need to enter your cydaro credentials"
            Return
        End If
    End Sub
    ''' <summary>
    ''' Only the sku, description, web info, prices, web flag and HTML come from the arguments.
    ''' Every other field is read from this object's properties, so set them before calling.
    ''' </summary>
    Public Function insertProduct(sku As String, description As String, skuinfo As String, precio As Decimal, precioWeb As Decimal, webenabled As Boolean, htmlWeb As String, moneda As String) As String
        Dim gf As New GlobalFunctions
        Try
            If Not Me.SQLCloud.authorizedAccess() Then Return "Error: You can not enter this application, you need to enter your cydaro credentials"
            Me.message = "Ok."
            ' Normalizing here makes " ab1 " become "AB1", so the product, both log entries and
            ' the blob name "AB1.html" share one key.
            sku = sku.Trim.ToUpper
            Dim p As New prods(Me.SQLCloud, sku)
            p.precio1 = precio
            p.linea = linea
            p.marca = marca
            p.fabricante = fabricante
            p.impuestos = impuestos
            ' Empty grouping fields fall back to "SYS", and an empty tax field falls back to
            ' "SYS:0,1", so the saved record never carries blanks there.
            If String.IsNullOrEmpty(linea) Then p.linea = "SYS"
            If String.IsNullOrEmpty(marca) Then p.marca = "SYS"
            If String.IsNullOrEmpty(fabricante) Then p.fabricante = "SYS"
            If String.IsNullOrEmpty(impuestos) Then p.impuestos = "SYS:0,1"

            p.descripcion = description
            p.lineaDescripcion = lineaDescripcion
            p.marcaDescripcion = marcaDescripcion
            ' precio1 is reset from the precio argument, not from this object's precio1 property.
            ' It goes through the same Val2 then FormatoDecimal normalization used for every
            ' numeric field below.
            p.precio1 = gf.FormatoDecimal(gf.Val2(precio))
            p.precio2 = gf.FormatoDecimal(gf.Val2(precio2))
            p.precio3 = gf.FormatoDecimal(gf.Val2(precio3))
            p.precio4 = gf.FormatoDecimal(gf.Val2(precio4))
            p.precio5 = gf.FormatoDecimal(gf.Val2(precio5))
            p.precio6 = gf.FormatoDecimal(gf.Val2(precio6))
            p.precio7 = gf.FormatoDecimal(gf.Val2(precio7))
            p.precio8 = gf.FormatoDecimal(gf.Val2(precio8))
            p.precio9 = gf.FormatoDecimal(gf.Val2(precio9))
            p.precio10 = gf.FormatoDecimal(gf.Val2(precio10))
            p.ubicacion = ubicacion
            p.familia = familia
            p.subfamilia = subfamilia
            p.subfam1 = subfam1
            p.subfam2 = subfam2
            p.costo = gf.FormatoDecimal(gf.Val2(costo))
            p.costo_u = gf.FormatoDecimal(gf.Val2(costo_u))
            p.unidad = unidad
            If Not String.IsNullOrEmpty(impuestos) Then p.impuestos = impuestos
            p.minimo = gf.FormatoDecimal(gf.Val2(minimo))
            p.maximo = gf.FormatoDecimal(gf.Val2(maximo))
            p.observ = observ
            p.kit = kit
            p.serie = serie
            p.lote = lote
            p.invent = invent
            p.imagen = imagen
            p.paraventa = paraventa
            p.url = url
            p.usuario = usuario
            p.usufecha = usufecha
            p.usuhora = usuhora
            p.granel = granel
            p.bajocosto = bajocosto
            p.bloqueado = bloqueado
            p.u1 = gf.FormatoDecimal(gf.Val2(u1))
            p.u2 = gf.FormatoDecimal(gf.Val2(u2))
            p.u3 = gf.FormatoDecimal(gf.Val2(u3))
            p.u4 = gf.FormatoDecimal(gf.Val2(u4))
            p.u5 = gf.FormatoDecimal(gf.Val2(u5))
            p.u6 = gf.FormatoDecimal(gf.Val2(u6))
            p.u7 = gf.FormatoDecimal(gf.Val2(u7))
            p.u8 = gf.FormatoDecimal(gf.Val2(u8))
            p.u9 = gf.FormatoDecimal(gf.Val2(u9))
            p.u10 = gf.FormatoDecimal(gf.Val2(u10))
            p.modificaprecio = modificaprecio
            p.fraccionario = fraccionario
            p.c2 = gf.FormatoDecimal(gf.Val2(c2))
            p.c3 = gf.FormatoDecimal(gf.Val2(c3))
            p.c4 = gf.FormatoDecimal(gf.Val2(c4))
            p.c5 = gf.FormatoDecimal(gf.Val2(c5))
            p.c6 = gf.FormatoDecimal(gf.Val2(c6))
            p.c7 = gf.FormatoDecimal(gf.Val2(c7))
            p.c8 = gf.FormatoDecimal(gf.Val2(c8))
            p.c9 = gf.FormatoDecimal(gf.Val2(c9))
            p.c10 = gf.FormatoDecimal(gf.Val2(c10))
            p.modelo = modelo
            p.talla = talla
            p.color = color
            p.autor = autor
            p.tema = tema
            p.editorial = editorial
            p.fabricanteNombre = fabricanteNombre
            p.guid = guid
            p.claveprodser = claveprodser
            p.claveunidad = claveunidad
            ' Unlike the other prices, the web price is stored exactly as passed, without
            ' Val2/FormatoDecimal.
            p.WebPrice = precioWeb
            p.WebInfo = skuinfo
            p.fijoEnLaWeb = fijoEnLaWeb
            ' The web flag is stored as the text "1" or "0".
            p.webmi = If(webenabled, "1", "0")


            ' The product is saved first because both log entries below copy p.RowKey and
            ' p.PartitionKey after this call.
            p.insertOrUpdate()
            ' Each call adds a new downloadprods row, because its row key starts with the current
            ' time and insertar uses Insert rather than an upsert.
            Dim g As New downloadprods(Me.SQLCloud.getAccount, sku.Trim.ToUpper)
            g.prodsRowKey = p.RowKey
            g.insertar()
            ' Carries both keys of the saved product. eliminar is left unset here, which tells
            ' this entry apart from the removal entry written by eliminaSku.
            Dim dc As New downloadprodsgeneral(Me.SQLCloud.getAccount, sku.Trim.ToUpper)
            dc.prodsPartitionKey = p.PartitionKey
            dc.prodsRowKey = p.RowKey
            dc.insertar()
            ' Container names are lowercased here. For example, account "Shop1" gives container
            ' "001skus-shop1", which holds "AB1.html" for sku "ab1".
            Dim BlobTool As New storageTool(Me.SQLCloud.getAccount, "001skus-" + Me.SQLCloud.getAccount.Trim.ToLower())
            BlobTool.upload(sku.Trim.ToUpper + ".html", htmlWeb)
            Return "Ok."
        Catch ex As Exception
            Me.message = "Error: The sku could not be inserted: " + ex.ToString
            Return "Error: The sku could not be inserted: " + ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Links the alternate code sku2 to an existing product, with an equivalence quantity and its
    ''' own sale price. Returns "Ok." or an "Error:" string.
    ''' </summary>
    Public Function insertSku2Add(sku As String, sku2 As String, equivalence As Decimal, description As String, description2 As String, saleprice As Decimal, user As String, userdate As String, usertime As String)
        Dim gf As New GlobalFunctions
        Try

            If Not Me.SQLCloud.authorizedAccess() Then Return "Error: You can not enter this application you need to enter your cydaro credentials"
            Dim p As New prods(Me.SQLCloud, sku)
            p.getProd()
            ' getProd signals success through Mensaje = "Ok."; any other value is reported as a
            ' missing sku.
            If p.Mensaje <> "Ok." Then Return "Error: Sku not found"
            ' Key example: product RowKey "X" and sku2 " b2 " give "X===B2". insertOrUpdate means
            ' repeating the same pair overwrites the earlier quantity, price and user data.
            Dim add As New clavesadd(Me.SQLCloud, p.RowKey + "===" + sku2.Trim.ToUpper)
            add.articulo = sku.Trim.ToUpper
            add.cantidad = gf.FormatoDecimal(gf.Val2(equivalence))
            add.dato1 = description
            add.dato2 = description2
            add.precio = gf.FormatoDecimal(gf.Val2(saleprice))
            add.usuario = user
            add.usufecha = userdate
            add.usuhora = usertime
            add.insertOrUpdate()

            Return "Ok."
        Catch ex As Exception
            Return "Error: " + ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Removal is logical: the product row stays but is saved with bloqueado = "1". A general
    ''' download entry flagged eliminar = "1" is then added so consumers of that log see the
    ''' removal.
    ''' </summary>
    Public Function eliminaSku(sku As String) As String
        Try
            If Not Me.SQLCloud.authorizedAccess() Then Return "Error: You can not enter this application you need to enter your cydaro credentials"
            Dim p As New prods(Me.SQLCloud, sku)
            p.getProd()
            If p.Mensaje <> "Ok." Then Return "Error: Sku not found"
            p.bloqueado = "1"
            p.insertOrUpdate()
            Dim dc As New downloadprodsgeneral(Me.SQLCloud.getAccount, sku.Trim.ToUpper)
            dc.prodsPartitionKey = p.PartitionKey
            dc.prodsRowKey = p.RowKey
            dc.eliminar = "1"
            dc.insertar()
            Return "Ok."
        Catch ex As Exception
            ' Unlike the other methods, this returns ex.ToString, so the message includes the
            ' exception type and stack trace.
            Return "Error: " + ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' A log row in the "downloadprods" table. Rows for one account share a partition, and row keys
    ''' begin with a timestamp, so they sort by time. prodsRowKey points back at the product row.
    ''' </summary>
    Private Class downloadprods : Inherits TableEntity
        Public Property prodsRowKey As String = ""
        Dim storageAccount As CloudStorageAccount
        Public Mensaje As String
        ''' <summary>
        ''' Holds the continuation token between successive obtenerProds calls so that results can
        ''' be read page by page.
        ''' </summary>
        Public ContinuationTocken As TableContinuationToken = Nothing
        Dim Table As CloudTable
        Dim tableClient As CloudTableClient
        Sub New(cuenta As String, GUID As String)
            MyBase.PartitionKey = cuenta.Trim.ToUpper
            ' The timestamp is fixed-width with seven fractional digits, so string order matches
            ' time order; T and Z are literal characters, and Now is local time. The uppercased
            ' GUID argument follows; callers in this file pass the sku.
            MyBase.RowKey = Now.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + GUID.Trim.ToUpper


            Dim keyString As String = gf.keyString(cuenta, "YOUR_STORAGE_KEY_SECRET", "ventas1")
            storageAccount = CloudStorageAccount.Parse(keyString)
            tableClient = storageAccount.CreateCloudTableClient()
            Table = tableClient.GetTableReference("downloadprods")

            ' Creating the table on demand lets the first write for any account succeed without
            ' setup.
            Table.CreateIfNotExists()
        End Sub
        ''' <summary>
        ''' The table client needs a parameterless constructor to materialize entities in Retrieve
        ''' and TableQuery. Instances built this way have no table reference, so insertar and
        ''' getItem need the other constructor.
        ''' </summary>
        Sub New()
        End Sub
        Public Sub insertar()
            Dim insertOperation As TableOperation = TableOperation.Insert(Me)
            Table.Execute(insertOperation)
        End Sub
        ''' <summary>
        ''' Looks up the row by the current PartitionKey/RowKey. A hit copies the stored values back
        ''' and sets Mensaje to "Ok."; a miss sets a not-found message and leaves the fields
        ''' unchanged.
        ''' </summary>
        Public Sub getItem()
            Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of downloadprods)(MyBase.PartitionKey, MyBase.RowKey)
            Dim result As TableResult = Table.Execute(retrieveOperation)
            If result.Result IsNot Nothing Then
                Dim produ As downloadprods = DirectCast(result.Result, downloadprods)
                MyBase.PartitionKey = produ.PartitionKey
                MyBase.RowKey = produ.RowKey
                prodsRowKey = produ.prodsRowKey
                Me.Mensaje = "Ok."
            Else
                Me.Mensaje = "No se encontro pedido"
            End If
        End Sub
        ''' <summary>
        ''' Returns Nothing unless key matches the expected access key. filtro is a table-query
        ''' filter string. Each call returns one segment, so keep calling while ContinuationTocken
        ''' is not Nothing to read every match.
        ''' </summary>
        Public Function obtenerProds(key As String, filtro As String) As List(Of downloadprods)
            If key <> "YOUR_ACCESS_KEY" Then
                Return Nothing
            End If

            Dim tableClient1 As CloudTableClient = storageAccount.CreateCloudTableClient()
            Dim query1 As TableQuery(Of downloadprods) = New TableQuery(Of downloadprods)().Where(filtro)
            Table = tableClient1.GetTableReference("downloadprods")
            Dim tickets As Integer = 0
            Dim prodsRowKey As String = ""
            Dim segment = Table.ExecuteQuerySegmented(query1, Me.ContinuationTocken, Nothing, Nothing)
            Me.ContinuationTocken = segment.ContinuationToken
            Return segment.Results
        End Function

    End Class
    ''' <summary>
    ''' Wraps one blob container for an account. The constructor creates the container if needed and
    ''' sets Blob-level public access, so anyone with a blob's URL can read it, but the container
    ''' cannot be listed anonymously.
    ''' </summary>
    Private Class storageTool
        Dim storageAccount As CloudStorageAccount
        Dim Blob As CloudBlobContainer
        Sub New(account As String, ContainerName As String)
            Dim keyString As String = gf.keyString(account, "YOUR_STORAGE_KEY_SECRET", "ventas1")
            storageAccount = CloudStorageAccount.Parse(keyString)
            Dim blobClient As CloudBlobClient = storageAccount.CreateCloudBlobClient()
            Blob = blobClient.GetContainerReference(ContainerName)
            Blob.CreateIfNotExists()
            Dim permissions As New BlobContainerPermissions()
            permissions.PublicAccess = BlobContainerPublicAccessType.Blob
            Blob.SetPermissions(permissions)
        End Sub
        Public Sub upload(fileName As String, Data As String)
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            ' The text is encoded as UTF-8, which downloadString reads back with StreamReader's
            ' default UTF-8 decoding.
            Dim ms As New MemoryStream(Encoding.UTF8.GetBytes(Data))
            blockBlob.UploadFromStream(ms)
        End Sub
        Public Function downloadString(fileName As String) As String
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            Dim ms As New MemoryStream
            blockBlob.DownloadToStream(ms)
            ' DownloadToStream leaves the position at the end, so it is rewound before reading;
            ' without this ReadToEnd would return an empty string.
            ms.Position = 0
            Dim sr As New StreamReader(ms)
            Return sr.ReadToEnd
        End Function
        ''' <summary>
        ''' Returns the raw blob bytes; ToArray copies the whole buffer regardless of the stream
        ''' position.
        ''' </summary>
        Public Function download(fileName As String) As Byte()
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            Dim ms As New MemoryStream
            blockBlob.DownloadToStream(ms)
            ms.Position = 0
            Dim sr As New StreamReader(ms)
            Return ms.ToArray
        End Function
        Public Sub uploadBytes(fileName As String, Data As Byte())
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            Dim ms As New MemoryStream(Data)
            blockBlob.UploadFromStream(ms)
        End Sub
        ''' <summary>
        ''' Checks the storage service for the named blob in this container.
        ''' </summary>
        Public Function Exists(fileName As String) As Boolean
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            Return blockBlob.Exists()
        End Function
        ''' <summary>
        ''' Builds its own HTTPS connection from the given name and key and does not use this
        ''' instance's container. ListBlobs(Nothing, False) returns only top-level items, with
        ''' virtual folders returned as directory entries rather than expanded.
        ''' </summary>
        Function ListOfBlobs(AccountName As String, AccountKey As String, ContainerName As String) As IEnumerable(Of IListBlobItem)
            Dim CloudStorageAccount As CloudStorageAccount
            CloudStorageAccount = CloudStorageAccount.Parse("DefaultEndpointsProtocol=https;AccountName=" + AccountName + ";AccountKey=" + AccountKey)
            Dim blobClient As CloudBlobClient = CloudStorageAccount.CreateCloudBlobClient()
            Dim containerpru As CloudBlobContainer = blobClient.GetContainerReference(ContainerName)
            Return containerpru.ListBlobs(Nothing, False)
        End Function

    End Class
End Class
