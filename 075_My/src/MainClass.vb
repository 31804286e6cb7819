' Holds settings that a caller assigns before Main runs; Main then passes the connection string,
' application path and Uid to FreeCommerce.Operacion.ConfigTiempo.
Imports System.Data.OleDb
Public Class MainClass
    Public ConnectionString As String = ""
    Public Uid As String = ""
    Public AppPath As String = ""
    Public Estacion As String = ""
    Public Parent As Object


    Sub Main()

        Try
            Console.WriteLine(ConnectionString)
            Dim m As New FreeCommerce.Operacion()
            m.ConfigTiempo(ConnectionString, AppPath, Uid)
        Catch ex As Exception
            ' Failures are only written to the console, and Main still returns normally.
            Console.WriteLine("Error en script: " & ex.ToString())
        End Try


    End Sub


End Class
