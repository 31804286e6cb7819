Imports System.Data.Common

''' <summary>
''' The program's access to SQLite files (configuracion\config.db, .upg packages), with the same
''' builder and answers as SQLServerTools. The provider is Mono.Data.Sqlite, which runs on the
''' system's libsqlite3.
''' </summary>
Public Class SQLiteTools
    Inherits SQLiteBuilder

    Private Shared ReadOnly Factory As DbProviderFactory = CType(Type.GetType("Mono.Data.Sqlite.SqliteFactory, Mono.Data.Sqlite, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756", True).GetField("Instance").GetValue(Nothing), DbProviderFactory)
    Private m_connection As String = ""

    Public Sub SetConnection(Connection As String)
        m_connection = Connection
    End Sub

    Public Function SQLTable(SQL As String, Optional Connection As String = "") As DataTable
        Dim tabla As New DataTable
        Using cn As DbConnection = Open(If(String.IsNullOrEmpty(Connection), m_connection, Connection))
            Using da As DbDataAdapter = Factory.CreateDataAdapter()
                da.SelectCommand = cn.CreateCommand()
                da.SelectCommand.CommandText = SQL
                da.Fill(tabla)
            End Using
        End Using
        Return tabla
    End Function

    Public Function SQLExec(SQL As String) As String
        Try
            Using cn As DbConnection = Open(m_connection)
                Using cmd As DbCommand = cn.CreateCommand()
                    cmd.CommandText = SQL
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return "Ok."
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

    Private Shared Function Open(Connection As String) As DbConnection
        Dim cn As DbConnection = Factory.CreateConnection()
        ' The program writes its paths with backslashes; the native library takes them as they are.
        cn.ConnectionString = If(IO.Path.DirectorySeparatorChar = "/"c, Connection.Replace("\", "/"), Connection)
        cn.Open()
        Return cn
    End Function
End Class
