Imports System.Reflection

''' <summary>051_part: sends the web-report users, their reports and pictures not yet sent (nube = 0) to the
''' account's cloud database. The run signs in first and stops there (no licence); the send is called behind it.</summary>
Public Class Part051Tests
    Implements IDisposable

    Public Sub New()
        ' Clears leftovers, then adds one user, one report and one picture, each with nube = 0 and
        ' its own UIDD, which the tests use to find them.
        Dispose()
        Db("INSERT INTO RV_usuarios (usuario, nombre, password, activa, usuario1, usufecha, usuhora, version, UIDD, nube) VALUES ('P051U', 'Ana', 'pw', 1, 'SUP', '2026-12-01', '10:00', 2, 'p051-u', 0);
            INSERT INTO RV_reportes (usuario, reporte, activareporte, usuario1, usufecha, usuhora, UIDD, nube) VALUES ('P051U', 'WR_VENTAS', 1, 'SUP', '2026-12-01', '10:00', 'p051-r', 0);
            INSERT INTO RV_image (usuario, imagen, usufecha, usuhora, UIDD, nube) VALUES ('P051U', 'aW1hZ2Vu', '2026-12-01', '10:00', 'p051-i', 0)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Also removes the cfd_datos account that the first test inserts.
        Db("DELETE FROM RV_usuarios WHERE usuario = 'P051U'; DELETE FROM RV_reportes WHERE usuario = 'P051U'; DELETE FROM RV_image WHERE usuario = 'P051U'; DELETE FROM cfd_datos WHERE usuarioAzure = 'C051USER'")
    End Sub

    Private Shared Function Script() As Object
        ' Builds the script late bound with its connections set but without running Main, so a
        ' test can call its steps one at a time.
        Dim s As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "051_part.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPAth = AppPath
        ' The script's sql helper gets its own connection set here.
        s.sql.SetConnection(ConnectionString)
        Return s
    End Function

    <Fact>
    Public Sub Main_stops_at_the_licence_check_and_sends_nothing()
        ' Account credentials for the cloud sign-in; with no licence the run stops right after it.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, areadenegocio) VALUES ('C051USER', 'pw051', 'A51')")
        Dim log = Path.Combine(AppPath, "Log_RVSincronizacion" & Now.ToString("yyyyMMdd") & ".txt")
        ' Keeps the log's current length so that only the text this run appends is searched.
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        RunScript("051_part")
        Assert.Contains("Acceso no autorizado", File.ReadAllText(log).Substring(antes))
        ' All three rows still have nube = 0, so nothing was sent or marked.
        Assert.Equal(3, Db("SELECT nube FROM RV_usuarios WHERE UIDD = 'p051-u' UNION ALL SELECT nube FROM RV_reportes WHERE UIDD = 'p051-r' UNION ALL SELECT nube FROM RV_image WHERE UIDD = 'p051-i'").Rows.Cast(Of DataRow).Count(Function(r) CInt(r(0)) = 0))
    End Sub

    <Fact>
    Public Sub Behind_the_check_the_cloud_tables_are_made_and_the_unsent_rows_sent_and_marked()
        Dim s = Script()
        Dim sq As SQLCloud = s.sq
        ' Private SQLCloud fields are set by reflection: access is granted without a licence, the
        ' endpoint is taken from Ajustes, and a test account is used.
        For Each f In {("AccessGranted", CObj(True)), ("m_url", Ajustes("SQLCloud_net_solberix_mydata_SQLiteWeb")), ("m_rfc", "PART051")}
            GetType(SQLCloud).GetField(f.Item1, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(sq, f.Item2)
        Next
        ' The cloud tables are dropped so that ValidaTabla has to create them again.
        sq.SQLExec("DROP TABLE IF EXISTS RV_reportes; DROP TABLE IF EXISTS RV_Usuarios; DROP TABLE IF EXISTS RV_image")
        For Each paso In {"ValidaTabla", "enviaUsuario"}
            Dim m = s.GetType.GetMethod(paso, BindingFlags.NonPublic Or BindingFlags.Instance)
            ' ValidaTabla takes no arguments and enviaUsuario takes the business area; the
            ' parameter count decides whether "A51" is passed.
            m.Invoke(s, If(m.GetParameters.Length = 0, Nothing, New Object() {"A51"}))
        Next
        ' Joins the first row of a cloud query with |.
        Dim fila = Function(sqlite As String) String.Join("|", sq.SQLSelectAsDataTable(sqlite).Rows(0).ItemArray.Select(Function(v) CStr(v)))
        Assert.Equal("Ana|pw|A51|p051-u", fila("SELECT nombre, password, adn, UIDD FROM RV_Usuarios WHERE usuario = 'P051U'"))
        Assert.Equal("WR_VENTAS|A51", fila("SELECT reporte, adn FROM RV_reportes WHERE usuario = 'P051U'"))
        Assert.Equal("aW1hZ2Vu", fila("SELECT image FROM RV_image WHERE usuario = 'P051U'"))
        ' After the send, each of the three local rows has nube = 1.
        Assert.Equal(3, Db("SELECT nube FROM RV_usuarios WHERE UIDD = 'p051-u' UNION ALL SELECT nube FROM RV_reportes WHERE UIDD = 'p051-r' UNION ALL SELECT nube FROM RV_image WHERE UIDD = 'p051-i'").Rows.Cast(Of DataRow).Count(Function(r) CInt(r(0)) = 1))
    End Sub
End Class
