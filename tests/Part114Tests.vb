''' <summary>114_My: polls the scale on serial port COM3 ("P") and answers its reading. There is no serial device
''' here, and Mono's SerialPort refuses a pseudo-terminal, so a run ends at Open in the script's own Catch.</summary>
Public Class Part114Tests
    <Fact>
    Public Sub Without_the_port_Main_reports_the_error_and_answers_nothing()
        Dim salida As New StringWriter, antes = Console.Out
        Console.SetOut(salida)
        Try
            Assert.Equal("", RunScript("114_My"))
        Finally
            Console.SetOut(antes)
        End Try
        Assert.Contains("System.IO.IOException", salida.ToString)
    End Sub
End Class
