Imports System.Reflection

''' <summary>143_My: copies the data dictionary (iadb) of SQL Server into a SQLite file, updating the rows it finds.
''' Its server and file are fixed in its public fields (a server on port 53100, a C:\ path): run from the start
''' here it stops at that server; the copy is tested with the fields pointed at this machine.</summary>
Public Class Part143Tests
    Implements IDisposable

    Private ReadOnly Archivo As String = Path.Combine(Path.GetTempPath(), "p143_my_data.db")

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM iadb WHERE table_name LIKE 'P143%'")
        File.Delete(Archivo)
    End Sub

    <Fact>
    Public Sub Run_from_the_start_it_stops_at_its_fixed_server_and_copies_nothing()
        Dim w As New StringWriter, antes = Console.Out
        Console.SetOut(w)
        Try
            Assert.Equal("", RunScript("143_My"))
        Finally
            Console.SetOut(antes)
        End Try
        Assert.Contains("SqlException", w.ToString)
        Assert.DoesNotContain("Proceso terminado", w.ToString)
    End Sub

    <Fact>
    Public Sub Each_dictionary_row_is_inserted_or_updated_by_table_and_field()
        Db("INSERT INTO iadb (table_name, field_name, field_type, description) VALUES ('P143T', 'a', 'int', 'nuevo a'), ('P143T', 'b', 'text', 'nuevo b')")
        Dim lite As New SQLiteTools
        lite.SetConnection("Data Source=" & Archivo & ";Version=3;New=True;")
        Assert.Equal("Ok.", lite.SQLExec("CREATE TABLE iadb (table_name TEXT, field_name TEXT, field_type TEXT, user_readable TEXT, is_identity INT, is_autoincrement INT, defaultvalue TEXT, optional INT, usedefault INT, description TEXT, validationcode TEXT)"))
        lite.SQLExec("INSERT INTO iadb (table_name, field_name, description) VALUES ('P143T', 'a', 'viejo a')")

        Dim m As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "143_My.dll")).GetType("MainClass"))
        m.MyConnectionString = ConnectionString
        m.sqliteConnection = "Data Source=" & Archivo & ";Version=3;New=True;"
        m.startProcess()

        Dim t = lite.SQLTable("SELECT field_name, field_type, description FROM iadb WHERE table_name = 'P143T' ORDER BY field_name")
        Assert.Equal({"a|int|nuevo a", "b|text|nuevo b"}, t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray)
    End Sub
End Class
