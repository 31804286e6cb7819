Imports System.Windows.Forms

''' <summary>154_part (RES_ROPCIONESPLATILLO): the notes of one dish of an order, kept in r_seleccioncomensal and r_comandas.</summary>
Public Class Part154Tests
    Implements IDisposable

    ''' <summary>
    ''' The id of the order row created for this test, passed to the script and used in the lookups.
    ''' </summary>
    Private ReadOnly Id As Integer

    Public Sub New()
        Dispose()
        ' Dispose has just removed older P154 orders, so MAX(id) picks the row inserted here.
        Db("INSERT INTO r_comandas (mesa, actualizado) VALUES ('P154', 0)")
        Id = CInt(Db("SELECT MAX(id) FROM r_comandas WHERE mesa = 'P154'").Rows(0)(0))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Selection rows are deleted first, found through their order's id, and the orders after
        ' them.
        Db("DELETE FROM r_seleccioncomensal WHERE id_comanda IN (SELECT id FROM r_comandas WHERE mesa = 'P154')")
        Db("DELETE FROM r_comandas WHERE mesa = 'P154'")
    End Sub

    ' Runs the script as the host does; once its form is up, act drives it (outside the timer, which closes
    ' any other form as a user would).
    Private Function Run(act As Action(Of Form)) As String
        ' The timer keeps ticking while the form is open; hecho makes act run only once.
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' ToList takes a snapshot before any form is closed in the
                                   ' loop.
                                   For Each w In FormasAbiertas().ToList
                                       If w.Name <> "R_OPCIONESPLATILLO" Then
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           ' BeginInvoke runs act after the Tick handler returns,
                                           ' outside the timer.
                                           w.BeginInvoke(Sub() act(w))
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' The script's answer is returned; the tests expect it to be the name of the button
            ' that closed the form.
            Return RunScript("RES_ROPCIONESPLATILLO", "?R_IDPLATILLOCOMANDA=" & Id)
        End Using
    End Function

    <Fact>
    Public Sub Cambiar_keeps_the_notes_on_the_order_and_they_show_when_it_opens_again()
        ' The first run types the notes and presses Cambiar.
        Assert.Equal("btnCambiar", Run(Sub(w)
                                           w.Controls("Editor").Text = "P154 sin cebolla"
                                           CType(w.Controls("btnCambiar"), Button).PerformClick()
                                       End Sub))
        ' The selection row points back to the order through idcomanda2 and is marked actualizado
        ' = 1.
        Dim s = Db("SELECT idcomanda2, actualizado, notas FROM r_seleccioncomensal WHERE id_comanda = @p0", Id)
        Assert.Equal(1, s.Rows.Count)
        Assert.Equal({CObj(Id), 1, "P154 sin cebolla"}, {s.Rows(0)(0), CInt(s.Rows(0)(1)), s.Rows(0)(2)})
        Dim c = Db("SELECT actualizado, observaciones FROM r_comandas WHERE id = @p0", Id)
        Assert.Equal({CObj(1), "P154 sin cebolla"}, {CInt(c.Rows(0)(0)), c.Rows(0)(1)})

        Dim leido As String = ""
        ' The second run opens the same dish again and reads what the editor shows before leaving
        ' with Salir.
        Assert.Equal("btnSalir", Run(Sub(w)
                                         leido = w.Controls("Editor").Text
                                         CType(w.Controls("btnSalir"), Button).PerformClick()
                                     End Sub))
        Assert.Equal("P154 sin cebolla", leido)
    End Sub
End Class
