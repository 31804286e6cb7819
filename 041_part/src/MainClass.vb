''' <summary>
''' Callers assign the connection strings and AppPath before calling Main, which forwards them to
''' tools.RunFromDatabase along with "LOGIN".
''' </summary>
Public Class MainClass
    Public ConnectionString As String = String.Empty
    Public scriptsConnectionString As String = String.Empty
    Public AppPath As String = String.Empty
    Public ReturnValue As String = String.Empty
    Public tools As New SQLCloudV24.SQLCloudTools

    Public Sub Main()

        ' Fields that callers leave unassigned are passed as empty strings, and each call
        ' overwrites ReturnValue.
        ReturnValue = tools.RunFromDatabase("LOGIN", ConnectionString, "", "", "", AppPath, Nothing, scriptsConnectionString)

    End Sub
End Class
