' Loads server, account and machine settings from an XML file into this class's fields, provides a
' Base64 gzip string encoding, checks file existence through storageTool, and defines two Azure
' Table storage entity classes for licence records. Each entity class binds to one table
' ("licencias" or "mycopylicences") and takes its keys from its constructor. Each offers retrieve,
' insert, unconditional replace and delete, plus an insert-or-replace built on a prior lookup. Zip
' and UnZip are a matched pair: UnZip only understands the length-prefixed layout Zip writes.
Imports System.Text
Imports System.IO
Imports System.IO.Path
Imports System.IO.Compression
Imports System.Xml
Imports CFDI
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Web.Mail
Imports Newtonsoft.Json
Imports RestSharp
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Xml.Serialization
Imports System.Web.Services.Protocols
Imports System.DirectoryServices.AccountManagement
Imports Microsoft.WindowsAzure.Storage.Table
Imports Microsoft.WindowsAzure.Storage
Imports System.Runtime.InteropServices
Imports Microsoft.AspNet.SignalR.Client

Partial Public Class SQLCloud

    ''' <summary>
    ''' Never throws; the result string reports the outcome ("Ok.", a missing-file message, or
    ''' "Error: " plus the exception text), so callers must inspect it. Settings absent from the
    ''' file keep whatever value the fields already held.
    ''' </summary>
    Public Function restauraParametros(AppPath As String) As String
        Try
            Dim Path = AppPath + "\configuracion\sqlcloud.xml"
            If File.Exists(Path) = False Then Return "No existe archivo de configuración"
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(Path)
            ' Walks the children of every top-level node, which in practice means the elements
            ' directly under the root; deeper elements and unknown names are ignored, and a
            ' repeated element leaves its last value in place.
            For Each xmlNodeTop As XmlNode In xmlDoc.ChildNodes

                For Each xmlNode As XmlNode In xmlNodeTop.ChildNodes
                    If xmlNode.Name = "account" Then cuentaCydaRo = xmlNode.InnerText
                    If xmlNode.Name = "AccessWebMi" Then AccessWebMi = xmlNode.InnerText
                    If xmlNode.Name = "AccessWebMiAdmin" Then AccessWebMiAdmin = xmlNode.InnerText
                    If xmlNode.Name = "rfc" Then rfc = xmlNode.InnerText
                    ' The comparison is exact and case-sensitive, so "true" or "1" leaves
                    ' AccessGranted False.
                    If xmlNode.Name = "AccessGranted" Then If xmlNode.InnerText = "True" Then AccessGranted = True Else AccessGranted = False
                    If xmlNode.Name = "url" Then m_url = xmlNode.InnerText
                    If xmlNode.Name = "ServidorCassandra" Then ServidorCassandra = xmlNode.InnerText
                    If xmlNode.Name = "servidorAzure" Then servidorAzure = xmlNode.InnerText
                    If xmlNode.Name = "servidorAzure" Then servidorAzure = xmlNode.InnerText
                    If xmlNode.Name = "POSServer" Then POSServer = xmlNode.InnerText
                    If xmlNode.Name = "POSPort" Then POSPort = Val2(xmlNode.InnerText)
                    If xmlNode.Name = "machineId" Then m_machineId = xmlNode.InnerText
                    If xmlNode.Name = "machineName" Then m_machineName = xmlNode.InnerText

                Next
            Next
            Return "Ok."
        Catch EX As Exception
            Return "Error: " + EX.ToString
        End Try
    End Function

    ''' <summary>
    ''' Output layout before Base64: 4 bytes holding the UTF-16 byte count of the original text,
    ''' then the gzip data. For example, "ab" becomes 4 UTF-16 bytes, so the prefix holds 4.
    ''' </summary>
    Public Shared Function Zip(ByVal text As String) As String
        Dim buffer As Byte() = System.Text.Encoding.Unicode.GetBytes(text)

        Dim ms As New MemoryStream()
        ' leaveOpen True keeps ms alive after the gzip stream is disposed; disposing it first is
        ' what flushes the final compressed block, so ms must only be read after this Using ends.
        Using gzip As New GZipStream(ms, CompressionMode.Compress, True)
            gzip.Write(buffer, 0, buffer.Length)
        End Using

        ' Rewinds past the data just written so the following Read starts at the first compressed
        ' byte.
        ms.Position = 0

        Dim outStream As New MemoryStream
        Dim compressed As Byte() = New Byte(ms.Length - 1) {}
        ms.Read(compressed, 0, compressed.Length)

        Dim gzBuffer As Byte() = New Byte(compressed.Length + 3) {}
        System.Buffer.BlockCopy(compressed, 0, gzBuffer, 4, compressed.Length)
        ' The length prefix uses BitConverter, so it is in the machine's byte order; UnZip reads
        ' it back with BitConverter.ToInt32 on the same assumption.
        System.Buffer.BlockCopy(System.BitConverter.GetBytes(buffer.Length), 0, gzBuffer, 0, 4)
        Return Convert.ToBase64String(gzBuffer)
    End Function

    ''' <summary>
    ''' Reverses Zip: reads the 4-byte length, then decompresses everything after it into a buffer
    ''' of exactly that size and decodes it as UTF-16.
    ''' </summary>
    Public Shared Function UnZip(ByVal compressedText As String) As String
        Dim gzBuffer As Byte() = Convert.FromBase64String(compressedText)
        Using ms As New MemoryStream()
            Dim msgLength As Integer = BitConverter.ToInt32(gzBuffer, 0)
            ms.Write(gzBuffer, 4, gzBuffer.Length - 4)

            Dim buffer As Byte() = New Byte(msgLength - 1) {}

            ms.Position = 0
            Using zip As New GZipStream(ms, CompressionMode.Decompress)
                Dim totalRead As Integer = 0
                ' GZipStream.Read may return fewer bytes than requested, so reading repeats until
                ' the buffer is full or the stream reports 0 bytes.
                Do While totalRead < buffer.Length
                    Dim bytesRead As Integer = zip.Read(buffer, totalRead, buffer.Length - totalRead)
                    If bytesRead = 0 Then Exit Do
                    totalRead += bytesRead
                Loop
            End Using

            Return System.Text.Encoding.Unicode.GetString(buffer, 0, buffer.Length)
        End Using
    End Function

    ''' <summary>
    ''' The container name is lowercased before storageTool receives it; the file name is passed
    ''' unchanged.
    ''' </summary>
    Public Function fileExists(container As String, file As String) As Boolean
        Dim storage As New storageTool(container.ToLower())
        Return storage.Exists(file)
    End Function

    ' licencias

    Private Class licencias
        Inherits TableEntity
        ''' <summary>
        ''' Entity stored in the "licencias" table, one row per RFC under the fixed partition
        ''' "Licencias". Only public read/write properties are persisted by TableEntity, so fields
        ''' such as Mensaje, Table and tableClient never reach storage.
        ''' </summary>
        Private storageAccount As CloudStorageAccount
        Public Property fechaInicioDeLicencia As String
        Public Property fechaFinDeLicencia As String
        Public Property rfcFacturacion As String
        Public Property calle As String
        Public Property nombre As String
        Public Property numeroExterior As String
        Public Property numeroInterior As String
        Public Property colonia As String
        Public Property localidad As String
        Public Property municipio As String
        Public Property estado As String
        Public Property codigopostal As String
        Public Property regimenfiscal As String
        Public Property telefono As String
        Public Property correo As String
        Public Property correos As String
        Public Property serie As String
        Public Property serienc As String
        Public Property pais As String
        Public Property curp As String
        Public Property cedulaprofesional As String
        Public Property clientepaypal As String
        Public Property merchantid As String
        Public Property accountid As String
        Public Property apikey As String
        Public Property foliofacturas As Integer
        Public Property folionc As Integer
        Public Property MensajeCorreo As String
        Public Property Servidor As String
        Public Property Inicializado As String
        ''' <summary>
        ''' Status text set by obtenerLicencia: "Ok." when the row was found, otherwise a not-found
        ''' message.
        ''' </summary>
        Public Mensaje As String

        Private Table As CloudTable
        Private tableClient As CloudTableClient

        ''' <summary>
        ''' Binds the instance to its row and creates the table on first use; call this constructor
        ''' before obtenerLicencia, insertar, update or delete, which all use Table.
        ''' </summary>
        Public Sub New(ByVal RFC As String)
            storageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)
            tableClient = storageAccount.CreateCloudTableClient()
            PartitionKey = "Licencias"
            RowKey = RFC
            Table = tableClient.GetTableReference("licencias")
            Table.CreateIfNotExists()
        End Sub

        ''' <summary>
        ''' Parameterless form used when the storage library materializes retrieved rows; it leaves
        ''' Table and both keys unset.
        ''' </summary>
        Public Sub New()
            storageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)
            tableClient = storageAccount.CreateCloudTableClient()
        End Sub

        ''' <summary>
        ''' Looks up this instance's own keys and copies the retrieved values onto it, so callers
        ''' keep the same object; storage exceptions propagate to the caller.
        ''' </summary>
        Public Sub obtenerLicencia()
            Dim retrieve As TableOperation = TableOperation.Retrieve(Of licencias)(PartitionKey, RowKey)
            Dim result = Table.Execute(retrieve)
            If result.Result IsNot Nothing Then
                Me.fechaInicioDeLicencia = DirectCast(result.Result, licencias).fechaInicioDeLicencia
                Me.fechaFinDeLicencia = DirectCast(result.Result, licencias).fechaFinDeLicencia
                Me.rfcFacturacion = DirectCast(result.Result, licencias).rfcFacturacion
                Me.calle = DirectCast(result.Result, licencias).calle
                Me.nombre = DirectCast(result.Result, licencias).nombre
                Me.numeroExterior = DirectCast(result.Result, licencias).numeroExterior
                Me.numeroInterior = DirectCast(result.Result, licencias).numeroInterior
                Me.colonia = DirectCast(result.Result, licencias).colonia
                Me.localidad = DirectCast(result.Result, licencias).localidad
                Me.municipio = DirectCast(result.Result, licencias).municipio
                Me.estado = DirectCast(result.Result, licencias).estado
                Me.codigopostal = DirectCast(result.Result, licencias).codigopostal
                Me.regimenfiscal = DirectCast(result.Result, licencias).regimenfiscal
                Me.telefono = DirectCast(result.Result, licencias).telefono
                Me.correo = DirectCast(result.Result, licencias).correo
                Me.correos = DirectCast(result.Result, licencias).correos
                Me.serie = DirectCast(result.Result, licencias).serie
                Me.serienc = DirectCast(result.Result, licencias).serienc
                Me.pais = DirectCast(result.Result, licencias).pais
                Me.curp = DirectCast(result.Result, licencias).curp
                Me.cedulaprofesional = DirectCast(result.Result, licencias).cedulaprofesional
                Me.clientepaypal = DirectCast(result.Result, licencias).clientepaypal
                Me.merchantid = DirectCast(result.Result, licencias).merchantid
                Me.accountid = DirectCast(result.Result, licencias).accountid
                Me.apikey = DirectCast(result.Result, licencias).apikey
                Me.MensajeCorreo = DirectCast(result.Result, licencias).MensajeCorreo
                Me.Servidor = DirectCast(result.Result, licencias).Servidor
                Me.Inicializado = DirectCast(result.Result, licencias).Inicializado
                Mensaje = "Ok."
            Else
                Mensaje = "No se encontro licencia"
            End If
        End Sub


        ''' <summary>
        ''' Insert fails with a conflict if a row with the same PartitionKey and RowKey already
        ''' exists.
        ''' </summary>
        Public Sub insertar()
            Dim insert As TableOperation = TableOperation.Insert(Me)
            Table.Execute(insert)
        End Sub


        Public Sub update()
            ' An ETag of "*" makes the Replace unconditional, overwriting the stored row whatever
            ' its current version; Replace still fails if the row does not exist.
            Me.ETag = "*"
            Dim update As TableOperation = TableOperation.Replace(Me)
            Table.Execute(update)
        End Sub

        Public Sub delete()
            ' Same wildcard ETag as update, so the row is deleted without a version check.
            Me.ETag = "*"
            Dim delete As TableOperation = TableOperation.Delete(Me)
            Table.Execute(delete)
        End Sub

        ''' <summary>
        ''' Chooses Replace when a row with these keys is found and Insert otherwise, so callers
        ''' need not know whether the licence already exists.
        ''' </summary>
        Public Sub insertOrUpdate()
            ' Reassigns the table reference here rather than relying on the constructor, but
            ' without CreateIfNotExists.
            Table = tableClient.GetTableReference("licencias")
            Dim retrieve As TableOperation = TableOperation.Retrieve(Of licencias)(PartitionKey, RowKey)
            Dim result = Table.Execute(retrieve)
            If result.Result IsNot Nothing Then
                update()
            Else
                insertar()
            End If
        End Sub

    End Class

    ' My Copy licences

    Partial Private Class MyCopyLicences
        Inherits TableEntity
        Private storageAccount As CloudStorageAccount
        Public Property name As String
        Public Mensaje As String
        Private Table As CloudTable
        Private tableClient As CloudTableClient
        ''' <summary>
        ''' Holds the last page position from countLicences between segment requests.
        ''' </summary>
        Public ContinuationTocken As TableContinuationToken

        ''' <summary>
        ''' Account becomes the partition and code the row, so each account's codes share one
        ''' partition that countLicences can scan.
        ''' </summary>
        Public Sub New(ByVal Account As String, ByVal code As String, ByVal name As String)
            storageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)
            tableClient = storageAccount.CreateCloudTableClient()
            ContinuationTocken = Nothing
            PartitionKey = Account
            RowKey = code
            Me.name = name
            Table = tableClient.GetTableReference("mycopylicences")
            Table.CreateIfNotExists()
        End Sub

        ''' <summary>
        ''' Needed for materializing query and retrieve results; storageAccount is still set, which
        ''' is all countLicences requires.
        ''' </summary>
        Public Sub New()
            storageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)
            tableClient = storageAccount.CreateCloudTableClient()
            ContinuationTocken = Nothing
        End Sub

        ''' <summary>
        ''' Only name is stored beyond the keys, so it is the single value copied back.
        ''' </summary>
        Public Sub obtenerLicencia()
            Dim retrieve As TableOperation = TableOperation.Retrieve(Of MyCopyLicences)(PartitionKey, RowKey)
            Dim result = Table.Execute(retrieve)
            If result.Result IsNot Nothing Then
                Me.name = DirectCast(result.Result, MyCopyLicences).name
                Mensaje = "Ok."
            Else
                Mensaje = "No se encontro licencia"
            End If
        End Sub


        Public Sub insertar()
            Dim insert As TableOperation = TableOperation.Insert(Me)
            Table.Execute(insert)
        End Sub


        ''' <summary>
        ''' Wildcard ETag: unconditional overwrite of an existing row.
        ''' </summary>
        Public Sub update()
            Me.ETag = "*"
            Dim update As TableOperation = TableOperation.Replace(Me)
            Table.Execute(update)
        End Sub

        Public Sub delete()
            Me.ETag = "*"
            Dim delete As TableOperation = TableOperation.Delete(Me)
            Table.Execute(delete)
        End Sub

        ''' <summary>
        ''' Same lookup-then-write choice as licencias.insertOrUpdate, against "mycopylicences".
        ''' </summary>
        Public Sub insertOrUpdate()
            Table = tableClient.GetTableReference("mycopylicences")
            Dim retrieve As TableOperation = TableOperation.Retrieve(Of MyCopyLicences)(PartitionKey, RowKey)
            Dim result = Table.Execute(retrieve)
            If result.Result IsNot Nothing Then
                update()
            Else
                insertar()
            End If
        End Sub

        ''' <summary>
        ''' Counts the rows in the Account partition, not the keys held by this instance, by paging
        ''' through the query results.
        ''' </summary>
        Public Function countLicences(ByVal Account As String) As Integer
            Dim count As Integer = 0
            ' A local client built from storageAccount, so the count works on instances made with
            ' the parameterless constructor.
            Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()
            Dim query = New TableQuery(Of MyCopyLicences)().Where(TableQuery.GenerateFilterCondition("PartitionKey", QueryComparisons.Equal, Account))
            Table = tableClient.GetTableReference("mycopylicences")
            Do
                ' Each segment returns at most 1000 entities; with 1500 rows in the partition, the
                ' first segment yields 1000 and a token, and the second yields 500 and no token,
                ' for a total of 1500.
                Dim queryResult As TableQuerySegment(Of MyCopyLicences) = Table.ExecuteQuerySegmented(query, ContinuationTocken)
                For Each ent In queryResult.Results
                    count += 1
                Next
                ' A missing token means the last segment has been read.
                If queryResult.ContinuationToken Is Nothing Then Exit Do
                ContinuationTocken = queryResult.ContinuationToken
            Loop

            Return count
        End Function

    End Class

End Class
