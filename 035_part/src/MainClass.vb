' Copies each row of the remote formasdelta table into the local formasdelta table, matching rows
' on the forma column. Main must run after ConnectionString is set, since sql connects with it,
' while sql_remote is only read from. For each remote row, Main checks the local table, resets
' sql, then builds an insert or an update. It adds seven fields, executes the statement and prints
' the result.
Imports SQLCloudV24
Imports System
Imports System.Data
Imports System.Data.OleDb

Public Class MainClass
    ''' <summary>
    ''' Must be assigned before Main is called, because Main passes it straight to
    ''' sql.SetConnection.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLCloudV24.SQLServerTools
    Public sql_remote As New SQLCloudV24.SQLServerTools
    Public Sub Main()
        Try
            sql.SetConnection(ConnectionString)
            ' This is only the fallback source, since a non-empty RemoteScriptsConnectionString
            ' replaces it.
            sql_remote.SetConnection("Data Source=TCP:192.168.100.6,53100;Initial catalog=scriptsfenribex;User Id=sa;Password=<password>;Persist Security Info=True;")
            ' The setting RemoteScriptsConnectionString of the program's .config points at another central server.
            If Not String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings("RemoteScriptsConnectionString")) Then sql_remote.SetConnection(System.Configuration.ConfigurationManager.AppSettings("RemoteScriptsConnectionString"))
            Dim tabla = sql_remote.SQLTable("SELECT * FROM formasdelta")
            For Each row As DataRow In tabla.Rows
                ' Single quotes are doubled so the value can sit inside the quoted SQL literals
                ' below, so O'Neil becomes O''Neil.
                Dim forma As String = row("forma").ToString().Replace("'", "''")
                Dim rfrm = sql.SQLTable("SELECT forma FROM formasdelta WHERE forma = '" & forma & "'")
                ' Reset comes after the lookup query and before a new insert or update is started
                ' for this row.
                sql.Reset()
                If rfrm.Rows.Count = 0 Then
                    sql.CreateInsert("formasdelta")
                Else
                    sql.CreateUpdate("formasdelta", "forma = '" & forma & "'")
                End If
                sql.AddField("forma", row("forma"))
                sql.AddField("descrip", row("descrip"))
                sql.AddField("frm", row("frm"))
                sql.AddField("proyecto", row("proyecto"))
                sql.AddField("usuario", row("usuario"))
                sql.AddField("usufecha", row("usufecha"))
                sql.AddField("codigo", row("codigo"))
                Dim resultado As String = sql.Exec()
                ' Any result text other than "Ok." is reported as an error, and the loop goes on
                ' with the next row.
                If resultado <> "Ok." Then
                    Console.WriteLine("Error en forma: " & row("forma") & " " & resultado)
                Else
                    Console.WriteLine("Forma Actualizada: " & row("forma") & " " & row("descrip"))
                End If
            Next
        Catch ex As Exception
            ' An exception anywhere, including a failed connection or query, ends the remaining
            ' loop.
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
