''' <summary>SQL Server and SQLite access, and the builder of INSERT and UPDATE that their callers use.</summary>
Public Class DataTests
    <Fact>
    Public Sub Builder_writes_insert_and_update_with_each_kind_of_value_each_a_new_statement()
        Dim b As New SQLiteBuilder
        b.CreateInsert("clientes")
        ' The quote in O'Neil must come out doubled inside the literal.
        b.AddField("nombre", "O'Neil")
        ' The decimal is written with a dot, whatever the culture.
        b.AddField("saldo", 12.5D)
        ' Dates are written as yyyy-MM-dd HH:mm:ss inside quotes, True as 1 and DBNull as NULL.
        b.AddField("alta", New Date(2024, 1, 2, 3, 4, 5))
        b.AddField("activo", True)
        b.AddField("nota", DBNull.Value)
        Assert.Equal("INSERT INTO clientes (nombre, saldo, alta, activo, nota) VALUES ('O''Neil', 12.5, '2024-01-02 03:04:05', 1, NULL)", b.SQL)
        ' Reset clears the insert before the update is built.
        b.Reset()
        b.CreateUpdate("clientes", "cliente = 7")
        b.AddField("saldo", 0)
        Assert.Equal("UPDATE clientes SET saldo = 0 WHERE cliente = 7", b.CreateQuery())
        ' CreateInsert without a Reset starts a new statement and drops the update's fields.
        b.CreateInsert("notas")
        b.AddField("nota", "")
        Assert.Equal("INSERT INTO notas (nota) VALUES ('')", b.SQL)
    End Sub

    <Fact>
    Public Sub SQLServerTools_writes_reads_and_answers_errors()
        Dim sql As New SQLServerTools
        sql.SetConnection(ConnectionString)
        ' The table may not exist yet; the answer is not checked.
        sql.SQLExec("DROP TABLE prueba_sst")
        Assert.Equal("Ok.", sql.SQLExec("CREATE TABLE prueba_sst (id INT IDENTITY(1,1) PRIMARY KEY, nombre NVARCHAR(50), importe DECIMAL(12,2))"))
        sql.Reset()
        sql.CreateInsert("prueba_sst")
        sql.AddField("nombre", "uno")
        sql.AddField("importe", 10.25D)
        Assert.Equal("Ok.", sql.Exec())
        ' After Exec the builder keeps its insert with nombre and importe, and this call replaces
        ' nombre. The second row is therefore dos with 10.25, updated to tres below, which is why
        ' Rows(1) has 10.25.
        sql.AddField("nombre", "dos")
        ' SQLExec_id answers "Ok." followed by the new identity; Substring(3) below strips the
        ' "Ok.".
        Dim id As String = sql.SQLExec_id(sql.SQL)
        Assert.Matches("^Ok\.\d+$", id)
        sql.Reset()
        sql.CreateUpdate("prueba_sst", "id = " & id.Substring(3))
        sql.AddField("nombre", "tres")
        Assert.Equal("Ok.", sql.Exec())
        Dim t = sql.SQLTable("SELECT nombre, importe FROM prueba_sst ORDER BY id")
        Assert.Equal({"uno", "tres"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("nombre"))).ToArray)
        Assert.Equal(10.25D, CDec(t.Rows(1)("importe")))
        Assert.NotEqual("Ok.", sql.SQLExec("INSERT INTO no_existe (a) VALUES (1)"))
    End Sub

    <Fact>
    Public Sub SQLiteTools_writes_reads_and_answers_errors()
        ' A unique file name keeps parallel or repeated runs apart.
        Dim file As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".db")
        Dim sqlite As New SQLiteTools
        sqlite.SetConnection("Data Source=" & file & ";Version=3;")
        Assert.Equal("Ok.", sqlite.Execute("CREATE TABLE act (id INTEGER PRIMARY KEY, name TEXT, autostart TEXT)"))
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "IX_uno")
        sqlite.AddField("autostart", "1")
        Assert.Equal("Ok.", sqlite.Execute(sqlite.SQL))
        Dim t = sqlite.SQLTable("SELECT name, autostart FROM act")
        Assert.Equal("IX_uno", t.Rows(0)("name"))
        ' A query on a missing table answers a message instead of throwing.
        Assert.NotEqual("Ok.", sqlite.SQLExec("SELECT * FROM no_existe"))
        IO.File.Delete(file)
    End Sub
End Class
