Imports System.Windows.Forms

''' <summary>021_part (RES_SELECTVENTARESTAURANT): charges the pending sales of a restaurant table (and of
''' the table joined to it) one by one or all in one, printing the bill on the station's ticket printer.</summary>
Public Class Part021Tests
    Implements IDisposable

    ''' <summary>
    ''' The station's ticket printer, P021, writes its output here.
    ''' </summary>
    Private ReadOnly impresion As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P021.txt")

    Public Sub New()
        Dispose()
        ' Table 921 is joined to 922. 921 holds sales 92101 (diner 1, 100) and 92102 (diner 2,
        ' 50.5), and 922 holds 92103 (20). Diner 2 of 921 has a 10% discount, 92102's line has a
        ' discount of 10, and station P021 prints on P021.
        Db("INSERT INTO r_mesas (mesa, unionmesa, estado, activa, mesero) VALUES ('921', '922', 'OCUPADA', 1, 'P021');
            INSERT INTO r_mesas (mesa, unionmesa, estado, activa, mesero) VALUES ('922', '', 'OCUPADA', 1, 'P021');
            INSERT INTO r_ventasPorCobrar (mesa, venta, comensal, importe) VALUES ('921', 92101, 1, 100);
            INSERT INTO r_ventasPorCobrar (mesa, venta, comensal, importe) VALUES ('921', 92102, 2, 50.5);
            INSERT INTO r_ventasPorCobrar (mesa, venta, comensal, importe) VALUES ('922', 92103, 1, 20);
            INSERT INTO r_cuentasPorComensal (mesa, comensal, descuento) VALUES ('921', 2, 10);
            INSERT INTO ventas (venta, f_emision, cliente, usuhora, usuario, importe, impuesto, propina) VALUES (92101, '2026-12-15', 'P021', '10:00', 'SUP', 100, 16, 5);
            INSERT INTO ventas (venta, f_emision, cliente, usuhora, usuario, importe, impuesto, propina) VALUES (92102, '2026-12-15', 'P021', '10:05', 'SUP', 50.5, 8, 0);
            INSERT INTO ventas (venta, f_emision, cliente, usuhora, usuario, importe, impuesto, propina) VALUES (92103, '2026-12-15', 'P021', '10:07', 'SUP', 20, 3.2, 0);
            INSERT INTO partvta (id_salida, venta, articulo, descuento) VALUES (92101, 92101, 'P021A', 0);
            INSERT INTO partvta (id_salida, venta, articulo, descuento) VALUES (92102, 92102, 'P021B', 10);
            INSERT INTO estaciones (estacion, pticket) VALUES ('P021', 'P021')")
        ' Removed so that a test can tell whether anything was printed.
        File.Delete(impresion)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sale and line ids are kept within 92100-92199, so the range deletes catch every row this
        ' class adds.
        Db("DELETE FROM r_mesas WHERE mesa IN ('921', '922'); DELETE FROM r_ventasPorCobrar WHERE mesa IN ('921', '922'); DELETE FROM r_cuentasPorComensal WHERE mesa IN ('921', '922');
            DELETE FROM ventas WHERE venta BETWEEN 92100 AND 92199; DELETE FROM partvta WHERE id_salida BETWEEN 92100 AND 92199; DELETE FROM estaciones WHERE estacion = 'P021'")
    End Sub

    ' Loads the script as the engine does and shows its form; drive works it once it is up, and any
    ' other form (the MENSAJE it shows) is closed as a user would. Gives whether the form closed itself.
    Private Shared Function Run(drive As Action(Of Form)) As Boolean
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "RES_SELECTVENTARESTAURANT.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        f.Uid = "SUP"
        f.Estacion = "P021"
        ' The caller's table; its sales and those of the table joined to it are listed.
        f.MyParameters = "?Mesa=921"
        ' Stays True if the Shown handler never runs, as when Main returns without showing the
        ' form.
        Dim cerrada As Boolean = True
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' On each 100 ms tick every other open form, such as the
                                   ' MENSAJE after a charge, is closed. ToList takes a copy before
                                   ' any form is closed.
                                   For Each w In FormasAbiertas().Where(Function(x) x.Name <> "SELECTVENTARESYAURANT").ToList
                                       w.Close()
                                   Next
                               End Sub
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(CType(s, Form))
                                                 ' If drive left the form hidden or gave it a
                                                 ' DialogResult, the form ended itself. This is read
                                                 ' before the test's own Close.
                                                 cerrada = Not CType(s, Form).Visible OrElse CType(s, Form).DialogResult <> DialogResult.None
                                                 ' Closing here lets Main return.
                                                 CType(s, Form).Close()
                                             End Sub
            t.Start()
            f.Main()
        End Using
        Return cerrada
    End Function

    Private Shared Function Botones(w As Form) As String()
        ' Only the visible buttons among btnVenta1 to btnVenta8, each text put on one line.
        Return Enumerable.Range(1, 8).Select(Function(i) w.Controls("btnVenta" & i)).Where(Function(b) b.Visible).Select(Function(b) b.Text.Replace(ControlChars.NewLine, " ")).ToArray
    End Function

    Private Shared Sub Clic(w As Form, nombre As String)
        CType(w.Controls(nombre), Button).PerformClick()
    End Sub

    Private Shared Function Pendientes() As Integer()
        Return Db("SELECT venta FROM r_ventasPorCobrar WHERE mesa IN ('921', '922') ORDER BY venta").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray
    End Function

    <Fact>
    Public Sub Load_lists_the_sales_of_the_table_and_its_joined_table_each_with_its_diners_discount()
        Dim lista As String() = Nothing
        Run(Sub(w) lista = Botones(w))
        ' Amounts have two decimals, and the discount is the diner's, from r_cuentasPorComensal.
        ' The joined table's sale, 92103, follows 921's sales.
        Assert.Equal({"Venta: 92101,  Comensal: 1 Importe sin desc: 100.00 Descuento: 0 %",
                      "Venta: 92102,  Comensal: 2 Importe sin desc: 50.50 Descuento: 10 %",
                      "Venta: 92103,  Comensal: 1 Importe sin desc: 20.00 Descuento: 0 %"}, lista)
    End Sub

    <Fact>
    Public Sub Load_lists_the_sales_of_a_table_joined_to_none()
        ' NULL instead of '' for no joined table.
        Db("UPDATE r_mesas SET unionmesa = NULL WHERE mesa = '921'")
        Dim lista As String() = Nothing
        Run(Sub(w) lista = Botones(w))
        ' Characters 7 to 11 of each text are the sale number after 'Venta: '.
        Assert.Equal({"92101", "92102"}, lista.Select(Function(b) b.Substring(7, 5)).ToArray)
    End Sub

    <Fact>
    Public Sub Arriba_moves_the_sales_one_button_on_and_Abajo_back()
        Dim vistas As New List(Of String)
        ' Records the first four buttons as sale numbers, with '-' for a hidden one.
        Dim vista = Sub(w As Form) vistas.Add(String.Join("/", Enumerable.Range(1, 4).Select(Function(i) If(w.Controls("btnVenta" & i).Visible, w.Controls("btnVenta" & i).Text.Substring(7, 5), "-"))))
        Run(Sub(w)
                Clic(w, "btnArriba")
                vista(w)
                Clic(w, "btnAbajo")
                vista(w)
            End Sub)
        ' Arriba leaves btnVenta1 empty and shifts each sale one button on. Abajo undoes it,
        ' leaving btnVenta4 empty.
        Assert.Equal({"-/92101/92102/92103", "92101/92102/92103/-"}, vistas)
    End Sub

    <Fact>
    Public Sub Charging_a_sale_takes_it_off_the_table_and_prints_its_bill_on_the_stations_printer()
        ' btnVenta2 holds 92102, the discounted diner's sale.
        Dim cerrada = Run(Sub(w) Clic(w, "btnVenta2"))
        Assert.False(cerrada)
        ' Only the charged sale leaves the pending list, and the form stays open for the rest.
        Assert.Equal({92101, 92103}, Pendientes())
        Dim texto = File.ReadAllText(impresion)
        ' The bill's estacion field carries the table number.
        Assert.Contains("estacion: 921", texto)
        Assert.Contains("92102 | ", texto)
        ' 58.5 equals 92102's stored importe of 50.5 plus impuesto of 8, with no tip.
        Assert.Contains("| SUP | 58.5", texto)
        ' 921 still has 92101 pending, so it stays occupied.
        Assert.Equal("OCUPADA", Db("SELECT estado FROM r_mesas WHERE mesa = '921'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub Charging_the_last_sale_frees_both_joined_tables_and_closes()
        ' Leaves 92103 on table 922 as the only pending sale of the pair.
        Db("DELETE FROM r_ventasPorCobrar WHERE venta IN (92101, 92102)")
        Dim cerrada = Run(Sub(w) Clic(w, "btnVenta1"))
        Assert.True(cerrada)
        Assert.Empty(Pendientes())
        ' Both joined tables are freed: LIMPIA, inactive and with no waiter.
        Assert.Equal(2, Db("SELECT * FROM r_mesas WHERE mesa IN ('921', '922') AND estado = 'LIMPIA' AND activa = 0 AND mesero = ''").Rows.Count)
        ' 921's per-diner discounts are removed with it.
        Assert.Equal(0, Db("SELECT * FROM r_cuentasPorComensal WHERE mesa = '921'").Rows.Count)
        Assert.Contains("92103 | ", File.ReadAllText(impresion))
    End Sub

    <Fact>
    Public Sub Cobrar_en_una_moves_the_tables_lines_into_its_first_sale_without_discounts()
        Dim lista As String() = Nothing
        Run(Sub(w)
                Clic(w, "btnCobrarEnUna")
                lista = Botones(w)
            End Sub)
        ' 92102's line now belongs to 92101, the first sale.
        Assert.Equal({92101, 92101}, Db("SELECT venta FROM partvta WHERE id_salida IN (92101, 92102)").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray)
        Assert.Equal(0, Db("SELECT * FROM partvta WHERE venta = 92101 AND descuento <> 0").Rows.Count)
        ' Sale 92102 itself is gone, and 92103 on the joined table is not merged.
        Assert.Equal({92101, 92103}, Db("SELECT venta FROM ventas WHERE venta BETWEEN 92100 AND 92199 ORDER BY venta").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray)
        Assert.Equal({92103}, Pendientes())
        ' One button remains, for 92103, and no bill is printed.
        Assert.Single(lista)
        Assert.False(File.Exists(impresion))
    End Sub
End Class
