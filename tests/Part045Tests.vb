''' <summary>045_part: prints the orders sent to the kitchen, one ticket per kitchen printer on the station's
''' ticket printer, and marks them printed.</summary>
Public Class Part045Tests
    Implements IDisposable

    ''' <summary>
    ''' The ticket for the station's pticket, P045TICKET, is read back from this text file under the
    ''' test's own base folder.
    ''' </summary>
    Private ReadOnly Impreso As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P045TICKET.txt")

    Public Sub New()
        Dispose()
        ' P045A and P045B are joined to each other. Two taco orders on A go to the kitchen printer
        ' and one water on B to the bar printer. All three start at confirmado 0 and confComandera
        ' 1.
        Db("INSERT INTO r_mesas (mesa, unionmesa, estado) VALUES ('P045A', 'P045B', 'EN USO'); INSERT INTO r_mesas (mesa, unionmesa, estado) VALUES ('P045B', 'P045A', 'EN USO');
            INSERT INTO r_menu (articulo, descripcion1, impresora) VALUES ('P045TACO', 'Tacos al pastor', 'P045 COCINA'); INSERT INTO r_menu (articulo, descripcion1, impresora) VALUES ('P045AGUA', 'Agua de jamaica', 'P045 BARRA');
            INSERT INTO r_impresoras (impresora, impresora_windows) VALUES ('P045 COCINA', 'EPSON'); INSERT INTO r_impresoras (impresora, impresora_windows) VALUES ('P045 BARRA', 'STAR');
            INSERT INTO r_comandas (mesa, articulo, comensal, confirmado, confComandera) VALUES ('P045A', 'P045TACO', 1, 0, 1); INSERT INTO r_comandas (mesa, articulo, comensal, confirmado, confComandera) VALUES ('P045A', 'P045TACO', 1, 0, 1);
            INSERT INTO r_comandas (mesa, articulo, comensal, confirmado, confComandera) VALUES ('P045B', 'P045AGUA', 2, 0, 1);
            INSERT INTO estaciones (estacion, pticket) VALUES ('P045CAJA', 'P045TICKET')")
        ' Runs after the inserts so MIN(id) picks the first taco order. Only that order carries
        ' the selection and note.
        Db("INSERT INTO r_seleccioncomensal (id_comanda, seleccion, notas) SELECT MIN(id), 'Con todo', 'P045 Sin cebolla' FROM r_comandas WHERE articulo = 'P045TACO'")
        ' Removing the old ticket makes File.Exists reflect only this run.
        If File.Exists(Impreso) Then File.Delete(Impreso)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM r_mesas WHERE mesa LIKE 'P045%'; DELETE FROM r_menu WHERE articulo LIKE 'P045%'; DELETE FROM r_impresoras WHERE impresora LIKE 'P045%';
            DELETE FROM r_comandas WHERE articulo LIKE 'P045%'; DELETE FROM estaciones WHERE estacion = 'P045CAJA'; DELETE FROM r_seleccioncomensal WHERE notas LIKE 'P045%'")
    End Sub

    Private Shared Sub Run(estacion As String)
        ' No form is involved; Main runs to the end before Run returns.
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "045_part.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.AppPath = AppPath
        s.Estacion = estacion
        s.Main()
    End Sub

    Private Shared Function Estados() As String()
        ' Distinct collapses the rows to one "confirmado/confComandera" pair when they all share
        ' it.
        Return Db("SELECT confirmado, confComandera FROM r_comandas WHERE articulo LIKE 'P045%'").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & "/" & r(1))).Distinct.ToArray
    End Function

    <Fact>
    Public Sub Main_prints_a_ticket_per_kitchen_printer_with_the_joined_tables_orders_and_marks_them()
        Run("P045CAJA")
        Dim ticket = File.ReadAllText(Impreso)
        Dim ids = Db("SELECT id FROM r_comandas WHERE articulo LIKE 'P045%' ORDER BY id").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray
        ' Two tickets, one per printer, each headed P045A. That includes the bar ticket, whose
        ' only order belongs to the joined table P045B.
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(ticket, "Mesa      : P045A").Count)
        ' ids are in ascending order, so ids(0) and ids(1) are the tacos and ids(2) is the water.
        ' Each ticket lists its comanda ids comma-separated with a trailing comma.
        Assert.Contains("Comanda   : " & ids(2) & "," & vbCrLf, ticket)
        Assert.Contains("Comanda   : " & ids(0) & ", " & ids(1) & "," & vbCrLf, ticket)
        ' The two identical taco orders print as one line of quantity 2 for diner 1, followed by
        ' the selection and note from r_seleccioncomensal.
        Assert.Contains("2       Tacos al pastor C. 1" & vbCrLf & vbCrLf & "Notas: " & vbCrLf & "Con todo : P045 Sin cebolla", ticket)
        Assert.Contains("1       Agua de jamaica C. 2", ticket)
        ' After printing, every order has moved from 0/1 to 1/2.
        Assert.Equal({"1/2"}, Estados())
    End Sub

    <Fact>
    Public Sub A_table_never_joined_is_printed_with_only_its_orders_sent_to_the_kitchen()
        Db("INSERT INTO r_mesas (mesa, unionmesa, estado) VALUES ('P045C', NULL, 'EN USO');
            INSERT INTO r_comandas (mesa, articulo, comensal, confirmado, confComandera) VALUES ('P045C', 'P045AGUA', 1, 0, 1);
            INSERT INTO r_comandas (mesa, articulo, comensal, confirmado, confComandera) VALUES ('P045C', 'P045AGUA', 3, 0, 0)")
        Run("P045CAJA")
        Dim ticket = File.ReadAllText(Impreso)
        Assert.Contains("Mesa      : P045C", ticket)
        Assert.Contains("1       Agua de jamaica C. 1", ticket)
        Assert.DoesNotContain("C. 3", ticket)
    End Sub

    <Fact>
    Public Sub Without_the_stations_printer_nothing_is_marked_and_the_orders_wait_for_the_next_pass()
        ' This station has no row in estaciones, so there is no ticket printer: nothing is written
        ' and every order keeps 0/1.
        Run("P045NINGUNA")
        Assert.False(File.Exists(Impreso))
        Assert.Equal({"0/1"}, Estados())
    End Sub
End Class
