''' <summary>153_part: the transfers report designer. Run from the start it signs in to the cloud with blank
''' credentials and stops at that check with its message; the report is built only behind it.</summary>
Public Class Part153Tests
    <Fact>
    Public Sub Main_stops_at_the_cloud_sign_in()
        Dim w As New StringWriter, antes = Console.Out
        Console.SetOut(w)
        Try
            Assert.Equal("", RunScript("153_part"))
        Finally
            Console.SetOut(antes)
        End Try
        Assert.Contains("Error en servicio: Error:", w.ToString)
        Assert.DoesNotContain("Actualizando", w.ToString)
    End Sub
End Class
