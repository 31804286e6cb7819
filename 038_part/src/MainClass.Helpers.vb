Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports SQLCloudV24
Partial Public Class MainClass
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Blocks until the program exits. Only standard output is captured; standard error is not
    ''' redirected.
    ''' </summary>
    Function ExecuteAndCaptureOutput(ByVal programPath As String, ByVal args As String) As String

        Dim result As String = String.Empty

        ' Configura la información del proceso que vamos a iniciar.
        Dim startInfo As New ProcessStartInfo()
        startInfo.FileName = programPath
        startInfo.Arguments = args
        startInfo.UseShellExecute = False ' Necesario para redirigir el output.
        startInfo.RedirectStandardOutput = True ' Redirige la salida a StandardOutput.
        startInfo.CreateNoWindow = True ' No crea una ventana para el proceso.

        ' Inicia el proceso.
        Using process As New Process()
            process.StartInfo = startInfo
            ' Output is read to the end before WaitForExit, so a child that fills the pipe buffer
            ' cannot stall waiting on us.
            process.Start()

            ' Lee la salida del proceso.
            result = process.StandardOutput.ReadToEnd()

            ' Espera hasta que el proceso haya terminado.
            process.WaitForExit()
        End Using

        Return result
    End Function
    ''' <summary>
    ''' Blocks the calling thread until the program exits.
    ''' </summary>
    Sub ExecuteExternalProgram(ByVal programPath As String, ByVal args As String)
        ' Configura la información del proceso que vamos a iniciar.
        Dim startInfo As New ProcessStartInfo()
        startInfo.FileName = programPath
        startInfo.Arguments = args
        startInfo.UseShellExecute = False ' No usar el shell del sistema operativo.
        startInfo.RedirectStandardOutput = False ' No redirigir la salida.
        startInfo.CreateNoWindow = False ' Crear una ventana para el proceso.

        ' Inicia el proceso.
        Using proceso As New Process()
            proceso.StartInfo = startInfo
            proceso.Start()

            ' Espera hasta que el proceso haya terminado.
            proceso.WaitForExit()
        End Using

    End Sub
    ''' <summary>
    ''' A Nothing value throws inside ToString and comes back as "".
    ''' </summary>
    Function cNull(ByVal dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' The ticket's layout, handed to ReportesCLOUD.LoadReportByString: the program's ticket design
    ''' mrt\Ticket2.mrt, whose data sources and variables are the ones GeneraTicket fills.
    ''' </summary>
    Function reportDesign() As String
        Return IO.File.ReadAllText(AppPath & "\mrt\Ticket2.mrt")
    End Function
    Sub LogErrorFile(ByVal sData As String)
        Dim fLogName As String

        sData &= vbCrLf

        ' One log file per day, for example "{AppPath}\Temp\log ticketNTS" plus the date as
        ' yyyyMMdd.
        fLogName = String.Format("{0}\Temp\log ticketNTS{1:yyyyMMdd}.txt",
                                 AppPath, Now)

        ' Write failures are swallowed, but the console still gets the text, without the
        ' timestamp.
        Try
            IO.File.AppendAllText(fLogName, Now.ToString & " --- " & sData)
        Catch ex As Exception
        End Try
        Console.Write(sData)
    End Sub
    Function ValorPago(Modo As String, rstVenta As DataRow) As Decimal
        Try
            Dim rt As Decimal = 0
            For f = 1 To 3
                ' Only the column value is upper-cased, so Modo must already be upper case. With
                ' Modo "EFECTIVO", a concepto1 of "efectivo" with pago1 100 and a concepto3 of
                ' "EFECTIVO" with pago3 50 give 150.
                If UCase(cNull(rstVenta("concepto" & f))) = Modo Then
                    rt += gf.Val2(rstVenta("pago" & f))
                End If
            Next
            Return rt
        Catch ex As Exception
            ' A missing column or a bad value makes the whole total 0.
            Return 0
        End Try
    End Function

    Function EjecutaNetScript(ByVal Procedimiento As String, Referencias As String, Uid As String, Estacion As String, CompileOnMemory As Boolean, MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim rs As DataTable
            Dim stools As New SQLCloudV24.SQLCloudTools
            ' Single quotes are doubled to stay inside the SQL literal.
            rs = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

            If rs Is Nothing OrElse rs.Rows.Count = 0 Then
                Return ""
            End If
            ' Stored references are appended after the caller's, joined with ";", with {app}
            ' replaced by AppPath.
            If Referencias <> "" Then
                Referencias &= ";" & Replace(rs.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(rs.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If
            Console.WriteLine(stools.RunAssembly(rs.Rows(0).Item("codigo").ToString, Procedimiento, CDate(rs.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return stools.getReturnValue
        Catch ex As Exception
            ' Failures return text starting "Error: " instead of throwing.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

End Class
