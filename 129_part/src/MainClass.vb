' Reads account settings from the first row of cfd_datos, opens the cloud session with them, loads
' the configured device record and saves the current time as its last connection. Each early exit
' and any exception is logged to a daily file and the console.
Imports SQLCloudV24
Imports System.IO

Public Class MainClass

    Public sq As New SQLCloudV24.SQLCloud
    Public ConnectionString As String
    Public sql As New SQLCloudV24.SQLServerTools
    Public AppPath As String = ""
    Sub Main()
        Try
            startProcess()
        Catch ex As Exception
            logErrorFile(ex.ToString)
        End Try
    End Sub
    Sub startProcess()
        logErrorFile("Reportando actividad...")
        sql.SetConnection(ConnectionString)
        Dim dt As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

        ' Only the first row is used, and an empty table stops the run before any cloud call.
        If dt.Rows.Count = 0 Then
            logErrorFile("No se han capturado los datos de la cuenta de la nube")
            Exit Sub
        End If
        sq.StartSQLCloud(dt.Rows(0)("usuarioAzure"), dt.Rows(0)("passwordazure"))
        If Not String.IsNullOrEmpty(sq.errorMensaje) Then
            logErrorFile("Error en servicio: " & sq.errorMensaje)
            Exit Sub
        End If

        If sq.authorizedAccess = False Then
            logErrorFile("Error no se autorizo el acceso a la cuenta")
            Exit Sub
        End If

        Dim d As New SQLCloudV24.dispositivo(sq, dt.Rows(0)("iddispositivo").ToString.Trim)
        d.obtenerdispositivo()
        ' Any message other than exactly "Ok." stops the run, so the timestamp is not saved.
        If d.mensaje <> "Ok." Then
            logErrorFile(d.mensaje)
            Exit Sub
        End If

        d.ultimaconexion = Now.ToString("yyyy-MM-dd HH:mm:ss")
        d.insertOrUpdate()
    End Sub
    Public Sub logErrorFile(sData As String)
        sData = sData + vbCrLf

        ' One file per day, named with today's yyyyMMdd stamp under AppPath\Temp.
        Dim logFilePath As Object = String.Format("{0}\Temp\REPORTAACTIVIDADPOS{1:yyyyMMdd}.txt", Me.AppPath, Now)

        Try
            File.AppendAllText(logFilePath, Now.ToString() + " --- " + sData)
        Catch

        End Try

        Console.Write(Now.ToString() + " --- " + sData)
    End Sub


End Class
