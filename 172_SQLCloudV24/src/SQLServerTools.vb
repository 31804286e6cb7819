Imports System.Data.SqlClient

''' <summary>
''' The program's access to SQL Server: reads tables, runs statements and, through the builder it
''' inherits, the INSERT and UPDATE that its callers compose. Statements answer "Ok." on success and
''' the error's message otherwise.
''' </summary>
Public Class SQLServerTools
    Inherits SQLiteBuilder

    Public Property ConnectionString As String = ""

    Public Sub SetConnection(Connection As String)
        ConnectionString = Connection
    End Sub

    Public Function SQLNetConnection(Connection As String) As String
        Return New SQLCloudTools().SQLNetConnection(Connection)
    End Function

    Public Function SQLTable(SQL As String, Optional Connection As String = "") As DataTable
        Dim tabla As New DataTable
        Using cn As New SqlConnection(If(String.IsNullOrEmpty(Connection), ConnectionString, Connection))
            Using da As New SqlDataAdapter(SQL, cn)
                da.SelectCommand.CommandTimeout = 0
                da.Fill(tabla)
            End Using
        End Using
        Return tabla
    End Function

    Public Function SQLExec(SQL As String) As String
        Try
            Run(SQL, False)
            Return "Ok."
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>Runs an INSERT and answers "Ok." followed by the identity it created.</summary>
    Public Function SQLExec_id(SQL As String) As String
        Try
            Return "Ok." & Convert.ToInt64(Run(SQL & "; SELECT SCOPE_IDENTITY()", True)).ToString
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function Execute(SQL As String) As String
        Return SQLExec(SQL)
    End Function

    Public Function Exec() As String
        Return SQLExec(CreateQuery())
    End Function

    Private Function Run(SQL As String, Scalar As Boolean) As Object
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(SQL, cn)
                cmd.CommandTimeout = 0
                If Scalar Then Return cmd.ExecuteScalar()
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function
End Class
