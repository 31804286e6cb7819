''' <summary>047_part: e-mails each customer with an open balance, on its weekday, its account statement as a
''' PDF, once a day per address. The run signs in to the cloud first and stops there (no licence); the
''' statement of one customer is sent behind that check.</summary>
Public Class Part047Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' DiaEnviar is today's weekday name in the current culture, so the customer is due today.
        ' The invoice of 1000 is dated ten days back and still owes 800.
        Db("INSERT INTO econfig (empresa) VALUES ('P047 Empresa'); INSERT INTO cfd_datos (usuarioAzure, passwordazure) VALUES ('C047USER', 'pw047');
            INSERT INTO clients (cliente, nombre, correo, emailcobranza, DiaEnviar) VALUES ('C047', 'Cliente 47', 'a@p047.example', 'b@p047.example', @p0);
            INSERT INTO cobranza (cliente, tipo_doc, no_referen, fecha, saldo, importe, venta) VALUES ('C047', 'FAC', '47', @p1, 800, 1000, 4701)", Now.ToString("dddd"), Now.Date.AddDays(-10))
        ' The payment of 200, five days back, is tied to that invoice by its cobranza key.
        Db("INSERT INTO cobdet (cobranza, cliente, fecha, cargo_ab, importe) SELECT cobranza, 'C047', @p0, 'A', 200 FROM cobranza WHERE cliente = 'C047'", Now.Date.AddDays(-5))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM econfig WHERE empresa = 'P047 Empresa'; DELETE FROM cfd_datos WHERE usuarioAzure = 'C047USER'; DELETE FROM cobdet WHERE cliente = 'C047';
            DELETE FROM cobranza WHERE cliente = 'C047'; DELETE FROM clients WHERE cliente = 'C047'")
        Try
            ' EdoCuentaEnviado may not exist yet when no script run has created it, so the
            ' SqlException from deleting is ignored.
            Db("DELETE FROM EdoCuentaEnviado WHERE Cliente = 'C047'")
        Catch ex As SqlException
        End Try
    End Sub

    Private Shared Function Script() As Object
        ' The script is only created and configured, not run, so the test can call its members one
        ' at a time.
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "047_part.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        ' The same UID parameter that RunScript passes, so ObtieneParametro("UID") answers P047U.
        s.MyParameters = "?UID=P047U"
        Return s
    End Function

    <Fact>
    Public Sub Main_makes_its_tables_and_stops_at_the_cloud_sign_in()
        Dim log = Path.Combine(AppPath, "Temp", "LogEnviaEstadoCuenta" & Now.ToString("yyyyMMdd") & ".txt")
        ' The log grows through the day, so only the text past its earlier length belongs to this
        ' run.
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        Assert.Equal("", RunScript("047_part", "?UID=P047U"))
        Assert.Contains("Error en SERVICIO", File.ReadAllText(log).Substring(antes))
        ' Naming every column checks that the tables exist with those columns as well as being
        ' empty after the sign-in stop.
        Assert.Equal(0, Db("SELECT Consec, Cliente, Usuario, usufecha, usuhora, Correo FROM EdoCuentaEnviado WHERE Cliente = 'C047'").Rows.Count)
        Assert.Equal(0, Db("SELECT cliente, nombre, venta, documento, total, saldo, dias, abonos, f_emision, f_abono FROM EdoCuentaDatos").Rows.Count)
    End Sub

    <Fact>
    Public Sub EnviaCliente_mails_the_statement_and_records_the_address_behind_the_check()
        Dim s = Script()
        ' Runs before EnviaCliente, which writes to EdoCuentaDatos and EdoCuentaEnviado.
        s.ActualizaDB()
        ' This user is what ends up in EdoCuentaEnviado.Usuario.
        s.sUsuario = s.ObtieneParametro("UID")
        Dim sq As SQLCloud = s.sqlCloudNew
        ' Setting the private AccessGranted to True by reflection lets EnviaCliente get past the
        ' licence check.
        GetType(SQLCloud).GetField("AccessGranted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, True)
        Dim buzon = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mail")
        ' Files already in the mail folder are remembered, so Except leaves only the message this
        ' send wrote.
        Dim previos = If(Directory.Exists(buzon), Directory.GetFiles(buzon), {})
        s.EnviaCliente("C047", "Cliente 47", "b@p047.example")
        Dim datos = Db("SELECT documento, total, saldo, dias, abonos, f_abono FROM EdoCuentaDatos WHERE cliente = 'C047'").Rows(0)
        ' Worked values: total 1000, payments 200, balance 800, and 10 days since the invoice. The
        ' last payment date is written dd-MM-yyyy.
        Assert.Equal({"FAC 47", "1000", "800", "10", "200", Now.Date.AddDays(-5).ToString("dd-MM-yyyy")}, datos.ItemArray.Select(Function(v) CStr(v)).ToArray)
        Dim eml = File.ReadAllText(Directory.GetFiles(buzon).Except(previos).Single)
        Assert.Contains("b@p047.example", eml)
        Assert.Contains("C047" & Now.ToString("ddMMyyyy") & ".pdf", eml)
        ' The PDF goes with the message, named by customer and ddMMyyyy, but no copy is left under
        ' EstadoCuenta.
        Assert.False(File.Exists(Path.Combine(AppPath, "EstadoCuenta", "C047" & Now.ToString("ddMMyyyy") & ".pdf")))
        Dim enviado = Db("SELECT Usuario, Correo, usufecha FROM EdoCuentaEnviado WHERE Cliente = 'C047'").Rows
        ' usufecha is compared as text with CStr(Now.Date), so the stored value must convert to
        ' that same string.
        Assert.Equal({"P047U", "b@p047.example", CStr(Now.Date)}, enviado(0).ItemArray.Select(Function(v) CStr(v)).ToArray)
    End Sub
End Class
