Imports System.Reflection

''' <summary>008_part (ENVIACOBRANZA): sends receivables and their movements to the account's cloud database. Run
''' from the start it stops at the licence check; these tests begin behind it, with the script's cloud client as
''' StartSQLCloud leaves it past the check.</summary>
Public Class Part008Tests
    Implements IDisposable
    ''' <summary>
    ''' RFC under which these tests file their cloud rows; Nube filters the cloud tables by it, so
    ''' rows from other tests' RFCs are never matched.
    ''' </summary>
    Private Const Rfc As String = "PART008"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so calling Dispose here first removes C008 rows
    ''' left by a run that stopped before its own cleanup.
    ''' </summary>
    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Movements go first because cobdet rows carry the number of their cobranza row. Only
        ' local rows are removed; cloud rows stay, which is why every receivable gets a fresh
        ' guid.
        Db("DELETE FROM cobdet WHERE cliente = 'C008'; DELETE FROM cobranza WHERE cliente = 'C008'")
    End Sub

    ''' <summary>The script, and its cloud client past the licence check (what StartSQLCloud sets for a licensed account).</summary>
    Friend Shared Function Script(dll As String, rfc As String) As Object
        ' The script is late bound through Object, so the test sets its members and calls its
        ' methods by name without referencing the script's assembly.
        Dim m As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", dll)).GetType("MainClass"))
        m.ConnectionString = ConnectionString
        m.AppPath = Path.GetTempPath
        ' The cloud URL comes from the named setting element in this process's config file; First
        ' throws if that setting is absent.
        Dim url = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile).Descendants("setting").First(Function(e) e.@name = "SQLCloud_net_solberix_mydata_SQLiteWeb").<value>.Value
        ' Each tuple is a private field of the script's SQLCloud and its value; CObj(True) makes
        ' the array's element type (String, Object). GetField returns Nothing for a renamed field,
        ' and SetValue then throws.
        For Each f In {("AccessGranted", CObj(True)), ("m_url", url), ("m_rfc", rfc)}
            GetType(SQLCloud).GetField(f.Item1, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(m.sqlite, f.Item2)
        Next
        Return m
    End Function

    ' A receivable of customer C008 with one movement per payment; its guid and number.
    Private Shared Function Cobranza(fecha As Object, enviada As Object, ParamArray abonos As Decimal()) As (guid As String, id As Integer)
        Dim g = Guid.NewGuid.ToString
        ' Amounts are fixed at importe 300.5 and saldo 150.5. fecha and statusazure come from the
        ' caller, so a test can build an undated receivable or one already marked 'Ok.'; DBNull
        ' means pending.
        Db("INSERT INTO cobranza (cliente, tipo_doc, no_referen, fecha, importe, saldo, moneda, usufecha, usuhora, guid, statusazure) VALUES ('C008', 'FAC', '77', @p0, 300.5, 150.5, 'MXN', '2024-03-05', '10:00:00', @p1, @p2)", fecha, g, enviada)
        ' The insert does not supply the receivable number, so it is read back through the guid.
        Dim id = CInt(Db("SELECT cobranza FROM cobranza WHERE guid = @p0", g).Rows(0)(0))
        For Each a In abonos
            ' One movement per payment, with importe and abono both set to the amount; payments
            ' 100 and 50 give two movements whose abono sum is 150.
            Db("INSERT INTO cobdet (cobranza, puid, cliente, fecha, tipo_doc, cargo_ab, importe, abono, usufecha, concepto) VALUES (@p0, @p1, 'C008', '2024-03-06', 'FAC', 'A', @p2, @p2, '2024-03-06', 'PAGO')", id, Guid.NewGuid.ToString, a)
        Next
        Return (g, id)
    End Function

    Private Shared Function Nube(m As Object, guid As String) As DataRow
        ' movs counts and abonos sums the cloud movements that share the receivable's rfc and
        ' guid. The guid is compared in upper case.
        Dim t As DataTable = m.sqlite.SQLSelectAsDataTable("SELECT a.dispositivo, a.fecha, a.importe, (SELECT COUNT(*) FROM cobdetAcumulada d WHERE d.rfc = a.rfc AND d.guid = a.guid) AS movs, (SELECT SUM(abono) FROM cobdetAcumulada d WHERE d.rfc = a.rfc AND d.guid = a.guid) AS abonos FROM cobranzaacumulada a WHERE a.rfc = '" & Rfc & "' AND a.guid = '" & guid.ToUpper & "'")
        ' Nothing means the receivable never reached the cloud.
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0))
    End Function

    <Fact>
    Public Sub ActualizaBasesDeDatos_creates_the_cloud_tables_and_their_unique_indexes()
        Dim m = Script("008_part.dll", Rfc)
        ' Dropping both tables first makes the assertion prove that ActualizaBasesDeDatos creates
        ' them, not that they already existed.
        m.sqlite.SQLExec("DROP TABLE IF EXISTS cobranzaAcumulada; DROP TABLE IF EXISTS cobdetAcumulada")
        Assert.True(m.ActualizaBasesDeDatos())
        Dim t As DataTable = m.sqlite.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE tbl_name IN ('cobranzaAcumulada', 'cobdetAcumulada') ORDER BY name")
        ' sqlite_master lists each table with its indexes under tbl_name. Binary ordering puts 'A'
        ' before 'a', so cobdetAcumulada sorts ahead of cobdetacumulada_rfc_guid_puid_unique.
        Assert.Equal({"cobdetAcumulada", "cobdetacumulada_rfc_guid_puid_unique", "cobranzaAcumulada", "cobranzaacumulada_rfc_guid_unique"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray)
    End Sub

    <Fact>
    Public Sub EnviaCobranzaALaNube_sends_the_pending_receivable_with_its_movements_and_marks_them_sent()
        Dim m = Script("008_part.dll", Rfc)
        Dim c = Cobranza("2024-03-05", DBNull.Value, 100D, 50D)
        Assert.True(m.ActualizaBasesDeDatos())
        Assert.True(m.EnviaCobranzaALaNube(Rfc, "DISP-1"))
        Dim r = Nube(m, c.guid)
        ' Expected values: device DISP-1, the date sent as 20240305, importe 300.5, two movements,
        ' and abonos 150 = 100 + 50. Invariant culture keeps the decimal point as '.'.
        Assert.Equal({"DISP-1", "20240305", "300.5", "2", "150"}, r.ItemArray.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)).ToArray)
        Assert.Equal("Ok.", Db("SELECT statusazure FROM cobranza WHERE guid = @p0", c.guid).Rows(0)(0))
        ' The receivable and both of its movements must be marked 'Ok.'.
        Assert.Equal(2, CInt(Db("SELECT COUNT(*) FROM cobdet WHERE cobranza = @p0 AND statusazure = 'Ok.'", c.id).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub EnviaMovimientosNuevosDeCobdetALaNube_resends_a_sent_receivable_that_has_a_new_movement()
        Dim m = Script("008_part.dll", Rfc)
        ' The receivable is already marked sent, but its single 80 movement has no status, so only
        ' the resend path can carry it to the cloud.
        Dim c = Cobranza("2024-03-05", "Ok.", 80D)
        Assert.True(m.ActualizaBasesDeDatos())
        Assert.True(m.EnviaMovimientosNuevosDeCobdetALaNube(Rfc, "DISP-1"))
        Assert.Equal(80, CInt(Nube(m, c.guid)("abonos")))
        Assert.Equal("Ok.", Db("SELECT statusazure FROM cobdet WHERE cobranza = @p0", c.id).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub A_receivable_without_date_stops_the_batch_and_stays_pending()
        Dim m = Script("008_part.dll", Rfc)
        ' A null fecha makes the send return False, with no cloud row and the local status left
        ' null.
        Dim c = Cobranza(DBNull.Value, DBNull.Value, 100D)
        Assert.True(m.ActualizaBasesDeDatos())
        Assert.False(m.EnviaCobranzaALaNube(Rfc, "DISP-1"))
        Assert.Null(Nube(m, c.guid))
        Assert.Equal(DBNull.Value, Db("SELECT statusazure FROM cobranza WHERE guid = @p0", c.guid).Rows(0)(0))
    End Sub
End Class
