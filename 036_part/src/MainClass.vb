' Reads device settings from the local cfd_datos table, starts a cloud session with the stored
' credentials, and, if access is authorized, sends the device's current local time and prints the
' reply.
Imports SQLCloudV24
Imports System.Security.Cryptography
Imports System.Net.Security

Public Class MainClass
    Public ConnectionString As String = ""
    Public Sub Main()
        actualizaDispositivo()
    End Sub
    Public Sub actualizaDispositivo()
        Dim SQLPOS As SQLCloud
        Dim sqlLocal As New SQLServerTools()
        sqlLocal.SetConnection(ConnectionString)
        Dim DatosDispositivo = sqlLocal.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' Only the first row is used below; an empty table leaves no credentials or device id, so
        ' the run ends quietly.
        If DatosDispositivo.Rows.Count = 0 Then
            Exit Sub
        End If
        SQLPOS = New SQLCloud
        SQLPOS.StartSQLCloud(DatosDispositivo.Rows(0)("usuarioAzure").ToString.Trim, DatosDispositivo.Rows(0)("passwordazure").ToString)
        If Not SQLPOS.authorizedAccess Then
            Console.WriteLine("No se cuenta con licencia de CydaRo")
            Exit Sub
        End If
        Console.WriteLine(SQLPOS.actualizaHoraDispositivo(SQLPOS, DatosDispositivo.Rows(0)("iddispositivo"), Now.ToString("yyy-MM-dd HH:mm:ss")))
    End Sub
End Class
