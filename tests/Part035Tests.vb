Imports System.Reflection

''' <summary>035_part: copies the forms catalogue (formasdelta) from the central server (setting
''' RemoteScriptsConnectionString: the stand-in's database scriptsfenribex) into this database.</summary>
Public Class Part035Tests
    Implements IDisposable

    Private ReadOnly Central As String = ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=scriptsfenribex")

    Public Sub New()
        Dispose()
        For Each f In {("P035CLIENTES", "Clientes", "frmClientes"), ("P035PRODS", "Productos", "frmProds")}
            Using cn As New SqlConnection(Central), cmd As New SqlCommand("INSERT INTO formasdelta (forma, descrip, frm, proyecto, usuario, usufecha, codigo) VALUES (@f, @d, @m, 'POS', 'SUP', '2026-12-01', 'Public Class X : End Class')", cn)
                cmd.Parameters.AddWithValue("@f", f.Item1)
                cmd.Parameters.AddWithValue("@d", f.Item2)
                cmd.Parameters.AddWithValue("@m", f.Item3)
                cn.Open()
                cmd.ExecuteNonQuery()
            End Using
        Next
        Db("INSERT INTO formasdelta (forma, descrip) VALUES ('P035PRODS', 'vieja')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM formasdelta WHERE forma LIKE 'P035%'")
        Using cn As New SqlConnection(Central), cmd As New SqlCommand("DELETE FROM formasdelta WHERE forma LIKE 'P035%'", cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' Runs Main by late binding with the setting as the program's .config gives it: inside xunit's AppDomain,
    ' once the engine has touched My.Settings, Mono's ConfigurationManager answers appSettings from the runner's
    ' own .config, so the key is laid there again when it is missing.
    Private Shared Sub Run(central As String)
        Dim s As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "035_part.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        Dim ajustes = Configuration.ConfigurationManager.AppSettings
        If ajustes("RemoteScriptsConnectionString") = central Then
            s.Main()
            Return
        End If
        GetType(Specialized.NameObjectCollectionBase).GetProperty("IsReadOnly", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(ajustes, False)
        ajustes.Set("RemoteScriptsConnectionString", central)
        s.Main()
    End Sub

    <Fact>
    Public Sub Main_inserts_the_new_forms_and_updates_the_known_ones()
        Run(XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)...<add>.First(Function(e) e.@key = "RemoteScriptsConnectionString").@value)
        Dim t = Db("SELECT forma, descrip, frm, proyecto FROM formasdelta WHERE forma LIKE 'P035%' ORDER BY forma")
        Assert.Equal({"P035CLIENTES|Clientes|frmClientes|POS", "P035PRODS|Productos|frmProds|POS"}, t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray)
    End Sub
End Class
