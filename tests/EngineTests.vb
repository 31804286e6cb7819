''' <summary>The script engine: scripts run by name from formatosdelta, or compiled from their code.</summary>
Public Class EngineTests
    ''' <summary>
    ''' Main joins every field the engine sets; the type name of gf shows which object arrives as
    ''' the shared functions, and the last part is True when a connection string was passed.
    ''' </summary>
    Private Const Fields As String = "Public Class MainClass" & vbLf &
        "    Public ConnectionString, Uid, Estacion, MyParameters, ReturnValue As String" & vbLf &
        "    Public gf As Object" & vbLf &
        "    Public Sub Main()" & vbLf &
        "        ReturnValue = Uid & ""|"" & Estacion & ""|"" & MyParameters & ""|"" & gf.GetType.Name & ""|"" & (ConnectionString <> """")" & vbLf &
        "    End Sub" & vbLf &
        "End Class"

    <Fact>
    Public Sub RunFromDatabase_001_gives_every_sale_a_new_guid()
        ' Two sales with empty guids for 001_My to fill.
        Db("DELETE FROM ventas WHERE venta IN (9001, 9002); INSERT INTO ventas (venta, guid) VALUES (9001, ''); INSERT INTO ventas (venta, guid) VALUES (9002, '')")
        Assert.Equal("", RunScript("001_My"))
        Dim guids = Db("SELECT guid FROM ventas WHERE venta IN (9001, 9002)").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("guid"))).ToList
        Assert.Equal(2, guids.Count)
        ' Guid.Parse throws on anything that is not a guid, which fails the test.
        Assert.All(guids, Sub(g) Guid.Parse(g))
        Assert.NotEqual(guids(0), guids(1))
    End Sub

    <Fact>
    Public Sub RunFromDatabase_compiles_a_script_without_dll_and_sets_its_fields()
        ' With no dll on disk, the engine has to compile the script from formatosdelta.
        File.Delete(Path.Combine(AppPath, "SourceScript", "T_CAMPOS.dll"))
        Db("DELETE FROM formatosdelta WHERE formato = 'T_CAMPOS'; INSERT INTO formatosdelta (formato, codigo, referencias, csharp, usufecha, usuhora) VALUES ('T_CAMPOS', @p0, '', '0', @p1, '00:00:00')", Fields, Date.Today)
        ' Uid, Estacion and MyParameters arrive as SUP, CAJA1 and ?a=1 from RunScript.
        Assert.Equal("SUP|CAJA1|?a=1|GlobalFunctions|True", RunScript("T_CAMPOS", "?a=1"))
        ' The compiled dll may be saved under a lower-cased name, so either name is accepted.
        Assert.True(File.Exists(Path.Combine(AppPath, "SourceScript", "t_campos.dll")) OrElse File.Exists(Path.Combine(AppPath, "SourceScript", "T_CAMPOS.dll")))
    End Sub

    <Fact>
    Public Sub A_script_without_ReturnValue_after_another_on_the_same_engine_answers_empty()
        ' Both scripts share one statement and the date in @p2.
        Db("DELETE FROM formatosdelta WHERE formato IN ('T_CAMPOS', 'T_SINVALOR'); INSERT INTO formatosdelta (formato, codigo, referencias, csharp, usufecha, usuhora) VALUES ('T_CAMPOS', @p0, '', '0', @p2, '00:00:00'), ('T_SINVALOR', @p1, '', '0', @p2, '00:00:00')",
           Fields, "Public Class MainClass" & vbLf & "    Public Sub Main()" & vbLf & "    End Sub" & vbLf & "End Class", Date.Today)
        Dim tools As New SQLCloudTools
        Assert.Equal("SUP|CAJA1||GlobalFunctions|True", tools.RunFromDatabase("T_CAMPOS", ConnectionString, "", "SUP", "CAJA1", AppPath, Nothing, ConnectionString))
        ' The second script sets no ReturnValue, so the same engine must not hand back the first
        ' script's value.
        Assert.Equal("", tools.RunFromDatabase("T_SINVALOR", ConnectionString, "", "SUP", "CAJA1", AppPath, Nothing, ConnectionString))
    End Sub

    <Fact>
    Public Sub RunFromDatabase2_reports_a_compile_error_and_RunAssembly2_runs_a_script_whose_dll_is_missing()
        ' NoDeclarado is never declared, so compiling fails.
        Db("DELETE FROM formatosdelta WHERE formato = 'T_MAL'; INSERT INTO formatosdelta (formato, codigo, referencias, csharp, usufecha, usuhora) VALUES ('T_MAL', @p0, '', '0', @p1, '00:00:00')", Fields.Replace("ReturnValue =", "NoDeclarado ="), Date.Today)
        Assert.StartsWith("Error", New SQLCloudTools().RunFromDatabase2("T_MAL", ConnectionString, "", "SUP", "CAJA1", AppPath, ConnectionString))
        Dim tools As New SQLCloudTools
        Dim codigo = "Public Class MainClass" & vbLf & "    Public Uid, ReturnValue As String" & vbLf & "    Public Sub Main()" & vbLf & "        ReturnValue = Uid" & vbLf & "    End Sub" & vbLf & "End Class"
        ' RunAssembly2 compiles the code given here and answers "Ok."; getReturnValue reads what
        ' Main stored.
        Assert.Equal("Ok.", tools.RunAssembly2(codigo, "T_SIN_DLL", Now, "", "U1", "E1", AppPath, ConnectionString, False, ""))
        Assert.Equal("U1", tools.getReturnValue)
    End Sub

    <Fact>
    Public Sub RunFromDatabase_answers_an_unknown_script()
        Assert.Equal("Error script no localizado", RunScript("NO_EXISTE"))
    End Sub

    <Fact>
    Public Sub RunAssembly_compiles_in_memory_and_reports_compile_errors()
        Dim tools As New SQLCloudTools
        ' Passing True compiles in memory; the parameters ?x reach MyParameters.
        Assert.Equal("Ok.", tools.RunAssembly(Fields, "T", Now, "", "U1", "E1", AppPath, ConnectionString, True, "?x"))
        Assert.Equal("U1|E1|?x|GlobalFunctions|True", tools.getReturnValue)
        ' The compile error text names the undeclared identifier.
        Assert.Contains("NoDeclarado", tools.RunAssembly(Fields.Replace("ReturnValue =", "NoDeclarado ="), "T", Now, "", "U1", "E1", AppPath, ConnectionString, True, ""))
    End Sub
End Class
