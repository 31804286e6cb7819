Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

' Branch of an account (table sucursales): RowKey = branch key.
Public Class sucursales
    Inherits TableEntity
    Public Property basedatos As String
    Public Property cerrado As String
    Public Property descripcion As String
    Public Property dispositivo As String
    Public Property driver As String
    Public Property formato As String
    Public Property ip As String
    Public Property latitud As String
    Public Property longitud As String
    Public Property marca As String
    Public Property passworddb As String
    Public Property puerto As String
    Public Property region As String
    Public Property usuariodb As String
    Public ContinuationTocken As TableContinuationToken = Nothing

    Public Sub New(sqlcloud As SQLCloud, cuenta As String, sucursal As String)
        PartitionKey = cuenta.Trim.ToUpper
        RowKey = sucursal
    End Sub
    Public Sub New()
    End Sub

    ' A page of the branches of the session's account changed after timeStamp ("" = all).
    Public Function obtenersucursales(sqlcloud As SQLCloud, timeStamp As String) As List(Of sucursales)
        Return Pagina(Of sucursales)(TablaDeCuenta(sqlcloud.getAccount, "sucursales"), FiltroDeCuenta(sqlcloud.getAccount, Despues(timeStamp)), ContinuationTocken)
    End Function
End Class

' A named value of an account (table clouddata): RowKey = name, sData = value. The cloud variables
' that devices download, and the session values of SQLCloud.
Public Class cloudData
    Inherits TableEntity
    Public Property sData As String
    Public ContinuationTocken As TableContinuationToken = Nothing
    Dim Table As CloudTable

    Public Sub New(sqlcloud As SQLCloud, nombre As String)
        PartitionKey = sqlcloud.getAccount.Trim.ToUpper
        RowKey = nombre
        Table = TablaDeCuenta(sqlcloud.getAccount, "clouddata")
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        Table.Execute(TableOperation.InsertOrReplace(Me))
    End Sub

    ' The value, "" where there is none.
    Public Function getItem() As String
        Dim result As TableResult = Table.Execute(TableOperation.Retrieve(Of cloudData)(PartitionKey, RowKey))
        If result.Result Is Nothing Then Return ""
        Return DirectCast(result.Result, cloudData).sData
    End Function

    Public Sub delete()
        ETag = "*"
        Try
            Table.Execute(TableOperation.Delete(Me))
        Catch ex As StorageException When ex.RequestInformation.HttpStatusCode = System.Net.HttpStatusCode.NotFound
            ' The storage client retries a delete whose answer it lost; the retry finds the row gone.
        End Try
    End Sub

    ' A page of the account's values changed after timeStamp.
    Public Function getItemsByTimeStamp(sqlcloud As SQLCloud, timeStamp As String) As List(Of cloudData)
        Return Pagina(Of cloudData)(TablaDeCuenta(sqlcloud.getAccount, "clouddata"), FiltroDeCuenta(sqlcloud.getAccount, Despues(timeStamp)), ContinuationTocken)
    End Function
End Class
