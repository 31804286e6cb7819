' Polls a serial device on COM3 by sending "P" and hands back the first non-empty text received
' through ReturnValue and the console. Errors are printed instead of thrown, and Finally closes
' the port if still open.
Imports System
Imports System.IO.Ports
Imports System.Threading
Public Class MainClass
Public MyParameters as string =""
Public ReturnValue as string=""


    Public Sub Main()
        Dim SerialPort1 As New System.IO.Ports.SerialPort
    Dim gsReceived As String = ""
    Dim lsBuf As String =""
        Try
            gsReceived = MyParameters
            SerialPort1.BaudRate = 9600
            SerialPort1.DataBits = 8
            SerialPort1.Parity = Parity.None
            SerialPort1.StopBits = StopBits.One
            SerialPort1.PortName = "COM3"
            SerialPort1.Open()

            Dim k As Integer = 0
            ' Each pass reads before sleeping, so a reply usually shows up on the next pass; with
            ' no reply it gives up after 100 passes, about 4 seconds, leaving ReturnValue empty.
            For k = 1 To 100
                SerialPort1.WriteLine("P")
                lsBuf = SerialPort1.ReadExisting
                Thread.Sleep("40")
                If lsBuf <> "" Then
                    Exit For
                End If
            Next
            ReturnValue=lsBuf
           Console.WriteLine(lsBuf)
            SerialPort1.Close()
        Catch ex As Exception
           Console.WriteLine(ex.ToString())
        Finally
            If SerialPort1.IsOpen Then
                SerialPort1.Close()
            End If
        End Try

    End Sub
End Class
