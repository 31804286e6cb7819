' Connects a SignalR client to a local ChatHub, prints whatever the server sends as ReceiveLength,
' then asks the server to process a null string.
Imports Microsoft.AspNet.SignalR.Client

Public Class MainClass
    Sub Main()
        Const url As String = "http://localhost:8080/"

        Dim connection As Object = New HubConnection(url)
        Dim proxy As IHubProxy = connection.CreateHubProxy("ChatHub")
        connection.Start().Wait()

        ' Handle incoming event from server
        proxy.[On](Of Object)("ReceiveLength", Sub(x) Console.WriteLine(x))

        Dim s As String = Nothing
        ' Wait blocks until the server finishes handling the call.
        proxy.Invoke("DetermineLength", s).Wait()
    End Sub
End Class
