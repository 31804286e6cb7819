Imports System.Reflection
Imports System.Windows.Forms

''' <summary>141_part: price capture grid over prods (by line, family, stock; with or without tax).</summary>
Public Class Part141Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' The 16 percent tax is linked to both products below, so prices shown with tax are 1.16
        ' times precio1.
        Db("INSERT INTO impuestos (impuesto, valor) VALUES ('P141IVA', 16)")
        Db("INSERT INTO lineas (linea, descrip) VALUES ('P141L', 'P141 linea')")
        ' Both products share line P141L; P141A has stock 5 and P141B has none, which is what the
        ' existencias filter tells apart.
        Db("INSERT INTO prods (articulo, descrip, linea, familia, impuesto, precio1, existencia) VALUES ('P141A', 'P141 agua', 'P141L', 'P141F', 'P141IVA', 100, 5), ('P141B', 'P141 bolsa', 'P141L', 'P141F', 'P141IVA', 10, 0)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM prods WHERE articulo LIKE 'P141%'")
        Db("DELETE FROM lineas WHERE linea LIKE 'P141%'")
        Db("DELETE FROM impuestos WHERE impuesto LIKE 'P141%'")
    End Sub

    ' Runs the script as the host does; once its form is up, act drives it and closes it, outside the
    ' timer so that the timer closes any other form (a message through MENSAJE) as a user would.
    Private Shared Function Run(act As Action(Of Form)) As String
        ' hecho makes sure act is queued only once, although capPrecios stays open across many
        ' ticks.
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       If w.Name <> "capPrecios" Then
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           ' BeginInvoke runs act after this tick returns, so a
                                           ' message shown while act works is closed by a later
                                           ' tick; btncerrar then closes the form.
                                           w.BeginInvoke(Sub()
                                                             act(w)
                                                             CType(w.Controls("btncerrar"), Button).PerformClick()
                                                         End Sub)
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' The script's return value is handed back; the first test expects an empty string.
            Return RunScript("141_part")
        End Using
    End Function

    Private Shared Sub Llama(w As Form, metodo As String, ParamArray args As Object())
        ' The form's private event handlers are called directly by reflection; for a wrong name
        ' GetMethod yields Nothing and the call then throws.
        w.GetType.GetMethod(metodo, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(w, args)
    End Sub

    Private Shared Function Filtra(w As Form, impuesto As Boolean, existencias As Boolean) As Dictionary(Of String, String)
        ' Setting the line and both check boxes and then pressing btnagregar reloads the grid. The
        ' result maps each article to the price text in its row, and ToDictionary throws if an
        ' article appears twice.
        w.Controls("DBLinea").Text = "P141L"
        CType(w.Controls("chkImpuesto"), CheckBox).Checked = impuesto
        CType(w.Controls("chkexistencias"), CheckBox).Checked = existencias
        CType(w.Controls("btnagregar"), Button).PerformClick()
        Return CType(w.Controls("DataGridView1"), DataGridView).Rows.Cast(Of DataGridViewRow).ToDictionary(Function(r) CStr(r.Cells("articulo").Value), Function(r) CStr(r.Cells("precio").Value))
    End Function

    ' Types a price into the row of an article and ends the edit, as the grid does.
    Private Shared Sub Captura(w As Form, articulo As String, precio As String)
        Dim g = CType(w.Controls("DataGridView1"), DataGridView)
        Dim r = g.Rows.Cast(Of DataGridViewRow).First(Function(x) CStr(x.Cells("articulo").Value) = articulo)
        ' Making the price cell current and raising CellEndEdit with column 2 and the row's index
        ' replays what the grid does when the user leaves the cell.
        g.CurrentCell = r.Cells("precio")
        r.Cells("precio").Value = precio
        Llama(w, "DataGridView1_CellEndEdit", g, New DataGridViewCellEventArgs(2, r.Index))
    End Sub

    Private Shared Function Precio(articulo As String) As Double
        ' The stored price is read straight from prods after Run has closed the form.
        Return CDbl(Db("SELECT precio1 FROM prods WHERE articulo = @p0", articulo).Rows(0)(0))
    End Function

    <Fact>
    Public Sub The_line_combo_lists_lines_and_the_grid_lists_the_lines_products_with_or_without_tax()
        ' The three dictionaries start as one shared empty instance and are replaced inside act;
        ' lineas stays Nothing if the drop-down handler never ran.
        Dim lineas As DataTable = Nothing, sinImp = New Dictionary(Of String, String), conImp = sinImp, conExist = sinImp, dibujado As Boolean
        Assert.Equal("", Run(Sub(w)
                                 Llama(w, "DBLinea_DropDown", w, EventArgs.Empty)
                                 lineas = CType(CType(w.Controls("DBLinea"), ComboBox).DataSource, DataTable)
                                 sinImp = Filtra(w, False, False)
                                 dibujado = Muestra(CType(w.Controls("DataGridView1"), DataGridView), 0, 2)
                                 conImp = Filtra(w, True, False)
                                 conExist = Filtra(w, False, True)
                             End Sub))
        Assert.Contains(lineas.Rows.Cast(Of DataRow), Function(r) CStr(r("linea")) = "P141L")
        ' Expected texts use the pattern #####0.00 under the current culture, so 100 becomes
        ' 100.00 with the local decimal separator.
        Assert.Equal((100D).ToString("#####0.00"), sinImp("P141A"))
        Assert.True(dibujado)
        ' With tax shown, 100 × 1.16 = 116 and 10 × 1.16 = 11.6.
        Assert.Equal((116D).ToString("#####0.00"), conImp("P141A"))
        Assert.Equal((11.6D).ToString("#####0.00"), conImp("P141B"))
        ' Only P141A remains with existencias checked, since P141B has stock 0.
        Assert.Equal({"P141A"}, conExist.Keys.ToArray)
    End Sub

    <Fact>
    Public Sub A_typed_price_is_saved_net_of_tax_when_tax_is_shown_and_an_unreadable_one_is_not_saved()
        Run(Sub(w)
                Filtra(w, True, False)
                ' A price of 232 typed while tax is shown must be stored as 232 / 1.16 = 200.
                Captura(w, "P141A", (232D).ToString)
                Filtra(w, False, False)
                ' With tax hidden, 12.5 is expected to be stored as typed.
                Captura(w, "P141B", (12.5D).ToString)
                ' A price that cannot be read as a number must leave P141A at 200.
                Captura(w, "P141A", "doce")
            End Sub)
        Assert.Equal(200, Precio("P141A"), 4)
        Assert.Equal(12.5, Precio("P141B"), 4)
    End Sub
End Class
