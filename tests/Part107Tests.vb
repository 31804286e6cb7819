''' <summary>107_My: a demo that signs in to the cloud and stores and reads back a session value. From the start it
''' stops at the licence check (no licence exists here); the session values behind it are CloudTests'.</summary>
Public Class Part107Tests
    <Fact>
    Public Sub Main_is_refused_at_the_licence_check_and_stores_nothing()
        Dim salida As New StringWriter, antes = Console.Out
        Console.SetOut(salida)
        Try
            RunScript("107_My")
        Finally
            Console.SetOut(antes)
        End Try
        ' The refusal of the store, then the empty value read back.
        Assert.Contains("-->No tiene permitido el acceso" & Environment.NewLine & Environment.NewLine, salida.ToString)
    End Sub
End Class
