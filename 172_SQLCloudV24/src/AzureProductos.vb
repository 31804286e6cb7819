Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

' Product of an account (table prods): PartitionKey = account, RowKey = SKU, upper-case; amounts kept as strings.
Public Class prods
    Inherits TableEntity
    ''' <summary>
    ''' Every column, prices and costs included, is a string; any conversion to numbers is left to
    ''' the code that reads them.
    ''' </summary>
    Public Property descripcion As String
    Public Property linea As String
    Public Property lineaDescripcion As String
    Public Property marca As String
    Public Property marcaDescripcion As String
    Public Property precio1 As String : Public Property precio2 As String : Public Property precio3 As String : Public Property precio4 As String : Public Property precio5 As String
    Public Property precio6 As String : Public Property precio7 As String : Public Property precio8 As String : Public Property precio9 As String : Public Property precio10 As String
    Public Property WebPrice As String
    Public Property WebInfo As String
    Public Property fijoEnLaWeb As String
    Public Property webmi As String
    Public Property ubicacion As String
    Public Property familia As String
    Public Property subfamilia As String
    Public Property subfam1 As String
    Public Property subfam2 As String
    Public Property costo As String
    Public Property costo_u As String
    Public Property unidad As String
    Public Property impuestos As String
    Public Property minimo As String
    Public Property maximo As String
    Public Property observ As String
    Public Property kit As String
    Public Property serie As String
    Public Property lote As String
    Public Property invent As String
    Public Property imagen As String
    Public Property paraventa As String
    Public Property url As String
    Public Property usuario As String
    Public Property usufecha As String
    Public Property usuhora As String
    Public Property granel As String
    Public Property bajocosto As String
    Public Property bloqueado As String
    Public Property u1 As String : Public Property u2 As String : Public Property u3 As String : Public Property u4 As String : Public Property u5 As String
    Public Property u6 As String : Public Property u7 As String : Public Property u8 As String : Public Property u9 As String : Public Property u10 As String
    Public Property modificaprecio As String
    Public Property fraccionario As String
    Public Property c2 As String : Public Property c3 As String : Public Property c4 As String : Public Property c5 As String
    Public Property c6 As String : Public Property c7 As String : Public Property c8 As String : Public Property c9 As String : Public Property c10 As String
    Public Property modelo As String
    Public Property talla As String
    Public Property color As String
    Public Property autor As String
    Public Property tema As String
    Public Property editorial As String
    Public Property fabricante As String
    Public Property fabricanteNombre As String
    Public Property guid As String
    Public Property claveprodser As String
    Public Property claveunidad As String
    ''' <summary>
    ''' Result of getProd. It is a field, so it is never written to the row.
    ''' </summary>
    Public Mensaje As String
    Dim Table As CloudTable

    ''' <summary>
    ''' Account and SKU are trimmed and upper-cased, so " ab1 " and "AB1" address the same product.
    ''' </summary>
    Public Sub New(sqlcloud As SQLCloud, sku As String)
        PartitionKey = sqlcloud.getAccount.Trim.ToUpper
        RowKey = sku.Trim.ToUpper
        Table = CloudStorageAccount.Parse(gf.keyString(sqlcloud.getAccount, "<KEY_PLACEHOLDER>", "ventas1")).CreateCloudTableClient().GetTableReference("prods")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        ' InsertOrReplace overwrites the entire row, so any column to keep must be on this object
        ' first, for example by calling getProd.
        Table.Execute(TableOperation.InsertOrReplace(Me))
    End Sub

    Public Sub getProd()
        ' Reads by the keys the constructor set. ReadEntity copies the columns whose names match
        ' these properties onto this object, and Mensaje reports whether a row was found.
        Dim result As TableResult = Table.Execute(TableOperation.Retrieve(PartitionKey, RowKey))
        If result.Result IsNot Nothing Then
            ReadEntity(DirectCast(result.Result, DynamicTableEntity).Properties, New OperationContext())
            Mensaje = "Ok."
        Else
            Mensaje = "No se encontro producto"
        End If
    End Sub
End Class

' General download feed of product changes (table downloadprodsgeneral): PartitionKey = account, RowKey = 28-char timestamp & SKU.
Public Class downloadprodsgeneral
    Inherits TableEntity
    ''' <summary>
    ''' The defaults make each feed row carry these three columns even when the caller sets none;
    ''' eliminar is "0" unless changed.
    ''' </summary>
    Public Property prodsPartitionKey As String = ""
    Public Property prodsRowKey As String = ""
    Public Property eliminar As String = "0"
    Dim Table As CloudTable

    Public Sub New(account As String, sku As String)
        PartitionKey = account.Trim.ToUpper
        ' The fixed 28-character timestamp prefix orders the feed by construction time within an
        ' account, and the upper-cased SKU starts at character 28.
        RowKey = Now.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") + sku.Trim.ToUpper
        Table = CloudStorageAccount.Parse(gf.keyString(account, "<KEY_PLACEHOLDER>", "ventas1")).CreateCloudTableClient().GetTableReference("downloadprodsgeneral")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertar()
        ' Uses Insert rather than InsertOrReplace, so an existing row with this RowKey is never
        ' overwritten. The service rejects the insert instead, and the exception reaches the
        ' caller.
        Table.Execute(TableOperation.Insert(Me))
    End Sub
End Class

' Alternate key of a product (table clavesadd): PartitionKey = account, RowKey = prods RowKey & "===" & key.
Public Class clavesadd
    Inherits TableEntity
    Public Property articulo As String
    Public Property cantidad As String
    Public Property dato1 As String
    Public Property dato2 As String
    Public Property precio As String
    Public Property usuario As String
    Public Property usufecha As String
    Public Property usuhora As String
    Dim Table As CloudTable

    Public Sub New(sqlcloud As SQLCloud, key As String)
        PartitionKey = sqlcloud.getAccount.Trim.ToUpper
        ' key is stored exactly as given, with no trimming or case change, unlike the account.
        RowKey = key
        Table = CloudStorageAccount.Parse(gf.keyString(sqlcloud.getAccount, "<KEY_PLACEHOLDER>", "ventas1")).CreateCloudTableClient().GetTableReference("clavesadd")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        ' The row is replaced as a whole, as in prods.insertOrUpdate.
        Table.Execute(TableOperation.InsertOrReplace(Me))
    End Sub
End Class
