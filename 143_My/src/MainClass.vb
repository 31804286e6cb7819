' Copies every row of the iadb table from SQL Server into the iadb table of a local SQLite file,
' matching rows by the table_name and field_name pair. Main runs startProcess and prints any
' exception. For each source row, a SQLite lookup decides between an insert and an update, and the
' same columns are then written either way. The first failed write stops the run.
Imports SQLCloudV24.SQLiteTools
Imports SQLCloudV24.SQLServerTools
Imports System.Data.OleDb
Public Class MainClass
    Public MyConnectionString As String = "Data Source=TCP:localhost,53100; Initial Catalog = my; Persist Security Info=True; User ID=sa; Password=YOUR_PASSWORD"

    Public sqliteConnection As String = "Data Source=C:\SolbeRix2019\configuracion\my_data.db;Version=3;New=True;"
    Public sqlite As New SQLCloudV24.SQLiteTools
    Public sql As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' Count of source rows reached so far; it is reset at the start of each run and used only for
    ''' progress output.
    ''' </summary>
    Public n As Long = 0
    Public Sub Main()
        Try
            startProcess()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try

    End Sub
    Public Sub startProcess()

        ' Both connections must be set before the first query below runs.
        sqlite.SetConnection(sqliteConnection)
        sql.SetConnection(MyConnectionString)

        ' The whole source table is loaded into memory before any SQLite writes start.
        Dim mydata_iadb As DataTable = sql.SQLTable("SELECT * FROM iadb")
        n = 0
        For Each dt As DataRow In mydata_iadb.Rows
            n = n + 1

            'Verificar si existe un registro en SQLITE
            Dim dtchek As DataTable = sqlite.SQLTable("SELECT * FROM iadb WHERE table_name = '" & dt("table_name").ToString().Replace("'", "''") & "' AND field_name = '" & dt("field_name").ToString().Replace("'", "''") & "'")
            sqlite.Reset()
            ' With no match, a new row is inserted; otherwise the row with the same table_name and
            ' field_name is updated. Single quotes are doubled so that a name such as O'Brien
            ' stays a literal.
            If dtchek.Rows.Count = 0 Then
                sqlite.CreateInsert("iadb")
            Else
                sqlite.CreateUpdate("iadb", "table_name = '" & dt("table_name").ToString().Replace("'", "''") & "' AND field_name = '" & dt("field_name").ToString().Replace("'", "''") & "'")
            End If
            sqlite.AddField("table_name", dt("table_name"))
            sqlite.AddField("field_name", dt("field_name"))
            sqlite.AddField("field_type", dt("field_type"))
            sqlite.AddField("user_readable", dt("user_readable"))
            sqlite.AddField("is_identity", dt("is_identity"))
            sqlite.AddField("is_autoincrement", dt("is_autoincrement"))
            sqlite.AddField("defaultvalue", dt("defaultvalue"))
            sqlite.AddField("optional", dt("optional"))
            sqlite.AddField("usedefault", dt("usedefault"))
            sqlite.AddField("description", dt("description"))
            sqlite.AddField("validationcode", dt("validationcode"))

            ' A result of "Ok." means success; any other text is printed and the loop exits, so
            ' rows already written stay written and the rest are skipped.
            Dim res As String = sqlite.Exec
            If res <> "Ok." Then
                Console.WriteLine("Error: " & res)
                Exit Sub
            End If
            Console.WriteLine("Procesando: " & n)


        Next

        ' This is reached only when every row was written.
        Console.WriteLine("Proceso terminado")


    End Sub


End Class
