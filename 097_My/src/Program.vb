' Connects a websocket client to a local server only when the configuration file exists and access
' is authorized, then identifies this machine and reads messages; received data arrives through
' the RecieveData handler.
Imports System.IO
Imports System.Threading

Public Class MainClass

    Public AppPath As String = ""

    Public WithEvents ws As New SQLCloudV24.webSocketsClient
    Public th As Thread
    Public sq As New SQLCloudV24.SQLCloud

    Public Sub Main()
        Try
            startProcess()
        Catch ex As Exception
            Console.WriteLine("Error: " + ex.ToString)
        End Try
    End Sub
    Sub startProcess()
        Dim configFile As String = AppPath + "\configuracion\sqlcloud.xml"
        If Not File.Exists(configFile) Then
            Return
        End If

        If sq.authorizedAccess = False Then
            Return
        End If


        ' Assigning to a WithEvents field moves the Handles wiring to the new instance.
        ws = New SQLCloudV24.webSocketsClient
        ws.connectToServer("http://localhost:8080")
        ws.identification(sq.machineId, sq.machineName)

        ws.getMessage()

    End Sub
    Private Sub webSocketsClient_RecieveData(sData As String) Handles ws.RecieveData

    End Sub


End Class
