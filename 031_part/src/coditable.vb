' Stores reference-and-amount records as rows of the Azure Table storage table coditable, keyed by
' beneficiary account and a caller-supplied id. The full constructor connects to storage, fills
' the keys, reference, amount and UTC generation time, and makes sure the table exists. Insert,
' replace, delete and lookup then all run through the client and table reference it keeps. The
' parameterless constructor leaves storage unset, so only instances built with the full
' constructor can call the table methods.
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
Imports System.Globalization

''' <summary>
''' Carrier of operation fields, all held as text and starting as empty strings so none reads as
''' Nothing.
''' </summary>
Public Class DatosDeOperacion
    Property numeroCelular As String = ""
    Property concepto As String = ""
    Property fechaSolicitud As String = ""
    Property monto As String = ""
    Property tipoDeservicio As String = ""
    Property numeroDeReferenciaUno As String = ""
    Property numeroDeReferenciaDos As String = ""
    Property numeroDeReferenciaTres As String = ""
    Property tipoDecuentaBeneficiariaDos As String = ""
    Property cuentaBeneficiarioDos As String = ""
    Property nombreBeneficiarioDos As String = ""
    Property u_id As String = ""
End Class

Public Class coditable
    Inherits TableEntity
    Property numeroDeReferencia As String = ""
    ' Table storage keeps no Decimal property, so the amount is held as a Double.
    Property monto As Double = 0
    Property fechaHoraGeneracion As String = ""
    Property fechaHoraConfirmacion As String = ""
    Public Property Mensaje As String
        Get
            Return _mensaje
        End Get
        Set(value As String)
            _mensaje = value
        End Set
    End Property
    Private _mensaje As String = ""
    Private storageAccount As CloudStorageAccount
    Public ContinuationTocken As TableContinuationToken = Nothing
    Private Table As CloudTable
    Private tableClient As CloudTableClient
    ''' <summary>
    ''' PartitionKey groups every row of one beneficiary account and RowKey is the caller's id, so
    ''' that pair must be new for insertar to succeed.
    ''' </summary>
    Sub New(cuentaBenefeciario As String, sGuid As String, numeroDeReferencia As String, monto As Decimal)
        Dim connectionString As Object
        connectionString = "DefaultEndpointsProtocol=https;AccountName=STORAGE_ACCOUNT_NAME;AccountKey=STORAGE_ACCOUNT_KEY"
        ' The setting CoDiStorageConnectionString of the program's .config points the table at another account.
        If Not String.IsNullOrEmpty(Configuration.ConfigurationManager.AppSettings("CoDiStorageConnectionString")) Then connectionString = Configuration.ConfigurationManager.AppSettings("CoDiStorageConnectionString")
        Me.storageAccount = CloudStorageAccount.Parse(connectionString)
        ' Create the table client
        tableClient = storageAccount.CreateCloudTableClient()

        Me.PartitionKey = cuentaBenefeciario
        Me.RowKey = sGuid
        Me.numeroDeReferencia = numeroDeReferencia
        ' The Decimal amount is converted to the Double property here, so digits beyond Double
        ' precision are rounded.
        Me.monto = monto
        ' Round-trip style UTC stamp with seven fractional digits and a literal Z, formatted with
        ' the invariant culture so the stored text is the same on any machine.
        Me.fechaHoraGeneracion = Now.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ", System.Globalization.CultureInfo.InvariantCulture)
        Me.Table = tableClient.GetTableReference("coditable")
        ' Runs at each construction, making the later Execute calls able to assume the table
        ' exists.
        Table.CreateIfNotExists()
    End Sub
    ''' <summary>
    ''' Needed by the table library to build entities read back by Retrieve; storage fields stay
    ''' Nothing here.
    ''' </summary>
    Sub New()
    End Sub
    Public Sub insertar()
        ' Create the TableOperation that inserts this entity.
        Dim insertOperation As TableOperation = TableOperation.Insert(Me)

        ' Execute the insert operation.
        Table.Execute(insertOperation)
    End Sub

    Public Sub update()
        ' The wildcard ETag makes Replace overwrite the stored row whatever its current version,
        ' skipping the optimistic concurrency check.
        Me.ETag = "*"
        Dim updateOperation As TableOperation = TableOperation.Replace(Me)

        ' Execute the operation.
        Table.Execute(updateOperation)
    End Sub
    Public Sub delete()
        Me.ETag = "*"
        Table = tableClient.GetTableReference("coditable")
        ' Create the delete table operation
        Dim deleteOperation As TableOperation = TableOperation.Delete(Me)

        ' Execute the operation.
        Table.Execute(deleteOperation)
    End Sub
    Public Sub insertOrUpdate()
        ' Create the Table Object
        Table = tableClient.GetTableReference("coditable")

        ' Look up the entity to decide between update and insert.
        Dim Retrieve As TableOperation = TableOperation.Retrieve(Of coditable)(PartitionKey, RowKey)
        ' A missing row gives a Nothing Result rather than an error, which is what selects the
        ' insert branch below.
        Dim Result As TableResult = Table.Execute(Retrieve)
        If Result.Result IsNot Nothing Then
            update()
        Else
            Me.insertar()
        End If
    End Sub
    Public Function getItem() As String
        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of coditable)(PartitionKey, RowKey)
        Dim oCoditable As TableResult = Table.Execute(retrieveOperation)
        If oCoditable.Result IsNot Nothing Then
            ' Only the data fields are copied onto this instance; its keys already match the row
            ' just read.
            numeroDeReferencia = CType(oCoditable.Result, coditable).numeroDeReferencia
            monto = CType(oCoditable.Result, coditable).monto
            fechaHoraGeneracion = CType(oCoditable.Result, coditable).fechaHoraGeneracion
            fechaHoraConfirmacion = CType(oCoditable.Result, coditable).fechaHoraConfirmacion

            Me._mensaje = "Ok."
        Else
            Me._mensaje = "No se encontro registro"
        End If
        Return Me._mensaje
    End Function
End Class
