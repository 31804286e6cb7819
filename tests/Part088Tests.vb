Imports System.Reflection
Imports System.Windows.Forms

''' <summary>088_part: the operation screen of a restaurant table (form MESAS): its state, the dishes the diners
''' order, the kitchen tickets, and closing the bill into a pending sale.</summary>
Public Class Part088Tests
    Implements IDisposable

    ''' <summary>
    ''' The kitchen and ticket printers are expected to write their output here as text files named
    ''' after the Windows printer.
    ''' </summary>
    Private ReadOnly impresiones As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print")

    Public Sub New()
        ' Cleanup runs first, so rows left by an aborted earlier run cannot collide with the
        ' inserts below.
        Dispose()
        ' Table 8801 is in use by waiter JUAN with 2 diners and a 10 percent tip. It has one menu
        ' dish, Tacos at 58, routed to printer P088COC, whose Windows printer is P088K, and its
        ' product carries a 16 percent tax. The station P088 has its own ticket and invoice
        ' printers.
        Db("INSERT INTO r_mesas (mesa, unionmesa, estado, activa, mesero, comensales, propina_porcentaje, propina_importe, impresora) VALUES ('8801', '', 'EN USO', 1, 'JUAN', 2, 10, 0, '');
            INSERT INTO r_clasificacion (clasificacion, descripcion) VALUES ('P088 PLATOS', 'Platos');
            INSERT INTO r_menu (id, articulo, descripcion1, precio, impresora, clasificacion) VALUES (88001, 'P088A', 'Tacos', 58, 'P088COC', 'P088 PLATOS');
            INSERT INTO r_impresoras (impresora, impresora_windows) VALUES ('P088COC', 'P088K');
            INSERT INTO prods (articulo, descrip, impuesto) VALUES ('P088A', 'Tacos', 'P088IVA');
            INSERT INTO impuestos (impuesto, valor) VALUES ('P088IVA', 16);
            INSERT INTO estaciones (estacion, pticket, ImpFact) VALUES ('P088', 'P088T', 'P088F');
            INSERT INTO usuarios (usuario, nombre, area, supervisor) VALUES ('P088U', 'Mesero', 'MESEROS', '1')")
        ' Old printer files are removed, so the Contains check only sees what this test printed.
        For Each f In {"P088K.txt", "P088T.txt", "P088F.txt"}
            File.Delete(Path.Combine(impresiones, f))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Child rows (diner selections, sale lines) are deleted before the rows they refer to, by
        ' the order of the statements.
        Db("DELETE FROM r_seleccioncomensal WHERE id_comanda IN (SELECT id FROM r_comandas WHERE mesa = '8801'); DELETE FROM r_comandas WHERE mesa = '8801'; DELETE FROM r_mesas WHERE mesa = '8801';
            DELETE FROM r_clasificacion WHERE clasificacion = 'P088 PLATOS'; DELETE FROM r_menu WHERE articulo LIKE 'P088%'; DELETE FROM r_impresoras WHERE impresora = 'P088COC';
            DELETE FROM prods WHERE articulo LIKE 'P088%'; DELETE FROM impuestos WHERE impuesto = 'P088IVA'; DELETE FROM estaciones WHERE estacion = 'P088'; DELETE FROM usuarios WHERE usuario = 'P088U';
            DELETE FROM partvta WHERE venta IN (SELECT venta FROM ventas WHERE usuario = 'P088U'); DELETE FROM ventas WHERE usuario = 'P088U'")
    End Sub

    ' Shows the script's form as the engine does with ?Mesa=; drive works it once it is up. A question box is
    ' answered with the next of respuestas (No when none is left); other forms (MENSAJE, option dialogs) are closed.
    Private Shared Function Run(drive As Action(Of Object), ParamArray respuestas As DialogResult()) As Boolean
        Dim f As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "088_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        f.Uid = "P088U"
        f.Estacion = "P088"
        f.MyParameters = "?Mesa=8801"
        ' Answers are consumed in order, one per question box, so respuestas must follow the order
        ' in which the script asks.
        Dim cola As New Queue(Of DialogResult)(respuestas)
        ' Forms already handled are skipped on later ticks, so a box that is still visible is not
        ' clicked or closed twice.
        Dim cerradas As New List(Of Form)
        ' Stays True if Shown never fires; otherwise Shown overwrites it with whether drive left
        ' the form visible.
        Dim cerrada As Boolean = True
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' The MESAS form is excluded because it is the one drive
                                   ' operates.
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).Where(Function(x) x.Name <> "MESAS" AndAlso Not cerradas.Contains(x)).ToList
                                       ' A form with a Yes button is taken for a question box; any
                                       ' other form is simply closed.
                                       Dim si = w.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Yes")
                                       If si IsNot Nothing Then
                                           Dim r = If(cola.Count > 0, cola.Dequeue, DialogResult.No)
                                           ' The button whose text equals the answer's name (Yes,
                                           ' No) is clicked; First throws if the box has no such
                                           ' button.
                                           w.Controls.OfType(Of Button).First(Function(b) b.Text = r.ToString).PerformClick()
                                       Else
                                           w.Close()
                                       End If
                                       cerradas.Add(w)
                                   Next
                               End Sub
            ' drive runs inside Shown, after Load has filled the form, while the timer keeps
            ' answering the boxes that drive's clicks open modally.
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(s)
                                                 ' A form that closed itself during drive, as after
                                                 ' closing the bill, is no longer visible; the Cerrar
                                                 ' tests read this as true.
                                                 cerrada = Not CType(s, Form).Visible
                                                 CType(s, Form).Close()
                                             End Sub
            t.Start()
            ' Main returns only once the form closes, which the Close call in Shown ensures after
            ' drive.
            f.Main()
        End Using
        ' Mono's message boxes are not disposed when they close; their finalizer would fail at exit.
        cerradas.ForEach(Sub(w) w.Dispose())
        Return cerrada
    End Function

    Private Shared Sub Clic(f As Object, nombre As String)
        ' Only direct children of the form are searched, so the button must not sit inside a
        ' container.
        CType(CType(f, Form).Controls(nombre), Button).PerformClick()
    End Sub

    Private Shared Function Filas(sql As String) As String()
        ' Each row becomes its values joined by |, for example P088A|2|58.00|0, so assertions
        ' compare whole rows as strings.
        Return Db(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub Load_shows_the_table_and_its_menu_and_a_dish_is_added_for_a_diner()
        Dim vistos As New List(Of String)
        Run(Sub(f)
                ' Read before any click, so it reflects what Load put on screen from r_mesas.
                vistos.Add(f.Controls("txtMesero").Text & "|" & f.Controls("txtComensales").Text & "|" & f.Text)
                Clic(f, "btnClasificacion1")
                ' The selected dish text begins with the menu id 88001 before the colon.
                f.Controls("txtPlatilloSeleccionado").Text = "88001: Tacos"
                ' The diner button picks diner 2, which the saved row then carries in comensal.
                Clic(f, "btnComensal2")
                Clic(f, "btnAgregar")
            End Sub)
        Assert.Equal("JUAN|2|Operacion de mesa: 8801", vistos(0))
        ' The new line is saved unconfirmed (0) and carries the menu price.
        Assert.Equal({"P088A|2|58.00|0"}, Filas("SELECT articulo, comensal, precio, confirmado FROM r_comandas WHERE mesa = '8801'"))
        Assert.Equal({"EN USO"}, Filas("SELECT estado FROM r_mesas WHERE mesa = '8801'"))
    End Sub

    <Fact>
    Public Sub Confirmar_prints_the_unconfirmed_dishes_on_their_kitchen_printer_and_marks_them_confirmed()
        Db("INSERT INTO r_comandas (mesa, comensal, articulo, precio, confirmado) VALUES ('8801', 1, 'P088A', 58, 0)")
        ' The single queued Yes answers the question shown before printing.
        Run(Sub(f) Clic(f, "btnConfirmar"), DialogResult.Yes)
        Assert.Equal({"1"}, Filas("SELECT confirmado FROM r_comandas WHERE mesa = '8801'"))
        ' The file name follows the dish's printer chain: P088COC maps to Windows printer P088K.
        Assert.Contains("Tacos", File.ReadAllText(Path.Combine(impresiones, "P088K.txt")))
    End Sub

    <Fact>
    Public Sub Cerrar_turns_the_tables_dishes_into_a_pending_sale_and_frees_the_table()
        Db("INSERT INTO r_comandas (mesa, comensal, articulo, precio, confirmado) VALUES ('8801', 1, 'P088A', 58, 1), ('8801', 1, 'P088A', 58, 1)")
        Db("UPDATE r_mesas SET mesero = 'P088' WHERE mesa = '8801'")
        ' Two answers are given, Yes and then No, consumed in the order the boxes appear.
        Dim cerrada = Run(Sub(f) Clic(f, "btnCerrar"), DialogResult.Yes, DialogResult.No)
        Assert.True(cerrada)
        ' Closing empties the table's dishes and leaves the table LIMPIA.
        Assert.Empty(Filas("SELECT * FROM r_comandas WHERE mesa = '8801'"))
        Assert.Equal({"LIMPIA"}, Filas("SELECT estado FROM r_mesas WHERE mesa = '8801'"))
        Dim v = Db("SELECT venta, tipo_doc, estado FROM ventas WHERE usuario = 'P088U'")
        Assert.Equal(1, v.Rows.Count)
        Assert.Equal({"PE", "PE"}, {v.Rows(0)("tipo_doc"), v.Rows(0)("estado")})
        ' Each of the two identical dish rows becomes its own sale line; they are not merged.
        Assert.Equal(2, Db("SELECT * FROM partvta WHERE venta = @p0 AND articulo = 'P088A'", v.Rows(0)("venta")).Rows.Count)
    End Sub

    <Fact>
    Public Sub Cerrar_as_one_bill_for_several_diners_and_charged_now_keeps_the_cents_of_the_tip_and_frees_the_table()
        Db("INSERT INTO r_comandas (mesa, comensal, articulo, precio, confirmado) VALUES ('8801', 1, 'P088A', 58.5, 1), ('8801', 2, 'P088A', 41, 1)")
        ' Three answers in order: Yes, No, Yes; the third is the path the test name calls charged
        ' now.
        Assert.True(Run(Sub(f) Clic(f, "btnCerrar"), DialogResult.Yes, DialogResult.No, DialogResult.Yes))
        ' The dishes total 58.5 + 41 = 99.5, and the table's 10 percent tip gives 9.95; the cents
        ' are kept, compared to two decimals.
        Assert.Equal(9.95, CDbl(Db("SELECT propina FROM ventas WHERE usuario = 'P088U'").Rows(0)(0)), 2)
        ' On this path the table is also left inactive (activa 0).
        Assert.Equal({"LIMPIA|0"}, Filas("SELECT estado, activa FROM r_mesas WHERE mesa = '8801'"))
    End Sub

    <Fact>
    Public Sub A_table_with_dishes_cannot_be_set_free()
        Db("INSERT INTO r_comandas (mesa, comensal, articulo, precio, confirmado) VALUES ('8801', 1, 'P088A', 58, 1)")
        ' No answers are queued, so any question box gets No.
        Dim cerrada = Run(Sub(f) Clic(f, "btnLista"))
        ' The table still has a confirmed dish, so the form stays open and r_mesas is left
        ' unchanged.
        Assert.False(cerrada)
        Assert.Equal({"EN USO|1"}, Filas("SELECT estado, activa FROM r_mesas WHERE mesa = '8801'"))
    End Sub
End Class
