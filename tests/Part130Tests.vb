Imports System.Windows.Forms

''' <summary>130_My (BUSCAPRODUCTOS): the product search dialog; answers the code of the chosen row.</summary>
Public Class Part130Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' Both products use the tax P130IVA at 16. RECARGA's code lacks P130, but its description
        ' starts with it, so Dispose removes it too.
        Db("INSERT INTO impuestos (impuesto, valor) VALUES ('P130IVA', 16); " &
           "INSERT INTO prods (articulo, descrip, precio1, impuesto, existencia) VALUES ('P130A', 'P130 Agua', 10, 'P130IVA', 5); " &
           "INSERT INTO prods (articulo, descrip, precio1, impuesto, existencia) VALUES ('RECARGA', 'P130 Recarga', 100, 'P130IVA', 0)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM prods WHERE descrip LIKE 'P130%'; DELETE FROM impuestos WHERE impuesto = 'P130IVA'")
    End Sub

    ' Runs the script as the host does; once its form is up, pick works it (outside the timer's tick).
    Private Shared Function Run(parametros As String, pick As Action(Of Form)) As String
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' The first form seen is handed to pick. Every form seen on
                                       ' later ticks is closed, whether a message pick brought up
                                       ' or the dialog itself if pick left it open.
                                       If hecho Then
                                           w.Close()
                                       Else
                                           hecho = True
                                           w.BeginInvoke(pick, w)
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' A Forms timer ticks through the thread's message loop, which is how it reaches the
            ' script's form while RunScript has not yet returned.
            Return RunScript("BUSCAPRODUCTOS", parametros)
        End Using
    End Function

    Private Shared Function Grid(w As Form) As DataGridView
        Return CType(w.Controls("DataGridView1"), DataGridView)
    End Function

    <Fact>
    Public Sub Aceptar_answers_the_chosen_product_listed_with_its_price_with_tax()
        Dim filas As New List(Of String)
        Assert.Equal("P130A", Run("", Sub(w)
                                          Dim g = Grid(w)
                                          For Each r As DataGridViewRow In g.Rows
                                              ' Only rows described P130 are kept, with column 2
                                              ' written "0.##". A price of 10 with the 16 tax
                                              ' reads 11.6. The expected list also shows that
                                              ' RECARGA is not in the default list.
                                              If CStr(r.Cells(1).Value).StartsWith("P130") Then filas.Add(r.Cells(0).Value & "|" & CDec(r.Cells(2).Value).ToString("0.##"))
                                          Next
                                          ' Setting the current cell in P130A's row makes that row
                                          ' the one Aceptar answers.
                                          g.CurrentCell = g.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(0).Value = "P130A").Cells(1)
                                          ' The button is found by its caption, where & marks the
                                          ' access key.
                                          CType(w.Controls.Cast(Of Control).First(Function(c) c.Text = "&Aceptar"), Button).PerformClick()
                                      End Sub))
        Assert.Equal({"P130A|11.6"}, filas)
    End Sub

    <Fact>
    Public Sub The_callers_query_replaces_the_list_and_Cancelar_answers_nothing()
        Dim filas As Integer
        Assert.Equal("", Run("SELECT articulo, descrip, precio1, existencia FROM prods WHERE descrip LIKE 'P130%'", Sub(w)
                                                                                                                 ' The query given as parameter lists both P130
                                                                                                                 ' products, RECARGA included, which the default list
                                                                                                                 ' leaves out, so the count is 2.
                                                                                                                 filas = Grid(w).Rows.Count
                                                                                                                 CType(w.Controls.Cast(Of Control).First(Function(c) c.Text = "&Cancelar"), Button).PerformClick()
                                                                                                             End Sub))
        Assert.Equal(2, filas)
    End Sub
End Class
