''' <summary>080_part: a script whose Main only hands the host's connection on to its SQLServerTools.</summary>
Public Class Part080Tests
    <Fact>
    Public Sub Main_points_its_sql_tools_at_the_host_database()
        Dim m As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "080_part.dll")).GetType("MainClass"))
        m.ConnectionString = New SQLCloudTools().SQLNetConnection(ConnectionString)
        m.Main()
        Dim t As DataTable = m.sql.SQLTable("SELECT COUNT(*) FROM formatosdelta WHERE formato = '080_part'")
        Assert.Equal(1, CInt(t.Rows(0)(0)))
    End Sub
End Class
