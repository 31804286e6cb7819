Imports System.Windows.Forms

''' <summary>003_part (RES_BUSQUEDACLASIF): picks a classification\subclassification from r_subclasificacion.</summary>
Public Class Part003Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' The first row has spaces on both sides of its values so trimming can be checked. Both
        ' rows share a classification that differs only by the trailing space.
        Db("INSERT INTO r_subclasificacion (clasificacion, subclasificacion) VALUES ('P003 BEBIDAS ', ' REFRESCOS'); INSERT INTO r_subclasificacion (clasificacion, subclasificacion) VALUES ('P003 BEBIDAS', 'CAFE')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The prefix match removes both rows, including the one whose classification ends in a
        ' space.
        Db("DELETE FROM r_subclasificacion WHERE clasificacion LIKE 'P003%'")
    End Sub

    ' Shows the picker as Main does; pick drives its grid once it is on screen.
    Private Shared Function Run(pick As Action(Of Form, DataGridView)) As Object
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "RES_BUSQUEDACLASIF.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.AppPath = AppPath
        ' pick gets the form and its grid, the control named DataGrid.
        AddHandler CType(f, Form).Shown, Sub(s, e) pick(CType(s, Form), CType(CType(s, Form).Controls("DataGrid"), DataGridView))
        f.Main()
        ' f is returned after Dispose, and the caller reads ReturnValue from it.
        CType(f, Form).Dispose()
        Return f
    End Function

    ' What a double-click on a cell of the grid raises.
    Private Shared Sub DobleClic(g As DataGridView, fila As Integer)
        ' OnCellDoubleClick is protected, so it is invoked by reflection with column 0 and the
        ' given row.
        GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {New DataGridViewCellEventArgs(0, fila)})
    End Sub

    <Fact>
    Public Sub Double_click_returns_the_row_trimmed_as_clasificacion_backslash_subclasificacion()
        Dim f = Run(Sub(w, g)
                        ' The row is found by its untrimmed values, since the grid's row order is
                        ' not fixed by the query shown.
                        Dim fila = g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "P003 BEBIDAS " AndAlso CStr(r.Cells(1).Value) = " REFRESCOS").Index
                        ' The current cell is set as well as the double-clicked row, since the
                        ' next test shows a double-click without a selection fails.
                        g.CurrentCell = g.Rows(fila).Cells(0)
                        DobleClic(g, fila)
                    End Sub)
        Assert.Equal("P003 BEBIDAS\REFRESCOS", f.ReturnValue)
    End Sub

    <Fact>
    Public Sub Double_click_with_no_row_selected_is_logged_and_Cancelar_returns_nothing()
        Dim abierta As Boolean
        Dim f = Run(Sub(w, g)
                        ' With nothing selected, the double-click takes the error path. It writes
                        ' the log and leaves the form open.
                        g.ClearSelection()
                        DobleClic(g, 0)
                        abierta = w.Visible
                        CType(w.Controls("btn_Cancelar"), Button).PerformClick()
                    End Sub)
        Assert.True(abierta)
        Assert.Equal("", f.ReturnValue)
        ' The log file's name carries the current day as yyyyMMdd.
        Assert.Contains("Error al obtener la clasificación", File.ReadAllText(Path.Combine(AppPath, "Log BUSQUEDARCLASIF" & Now.ToString("yyyyMMdd") & ".txt")))
    End Sub
End Class
