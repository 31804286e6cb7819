''' <summary>074_part: copies 23 tables from one database to another (settings ConnectionStringFuente and
''' ConnectionStringDestino: databases FenriBex20 and FenriBex20_2 of the stand-in), rows not yet marked
''' sincronizado1, adding to the destination the tables and columns it lacks.</summary>
Public Class Part074Tests
    Implements IDisposable

    Private Shared ReadOnly Fuente As String = Configuration.ConfigurationManager.AppSettings("ConnectionStringFuente")
    Private Shared ReadOnly Destino As String = Configuration.ConfigurationManager.AppSettings("ConnectionStringDestino")

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        En(Fuente, "DELETE FROM lineas WHERE linea LIKE 'P074%'")
        En(Destino, "DELETE FROM lineas WHERE linea LIKE 'P074%'")
        En(Fuente, "DELETE FROM ventas WHERE guid LIKE 'P074%'")
        En(Destino, "DELETE FROM ventas WHERE guid LIKE 'P074%'")
    End Sub

    Private Shared Function En(cn As String, sql As String) As String()
        Dim t As New DataTable
        Using c As New SqlConnection(cn), da As New SqlDataAdapter(sql, c)
            da.Fill(t)
        End Using
        Return t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    ' The script as the host runs it, pointed at the two databases as the settings point it.
    Private Shared Sub Run()
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "074_part.dll")).GetType("MainClass"))
        s.AppPath = AppPath
        s.ConnectionStringFuente = Fuente
        s.ConnectionStringDestino = Destino
        s.Main()
    End Sub

    <Fact>
    Public Sub Main_copies_the_rows_not_yet_synchronized_and_marks_them()
        En(Fuente, "INSERT INTO lineas (linea, descrip) VALUES ('P074A', 'Abarrotes'); INSERT INTO lineas (linea, descrip) VALUES ('P074B', 'Bebidas')")
        Run()
        Assert.Equal({"P074A|Abarrotes", "P074B|Bebidas"}, En(Destino, "SELECT linea, descrip FROM lineas WHERE linea LIKE 'P074%' ORDER BY linea"))
        Assert.Equal({"P074A|1", "P074B|1"}, En(Fuente, "SELECT linea, sincronizado1 FROM lineas WHERE linea LIKE 'P074%' ORDER BY linea"))
        ' A marked row is not copied again; a new one is, and one that changed and was unmarked is updated.
        En(Fuente, "UPDATE lineas SET descrip = 'Cambiada' WHERE linea = 'P074A'; UPDATE lineas SET descrip = 'Otra', sincronizado1 = NULL WHERE linea = 'P074B'; INSERT INTO lineas (linea, descrip) VALUES ('P074C', 'Carnes')")
        Run()
        Assert.Equal({"P074A|Abarrotes", "P074B|Otra", "P074C|Carnes"}, En(Destino, "SELECT linea, descrip FROM lineas WHERE linea LIKE 'P074%' ORDER BY linea"))
    End Sub

    <Fact>
    Public Sub A_new_sale_keeps_its_number_in_the_destination()
        En(Fuente, "INSERT INTO ventas (venta, importe, guid) VALUES (907401, 10, 'P074-V1')")
        Run()
        Assert.Equal({"907401|10"}, En(Destino, "SELECT venta, CAST(importe AS int) FROM ventas WHERE guid = 'P074-V1'"))
    End Sub

    <Fact>
    Public Sub A_column_the_destination_lacks_is_added_to_it_and_copied()
        Try
            En(Fuente, "ALTER TABLE lineas ADD p074color nvarchar(20)")
        Catch ex As SqlException ' there from an earlier run
        End Try
        En(Fuente, "INSERT INTO lineas (linea, descrip, p074color) VALUES ('P074R', 'Rojos', 'rojo')")
        Run()
        Assert.Equal({"P074R|rojo"}, En(Destino, "SELECT linea, p074color FROM lineas WHERE linea LIKE 'P074%'"))
    End Sub
End Class
