Imports System.Data
Imports Newtonsoft.Json
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Text

Imports Microsoft.WindowsAzure
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
Imports Microsoft.WindowsAzure.Storage.Blob

Imports System.Web
Imports System.IO
Imports RestSharp
Imports System.Net
Imports System.Net.Mail

Partial Public Class SQLCloud
    Partial Private Class POS
        ''' <summary>
        ''' Returns "Ok." after sending, or the full exception text, so callers must compare with
        ''' "Ok.". Body is always sent as HTML. Attach and Attach2 are file paths. A port of 0 or
        ''' less leaves the port the SmtpClient was built with. Any useSSL above 0 turns SSL on.
        ''' </summary>
        Public Shared Function SendEmail(Server As String, userName As String, password As String, fromAddress As String, fromAddressName As String, toAddress As String, toAddressName As String, Subject As String, Body As String, Optional Attach As String = "", Optional alternate As String = "", Optional Attach2 As String = "", Optional ByRef port As Integer = 25, Optional ByRef useSSL As Integer = 0) As String
            ' Declared without a value so the Finally block can tell whether a message was ever
            ' built. If a MailAddress constructor throws, msgMail is still Nothing and nothing is
            ' disposed.
            Dim msgMail As System.Net.Mail.MailMessage

            Try

                ' A malformed address throws a FormatException here. It is caught below and
                ' returned as text.
                Dim fromAddress_ As New MailAddress(fromAddress, fromAddressName)
                Dim toAddress_ As New MailAddress(toAddress, toAddressName)

                msgMail = New System.Net.Mail.MailMessage(fromAddress_, toAddress_)

                msgMail.Subject = Subject
                msgMail.IsBodyHtml = True
                msgMail.Body = Body


                Dim AttachFile As Attachment
                ' The alternate text is added as a second HTML view beside the HTML Body. It is
                ' not a file path.
                If (alternate.Trim.Length > 0) Then
                    Dim htmlView As New System.Net.Mail.AlternateView(alternate, "text/html")
                    msgMail.AlternateViews.Add(htmlView)
                End If

                ' The Attachment constructor opens the file at this path, so a missing file fails
                ' the whole send and nothing is mailed.
                If Attach.Trim.Length > 0 Then
                    AttachFile = New System.Net.Mail.Attachment(Attach)
                    msgMail.Attachments.Add(AttachFile)
                End If

                If Attach2.Trim.Length > 0 Then
                    AttachFile = New System.Net.Mail.Attachment(Attach2)
                    msgMail.Attachments.Add(AttachFile)
                End If

                Dim objSmtp As New System.Net.Mail.SmtpClient(Server)
                If My.Settings.MailPickupDirectory <> "" Then ' the setting keeps mail in a folder (relative: to the program's) instead of sending it
                    objSmtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                    ' Path.Combine returns the setting unchanged when it is already rooted, so an
                    ' absolute folder is used as given. CreateDirectory makes the folder if needed
                    ' and returns it, which lets the first send work on a fresh install.
                    objSmtp.PickupDirectoryLocation = Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, My.Settings.MailPickupDirectory)).FullName
                End If
                ' Cleared first so that the choice below is explicit: a non-blank user name sends
                ' those credentials, and a blank one sends the process's Windows credentials.
                objSmtp.UseDefaultCredentials = False
                If userName.Trim.Length > 0 Then
                    objSmtp.Credentials = New System.Net.NetworkCredential(userName, password)
                Else
                    objSmtp.UseDefaultCredentials = True
                End If

                If port > 0 Then
                    objSmtp.Port = port
                End If

                If useSSL > 0 Then
                    objSmtp.EnableSsl = True
                End If

                objSmtp.Send(msgMail)
                objSmtp = Nothing

                msgMail.Dispose()
                ' Setting it to Nothing after disposing means the Finally block skips a second
                ' Dispose on success.
                msgMail = Nothing

                Return "Ok."
            Catch ex As Exception
                ' This path returns the full exception with its stack trace and no "Error:"
                ' prefix.
                Return ex.ToString
            Finally
                If msgMail IsNot Nothing Then msgMail.Dispose()
            End Try
        End Function
        ''' <summary>
        ''' Stores a stamped invoice in four steps in this order: the XML as a blob, then Facturas,
        ''' ComprasCloud and UUIDS rows. A failure stops at that step, and earlier writes stay in
        ''' storage. For example, rfc " AB&amp;C010101XYZ " gives the container
        ''' "cfdis-ab-c010101xyz" and the blob "ab-c010101xyz-&lt;uuid&gt;.xml".
        ''' </summary>
        Public Function insertaFactura(ByVal rfc As String, ByVal serie As String, ByVal folio As String, ByVal MyTimeStamp As String, ByVal uuid As String, ByVal pac As String, ByVal rfcReceptor As String, ByVal nombreReceptor As String, ByVal Estado As String, ByVal Tipo As String, ByVal nTotal As Decimal, ByVal nTipoDeCambio As Decimal, ByVal sMoneda As String, ByVal xml As String) As String
            Dim sError As String = ""
            Try

                ' sError names the step now running, so a failure message says how far the method
                ' got.
                sError = "Almacenando en blob en blob"

                Dim st As New storageTool("cfdis-" & rfc.Trim.ToLower.Replace("&", "-"))
                st.upload(rfc.Trim.ToLower.Replace("&", "-") & "-" & uuid & ".xml", xml)


                sError = "Almacenando factura en la tabla"
                Dim fac As Facturas
                If Not String.IsNullOrEmpty(MyTimeStamp) Then
                    fac = New Facturas(rfc, uuid, MyTimeStamp)
                Else
                    fac = New Facturas(rfc, uuid)
                End If
                fac.Correo = ""
                ' The stamping time recorded is the local clock at this call, not a value read
                ' from the XML.
                fac.fechaTimbrado = Now
                fac.Folio = folio
                fac.Serie = serie
                fac.PAC = pac
                fac.rfcReceptor = rfcReceptor
                fac.NombreReceptor = nombreReceptor
                fac.Estado = Estado
                fac.tipo = Tipo
                fac.insertOrUpdate()

                sError = "Almacenando la compra"

                'Si es añadir agregar una compra
                Dim comp As New ComprasCloud(rfcReceptor.Trim.ToUpper, uuid)
                ' The purchase row is keyed by the receiver's RFC trimmed and upper-cased, while
                ' the blob names above use the issuer's RFC in lower case.
                comp.insertOrUpdate()

                sError = "Almacenando uuid en la tabla"
                'insertar el uuid en UUIDS
                Dim Total As String = "0.00"
                Dim Moneda As String = "MXN"
                Dim TipoDeCambio As String = "1"

                ' The Decimal values are converted to text here. The defaults "0.00", "MXN" and
                ' "1" remain only if a conversion throws. A Nothing sMoneda passes through as
                ' Nothing.
                Try
                    Total = nTotal
                    Moneda = sMoneda
                    TipoDeCambio = nTipoDeCambio
                Catch ex As Exception

                End Try

                Dim uuids As UUIDS
                If String.IsNullOrEmpty(MyTimeStamp) Then
                    uuids = New UUIDS(uuid, rfc, "", folio, serie, rfcReceptor, nombreReceptor, Now, pac, Estado, Total, Moneda, TipoDeCambio, Tipo)
                Else
                    uuids = New UUIDS(MyTimeStamp, uuid, rfc, "", folio, serie, rfcReceptor, nombreReceptor, Now, pac, Estado, Total, Moneda, TipoDeCambio, Tipo)
                End If
                uuids.insertOrUpdate()

                Return "Ok."
            Catch ex As Exception
                ' The step label comes first. For example, a failure on the UUIDS row reads
                ' "Error: Almacenando uuid en la tabla " followed by the exception text.
                Return "Error: " + sError + " " & ex.ToString
            End Try
        End Function
        ''' <summary>
        ''' Unlike insertaFactura, this passes rfcReceptor to ComprasCloud without trimming or
        ''' changing its case.
        ''' </summary>
        Public Function insertaEnCompras(ByVal rfcReceptor As String, ByVal uuid As String) As String
            Dim comp As New ComprasCloud(rfcReceptor, uuid)
            Try
                comp.insertOrUpdate()
                Return "Ok."
            Catch ex As Exception
                Return ex.ToString
            End Try
        End Function
        ''' <summary>
        ''' Uploads three blobs (the stamp, the extra data and the addenda), then writes Facturas
        ''' and UUIDS rows. No ComprasCloud row is written. Each stage has its own error text so
        ''' callers can tell a blob failure from a table failure.
        ''' </summary>
        Public Function insertaFacturaCompra(ByVal RFC As String, ByVal xmlTimbre As String, ByVal datosAdicionales As String, ByVal Addenda As String, ByVal sUUID As String, ByVal correo As String, ByVal fechaTimbrado As Date, ByVal serie As String, ByVal folio As String, ByVal PAC As String, ByVal rfcReceptor As String, ByVal nombreReceptor As String, ByVal Estado As String, ByVal nombreEmisor As String, ByVal total As Decimal, ByVal moneda As String, ByVal tipoDeCambio As Decimal, ByVal tipo As String) As String
            Try
                '--------------------------Sube compra al storageaccount

                Dim fac As Facturas
                ' A blob failure returns before any table write. Blobs already uploaded in this
                ' block are left in place.
                Try
                    Dim st As New storageTool("cfdis-" & RFC.Trim.ToLower.Replace("&", "-"))
                    st.upload(RFC.Trim.ToLower.Replace("&", "-") & "-" & sUUID & ".xml", xmlTimbre)
                    ' Nothing becomes an empty blob, because upload cannot encode a Nothing
                    ' string.
                    st.upload(RFC.Trim.ToLower.Replace("&", "-") & "-" & sUUID & "-datosadicionales.xml", If(datosAdicionales, ""))
                    st.upload(RFC.Trim.ToLower.Replace("&", "-") & "-" & sUUID & "-Addenda.xml", If(Addenda, ""))
                Catch ex As Exception
                    Return "Error al subir al BLOB: " & RFC & " " & sUUID & " " & ex.ToString
                End Try

                '--------------------------- Sube compra a la tabla
                fac = New Facturas(RFC, sUUID)
                Try
                    fac.Correo = correo
                    fac.fechaTimbrado = fechaTimbrado
                    fac.Serie = serie
                    fac.Folio = folio
                    fac.PAC = PAC
                    fac.rfcReceptor = rfcReceptor
                    fac.NombreReceptor = nombreReceptor
                    fac.Estado = Estado
                    fac.insertOrUpdate()

                    ''insert
                    Dim uuids As New UUIDS(sUUID, RFC, "", folio, serie, rfcReceptor, nombreReceptor, Now, PAC, Estado, total, moneda, tipoDeCambio, tipo)
                    uuids.insertOrUpdate()
                Catch ex As Exception
                    ' fac.Mensaje is put ahead of the exception text in the message.
                    Return "Error al subir compra a la tabla Facturas: " & fac.Mensaje & ex.ToString
                End Try

                Return "Ok."
            Catch ex As Exception
                Return ex.ToString
            End Try
        End Function
        ''' <summary>
        ''' Expects "yyyy-MM-dd" in the first 10 characters and reads the parts by fixed position. A
        ''' shorter string throws in Substring. Because DateSerial rolls over out-of-range parts, a
        ''' part that parses as 0 moves the date back: month 0 becomes December of the previous
        ''' year.
        ''' </summary>
        Public Function getDateFromSQLiteString(sDate As String) As Date
            Dim nYear As Decimal = Val2(sDate.Substring(0, 4))
            Dim nMonth As Decimal = Val2(sDate.Substring(5, 2))
            Dim nDay As Decimal = Val2(sDate.Substring(8, 2))
            Return DateSerial(nYear, nMonth, nDay)
        End Function
        ''' <summary>
        ''' The properties have no type, so they are Object.
        ''' </summary>
        Private Class impuesto
            Public Property nombre
            Public Property porcentaje
            Public Property importe
        End Class

        ''' <summary>
        ''' Overload for Object arguments. Any parse failure, including Nothing, yields 0.
        ''' </summary>
        Public Function Val2(s As Object) As Integer
            Try
                Return Integer.Parse(s)
            Catch ex As Exception
                Return 0
            End Try
        End Function
        ''' <summary>
        ''' String arguments resolve to this Decimal overload, so getDateFromSQLiteString lands
        ''' here. Text that does not parse returns 0 instead of throwing.
        ''' </summary>
        Public Function Val2(s As String) As Decimal
            Try
                Return Decimal.Parse(s)
            Catch ex As Exception
                Return 0
            End Try
        End Function
        ''' <summary>
        ''' Returns each matching SubLocality followed by ";", so two rows "Centro" and "Norte" give
        ''' "Centro;Norte;". No match gives "". The code passes through an integer first: "01234" is
        ''' queried as '1234', and non-numeric text as '0'.
        ''' </summary>
        Public Function ColoniasDeCodigoPOSTAL(codigopostal As String) As String
            Dim n As Integer
            Try
                n = Convert.ToInt32(codigopostal)
            Catch ex As Exception
                n = 0
            End Try

            Dim dt As DataTable = CreaDataTable("SELECT * FROM PostCodes WHERE PostalCode = '" + n.ToString() + "'", "Data Source=sqlserver.example;Initial Catalog=CodigposPostales;Persist Security Info=True;User ID=<user>;Password=<password>")
            If dt.Rows.Count = 0 Then
                Return ""
            Else
                Dim colonias As String = ""
                For Each row As DataRow In dt.Rows
                    colonias += row.Item("SubLocality") & ";"
                Next
                Return colonias
            End If

        End Function
        ''' <summary>
        ''' Returns "lat,lon" pairs joined by ";" for Mexican rows of that postal code and
        ''' sub-locality. Two rows give "19.4,-99.1;19.5,-99.2". No rows gives "". The postal code
        ''' is normalised to an integer as in ColoniasDeCodigoPOSTAL.
        ''' </summary>
        Public Function latitudLongitud(codigopostal As String, SubLocality As String) As String
            Dim n As Integer
            Try
                n = Convert.ToInt32(codigopostal)
            Catch ex As Exception
                n = 0
            End Try
            Dim da As New SqlClient.SqlDataAdapter("SELECT * FROM PostCodes WHERE country = 'MX' AND PostalCode = '" + n.ToString() + "' AND SubLocality = @SubLocality", "Data Source=sqlserver.example;Initial Catalog=CodigposPostales;Persist Security Info=True;User ID=<user>;Password=<password>")
            ' Passed as a parameter, with Nothing sent as an empty string.
            da.SelectCommand.Parameters.AddWithValue("@SubLocality", If(SubLocality, ""))
            Dim dt As New DataTable
            ' Built from a connection string, the adapter opens and closes its own connection
            ' inside Fill.
            da.Fill(dt)
            If dt.Rows.Count = 0 Then
                Return ""
            Else
                Dim latitud_longitud As String = ""
                For Each row As DataRow In dt.Rows
                    latitud_longitud += row.Item("latitude") & "," & row.Item("longitude") & ";"
                Next
                ' Drops the trailing ";". This is safe to do because at least one row was
                ' appended.
                Return latitud_longitud.Substring(0, latitud_longitud.Length - 1)
            End If

        End Function
        ''' <summary>
        ''' Returns the seriesfolios text unparsed. uuidPorSerieFolio below parses the same query
        ''' result.
        ''' </summary>
        Public Function uuidSerieFolio(ByVal rfc As String, ByVal Serie As String, ByVal Folio As String) As String
            Dim serieb As New seriesfolios
            Try
                Return serieb.obtenerseriesfolios(filtroSerieFolio(rfc, Serie, Folio), "")
            Catch ex As Exception
                Return "Error: uuidSerieFolio: " & ex.ToString()
            End Try
        End Function
        ''' <summary>
        ''' Returns "Ok." glued directly to the first factura's uuid attribute. For example,
        ''' &lt;seriesfolios&gt;&lt;factura uuid="X"/&gt;&lt;/seriesfolios&gt; gives "Ok.X". It
        ''' returns "" when no factura element is found and "Error: ..." on any failure, including
        ''' malformed XML.
        ''' </summary>
        Public Function uuidPorSerieFolio(ByVal rfc As String, ByVal Serie As String, ByVal Folio As String) As String
            Dim serieb As New seriesfolios
            Try
                Dim cad As String = serieb.obtenerseriesfolios(filtroSerieFolio(rfc, Serie, Folio), "")

                Dim doc As New XmlDocument
                doc.LoadXml(cad)
                For Each node As XmlNode In doc.SelectNodes("seriesfolios/factura")
                    If (node.Name = "factura") Then
                        Return "Ok." & node.Attributes.Item("uuid").InnerText
                    End If
                Next
                Return ""
            Catch ex As Exception
                Return "Error: uuidSerieFolio: " & ex.ToString()
            End Try
        End Function
        ''' <summary>
        ''' Matches the PartitionKey to the RFC, with Nothing treated as "". The RowKey is serie and
        ''' folio trimmed and joined: "A " and " 15" give "A15". It is called inside the callers'
        ''' Try, so a Nothing serie or folio comes back as an error string.
        ''' </summary>
        Private Shared Function filtroSerieFolio(ByVal rfc As String, ByVal Serie As String, ByVal Folio As String) As String
            Return TableQuery.CombineFilters(
                TableQuery.GenerateFilterCondition("PartitionKey", QueryComparisons.Equal, If(rfc, "")),
                TableOperators.And,
                TableQuery.GenerateFilterCondition("RowKey", QueryComparisons.Equal, Serie.Trim & Folio.Trim))
        End Function
        ''' <summary>
        ''' Returns the first result set only. A command that returns no result set leaves Tables
        ''' empty, and Tables(0) throws.
        ''' </summary>
        Public Function CreaDataTable(sSQL As String, strConn As String) As DataTable
            Dim da As SqlClient.SqlDataAdapter
            Dim myDataSet As DataSet
            da = New SqlClient.SqlDataAdapter(sSQL, strConn) 'open adapter with new command text
            myDataSet = New DataSet
            da.Fill(myDataSet)
            Return myDataSet.Tables(0)
        End Function

        Public Function getUpgrades(filtro As String) As String
            Dim up As New upgrades()
            Return up.getUpgrades(filtro)
        End Function
        ''' <summary>
        ''' One shared generator for every instance. System.Random is not thread-safe, hence the
        ''' lock around Next.
        ''' </summary>
        Private Shared ReadOnly generator As New System.Random()
        ''' <summary>
        ''' Max is exclusive: GetRandom(1, 10) returns 1 to 9. Equal bounds return Min, and Min
        ''' above Max throws.
        ''' </summary>
        Public Function GetRandom(Min As Integer, Max As Integer) As Integer
            SyncLock generator
                Return generator.Next(Min, Max)
            End SyncLock
        End Function

        ''' <summary>
        ''' Checks the required arguments in order and returns the message for the first one
        ''' missing. An empty sfile sends text only. Otherwise sFileName is required and the whole
        ''' file is read into memory. On success the service's status text is returned as is.
        ''' </summary>
        Public Function SendMessageWA(sAccount As String, sAccountKey As String, sKey As String, sNumber As String, sMessage As String, sFileName As String, sfile As String) As String
            If String.IsNullOrEmpty(sAccount) Then
                Return "Error: No se ha indicado la cuenta."
            End If

            If String.IsNullOrEmpty(sAccountKey) Then
                Return "Error: No se ha indicado la llave de la cuenta."
            End If
            If String.IsNullOrEmpty(sKey) Then
                Return "Error: No se ha indicado la llave de la aplicación."
            End If

            If String.IsNullOrEmpty(sNumber) Then
                Return "Error: No se ha indicado el número de teléfono."
            End If
            If String.IsNullOrEmpty(sMessage) Then
                Return "Error: No se ha indicado el mensaje."
            End If
            Try
                Dim sStatusMessage As String = ""

                ' Built inside the Try, so a failure creating the service client comes back as
                ' "Error al enviar mensaje: ..." with only the exception message.
                Dim ws As New wsMessageDelivery.DeliverMessage()

                If String.IsNullOrEmpty(sfile) Then
                    sStatusMessage = ws.SendWhatsAppText(sAccount, sAccountKey, sKey, sNumber, sMessage)
                Else
                    If String.IsNullOrEmpty(sFileName) Then
                        Return "Error: No se ha indicado el nombre del archivo."
                    End If
                    ' The attachment send is inside this inner Try, so a service failure there
                    ' returns "Error: " plus the full exception, not the outer format.
                    Try
                        Dim b As Byte() = File.ReadAllBytes(sfile)

                        sStatusMessage = ws.SendWhatsAppAttach(sAccount, sAccountKey, sKey, sNumber, sMessage, sFileName, b)
                    Catch ex As FileNotFoundException
                        Return "Error: No se ha encontrado el archivo."
                    Catch ex As DirectoryNotFoundException
                        Return "Error: No se ha encontrado el directorio."
                    Catch ex As Exception
                        Return "Error: " & ex.ToString
                    End Try
                End If

                Return sStatusMessage
            Catch exc As Exception
                Return [String].Format("Error al enviar mensaje: {0}", exc.Message)
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Wraps one blob container in the account from AzureStorageConnectionString. Each construction
    ''' makes service calls to create the container if needed and set its access, so instances are
    ''' bound to a single container.
    ''' </summary>
    Private Class storageTool
        Private storageAccount As CloudStorageAccount
        Private Blob As Blob.CloudBlobContainer
        Public Sub New(ContainerName As String)
            storageAccount = CloudStorageAccount.Parse(My.Settings.AzureStorageConnectionString)

            Dim blobClient As CloudBlobClient = storageAccount.CreateCloudBlobClient()

            ' Lower-cased here as well, so callers can pass mixed-case names such as "cfdis-" plus
            ' an RFC.
            Blob = blobClient.GetContainerReference(ContainerName.ToLower())
            Blob.CreateIfNotExists()
            Dim bPermissions As New BlobContainerPermissions()
            bPermissions.PublicAccess = BlobContainerPublicAccessType.Off
            ' Runs on every construction and reapplies private access even to an existing
            ' container.
            Blob.SetPermissions(bPermissions)


        End Sub
        ''' <summary>
        ''' Stores the text as UTF-8 and replaces any blob of the same name. A Nothing Data throws
        ''' in GetBytes.
        ''' </summary>
        Public Sub upload(fileName As String, Data As String)
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            Dim MyStream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Data))
            blockBlob.UploadFromStream(MyStream)

        End Sub
        ''' <summary>
        ''' A Nothing Data becomes an empty blob.
        ''' </summary>
        Public Sub uploadSpecifyType(fileName As String, Data As String, ContentType As String)
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            blockBlob.Properties.ContentType = ContentType ' "mp4";
            blockBlob.SetProperties()
            Dim MyStream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(If(Data, "")))

            blockBlob.UploadFromStream(MyStream)

        End Sub
        ''' <summary>
        ''' StreamReader decodes as UTF-8 by default, which matches upload. A missing blob makes
        ''' DownloadToStream throw.
        ''' </summary>
        Public Function downloadString(fileName As String) As String
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            Dim msOut = New MemoryStream

            blockBlob.DownloadToStream(msOut)
            msOut.Position = 0
            Dim myStreamReader As New StreamReader(msOut)

            Return myStreamReader.ReadToEnd()
        End Function

        ''' <summary>
        ''' Reports failure in the returned text, including a blob that does not exist, instead of
        ''' throwing.
        ''' </summary>
        Public Function delete(fileName As String) As String
            Try
                Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
                blockBlob.Delete()
                Return "Ok."
            Catch ex As Exception
                Return "Error:" & ex.ToString
            End Try
        End Function
        ''' <summary>
        ''' ToArray copies the whole stream whatever its Position, so the bytes come back exactly as
        ''' stored.
        ''' </summary>
        Public Function download(fileName As String) As Byte()
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            Dim msOut = New MemoryStream

            blockBlob.DownloadToStream(msOut)
            msOut.Position = 0
            Dim myStreamReader As New StreamReader(msOut)
            Return msOut.ToArray
        End Function
        ''' <summary>
        ''' SetProperties writes the given ContentType to the stored blob before reading it, so a
        ''' download also changes the blob's properties.
        ''' </summary>
        Public Function downloadAsSpecifyType(fileName As String, ContentType As String) As Byte()
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            Dim msOut = New MemoryStream
            blockBlob.Properties.ContentType = ContentType ' "mp4";
            blockBlob.SetProperties()
            blockBlob.DownloadToStream(msOut)
            msOut.Position = 0
            Dim myStreamReader As New StreamReader(msOut)

            Return msOut.ToArray
        End Function
        ''' <summary>
        ''' Stores the bytes unchanged, with no text encoding, overwriting any blob of that name.
        ''' </summary>
        Public Sub uploadBytes(fileName As String, Data As Byte())
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            Dim MyStream = New MemoryStream(Data)
            blockBlob.UploadFromStream(MyStream)
        End Sub

        ''' <summary>
        ''' Asks the service each time. It returns False, rather than throwing, when the blob is
        ''' absent.
        ''' </summary>
        Public Function Exists(fileName As String) As Boolean
            Dim blockBlob As CloudBlockBlob = Blob.GetBlockBlobReference(fileName)
            Return blockBlob.Exists()
        End Function
        ''' <summary>
        ''' Uses its own account, built from the given name and key, not the one this instance was
        ''' created with. The container name is used as passed, without lower-casing. With the
        ''' default non-flat listing, virtual directories are returned alongside blobs.
        ''' </summary>
        Public Function ListOfBlobs(AccountName As String, AccountKey As String, ContainerName As String) As Generic.IEnumerable(Of Blob.IListBlobItem)
            Dim storageAccount_Sub As CloudStorageAccount = CloudStorageAccount.Parse("DefaultEndpointsProtocol=https;AccountName=" & AccountName & ";AccountKey=" & AccountKey)

            Dim blobClient As CloudBlobClient = storageAccount_Sub.CreateCloudBlobClient()

            Dim container_sub As CloudBlobContainer = blobClient.GetContainerReference(ContainerName)

            Return container_sub.ListBlobs()

        End Function

    End Class


End Class
