' Main passes ConnectionString to the sql instance's SetConnection.
Imports SQLCloudV24
Public Class MainClass
    ''' <summary>
    ''' Assign this before calling Main, which reads it.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools
    Public Sub Main()
        sql.SetConnection(ConnectionString)
    End Sub
End Class
