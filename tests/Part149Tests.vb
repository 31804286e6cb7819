Imports System.Reflection
Imports System.Threading

''' <summary>149_part: the SignalR client asks the hub (stubs/SignalR on localhost:8080) for the length of its
''' message and prints the length that comes back.</summary>
Public Class Part149Tests
    ' The host runs from out/ (AppPath), where the SignalR client lies; the tests run from their own folder.
    Private Shared Function DesdeAppPath(sender As Object, e As ResolveEventArgs) As Assembly
        Dim f = Path.Combine(AppPath, e.Name.Split(","c)(0) & ".dll")
        Return If(File.Exists(f), Assembly.LoadFrom(f), Nothing)
    End Function

    <Fact>
    Public Sub The_client_invokes_the_hub_and_prints_the_length_it_receives()
        Dim w As New StringWriter, antes = Console.Out
        Console.SetOut(TextWriter.Synchronized(w))
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf DesdeAppPath
        Try
            Assert.Equal("", RunScript("149_part"))
            For i = 1 To 20
                If w.ToString.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries).Contains("0") Then Exit For
                Thread.Sleep(100)
            Next
        Finally
            RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf DesdeAppPath
            Console.SetOut(antes)
        End Try
        Assert.Contains("0", w.ToString.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries))
    End Sub
End Class
