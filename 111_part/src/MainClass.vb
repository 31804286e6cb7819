' Rewrites the formatosdelta table's referencias values, changing the
' {app}\sqlcloud\sqlcloudv20.dll path to {app}\sqlcloudv20\sqlcloudv20.dll in each row that
' contains it, and prints each update's result.
Imports System.Data
Imports System.Data.SqlClient
Imports SQLCloudV24
Public Class MainClass
    ''' <summary>
    ''' Main passes this to SetConnection, so assign it before calling Main.
    ''' </summary>
    Public scriptsConnectionString As String = ""
    Public Sub Main()
        Dim cTools As New SQLServerTools
        cTools.SetConnection(scriptsConnectionString)

        Dim t As DataTable
        Dim r As DataRow

        t = cTools.SQLTable("SELECT formato, referencias FROM formatosdelta")

        For Each r In t.Rows
            ' The match is case-sensitive, so paths with different casing stay unchanged.
            If r.Item("referencias").ToString.IndexOf("{app}\sqlcloud\sqlcloudv20.dll") >= 0 Then
                ' Quotes are doubled after the path replacement so that both values fit inside SQL
                ' string literals.
                Console.WriteLine(cTools.SQLExec("UPDATE formatosdelta SET referencias = '" & r.Item("referencias").ToString.Replace("{app}\sqlcloud\sqlcloudv20.dll", "{app}\sqlcloudv20\sqlcloudv20.dll").Replace("'", "''") & "' WHERE formato = '" & r.Item("formato").ToString.Replace("'", "''") & "'"))
            End If
        Next
    End Sub
End Class
