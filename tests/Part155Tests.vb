Imports System.Windows.Forms

''' <summary>155_part (BUSCAPROVEEDOR): the supplier picker lists what the caller's query reads and answers the chosen code.</summary>
Public Class Part155Tests
    Implements IDisposable

    Private Const Consulta As String = "SELECT proveedor, nombre FROM proveed WHERE proveedor LIKE '%P155%' ORDER BY nombre"

    Public Sub New()
        Dispose()
        Db("INSERT INTO proveed (proveedor, nombre) VALUES ('P155A', 'Abarrotes P155'), ('P155B', 'Bebidas P155')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM proveed WHERE proveedor LIKE 'P155%'")
    End Sub

    ' Runs the script as the host does; once its form is up, act drives it (outside the timer, which closes
    ' any other form as a user would). Its two buttons are Aceptar then Cancelar.
    Private Shared Function Run(act As Action(Of Form, DataGridView, Button())) As String
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       If w.Name <> "frmLogin" Then
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           w.BeginInvoke(Sub() act(w, w.Controls.OfType(Of DataGridView).Single, w.Controls.OfType(Of Button).ToArray))
                                       End If
                                   Next
                               End Sub
            t.Start()
            Return RunScript("BUSCAPROVEEDOR", Consulta)
        End Using
    End Function

    <Fact>
    Public Sub Aceptar_answers_the_selected_supplier_and_Cancelar_answers_nothing()
        Dim filas As Integer
        Assert.Equal("P155B", Run(Sub(w, g, b)
                                      filas = g.Rows.Count
                                      g.Rows(0).Selected = False
                                      g.Rows(1).Selected = True
                                      b(0).PerformClick()
                                  End Sub))
        Assert.Equal(2, filas)
        Assert.Equal("", Run(Sub(w, g, b) b(1).PerformClick()))
    End Sub
End Class
