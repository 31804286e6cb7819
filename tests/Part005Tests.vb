''' <summary>005_part: builds the upgrade package, a SQLite file whose table act holds SQL Server batches, scripts
''' copied from formatosdelta and forms copied from formasdelta.</summary>
Public Class Part005Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' @p0 is the script code copied into formatosdelta.codigo. It is two lines joined by a
        ' line feed, and insertProcess must carry it over unchanged.
        Db("INSERT INTO formatosdelta (formato, codigo, referencias, csharp, usufecha, usuhora, descrip) VALUES ('P005PROC', @p0, '{app}\SQLCloudV24.dll', '0', '2000-01-01', '00:00:00', 'Proceso de prueba');" &
           "INSERT INTO formasdelta (forma, descrip, codigo, frm) VALUES ('P005FORMA', 'Forma de prueba', 'Sub Main()', '<frm/>')", "Public Class MainClass" & vbLf & "End Class")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM formatosdelta WHERE formato = 'P005PROC'; DELETE FROM formasdelta WHERE forma = 'P005FORMA'")
    End Sub

    Private Shared Function Act(upg As String, Optional donde As String = "") As DataTable
        ' The rows are read straight from the package's SQLite file, ordered by ID so they come in
        ' the order they were written.
        Return New SQLiteTools().SQLTable("SELECT name, description, code, frm, referen, type, autostart FROM act " & donde & " ORDER BY ID", "Data Source=" & upg & ";Version=3;")
    End Function

    ' The script's MainClass writing to its own package file, as Main sets it up.
    Private Shared Function Script(upg As String) As Object
        ' The old package is deleted so creaTabla starts an empty act table. The insert methods
        ' below need it to exist.
        File.Delete(upg)
        Dim m As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "005_part.dll")).GetType("MainClass"))
        m.ConnectionString = ConnectionString
        ' Both connection strings point at the test database, where the formatosdelta and
        ' formasdelta rows were seeded.
        m.scriptsConnectionString = ConnectionString
        m.sqlite.SetConnection("Data Source=" & upg & ";Version=3;BinaryGUID=False;")
        m.creaTabla()
        Return m
    End Function

    <Fact>
    Public Sub Main_replaces_the_package_with_the_upgrade_batches_the_usuario_columns_the_listed_scripts_and_AUTOFACTURA()
        Dim upg = Path.Combine(AppPath, "SourceScript", "upgradeto2012.upg")
        ' This leaves a package holding P005PROC. Its absence after Main shows the package file is
        ' replaced, not added to.
        Script(upg).insertProcess("P005PROC", 0) ' the package of a run before, which Main replaces
        ' AUTOFACTURA is inserted only if missing and deleted only if it was inserted here, so a
        ' row already in the database survives.
        Dim agregada = Db("SELECT forma FROM formasdelta WHERE forma = 'AUTOFACTURA'").Rows.Count = 0
        If agregada Then Db("INSERT INTO formasdelta (forma, descrip, codigo, frm) VALUES ('AUTOFACTURA', 'Autofactura', 'Sub Main()', '<frm/>')")
        Try
            Assert.DoesNotContain("Error", RunScript("005_part"))
        Finally
            If agregada Then Db("DELETE FROM formasdelta WHERE forma = 'AUTOFACTURA'")
        End Try
        Dim filas = Act(upg).Rows.Cast(Of DataRow).ToList
        ' Exactly 31 rows come before the first row named usuarios...: the upgrade batches that
        ' precede the usuario column changes.
        Assert.Equal(31, filas.TakeWhile(Function(r) Not CStr(r("name")).StartsWith("usuarios")).Count)
        Assert.Equal("mensajesdelanube", filas(0)("name"))
        Assert.Contains(filas, Function(r) r("name") = "usuariosventas" AndAlso r("code") = "ALTER TABLE ventas ALTER COLUMN usuario nvarchar(50)" AndAlso r("type") = "SQLServer")
        ' Each of these five scripts must be in the package as a proceso whose code equals
        ' formatosdelta.codigo.
        For Each g In Db("SELECT formato, codigo FROM formatosdelta WHERE formato IN ('BUSQUEDA', 'MENSAJE', 'PREGUNTA', 'DERECHOSDEBARRA', 'ROLSEMANAL')").Rows.Cast(Of DataRow)
            Assert.Contains(filas, Function(r) r("name") = g("formato") AndAlso r("type") = "proceso" AndAlso r("code") = g("codigo"))
        Next
        Assert.DoesNotContain(filas, Function(r) r("name") = "P005PROC")
        ' The form goes in last, with type forma and autostart 0.
        Assert.Equal({"AUTOFACTURA", "forma", "0"}, {filas.Last()("name"), filas.Last()("type"), filas.Last()("autostart")})
    End Sub

    <Fact>
    Public Sub The_continuationstring_step_creates_its_table_on_SQL_Server()
        Dim upg = Path.Combine(Path.GetTempPath, "p005sql.upg")
        Script(upg).insertSQLInstructions()
        Try
            ' The batch stored in act is run as it stands on SQL Server. A table that exists and
            ' is empty counts zero.
            Db(CStr(Act(upg, "WHERE name = 'continuationstring'").Rows(0)("code")))
            Assert.Equal(0, Db("SELECT COUNT(*) FROM continuationstring").Rows(0)(0))
        Finally
            ' The drop is guarded by OBJECT_ID, so cleanup works whether or not the batch created
            ' the table.
            Db("IF OBJECT_ID('continuationstring') IS NOT NULL DROP TABLE continuationstring")
        End Try
    End Sub

    <Fact>
    Public Sub insertProcess_copies_the_script_and_skips_a_name_formatosdelta_lacks()
        Dim upg = Path.Combine(Path.GetTempPath, "p005proc.upg")
        Dim m = Script(upg)
        ' The autostart argument 1 comes back as "1" in act.
        m.insertProcess("P005PROC", 1)
        ' A name formatosdelta lacks adds no row, so the Single below proves both calls' effects.
        m.insertProcess("P005NOEXISTE", 0)
        Dim r = Act(upg).Rows.Cast(Of DataRow).Single()
        Assert.Equal({"P005PROC", "Proceso de prueba", "Public Class MainClass" & vbLf & "End Class", "{app}\SQLCloudV24.dll", "proceso", "1"}, {r("name"), r("description"), r("code"), r("referen"), r("type"), r("autostart")})
        ' A process gets no frm (DBNull), while a form gets an empty referen instead.
        Assert.True(IsDBNull(r("frm")))
    End Sub

    <Fact>
    Public Sub insertForm_copies_the_form_with_its_frm_and_skips_a_name_formasdelta_lacks()
        Dim upg = Path.Combine(Path.GetTempPath, "p005forma.upg")
        Dim m = Script(upg)
        m.insertForm("P005FORMA", 0)
        m.insertForm("P005NOEXISTE", 0)
        Dim r = Act(upg).Rows.Cast(Of DataRow).Single()
        Assert.Equal({"P005FORMA", "Forma de prueba", "Sub Main()", "<frm/>", "", "forma", "0"}, {r("name"), r("description"), r("code"), r("frm"), r("referen"), r("type"), r("autostart")})
    End Sub
End Class
