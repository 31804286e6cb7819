' Sends a token request for one user to a configured URL and keeps the server's answer. Main reads
' JSON parameters from MyParameters, builds the request body and reads the JSON reply, while
' SendPostRequest only moves bytes over HTTP. MyParameters must be set before Main runs.
' Afterwards ReturnValue holds the reply's "result" field, a reply text starting with "Error:", or
' the full exception text.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Text
Imports System.Net
Imports SQLCloudV24.SQLServerTools
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports Newtonsoft.Json

Public Class MainClass

    Public sql As New SQLCloudV24.SQLServerTools

    Public ConnectionString As String = ""
    Public AppPath As String
    Public version As Integer = 4
    Public Parameters As String
    Public ReturnValue As String
    Public MyParameters As String = ""

    Public Sub Main()
        Try
            ' MyParameters must be a JSON object with Account, User, Password and Url keys; a
            ' missing key throws, and the Catch below stores that exception in ReturnValue.
            Dim parameterDict = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(MyParameters)

            ' Asegurar que la conexión use TLS 1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ' === Ejemplo 1: Obtener tokens de un usuario (POST)
            Dim requestData1 = New With {
                .api = "tokens/admintokens",
                .account = parameterDict("Account"),
                .language = "C#",
                .message = New With {
                    .OperationType = "GetTokenFromUser", ' Método GetTokenFromUser
                    .Token = "",
                    .DataMessage = New With {
                        .User = parameterDict("User"),
                        .Password = parameterDict("Password"),
                        .UserLanguage = "es"
                    }
                }
            }

            ' The nested anonymous object is serialized to indented JSON and sent as the whole
            ' request body.
            Dim jsonResponse1 = SendPostRequest(CStr(parameterDict("Url")), JsonConvert.SerializeObject(requestData1, Formatting.Indented))

            ' A reply beginning with "Error:" is returned as it is, without being parsed as JSON.
            If jsonResponse1.StartsWith("Error:") Then
                Console.WriteLine(jsonResponse1)
                ReturnValue = jsonResponse1
                Exit Sub
            End If


            Dim jsonDict1 = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(jsonResponse1)


            ReturnValue = jsonDict1("result")

        Catch ex As Exception
            ' Any failure ends here, including HTTP error statuses, which GetResponse raises as
            ' exceptions.
            ReturnValue = ex.ToString
        End Try

    End Sub

    Private Shared Function SendPostRequest(url As String, postData As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        request.Method = "POST"
        Dim byteArray As Byte() = Encoding.UTF8.GetBytes(postData)

        request.ContentType = "application/x-www-form-urlencoded"
        ' The length is taken from the UTF-8 bytes, not the string, so non-ASCII characters such
        ' as accented passwords are counted correctly.
        request.ContentLength = byteArray.Length

        Using dataStream As System.IO.Stream = request.GetRequestStream()
            dataStream.Write(byteArray, 0, byteArray.Length)
        End Using

        Using response As WebResponse = request.GetResponse()
            Using dataStream As System.IO.Stream = response.GetResponseStream()
                Using reader As New System.IO.StreamReader(dataStream)
                    Dim responseFromServer As String = reader.ReadToEnd()
                    Return responseFromServer
                End Using
            End Using
        End Using
    End Function


End Class
