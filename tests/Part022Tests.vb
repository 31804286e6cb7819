Imports System.Windows.Forms

''' <summary>022_part: a base tax and the component rates (federal or local) that add up to it.</summary>
Public Class Part022Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' Base P022 is worth 16 and has one component: IVA, +, 16, Federal.
        Db("INSERT INTO impuestos (impuesto, valor, descrip) VALUES ('P022', 16, 'IVA P022');
            INSERT INTO detalleImpuestos (impuestoBase, impuesto, operacion, tasa, ambito) VALUES ('P022', 'IVA', '+', 16, 'Federal')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The prefix covers P022 and the P02N base that one test creates.
        Db("DELETE FROM impuestos WHERE impuesto LIKE 'P02%'; DELETE FROM detalleImpuestos WHERE impuestoBase LIKE 'P02%'")
    End Sub

    ' Shows the form as Main does with the caller's user; drive works it, and any other form (MENSAJE,
    ' PREGUNTA) is closed as a user would. Gives whether the form closed itself.
    Private Shared Function Run(drive As Action(Of Form)) As Boolean
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "022_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        ' U022 is the user that Aceptar stores with the base, read by the form from these
        ' parameters.
        f.MyParameters = "?Usuario=U022?Estacion=CAJA1"
        ' False unless the Shown handler sees the form end itself.
        Dim cerrada As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' Closing a PREGUNTA this way leaves it without a yes, which
                                   ' the Eliminar test relies on.
                                   For Each w In FormasAbiertas().Where(Function(x) x.Name <> "frmDetalleImpuestos").ToList
                                       w.Close()
                                   Next
                               End Sub
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(CType(s, Form))
                                                 cerrada = Not CType(s, Form).Visible OrElse CType(s, Form).DialogResult <> DialogResult.None
                                                 CType(s, Form).Close()
                                             End Sub
            t.Start()
            f.Main()
        End Using
        Return cerrada
    End Function

    ' Types the base tax and presses Enter, as the user picks it.
    Private Shared Sub Base(w As Form, impuesto As String)
        ' The text goes in first, since the handler reads the box when Enter arrives.
        w.Controls("txtImpuestoFinal").Text = impuesto
        ' The handler is private, so it is found by reflection and called with the text box as
        ' sender.
        w.GetType.GetMethod("txtImpuestoFinal_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(w, {w.Controls("txtImpuestoFinal"), New KeyEventArgs(Keys.Enter)})
    End Sub

    Private Shared Sub Agrega(w As Form, impuesto As String, tasa As String, ambito As String)
        w.Controls("txtImpuesto").Text = impuesto
        w.Controls("txtTasa").Text = tasa
        ' Passing anything but the two radio names leaves both unchecked; this is how a component
        ' without a scope is made.
        CType(w.Controls("rbnFederal"), RadioButton).Checked = ambito = "rbnFederal"
        CType(w.Controls("rbnLocal"), RadioButton).Checked = ambito = "rbnLocal"
        CType(w.Controls("btnAdd"), Button).PerformClick()
    End Sub

    Private Shared Function Grid(w As Form) As String()
        ' Joins each row's cells after the first with |, so a row reads
        ' impuesto|operacion|tasa|ambito as the tests expect.
        Return CType(w.Controls("dgvDetalle"), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Skip(1).Select(Function(c) c.Value))).ToArray
    End Function

    <Fact>
    Public Sub Picking_a_base_tax_shows_its_description_stored_rate_and_components()
        Dim vista As String() = Nothing
        Run(Sub(w)
                Base(w, "P022")
                vista = {w.Controls("txtTasaTotal").Text, w.Controls("TextBox1").Text, String.Join(";", Grid(w))}
            End Sub)
        ' The rate total with two decimals, the stored description, and the one stored component.
        Assert.Equal({"16.00", "IVA P022", "IVA|+|16.00|Federal"}, vista)
    End Sub

    <Fact>
    Public Sub Aceptar_saves_the_base_with_the_summed_rate_and_the_caller_as_user_then_each_component()
        Dim cerrada = Run(Sub(w)
                              Base(w, "P022")
                              Agrega(w, "IEPS", "8", "rbnLocal")
                              CType(w.Controls("btnAceptar"), Button).PerformClick()
                          End Sub)
        Assert.True(cerrada)
        Dim b = Db("SELECT valor, descrip, usuario FROM impuestos WHERE impuesto = 'P022'").Rows(0)
        ' 16 from IVA plus 8 from IEPS gives 24. The description is kept, and the user comes from
        ' the parameters.
        Assert.Equal({24.0, "IVA P022", "U022"}, {CDbl(b(0)), b(1), b(2)})
        ' Components are in id order: the stored IVA first, then IEPS saved as a Local component.
        Assert.Equal({"IVA|+|16.00|Federal", "IEPS|+|8.00|Local"}, Db("SELECT impuesto, operacion, tasa, ambito FROM detalleImpuestos WHERE impuestoBase = 'P022' ORDER BY id").Rows.Cast(Of DataRow).Select(Function(r) String.Format("{0}|{1}|{2:0.00}|{3}", r.ItemArray)).ToArray)
    End Sub

    <Fact>
    Public Sub A_new_base_tax_is_saved_under_the_description_typed()
        Run(Sub(w)
                ' P02N has no stored row, so its description is typed in.
                Base(w, "P02N")
                w.Controls("TextBox1").Text = "NUEVO P022"
                Agrega(w, "ISR", "10", "rbnFederal")
                CType(w.Controls("btnAceptar"), Button).PerformClick()
            End Sub)
        ' With one ISR component of 10, the new base is worth 10.
        Assert.Equal(1, Db("SELECT * FROM impuestos WHERE impuesto = 'P02N' AND descrip = 'NUEVO P022' AND valor = 10").Rows.Count)
        Assert.Equal(1, Db("SELECT * FROM detalleImpuestos WHERE impuestoBase = 'P02N' AND impuesto = 'ISR' AND ambito = 'Federal'").Rows.Count)
    End Sub

    <Fact>
    Public Sub A_component_without_name_rate_above_zero_or_scope_is_refused()
        Dim vista As String() = Nothing
        Run(Sub(w)
                Base(w, "P022")
                ' In order: no name, a rate of 0, a rate that is not a number, and no scope. Each
                ' is refused with a message that the timer closes.
                Agrega(w, "", "8", "rbnLocal")
                Agrega(w, "IEPS", "0", "rbnLocal")
                Agrega(w, "IEPS", "x", "rbnLocal")
                Agrega(w, "IEPS", "8", "")
                vista = {w.Controls("txtTasaTotal").Text, CStr(Grid(w).Length)}
            End Sub)
        ' The total and the grid are as they were before the four attempts.
        Assert.Equal({"16.00", "1"}, vista)
    End Sub

    <Fact>
    Public Sub Double_click_moves_a_component_to_the_inputs_and_deletes_it_saving_the_new_total()
        Dim vista As String() = Nothing
        Run(Sub(w)
                Base(w, "P022")
                ' Row 0, column 1, with Nothing as sender; called by reflection because the
                ' handler is private.
                w.GetType.GetMethod("dgvDetalle_CellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(w, {Nothing, New DataGridViewCellEventArgs(1, 0)})
                vista = {w.Controls("txtImpuesto").Text, w.Controls("txtTasa").Text, CStr(CType(w.Controls("rbnFederal"), RadioButton).Checked), CStr(Grid(w).Length)}
            End Sub)
        ' The component's values go back into the inputs with Federal checked, and the grid is
        ' left empty.
        Assert.Equal({"IVA", "16.00", "True", "0"}, vista)
        Assert.Equal(0, Db("SELECT * FROM detalleImpuestos WHERE impuestoBase = 'P022'").Rows.Count)
        ' The deletion is saved at once, leaving the base worth 0 with no components.
        Assert.Equal(0.0, CDbl(Db("SELECT valor FROM impuestos WHERE impuesto = 'P022'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Eliminar_deletes_nothing_unless_the_question_is_answered_yes()
        Run(Sub(w)
                Base(w, "P022")
                ' The question is closed by the timer, not answered yes.
                CType(w.Controls("btnEliminarPartida"), Button).PerformClick()
            End Sub)
        Assert.Equal(1, Db("SELECT * FROM detalleImpuestos WHERE impuestoBase = 'P022'").Rows.Count)
    End Sub

    <Fact>
    Public Sub Aceptar_without_a_base_tax_saves_nothing_and_stays_open()
        ' No base tax is typed before adding the component and pressing Aceptar.
        Dim cerrada = Run(Sub(w)
                              Agrega(w, "IEPS", "8", "rbnLocal")
                              CType(w.Controls("btnAceptar"), Button).PerformClick()
                          End Sub)
        Assert.False(cerrada)
        ' Nothing is stored under an empty base.
        Assert.Equal(0, Db("SELECT * FROM detalleImpuestos WHERE impuesto = 'IEPS' AND impuestoBase = ''").Rows.Count)
    End Sub
End Class
