Imports System.Net.WebSockets
Imports System.Text
Imports System.Threading

' Client of the notification server: a WebSocket to its address (the setting WebSocketsServer where
' set, else the one given); the machine identifies itself, then receives the server's text messages.
Public Class webSocketsClient
    Public Event RecieveData(sData As String)
    Dim ws As New ClientWebSocket

    Public Sub connectToServer(url As String)
        If My.Settings.WebSocketsServer <> "" Then url = My.Settings.WebSocketsServer
        ws.ConnectAsync(New Uri(url.Replace("http://", "ws://").Replace("https://", "wss://")), CancellationToken.None).Wait()
    End Sub

    Public Sub identification(machineId As String, machineName As String)
        Dim d As New Dictionary(Of String, String) From {{"machineId", machineId}, {"machineName", machineName}}
        Dim b As Byte() = Encoding.UTF8.GetBytes(Newtonsoft.Json.JsonConvert.SerializeObject(d))
        ws.SendAsync(New ArraySegment(Of Byte)(b), WebSocketMessageType.Text, True, CancellationToken.None).Wait()
    End Sub

    ' Waits for the next message and raises RecieveData with it; "" once the server has closed.
    Public Function getMessage() As String
        Dim buffer(4095) As Byte, m As New IO.MemoryStream, r As WebSocketReceiveResult
        Do
            r = ws.ReceiveAsync(New ArraySegment(Of Byte)(buffer), CancellationToken.None).Result
            If r.MessageType = WebSocketMessageType.Close Then Return ""
            m.Write(buffer, 0, r.Count)
        Loop Until r.EndOfMessage
        Dim sData As String = Encoding.UTF8.GetString(m.ToArray)
        RaiseEvent RecieveData(sData)
        Return sData
    End Function
End Class
