Imports System.Net
Imports System.Reflection
Imports System.Threading

''' <summary>097_My: with the cloud configuration present and the access granted, the machine connects to the notification
''' server, identifies itself and waits for its message. Run from the start it stops at the access check.</summary>
Public Class Part097Tests
    Implements IDisposable

    Private ReadOnly config As String = Path.Combine(AppPath, "configuracion", "sqlcloud.xml")
    Private ReadOnly habia As Boolean = File.Exists(Path.Combine(AppPath, "configuracion", "sqlcloud.xml"))

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not habia Then File.Delete(config)
    End Sub

    ' Sends data to the machine through the notification server's admin address; True once the machine is connected.
    Private Shared Function Envia(machineId As String, data As String) As Boolean
        Dim url = Ajustes("WebSocketsServer").Replace("ws://", "http://").Replace("/ws", "/admin/ws")
        Using c As New WebClient
            Try
                c.UploadString(url, "{""machineId"":""" & machineId & """,""data"":""" & data & """}")
                Return True
            Catch ex As WebException
                Return False
            End Try
        End Using
    End Function

    <Fact>
    Public Sub Behind_the_check_the_machine_identifies_itself_and_gets_the_servers_message()
        Directory.CreateDirectory(Path.GetDirectoryName(config))
        If Not habia Then File.WriteAllText(config, "<sqlcloud/>")
        Dim s As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "097_My.dll")).GetType("MainClass"))
        s.AppPath = AppPath
        ' The script's cloud client as StartSQLCloud leaves it past the check.
        For Each f In {("AccessGranted", CObj(True)), ("m_machineId", "P097-MAQUINA"), ("m_machineName", "CAJA P097")}
            GetType(SQLCloud).GetField(f.Item1, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(s.sq, f.Item2)
        Next
        Dim t As New Thread(Sub() s.Main()) With {.IsBackground = True}
        t.Start()
        Dim enviado As Boolean = False
        For i = 1 To 50
            enviado = Envia("P097-MAQUINA", "hola")
            If enviado Then Exit For
            Thread.Sleep(100)
        Next
        Assert.True(enviado)
        Assert.True(t.Join(5000))
    End Sub
End Class
