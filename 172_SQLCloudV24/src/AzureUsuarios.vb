Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

' Login of a cloud user (table privateusuarioscydaro): partition "Usuarios", RowKey = user name.
Public Class privateusuarioscydaro
    Inherits TableEntity
    Public Property password As String
    Public Property webmi As String
    Public Property webmiAdmin As String
    Public Property RFC As String
    Public Property servidorAzure As String
    ''' <summary>
    ''' Mensaje is a public field rather than a property, so the table serializer does not store it;
    ''' after obtenerUsuario it holds "Ok." or the not-found text, and callers check it to know
    ''' whether the other values were loaded.
    ''' </summary>
    Public Mensaje As String
    Dim Table As CloudTable

    Public Sub New(usuario As String)
        PartitionKey = "Usuarios"
        RowKey = usuario
        ' Every instance parses the setting and calls CreateIfNotExists, which costs one extra
        ' round trip to the service before any lookup.
        Table = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString).CreateCloudTableClient().GetTableReference("privateusuarioscydaro")
        Table.CreateIfNotExists()
    End Sub
    ''' <summary>
    ''' Retrieve(Of privateusuarioscydaro) uses this constructor to build the entity it reads; such
    ''' instances have no Table, so obtenerUsuario must not be called on them.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub obtenerUsuario()
        ' This is a point lookup on the exact keys; the user name is not trimmed or case-folded
        ' here, so "ana" and "ANA" are different rows.
        Dim result As TableResult = Table.Execute(TableOperation.Retrieve(Of privateusuarioscydaro)(PartitionKey, RowKey))
        ' A missing row comes back as a Nothing result, not an exception; the properties then keep
        ' whatever this instance already held.
        If result.Result IsNot Nothing Then
            Dim u = DirectCast(result.Result, privateusuarioscydaro)
            ' Retrieve returns a separate object, so its values are copied onto this instance for
            ' the caller to read.
            password = u.password : webmi = u.webmi : webmiAdmin = u.webmiAdmin : RFC = u.RFC : servidorAzure = u.servidorAzure
            Mensaje = "Ok."
        Else
            Mensaje = "No se encontro usuario"
        End If
    End Sub
End Class

' Servers of an RFC (table rfcs): partition "Rfcs", RowKey = RFC, which is also the account.
Public Class rfcs
    Inherits TableEntity
    Public Property url As String
    Public Property cassandra As String
    Public Property azureserver As String
    Public Property posserver As String
    Public Property posport As String
    Public Mensaje As String
    Dim Table As CloudTable

    Public Sub New(rfc As String)
        PartitionKey = "Rfcs"
        ' The RFC is used as the row key exactly as passed, without trimming or case change.
        RowKey = rfc
        Table = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString).CreateCloudTableClient().GetTableReference("rfcs")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    Public Sub obtenerRfc()
        Dim result As TableResult = Table.Execute(TableOperation.Retrieve(Of rfcs)(PartitionKey, RowKey))
        If result.Result IsNot Nothing Then
            Dim r = DirectCast(result.Result, rfcs)
            url = r.url : cassandra = r.cassandra : azureserver = r.azureserver : posserver = r.posserver : posport = r.posport
            Mensaje = "Ok."
        Else
            Mensaje = "No se encontro rfc"
        End If
    End Sub
End Class

' User of an account (table usuarioscydaro): PartitionKey = account, RowKey = user name, upper-case.
Public Class usuarioscydaro
    Inherits TableEntity
    Public Property RFC As String
    Public Property password As String
    Public Property permisos As String
    Public Mensaje As String
    Dim Table As CloudTable

    Public Sub New(sqlcloud As SQLCloud, usuario As String)
        PartitionKey = sqlcloud.getAccount.Trim.ToUpper
        ' Both keys are trimmed and upper-cased, so " ana " and "ANA" reach the same row;
        ' getAccount must return a value, because Trim on Nothing throws.
        RowKey = usuario.Trim.ToUpper
        Table = CloudStorageAccount.Parse(gf.keyString(sqlcloud.getAccount, "<KEY_PLACEHOLDER>", "ventas0")).CreateCloudTableClient().GetTableReference("usuarioscydaro")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The outcome is both stored in Mensaje and returned, so callers can test the return value
    ''' directly.
    ''' </summary>
    Public Function obtenerUsuario() As String
        Dim result As TableResult = Table.Execute(TableOperation.Retrieve(Of usuarioscydaro)(PartitionKey, RowKey))
        If result.Result IsNot Nothing Then
            Dim u = DirectCast(result.Result, usuarioscydaro)
            RFC = u.RFC : password = u.password : permisos = u.permisos
            Mensaje = "Ok."
        Else
            Mensaje = "No se encontro usuario"
        End If
        Return Mensaje
    End Function
End Class

' Device of an account (table dispositivo2): PartitionKey = account, RowKey = device id in lower case.
Public Class dispositivo2
    Inherits TableEntity
    Public Property giro As String
    Public Property nombrecomercial As String
    Public Property direccion1 As String
    Public Property latitud As String
    Public Property longitud As String
    Public Property correo As String
    Public Property telefono As String
    Public Property codigopostal As String
    Dim Table As CloudTable

    Public Sub New(sqlcloud As SQLCloud, iddispositivo As String)
        PartitionKey = sqlcloud.getAccount.Trim.ToUpper
        ' The device id is lower-cased while the account is upper-cased, so callers must keep that
        ' split when they build keys elsewhere.
        RowKey = iddispositivo.Trim.ToLower
        Table = CloudStorageAccount.Parse(gf.keyString(sqlcloud.getAccount, "<KEY_PLACEHOLDER>", "ventas0")).CreateCloudTableClient().GetTableReference("dispositivo2")
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
    End Sub

    Public Sub insertOrUpdate()
        ' InsertOrReplace creates the row or overwrites the whole stored entity in one call, with
        ' no ETag check; properties left Nothing are not kept afterwards.
        Table.Execute(TableOperation.InsertOrReplace(Me))
    End Sub
End Class
