Imports System.Reflection

''' <summary>004_part: builds the cloud schema statement by statement. Run from the start it stops at the licence
''' check; these tests begin behind it, with the script's cloud client as StartSQLCloud leaves it past the check.</summary>
Public Class Part004Tests
    Private Shared Function Script() As Object
        Dim m As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "004_part.dll")).GetType("MainClass"))
        ' The service URL is taken from the test .config's setting for the cloud client's proxy.
        Dim url = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile).Descendants("setting").First(Function(e) e.@name = "SQLCloud_net_solberix_mydata_SQLiteWeb").<value>.Value
        ' The tuples set the client's private fields as they stand past the licence check: access
        ' granted, the URL, and account PART004, whose database gets the statements. CObj(True)
        ' makes every tuple's second item Object.
        For Each f In {("AccessGranted", CObj(True)), ("m_url", url), ("m_rfc", "PART004")}
            GetType(SQLCloud).GetField(f.Item1, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(m.sc, f.Item2)
        Next
        Return m
    End Function

    ' What SQLDoit prints while it runs.
    Private Shared Function Salida(m As Object, ParamArray sentencias As String()) As String
        ' The console is redirected to capture what SQLDoit prints, and it is restored in Finally
        ' so a failing statement can't leave it redirected.
        Dim w As New StringWriter, antes = Console.Out
        Console.SetOut(w)
        Try
            For Each s In sentencias
                m.SQLDoit(s)
            Next
        Finally
            Console.SetOut(antes)
        End Try
        Return w.ToString
    End Function

    Private Const Kits As String = "CREATE TABLE IF NOT EXISTS kits (ID INTEGER PRIMARY KEY ASC, rfc TEXT, guid TEXT, sku TEXT, descripcion TEXT, cantidad NUMERIC, skuorigen TEXT);"
    Private Const KitsSku As String = "CREATE INDEX IF NOT EXISTS kits_rfc_guid_sku ON kits (rfc, guid, sku);"
    Private Const KitsOrigen As String = "CREATE INDEX IF NOT EXISTS kits_skuorigen ON kits (skuorigen);"

    Private Shared Function Objetos(m As Object) As String()
        ' sqlite_master lists the table and its indexes under tbl_name 'kits', in name order, so
        ' the expected arrays are sorted.
        Dim t As DataTable = m.sc.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE tbl_name = 'kits' ORDER BY name")
        Return t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray
    End Function

    <Fact>
    Public Sub SQLDoit_creates_the_table_and_its_indexes_in_the_account_database()
        Dim m = Script()
        ' Dropping the table drops its indexes too, so each test starts with none of the three
        ' objects.
        m.sc.SQLExec("DROP TABLE IF EXISTS kits")
        Assert.DoesNotContain("Error on query", Salida(m, Kits, KitsSku, KitsOrigen))
        Assert.Equal({"kits", "kits_rfc_guid_sku", "kits_skuorigen"}, Objetos(m))
    End Sub

    <Fact>
    Public Sub An_index_before_its_table_is_printed_as_refused_and_the_run_goes_on()
        Dim m = Script()
        m.sc.SQLExec("DROP TABLE IF EXISTS kits")
        ' Splitting on both CR and LF and dropping empty pieces works for either line ending.
        Dim errores = Salida(m, KitsSku, Kits, KitsOrigen).Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.StartsWith("Error on query"))
        ' Only the first index fails, because kits doesn't exist yet. Its line is the statement,
        ' then a space, then the error text.
        Assert.StartsWith("Error on query " & KitsSku & " ", Assert.Single(errores))
        ' kits_rfc_guid_sku is missing because a refused statement is not retried after the table
        ' exists.
        Assert.Equal({"kits", "kits_skuorigen"}, Objetos(m))
    End Sub
End Class
