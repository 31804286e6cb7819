Imports System.Windows.Forms

''' <summary>081_part (SELECCTARESTAURANT): picks a discount and a diner's bill of a restaurant table (and of the
''' table joined to it), marks it printed and prints it, with the tip, on the station's invoice printer.</summary>
Public Class Part081Tests
    Implements IDisposable

    ''' <summary>
    ''' The file the tests read back as the printed ticket; its name matches the station's ImpFact
    ''' value P081 set in the constructor.
    ''' </summary>
    Private ReadOnly impresion As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P081.txt")

    Public Sub New()
        Dispose()
        ' Table 8101 is joined to 8102; diner 3 of 8102 is already printed (impresa 1), so it is
        ' listed only where a test resets it, yet it still counts as a diner of the joined tables.
        Db("INSERT INTO r_mesas (mesa, unionmesa) VALUES ('8101', '8102');
            INSERT INTO r_cuentasPorComensal (mesa, comensal, importe, impresa, descuento) VALUES ('8101', 1, 200, 0, 0), ('8101', 2, 50, 0, 0), ('8102', 3, 30, 1, 0);
            INSERT INTO r_comandas (mesa, comensal, articulo, precio) VALUES ('8101', 1, 'P081A', 200), ('8101', 2, 'P081B', 50), ('8102', 3, 'P081B', 30);
            INSERT INTO r_menu (articulo, descripcion1) VALUES ('P081A', 'Filete'), ('P081B', 'Sopa');
            INSERT INTO estaciones (estacion, ImpFact) VALUES ('P081', 'P081')")
        ' The old ticket is removed so a test never reads a print from an earlier run.
        File.Delete(impresion)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every fixture row is keyed by the two table numbers, the P081 article prefix or station
        ' P081, so cleanup touches nothing else.
        Db("DELETE FROM r_mesas WHERE mesa IN ('8101', '8102'); DELETE FROM r_cuentasPorComensal WHERE mesa IN ('8101', '8102'); DELETE FROM r_comandas WHERE mesa IN ('8101', '8102');
            DELETE FROM r_menu WHERE articulo LIKE 'P081%'; DELETE FROM estaciones WHERE estacion = 'P081'")
    End Sub

    ' Loads the script as the engine does with the parameters MESAS (088) hands it and shows its form; drive
    ' works it once it is up. Gives whether the form closed itself.
    Private Shared Function Run(drive As Action(Of Form), Optional propinas As String = "?txtPropina1=10?txtPropina2=0") As Boolean
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "SELECCTARESTAURANT.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        f.Uid = "SUP"
        f.Estacion = "P081"
        ' txtPropina1 is the tip percent and txtPropina2 the fixed tip; tests pass their own pair
        ' to choose which tip rule applies.
        f.MyParameters = "?Mesa=8101" & propinas & "?txtMesero=JUAN"
        ' Stays True only when the Shown handler finds the form hidden after drive, that is, when
        ' the script closed it itself.
        Dim cerrada As Boolean = True
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' Every 100 ms any other visible form, such as a message box,
                                   ' is closed as a user would, so a modal dialog cannot block
                                   ' drive.
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).Where(Function(x) x.Name <> "SELECCTARESTAURANT").ToList
                                       w.Close()
                                   Next
                               End Sub
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(CType(s, Form))
                                                 ' Read before the forced Close below, so it tells
                                                 ' whether the script hid the form during drive.
                                                 cerrada = Not CType(s, Form).Visible
                                                 ' Closing the form once drive is done is what lets
                                                 ' the script's form end and the test go on.
                                                 CType(s, Form).Close()
                                             End Sub
            t.Start()
            f.Main()
        End Using
        Return cerrada
    End Function

    Private Shared Function Botones(w As Form) As String()
        ' Lists the visible buttons among btnVenta1 to btnVenta8 as "name text", with the text's
        ' line breaks flattened to spaces so each bill compares as one string.
        Return Enumerable.Range(1, 8).Select(Function(i) w.Controls("btnVenta" & i)).Where(Function(b) b.Visible).Select(Function(b) b.Name & " " & b.Text.Replace(ControlChars.CrLf, " ")).ToArray
    End Function

    Private Shared Sub Clic(w As Form, nombre As String)
        CType(w.Controls(nombre), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub Load_lists_the_unprinted_bills_of_the_table_and_its_joined_table_and_pages_them()
        ' Diner 3 of the joined table is made unprinted so it joins the list.
        Db("UPDATE r_cuentasPorComensal SET impresa = 0 WHERE mesa = '8102'")
        Dim lista As String() = Nothing, pagina As String() = Nothing
        Run(Sub(w)
                lista = Botones(w)
                ' After btnArriba the same three bills sit one button lower (btnVenta2 to
                ' btnVenta4), as the second assertion checks.
                Clic(w, "btnArriba")
                pagina = Botones(w)
            End Sub)
        Assert.Equal({"btnVenta1 Comensal: 1,  Importe: $200.00", "btnVenta2 Comensal: 2,  Importe: $50.00", "btnVenta3 Comensal: 3,  Importe: $30.00"}, lista)
        Assert.Equal({"btnVenta2 Comensal: 1,  Importe: $200.00", "btnVenta3 Comensal: 2,  Importe: $50.00", "btnVenta4 Comensal: 3,  Importe: $30.00"}, pagina)
    End Sub

    <Fact>
    Public Sub A_table_never_joined_lists_its_unprinted_bills()
        ' With no join only 8101's bills are listed; diner 3 of 8102 drops out.
        Db("UPDATE r_mesas SET unionmesa = NULL WHERE mesa = '8101'")
        Dim lista As String() = Nothing
        Run(Sub(w) lista = Botones(w))
        Assert.Equal({"btnVenta1 Comensal: 1,  Importe: $200.00", "btnVenta2 Comensal: 2,  Importe: $50.00"}, lista)
    End Sub

    <Fact>
    Public Sub A_bill_is_marked_printed_with_its_discount_and_printed_with_the_percent_tip_and_the_last_one_closes_the_form()
        Dim abierta As New List(Of Boolean)
        Dim cerrada = Run(Sub(w)
                              ' Choosing the 20 % discount and then diner 1: 200 less 40 is 160,
                              ' the 10 % tip is 16, the total is 176; diner 2 prints later with no
                              ' discount, 50 plus a tip of 5 is 55.
                              Clic(w, "btnDesc2")
                              Clic(w, "btnVenta1")
                              ' After the first bill the form is still up, because diner 2 is
                              ' still unprinted.
                              abierta.Add(w.Visible)
                              ' The printed bill has left the list, so btnVenta1 now holds diner
                              ' 2; printing the last bill makes the form close itself.
                              Clic(w, "btnVenta1")
                          End Sub)
        Assert.Equal({True}, abierta)
        Assert.True(cerrada)
        Dim t = Db("SELECT comensal, descuento, impresa FROM r_cuentasPorComensal WHERE mesa = '8101' ORDER BY comensal")
        Assert.Equal({20D, 0D}, {CDec(t.Rows(0)("descuento")), CDec(t.Rows(1)("descuento"))})
        Assert.Equal({1, 1}, {t.Rows(0)("impresa"), t.Rows(1)("impresa")})
        Dim texto = File.ReadAllText(impresion)
        ' Diner 1: 200 less 20 % is 160, and 10 % of that is the tip; the discount is for that bill only.
        Assert.Contains("Filete :  $200.00" & vbCrLf & "Descuento aplicado: 20%", texto)
        Assert.Contains("Descuento: $40.00", texto)
        Assert.Contains("Propina: $16.00", texto)
        Assert.Contains("Total: $176.00", texto)
        Assert.Contains("Total: $55.00", texto)
    End Sub

    <Fact>
    Public Sub Without_a_percent_the_fixed_tip_is_split_among_all_the_diners_of_the_joined_tables()
        ' No percent and a fixed tip of 90 over the three diners of tables 8101 and 8102 (printed
        ' diner 3 included) gives 30 each; diner 2 pays 50 plus 30, which is 80.
        Run(Sub(w) Clic(w, "btnVenta2"), "?txtPropina1=0?txtPropina2=90")
        Dim texto = File.ReadAllText(impresion)
        Assert.Contains("Comensal:  2", texto)
        Assert.Contains("Propina: $30.00", texto)
        Assert.Contains("Total: $80.00", texto)
    End Sub
End Class
