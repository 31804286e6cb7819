Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Security.Cryptography.X509Certificates
Imports System.IO.MemoryStream
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Auth
Imports Microsoft.WindowsAzure.Storage.Table
Imports DPUruNet

''' <summary>
''' A row in the "resultados" table; the six String properties are the stored columns, while Mensaje
''' and ContinuationTocken are public fields, not properties, so TableEntity serialization does not
''' write them.
''' </summary>
Public Class resultados
    Inherits TableEntity
    Public Property texto As String
    Public Property texto2 As String
    Public Property texto3 As String
    Public Property pagado As String
    Public Property cuenta As String
    Public Property valides As String
    ''' <summary>
    ''' Holds "Ok." after a successful call, otherwise the exception message or a not-found text;
    ''' getItem reports its outcome only here.
    ''' </summary>
    Public Mensaje As String = ""
    Public ContinuationTocken As TableContinuationToken = Nothing
    Dim storageAccount
    Dim tableClient As CloudTableClient
    Dim Table As CloudTable
    ''' <summary>
    ''' This form sets the keys and also creates the table when it is missing, which costs a request
    ''' on every construction with keys.
    ''' </summary>
    Public Sub New(PartitionKey As String, RowKey As String)
        storageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)
        tableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("resultados")
        Me.PartitionKey = PartitionKey
        Me.RowKey = RowKey
        Table.CreateIfNotExists()
    End Sub
    ''' <summary>
    ''' This parameterless form lets Retrieve(Of resultados) and TableQuery(Of resultados) build
    ''' entities from stored rows; it neither sets keys nor creates the table.
    ''' </summary>
    Public Sub New()
        storageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)
        tableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("resultados")
    End Sub
    Public Function insertar() As String
        Try
            ' With "*" the Replace in update overwrites the stored row whatever its current
            ' version; Insert still fails when the keys already exist.
            Me.ETag = "*"
            Dim VarOper As TableOperation
            VarOper = TableOperation.Insert(Me)
            Table.Execute(VarOper)
            Mensaje = "Ok."
            Return "Ok."
        Catch ex As Exception
            Mensaje = ex.Message
            ' The caller gets the full exception text, while Mensaje keeps only the message.
            Return "Error al insertar " & ex.ToString
        End Try
    End Function
    Public Function update() As String
        Try
            Me.ETag = "*"
            Dim VarOper As TableOperation
            VarOper = TableOperation.Replace(Me)
            Table.Execute(VarOper)
            Mensaje = "Ok."
            Return "Ok."
        Catch ex As Exception
            Mensaje = ex.Message
            Return "Error al actualizar: " & ex.ToString
        End Try
    End Function
    ''' <summary>
    ''' Makes two requests: a read by PartitionKey and RowKey, then Replace if a row came back or
    ''' Insert if not. For example, if keys "A" and "1" already exist, update replaces that row with
    ''' this object's properties.
    ''' </summary>
    Public Function insertOrUpdate() As String
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("resultados")
        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of resultados)(Me.PartitionKey, Me.RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)
        If retrievedResult.Result IsNot Nothing Then
            Return update()
        Else
            Return insertar()
        End If
    End Function
    ''' <summary>
    ''' Copies the stored columns into this instance; when no row matches, the properties keep their
    ''' current values and only Mensaje changes.
    ''' </summary>
    Public Sub getItem()
        Table = tableClient.GetTableReference("resultados")
        Dim VarOper As TableOperation = TableOperation.Retrieve(Of resultados)(Me.PartitionKey, Me.RowKey)
        Dim result As TableResult = Table.Execute(VarOper)
        If result.Result IsNot Nothing Then
            Me.texto = CType(result.Result, resultados).texto
            Me.texto2 = CType(result.Result, resultados).texto2
            Me.texto3 = CType(result.Result, resultados).texto3
            Me.pagado = CType(result.Result, resultados).pagado
            Me.cuenta = CType(result.Result, resultados).cuenta
            Me.valides = CType(result.Result, resultados).valides
            Mensaje = "Ok."
        Else
            Mensaje = "No se encontro cliente: " & Me.PartitionKey & "--" & Me.RowKey
        End If
    End Sub
    ''' <summary>
    ''' Returns one segment only. The first call passes a Nothing token and starts at the beginning.
    ''' The returned token is saved so the next call on the same instance continues from there, and
    ''' it is Nothing again once the last segment has been read.
    ''' </summary>
    Public Function getItems(filtro As String) As List(Of resultados)
        Dim query As TableQuery(Of resultados) = New TableQuery(Of resultados)().Where(filtro)
        Table = tableClient.GetTableReference("resultados")
        Dim totalRead As Integer = 0
        Dim a As Long = 0
        Dim token = query.TakeCount
        Dim queryResult As TableQuerySegment(Of resultados) = Table.ExecuteQuerySegmented(query, ContinuationTocken)
        ContinuationTocken = queryResult.ContinuationToken
        Return queryResult.Results
    End Function
End Class
''' <summary>
''' Uses the same persistence pattern as resultados for the "busquedasusuario" table, with busqueda
''' and encontrado as columns; the write methods here are Subs, so their results are read only from
''' Mensaje.
''' </summary>
Public Class busquedasUsuario
    Inherits TableEntity
    Public Property busqueda As String
    Public Property encontrado As String
    Public Mensaje As String = ""
    Public ContinuationTocken As TableContinuationToken = Nothing
    Dim storageAccount
    Dim tableClient As CloudTableClient
    Dim Table As CloudTable
    ''' <summary>
    ''' This form sets the keys and creates the table when it is missing; the parameterless one
    ''' below does neither.
    ''' </summary>
    Public Sub New(PartitionKey As String, RowKey As String)
        storageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)
        tableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("busquedasusuario")
        Me.PartitionKey = PartitionKey
        Me.RowKey = RowKey
        Table.CreateIfNotExists()
    End Sub
    Public Sub New()
        storageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)
        tableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("busquedasusuario")
    End Sub
    Public Sub insertar()
        Try
            Me.ETag = "*"
            Dim VarOper As TableOperation
            VarOper = TableOperation.Insert(Me)
            Table.Execute(VarOper)
            Mensaje = "Ok."
        Catch ex As Exception
            Mensaje = ex.Message
        End Try
    End Sub
    Public Sub update()
        Try
            Me.ETag = "*"
            Dim VarOper As TableOperation
            VarOper = TableOperation.Replace(Me)
            Table.Execute(VarOper)
            Mensaje = "Ok."
        Catch ex As Exception
            Mensaje = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Reads the row first, then calls update when it exists or insertar when it does not.
    ''' </summary>
    Public Sub insertOrUpdate()
        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
        Table = tableClient.GetTableReference("busquedasusuario")
        Dim retrieveOperation As TableOperation = TableOperation.Retrieve(Of busquedasUsuario)(Me.PartitionKey, Me.RowKey)
        Dim retrievedResult As TableResult = Table.Execute(retrieveOperation)
        If retrievedResult.Result IsNot Nothing Then
            update()
        Else
            insertar()
        End If
    End Sub
    ''' <summary>
    ''' Fills busqueda and encontrado from the stored row; when the row is missing, only Mensaje
    ''' changes.
    ''' </summary>
    Public Sub getItem()
        Table = tableClient.GetTableReference("busquedasusuario")
        Dim VarOper As TableOperation = TableOperation.Retrieve(Of busquedasUsuario)(Me.PartitionKey, Me.RowKey)
        Dim result As TableResult = Table.Execute(VarOper)
        If result.Result IsNot Nothing Then
            Me.busqueda = CType(result.Result, busquedasUsuario).busqueda
            Me.encontrado = CType(result.Result, busquedasUsuario).encontrado
            Mensaje = "Ok."
        Else
            Mensaje = "No se encontro busquedasUsuario: " & Me.PartitionKey & "--" & Me.RowKey
        End If
    End Sub
    ''' <summary>
    ''' Pages the same way as resultados.getItems: each call returns one segment and stores the
    ''' token for the next call on this instance.
    ''' </summary>
    Public Function getItems(filtro As String) As List(Of busquedasUsuario)
        Dim query As TableQuery(Of busquedasUsuario) = New TableQuery(Of busquedasUsuario)().Where(filtro)
        Table = tableClient.GetTableReference("busquedasusuario")
        Dim totalRead As Integer = 0
        Dim a As Long = 0
        Dim token = query.TakeCount
        Dim queryResult As TableQuerySegment(Of busquedasUsuario) = Table.ExecuteQuerySegmented(query, ContinuationTocken)
        ContinuationTocken = queryResult.ContinuationToken
        Return queryResult.Results

    End Function
End Class

''' <summary>
''' Holds one X509Certificate2 that both loaders import into; CertificadoBase64 receives the Base64
''' of its raw certificate bytes after a successful load.
''' </summary>
Public Class Certificado
    Public x509 As X509Certificate2 = New X509Certificate2
    Public CertificadoBase64 As String
    ''' <summary>
    ''' Invalid Base64 is caught and returned as "Error: ...". On success this path also
    ''' sets CertificadoBase64 from the imported certificate.
    ''' </summary>
    Public Function leerDeBase64(sBase64 As String)
        Try
            x509.Import(Convert.FromBase64String(sBase64))
            CertificadoBase64 = System.Convert.ToBase64String(x509.GetRawCertData())
            Return "Ok."
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Reads the whole file into memory, and ReDim trims the buffer to the count that Read actually
    ''' returned. Errors while opening or reading happen outside the Try and reach the caller; only
    ''' import failures become "Error: ...".
    ''' </summary>
    Public Function leerCertificado(fileName As String) As String

        Dim vCertificate As FileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
        Dim fLength As Integer = CInt(Fix(vCertificate.Length))
        Dim n() As Byte = New Byte(fLength - 1) {}
        fLength = vCertificate.Read(n, 0, fLength)
        ReDim Preserve n(fLength - 1)
        vCertificate.Close()
        Try
            x509.Import(n)
            x509.GetRawCertData()
            CertificadoBase64 = System.Convert.ToBase64String(x509.GetRawCertData())
            Return "Ok."
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Treats the serial number's hex text as pairs of digits and turns each pair into one
    ''' character. For example, "4142" gives Chr(&amp;H41) &amp; Chr(&amp;H42) = "AB". A trailing
    ''' odd digit is dropped because nPosB never reaches 2 for it.
    ''' </summary>
    Public Function serialNumberAsAscii()
        Dim sTmp, sAscii, sHexa As String
        Dim nPosA, nPosB As Integer
        sTmp = x509.SerialNumber
        sAscii = ""
        sHexa = ""
        nPosB = 0
        For nPosA = 0 To sTmp.Length - 1
            nPosB += 1
            sHexa = sHexa + sTmp.Substring(nPosA, 1)
            If nPosB = 2 Then
                sAscii = sAscii + Chr(Convert.ToInt32(sHexa, 16))
                nPosB = 0
                sHexa = ""
            End If
        Next
        Return sAscii
    End Function
End Class

''' <summary>
''' Pairs a CFDI concept with a separate public price.
''' </summary>
Public Class producto
    Public Concepto As CFDI.ComprobanteConcepto
    Public PrecioPublico As Decimal
End Class

Public Class PublicObjects

    Public f40 As CFDI.CFDI40

    ''' <summary>
    ''' Builds f40 from the given settings. nPresicion is passed only as a flag, so any nonzero
    ''' value such as 2 becomes True and 0 becomes False.
    ''' </summary>
    Public Sub CFDI40(sCertificado As String, sLlavePrivada As String, sClavePrivada As String, sDirectorioDeTrabajo As String, MyDirectory As String, Optional sMetodo As String = "SHA256", Optional Comando As String = "", Optional UrlService As String = "", Optional Test As Boolean = True, Optional nPresicion As Integer = 0)
        f40 = New CFDI.CFDI40(sCertificado, sLlavePrivada, sClavePrivada, sDirectorioDeTrabajo, MyDirectory, sMetodo, Comando, UrlService, Test,
                            nPresicion <> 0, 0, 0)
    End Sub
    ''' <summary>
    ''' Replaces f40 with an instance built by the parameterless constructor.
    ''' </summary>
    Public Sub CFDI40()
        f40 = New CFDI.CFDI40()
    End Sub

End Class
