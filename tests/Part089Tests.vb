''' <summary>089_part: sends the closed outgoing stock documents (salidas) and their lines (salpart) to the account's
''' cloud tables salidasAcumuladas / salPartAcumuladas, behind the cloud licence check.</summary>
Public Class Part089Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs outside the Try, so the credentials row is removed even when the salidas cleanup
        ' fails.
        Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P089USER'")
        Try
            Db("DELETE FROM salpart WHERE articulo LIKE 'P089%'; DELETE FROM salidas WHERE observ = 'P089'")
        Catch ex As SqlException
            ' Before the job's first run the tables lack the columns it adds itself.
        End Try
    End Sub

    Private Shared Function Script() As Object
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "089_part.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        Return s
    End Function

    <Fact>
    Public Sub Main_stops_at_the_licence_check()
        ' This script logs to a file named by the day directly in AppPath; only the text written
        ' after antes is examined.
        Dim log = Path.Combine(AppPath, "Log" & Now.ToString("yyyyMMdd") & ".txt")
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        ' The credentials belong to no cloud account, so the login fails and Main logs the error
        ' under ENVIASALIDAS.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, rfcAzure, iddispositivo) VALUES ('P089USER', 'pw089', 'P089RFC', 'DEV089')")
        Assert.Equal("", RunScript("089_part"))
        Assert.Contains("Error en ENVIASALIDAS: Error: Usuario o contraseña incorrectos", File.ReadAllText(log).Substring(antes))
    End Sub

    <Fact>
    Public Sub Behind_the_check_a_closed_document_and_its_lines_reach_the_cloud_once_and_are_marked_sent()
        ' The script's cloud client as StartSQLCloud leaves it past the check.
        Dim sq As New SQLCloud
        ' Each pair is a private field name and its value: the access flag, the service URL taken
        ' from the settings, and the account.
        For Each f In {("AccessGranted", CObj(True)), ("m_url", Ajustes("SQLCloud_net_solberix_mydata_SQLiteWeb")), ("m_rfc", "PART089")}
            GetType(SQLCloud).GetField(f.Item1, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sq, f.Item2)
        Next
        Dim s = Script()
        s.sqlite = sq
        ' ActualizaBasesDeDatos adds the columns the job relies on, so the Dispose call after it
        ' can clear leftovers without reaching the SqlException path.
        Assert.True(s.ActualizaBasesDeDatos())
        Dispose()
        ' The guid is filled by the database and read back after the insert, then upper-cased
        ' before it is used in the cloud queries.
        Dim guid = Db("INSERT INTO salidas (salida, tipo_doc, estado, observ, traspasonube, f_emision, usufecha, almacen) VALUES (8901, 'SAL', 'CO', 'P089', 0, '2026-12-14', '2026-12-14', 1); SELECT guid FROM salidas WHERE salida = 8901 AND observ = 'P089'").Rows(0)(0).ToString.ToUpper
        ' A pending (PE) document is not sent, so its statusazure stays empty.
        Db("INSERT INTO salidas (salida, tipo_doc, estado, observ, traspasonube) VALUES (8902, 'SAL', 'PE', 'P089', 0)")
        Db("INSERT INTO salpart (salida, articulo, cantidad, precio, usufecha, partida, id_salida) VALUES (8901, 'P089A', 2, 10, '2026-12-14', 1, 1)")
        Assert.True(s.EnviaSalidasALaNube("P089RFC", "DEV089"))
        ' A second send must not duplicate anything: each cloud table is expected to hold exactly
        ' one row for the guid.
        Assert.True(s.EnviaSalidasALaNube("P089RFC", "DEV089"))
        Assert.Equal(1, sq.SQLSelectAsDataTable("SELECT tipo_doc FROM salidasAcumuladas WHERE rfc = 'P089RFC' AND guid = '" & guid & "'").Rows.Count)
        Assert.Equal(1, sq.SQLSelectAsDataTable("SELECT articulo FROM salPartAcumuladas WHERE rfc = 'P089RFC' AND guid = '" & guid & "' AND articulo = 'P089A'").Rows.Count)
        ' Ordered by salida, document 8901 reads Ok. and 8902 stays empty.
        Assert.Equal({"Ok.", ""}, Db("SELECT statusazure FROM salidas WHERE observ = 'P089' ORDER BY salida").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
    End Sub
End Class
