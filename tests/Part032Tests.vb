Imports System.Windows.Forms

''' <summary>032_My: opens the ticket layout mrt\Ticket2.mrt in the report designer.</summary>
Public Class Part032Tests
    <Fact>
    Public Sub Main_opens_the_ticket_layout_in_the_designer()
        Dim vista As String() = Nothing
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   ' Polls every 200 ms while RunScript blocks; the timer stops
                                   ' before the form closes so no later tick acts on it, and the
                                   ' close lets RunScript return.
                                   Dim f = FormasAbiertas().FirstOrDefault(Function(x) x.Name = "ReportViewer")
                                   If f Is Nothing Then Return
                                   t.Stop()
                                   vista = {f.Text, f.Controls("txtReporte").Text}
                                   f.Close()
                               End Sub
            t.Start()
            Assert.Equal("", RunScript("032_My"))
        End Using
        ' vista stays Nothing if the designer never opened, and the test fails here.
        Assert.Equal("Diseño - Ticket2", vista(0))
        Assert.Contains("Empresa:", vista(1))
    End Sub
End Class
