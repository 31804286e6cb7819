Imports System.Reflection
Imports System.Threading

''' <summary>026_part: the background service: signs in to the cloud, reports this copy's connection on its
''' device and downloads the account's cloud variables into AppPath\Temp. The sign-in stops at the licence
''' check; a pass behind it runs with a session opened as CloudTests does, in a folder of its own.</summary>
Public Class Part026Tests
    Implements IDisposable

    Private ReadOnly carpeta As String = Path.Combine(Path.GetTempPath(), "p026")

    Public Sub New()
        Dispose()
        Directory.CreateDirectory(Path.Combine(carpeta, "configuracion"))
        Directory.CreateDirectory(Path.Combine(carpeta, "Temp"))
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, iddispositivo) VALUES ('P026USER', 'pw', 'dev26')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P026USER'")
        If Directory.Exists(carpeta) Then Directory.Delete(carpeta, True)
    End Sub

    Private Function Script(sq As SQLCloud) As Object
        Dim s As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "026_part.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = carpeta
        If sq IsNot Nothing Then s.sq = sq
        Return s
    End Function

    ' Runs the service's loop until cond holds (or 20 s), then stops its thread.
    Private Shared Sub Hasta(s As Object, arranque As Action, cond As Func(Of Boolean))
        arranque()
        Dim limite = Now.AddSeconds(20)
        Do Until cond() OrElse Now > limite
            Thread.Sleep(100)
        Loop
        CType(s.th, Thread).Abort()
        CType(s.th, Thread).Join()
    End Sub

    <Fact>
    Public Sub Main_returns_at_once_and_its_thread_stops_each_pass_at_the_licence_check()
        Dim s = Script(Nothing)
        Dim log = Path.Combine(carpeta, "Temp", "LogErrorBackGround" & Now.ToString("yyyyMMdd") & ".txt")
        Hasta(s, Sub() s.Main(), Function() File.Exists(log))
        Assert.Contains("No se ha autorizado la cuenta de cydaro", File.ReadAllText(log))
        Assert.False(File.Exists(Path.Combine(carpeta, "configuracion", "variables.db")))
    End Sub

    <Fact>
    Public Sub A_pass_reports_the_connection_and_writes_the_cloud_variables_and_their_newest_time()
        Dim sq As New SQLCloud With {.cuentaCydaRo = "PART026"}
        GetType(SQLCloud).GetField("AccessGranted", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(sq, True)
        Call New dispositivo(sq, "dev26").insertOrUpdate()
        Call New cloudData(sq, "P026IVA") With {.sData = "16"}.insertOrUpdate()
        File.WriteAllText(Path.Combine(carpeta, "configuracion", "copyid.txt"), "COPY26")
        Dim s = Script(sq)
        s.th = New Thread(Sub() s.startProcess())
        Dim variable = Path.Combine(carpeta, "Temp", "P026IVA.txt")
        Dim db = Path.Combine(carpeta, "configuracion", "variables.db")
        Hasta(s, Sub() CType(s.th, Thread).Start(), Function() File.Exists(variable) AndAlso New SQLiteTools().SQLTable("SELECT * FROM timestamp", "Data Source=" & db).Rows.Count > 0)
        Assert.Equal("16" & vbCrLf, File.ReadAllText(variable))
        Assert.Equal("Ok.", File.ReadAllText(Path.Combine(carpeta, "configuracion", "startService.txt")))
        Dim d As New dispositivo(sq, "dev26")
        d.obtenerdispositivo()
        Assert.Equal("COPY26", d.copyid)
        Assert.StartsWith(Now.ToUniversalTime.ToString("yyyy-MM-dd"), CStr(New SQLiteTools().SQLTable("SELECT timestamp FROM timestamp", "Data Source=" & db).Rows(0)(0)))
    End Sub
End Class
