Imports System.Windows.Forms

''' <summary>057_part: the "POS Cloud" window, two read-only grids side by side (an unfinished skeleton).</summary>
Public Class Part057Tests
    <Fact>
    Public Sub Main_shows_the_window_with_a_read_only_grid_in_each_half()
        Dim visto As String = ""
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' Single requires exactly one SplitContainer on the form
                                       ' and exactly one grid in each of its panels.
                                       Dim s = w.Controls.OfType(Of SplitContainer).Single
                                       Dim g = {s.Panel1, s.Panel2}.Select(Function(p) p.Controls.OfType(Of DataGridView).Single).ToArray
                                       ' Records the title and, for each grid, its name,
                                       ' AllowUserToAddRows and EditMode.
                                       visto = w.Text & "|" & String.Join("|", g.Select(Function(x) x.Name & " " & x.AllowUserToAddRows & " " & x.EditMode.ToString))
                                       ' Closing the window lets RunScript return with an empty
                                       ' answer.
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            Assert.Equal("", RunScript("057_part"))
        End Using
        Assert.Equal("POS Cloud|DataGridView1 False EditProgrammatically|DataGridView2 False EditProgrammatically", visto)
    End Sub
End Class
