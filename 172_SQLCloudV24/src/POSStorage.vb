Imports System.Text
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Blob

' Blob container of an account's sales and orders (ventas-<acct>, pedidos-<acct>), texts in UTF-8.
Public Class POSStorage
    Dim Blob As CloudBlobContainer

    Public Sub New(account As String, ContainerName As String)
        ' The container name is lower-cased because blob container names must be lower case;
        ' account only selects the connection string.
        Blob = CloudStorageAccount.Parse(gf.keyString(account, "<KEY_PLACEHOLDER>", "ventas1")).CreateCloudBlobClient().GetContainerReference(ContainerName.ToLower())
        Blob.CreateIfNotExists()
        ' Blob-level public access lets blobs be read by URL without a key, though the container
        ' cannot be listed anonymously.
        Blob.SetPermissions(New BlobContainerPermissions With {.PublicAccess = BlobContainerPublicAccessType.Blob})
    End Sub

    Public Sub upload(fileName As String, Data As String)
        ' UploadText overwrites any existing blob of that name.
        Blob.GetBlockBlobReference(fileName).UploadText(Data, Encoding.UTF8)
    End Sub

    Public Function downloadString(fileName As String) As String
        ' Throws a storage exception when the blob does not exist.
        Return Blob.GetBlockBlobReference(fileName).DownloadText(Encoding.UTF8)
    End Function
End Class

' Read access to a blob container (e.g. cfdis-<rfc>) for SQLCloudTools.obtieneString; callers pass the container as account.
Public Class storageTool
    Dim Blob As CloudBlobContainer

    Public Sub New(account As String, ContainerName As String)
        ' Unlike POSStorage, the name is not lower-cased, so callers must pass a lower-case
        ' container name.
        Blob = CloudStorageAccount.Parse(gf.keyString(account, "<KEY_PLACEHOLDER>", "mycfdi")).CreateCloudBlobClient().GetContainerReference(ContainerName)
        Blob.CreateIfNotExists()
        ' Access Off means every read needs the account credentials.
        Blob.SetPermissions(New BlobContainerPermissions With {.PublicAccess = BlobContainerPublicAccessType.Off})
    End Sub

    Public Function downloadString(fileName As String) As String
        Return Blob.GetBlockBlobReference(fileName).DownloadText(Encoding.UTF8)
    End Function
End Class
