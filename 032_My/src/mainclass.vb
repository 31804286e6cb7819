' Loads a fixed report file into the SQLCloudV24 report designer and prints the designer's result
' to the console.
Imports SQLCloudV24
Public Class MainClass
    Public ConnectionString As String
    Public ReturnValue As String = ""
    Public AppPath As String = ""
    Sub Main()
        Console.WriteLine("Abriendo el editor MRT")

        Try
            ' Typed As Object, so LoadReport and DesignReport bind late at run time.
            Dim reporte As Object = New SQLCloudV24.ReportesCLOUD
            Dim stls As New SQLCloudV24.SQLServerTools
            stls.SetConnection(ConnectionString)
            ' AppPath must be set before Main runs; left empty, the path becomes
            ' "\mrt\Ticket2.mrt".
            reporte.LoadReport(AppPath & "\mrt\Ticket2.mrt")
            Console.WriteLine("Respuesta: " & reporte.DesignReport)
            Console.WriteLine("Respuesta:**** ")
        Catch ex As Exception
            Console.WriteLine("Error al generar el Codigo: " & ex.ToString)
        End Try
    End Sub
End Class
