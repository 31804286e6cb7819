Imports System.Reflection

''' <summary>143_My: copies the data dictionary (iadb) of SQL Server into a SQLite file, updating the rows it finds.
''' Its server and file are fixed in its public fields: database "my" of a server on port 53100 (the SQL Server
''' stand-in started there too) and C:\SolbeRix2019\configuracion\my_data.db, which run from out/ is a file of out/.</summary>
Public Class Part143Tests
    Implements IDisposable

    ''' <summary>
    ''' Scratch SQLite file for the second test; Dispose deletes it.
    ''' </summary>
    Private ReadOnly Archivo As String = Path.Combine(Path.GetTempPath(), "p143_my_data.db")
    ''' <summary>
    ''' The server and database that the script has fixed in its fields, opened here to seed and
    ''' clean its iadb.
    ''' </summary>
    Private Const Fijo As String = "Data Source=TCP:localhost,53100; Initial Catalog = my; Persist Security Info=True; User ID=sa; Password=YOUR_PASSWORD"
    Private ReadOnly MyData As New SQLiteTools

    Public Sub New()
        ' The connection is set before Dispose is called, because Dispose also clears this file;
        ' the path is built under AppPath.
        MyData.SetConnection("Data Source=" & Path.Combine(AppPath, "C:", "SolbeRix2019", "configuracion", "my_data.db") & ";Version=3;")
        Dispose()
    End Sub

    Private Sub EnMy(sql As String)
        ' A short-lived connection is opened for each statement.
        Using cn As New SqlConnection(Fijo), cmd As New SqlCommand(sql, cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Test rows are cleared from every place the tests write: the pos dictionary, the scratch
        ' file, the fixed server and the fixed SQLite file.
        Db("DELETE FROM iadb WHERE table_name LIKE 'P143%'")
        File.Delete(Archivo)
        EnMy("DELETE FROM iadb WHERE table_name LIKE 'P143%'")
        MyData.SQLExec("DELETE FROM iadb WHERE table_name LIKE 'P143%'")
    End Sub

    <Fact>
    Public Sub Run_from_the_start_it_copies_its_fixed_server_into_its_fixed_file()
        EnMy("INSERT INTO iadb (table_name, field_name, field_type, description) VALUES ('P143F', 'x', 'int', 'fijo')")
        Dim w As New StringWriter, antes = Console.Out, carpeta = Environment.CurrentDirectory
        ' Console output is captured so the script's final message can be checked, and the current
        ' directory moves to AppPath for the run. Finally restores both even if the script throws.
        Console.SetOut(w)
        Environment.CurrentDirectory = AppPath
        Try
            Assert.Equal("", RunScript("143_My"))
        Finally
            Console.SetOut(antes)
            Environment.CurrentDirectory = carpeta
        End Try
        Assert.Contains("Proceso terminado", w.ToString)
        ' The row seeded only on the fixed server must arrive in the fixed file with its type and
        ' description.
        Assert.Equal("int|fijo", String.Join("|", MyData.SQLTable("SELECT field_type, description FROM iadb WHERE table_name = 'P143F'").Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub Each_dictionary_row_is_inserted_or_updated_by_table_and_field()
        Db("INSERT INTO iadb (table_name, field_name, field_type, description) VALUES ('P143T', 'a', 'int', 'nuevo a'), ('P143T', 'b', 'text', 'nuevo b')")
        Dim lite As New SQLiteTools
        lite.SetConnection("Data Source=" & Archivo & ";Version=3;New=True;")
        ' The table is created beforehand with an old row for field a, so the run must update a
        ' and insert b.
        Assert.Equal("Ok.", lite.SQLExec("CREATE TABLE iadb (table_name TEXT, field_name TEXT, field_type TEXT, user_readable TEXT, is_identity INT, is_autoincrement INT, defaultvalue TEXT, optional INT, usedefault INT, description TEXT, validationcode TEXT)"))
        lite.SQLExec("INSERT INTO iadb (table_name, field_name, description) VALUES ('P143T', 'a', 'viejo a')")

        Dim m As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "143_My.dll")).GetType("MainClass"))
        ' Late-bound fields replace the fixed server and file before startProcess runs.
        m.MyConnectionString = ConnectionString
        m.sqliteConnection = "Data Source=" & Archivo & ";Version=3;New=True;"
        m.startProcess()

        Dim t = lite.SQLTable("SELECT field_name, field_type, description FROM iadb WHERE table_name = 'P143T' ORDER BY field_name")
        ' a now carries the server's type and description and b is new; one row per field shows
        ' that a was updated, not duplicated.
        Assert.Equal({"a|int|nuevo a", "b|text|nuevo b"}, t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray)
    End Sub
End Class
