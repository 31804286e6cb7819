Imports System.Windows.Forms

''' <summary>055_part (LISTADEVENTASPENDIENTES): lists the pending sales; answers "VPZ" and the one picked.</summary>
Public Class Part055Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' One pending (PE) and one collected (CO) sale of customer C055; only the pending one
        ' should be listed.
        Db("INSERT INTO clients (cliente, nombre) VALUES ('C055', 'Cliente 55'); INSERT INTO ventas (venta, cliente, estado, observ) VALUES (5501, 'C055', 'PE', 'Apartado');
            INSERT INTO ventas (venta, cliente, estado, observ) VALUES (5502, 'C055', 'CO', 'Cobrada')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM ventas WHERE cliente = 'C055'; DELETE FROM clients WHERE cliente = 'C055'")
    End Sub

    <Fact>
    Public Sub Aceptar_answers_the_picked_pending_sale()
        Dim listadas As String() = Nothing, hecho As Boolean
        ' The timer ticks on this thread's message loop while RunScript blocks, and works the list
        ' for it.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' Other forms are closed; the list is handled only once,
                                       ' guarded by hecho, because the timer keeps ticking until
                                       ' the run ends.
                                       If w.Name <> "frmListaDeVentasPendientes" Then w.Close() : Continue For
                                       If hecho Then Continue For
                                       hecho = True
                                       Dim g = CType(w.Controls("dgvVentas"), DataGridView)
                                       ' Column 1 holds the customer code, so rows of other
                                       ' customers already in the database are ignored.
                                       Dim mias = g.Rows.Cast(Of DataGridViewRow).Where(Function(r) CStr(r.Cells(1).Value) = "C055").ToList
                                       ' Keeps the sale number, customer name and observation of
                                       ' each listed row.
                                       listadas = mias.Select(Function(r) r.Cells(0).Value & "|" & r.Cells(2).Value & "|" & r.Cells(3).Value).Select(Function(x) CStr(x)).ToArray
                                       ' The selected row is the sale that Aceptar answers.
                                       g.CurrentCell = mias(0).Cells(0)
                                       CType(w.Controls("btnAceptar"), Button).PerformClick()
                                   Next
                               End Sub
            t.Start()
            ' The answer is VPZ followed by the picked sale number, 5501.
            Assert.Equal("VPZ5501", RunScript("LISTADEVENTASPENDIENTES"))
        End Using
        Assert.Equal({"5501|Cliente 55|Apartado"}, listadas)
    End Sub
End Class
