Imports System.Text
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

Partial Public Class SQLCloud

    ' An HTML report of the account: blob <name> of container webreports-<account>, its description in
    ' the blob's metadata "descripcion" (URL-escaped, metadata being ASCII).
    Public Function SetDescriptionCloudBlob(name As String, html As String, description As String) As String
        If Not AccessGranted Then Return "No tiene permitido el acceso"
        Try
            Dim c = CloudStorageAccount.Parse(gf.keyString(getAccount, "<KEY_PLACEHOLDER>", "ventas1")).CreateCloudBlobClient().GetContainerReference("webreports-" & getAccount.Trim.ToLower.Replace("&", "-"))
            c.CreateIfNotExists()
            Dim b = c.GetBlockBlobReference(name)
            b.Properties.ContentType = "text/html"
            b.Metadata("descripcion") = Uri.EscapeDataString(description)
            b.UploadText(html, Encoding.UTF8)
            Return "Ok."
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function

    ' A mail in HTML (its callers pass html True) from the account of the settings MailServer, MailFrom
    ' (address and login) and MailPassword.
    Public Function enviaCorreo(fromName As String, toAddress As String, toName As String, subject As String, body As String, html As Boolean, attach As String, attach2 As String) As String
        Return POS.SendEmail(My.Settings.MailServer, My.Settings.MailFrom, My.Settings.MailPassword, My.Settings.MailFrom, fromName, toAddress, toName, subject, body, attach, "", attach2)
    End Function

    ' Session values and variables of the account: rows of cloudData.
    Public Function SetCloudSessionValue(name As String, value As String) As String
        If Not AccessGranted Then Return "No tiene permitido el acceso"
        Try
            Dim v As New cloudData(Me, name)
            v.sData = value
            v.insertOrUpdate()
            Return "Ok."
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function

    ' The value, "" where there is none.
    Public Function GetCloudSessionValue(name As String) As String
        If Not AccessGranted Then Return ""
        Try
            Return New cloudData(Me, name).getItem()
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function DeleteVariable(name As String) As String
        If Not AccessGranted Then Return "No tiene permitido el acceso"
        Try
            Dim v As New cloudData(Me, name)
            v.delete()
            Return "Ok."
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function

    ' Messages for a device of an account (table mensajes: PartitionKey = RFC, RowKey = guidMensaje,
    ' property dispositivo), as <mensajes><mensaje RFC guidMensaje Emisor Receptor mensajecorto /></mensajes>.
    Public Function getMessages(rfc As String, iddispositivo As String) As String
        Try
            Dim xml As String = "<mensajes>" & vbCrLf
            For Each m In TablaDeCuenta(rfc, "mensajes").ExecuteQuery(New TableQuery(Of mensaje)().Where(FiltroDeCuenta(rfc, Igual("dispositivo", iddispositivo.Trim.ToLower))))
                xml &= "<mensaje RFC='" & AzureXmlAtributo(m.PartitionKey) & "' guidMensaje='" & AzureXmlAtributo(m.RowKey) & "' Emisor='" & AzureXmlAtributo(m.Emisor)
                xml &= "' Receptor='" & AzureXmlAtributo(m.Receptor) & "' mensajecorto='" & AzureXmlAtributo(m.mensajecorto) & "' />" & vbCrLf
            Next
            Return xml & "</mensajes>"
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function

    Public Function deleteMessage(rfc As String, guidMensaje As String) As String
        Try
            TablaDeCuenta(rfc, "mensajes").Execute(TableOperation.Delete(New DynamicTableEntity(rfc, guidMensaje) With {.ETag = "*"}))
            Return "Ok."
        Catch ex As StorageException When ex.RequestInformation.HttpStatusCode = System.Net.HttpStatusCode.NotFound
            ' The storage client retries a delete whose answer it lost; the retry finds the row gone.
            Return "Ok."
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function

    Private Class mensaje
        Inherits TableEntity
        Public Property Emisor As String
        Public Property Receptor As String
        Public Property mensajecorto As String
    End Class

    ' The upgrades published after the one of RowKey rKey.
    Public Function getUpgrades(rKey As String) As String
        Return New POS().getUpgrades(TableQuery.GenerateFilterCondition("RowKey", QueryComparisons.GreaterThan, rKey))
    End Function

    ' Writes the file of an upgrade (blob <RowKey> of container upgrades) into folder: "Ok." and its name.
    Public Function getUpgrade(rowKey As String, folder As String) As String
        Try
            IO.File.WriteAllBytes(IO.Path.Combine(folder, rowKey), New storageTool("upgrades").download(rowKey))
            Return "Ok." & rowKey
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function

    Public Function insertarBytes(container As String, fileName As String, data As Byte()) As String
        Try
            Return New net.azurewebsites.cydaro.pos().insertarBytes(container, fileName, data)
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function

    ' Records the time a device reports (and the copy of the program reporting) on its row of dispositivos.
    Public Function actualizaHoraDispositivo(sqlcloud As SQLCloud, iddispositivo As String, fechaHora As String, Optional copyid As String = Nothing) As String
        If Not sqlcloud.authorizedAccess Then Return "No tiene permitido el acceso"
        Try
            Dim d As New dispositivo(sqlcloud, iddispositivo)
            d.obtenerdispositivo()
            If d.mensaje <> "Ok." Then Return d.mensaje
            d.ultimaconexion = fechaHora
            If copyid IsNot Nothing Then d.copyid = copyid
            d.insertOrUpdate()
            Return "Ok."
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function

    ' "1" once the connection of this copy is recorded on its device, else "0" and the reason.
    Public Function reporteConexion(copyid As String, iddispositivo As String, fechaHora As String) As String
        Dim r As String = actualizaHoraDispositivo(Me, iddispositivo, fechaHora, copyid)
        Return If(r = "Ok.", "1", "0" & r)
    End Function

    Public Function IsUserValid(sqlcloud As SQLCloud, Cuenta As String, usuario As String, Password As String) As String
        Return New SQLCloudTools().IsUserValid(sqlcloud, Cuenta, usuario, Password)
    End Function

End Class
