Imports System.Windows.Forms

''' <summary>EXISTENCIAREMOTA: an article's stock at each terminal (databases of the stand-in), run by 130's Existencia.</summary>
Public Class ExistenciaRemotaTests
    Implements IDisposable

    ''' <summary>
    ''' The terminal database is term130 on the same server; the Replace only works when the
    ''' connection string names the catalog pos.
    ''' </summary>
    Private Shared ReadOnly Terminal As String = ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=term130")

    ''' <summary>
    ''' Clears leftovers of an aborted run before seeding; xunit also calls Dispose after each test.
    ''' </summary>
    Public Sub New()
        Dispose()
        ' TER1 reaches term130, while TER2 points at port 1 with a one-second connect timeout, so
        ' its failure comes quickly.
        Db("INSERT INTO prods (articulo, descrip, precio1, existencia) VALUES ('PER1', 'PER Agua', 10, 5);
            INSERT INTO terminales (terminal, description, data_source, initial_catalog, user_id, password) VALUES ('TER1', 'Caja norte', '127.0.0.1,1433', 'term130', 'sa', 'pos');
            INSERT INTO terminales (terminal, description, data_source, initial_catalog, user_id, password) VALUES ('TER2', 'Caja sur', '127.0.0.1,1;Connect Timeout=1', 'term131', 'sa', 'pos')")
        ' The terminal holds 12 against the local 5, so the grid must show the terminal's own
        ' stock.
        EnTerminal("INSERT INTO prods (articulo, descrip, existencia) VALUES ('PER1', 'PER Agua', 12)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM prods WHERE articulo = 'PER1'; DELETE FROM terminales WHERE terminal IN ('TER1', 'TER2')")
        EnTerminal("DELETE FROM prods WHERE articulo = 'PER1'")
    End Sub

    Private Shared Sub EnTerminal(sql As String)
        Using cn As New SqlConnection(Terminal), cmd As New SqlCommand(sql, cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub Existencia_of_130_shows_the_articles_stock_at_each_terminal_and_an_unreachable_one_as_such()
        ' filas gathers the terminal rows and then the article label; lista ensures the product
        ' list is driven only once.
        Dim filas As New List(Of String), lista As Form = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).ToList
                                       If w.Name = "frmExistenciaRemota" Then
                                           For Each r As DataGridViewRow In CType(w.Controls("dgvExistencias"), DataGridView).Rows
                                               ' Only the rows of the seeded terminals are kept, so
                                               ' rows of other terminals do not affect the result.
                                               If CStr(r.Cells(0).Value).StartsWith("TER") Then filas.Add(String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value))))
                                           Next
                                           filas.Add(w.Controls("lblArticulo").Text)
                                           w.Close()
                                       ElseIf lista Is Nothing Then
                                           lista = w
                                           ' BeginInvoke runs the clicks on the list's own thread,
                                           ' so the window that cmdExistencia opens is shown while
                                           ' the timer keeps ticking and reads it.
                                           w.BeginInvoke(New MethodInvoker(Sub()
                                                                               Dim g = CType(w.Controls("DataGridView1"), DataGridView)
                                                                               ' The article's row must be current before the
                                                                               ' button is clicked.
                                                                               g.CurrentCell = g.Rows(0).Cells(1)
                                                                               CType(w.Controls("cmdExistencia"), Button).PerformClick()
                                                                               ' Closing the list once the stock window has
                                                                               ' returned lets RunScript finish.
                                                                               w.Close()
                                                                           End Sub))
                                       End If
                                   Next
                               End Sub
            t.Start()
            RunScript("BUSCAPRODUCTOS", "SELECT articulo, descrip, precio1, existencia FROM prods WHERE articulo = 'PER1'")
        End Using
        ' The ".0000" that a money-style value brings is removed before comparing; the unreachable
        ' terminal shows its message in place of a quantity.
        Assert.Equal({"TER1|Caja norte|12", "TER2|Caja sur|Sin comunicación con la terminal", "Artículo: PER1 -- PER Agua"}, filas.Select(Function(s) s.Replace(".0000", "")).ToArray)
    End Sub
End Class
