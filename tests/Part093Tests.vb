Imports System.Reflection
Imports System.Windows.Forms

''' <summary>093_part: the list of restaurant sections: new and edit through RES_MANTSECCIONES, delete after a question.</summary>
Public Class Part093Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' Two sections, each with a range of tables; the test expects the grid to list Salon
        ' before Terraza.
        Db("INSERT INTO secciones (seccion, mesainicial, mesafinal, fumar) VALUES ('P093 Terraza', 1, 10, 1), ('P093 Salon', 11, 30, 0)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM secciones WHERE seccion LIKE 'P093%'")
    End Sub

    ' Shows the script's form as the engine does; drive works it once it is up. A question box is answered with the
    ' next of respuestas; other forms (RES_MANTSECCIONES) are closed and their titles given back.
    Private Shared Function Run(drive As Action(Of Form), ParamArray respuestas As DialogResult()) As List(Of String)
        Dim f As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "093_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        f.Uid = "SUP"
        f.Estacion = "CAJA1"
        Dim cola As New Queue(Of DialogResult)(respuestas)
        Dim otras As New List(Of String), cerradas As New List(Of Form)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' The list form is named Form1; forms handled on earlier ticks
                                   ' are skipped.
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).Where(Function(x) x.Name <> "Form1" AndAlso Not cerradas.Contains(x)).ToList
                                       If w.Controls.OfType(Of Button).Any(Function(b) b.Text = "Yes") Then
                                           ' There is no default answer here: Dequeue throws
                                           ' InvalidOperationException if a question appears after
                                           ' respuestas runs out.
                                           Dim r = cola.Dequeue
                                           w.Controls.OfType(Of Button).First(Function(b) b.Text = r.ToString).PerformClick()
                                       Else
                                           ' Titles of the other forms are kept, so tests can tell
                                           ' which editor opened.
                                           otras.Add(w.Text)
                                           w.Close()
                                       End If
                                       cerradas.Add(w)
                                   Next
                               End Sub
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(CType(s, Form))
                                                 CType(s, Form).Close()
                                             End Sub
            t.Start()
            f.Main()
        End Using
        ' Mono's message boxes are not disposed when they close; their finalizer would fail at exit.
        cerradas.ForEach(Sub(w) w.Dispose())
        Return otras
    End Function

    Private Shared Function Grid(w As Form) As DataGridView
        Return CType(w.Controls.Find("DataGrid", True)(0), DataGridView)
    End Function

    Private Shared Sub Elige(w As Form, seccion As String)
        Dim g = Grid(w)
        ' First throws if no row's first cell equals the section name.
        Dim fila = g.Rows.Cast(Of DataGridViewRow).First(Function(r) Convert.ToString(r.Cells(0).Value) = seccion)
        ' Both the current cell and the selection are set, so the choice holds whichever of the
        ' two the buttons read.
        g.CurrentCell = fila.Cells(0)
        fila.Selected = True
    End Sub

    <Fact>
    Public Sub Load_lists_the_sections_and_Modificar_and_Nuevo_open_RES_MANTSECCIONES()
        Dim filas As String() = Nothing
        Dim otras = Run(Sub(w)
                            ' Only this test's rows are kept, each as section|first table|last
                            ' table.
                            filas = Grid(w).Rows.Cast(Of DataGridViewRow).Where(Function(r) Convert.ToString(r.Cells(0).Value).StartsWith("P093")).Select(Function(r) String.Join("|", r.Cells(0).Value, r.Cells(1).Value, r.Cells(2).Value)).ToArray
                            Elige(w, "P093 Terraza")
                            CType(w.Controls.Find("btnModificar", True)(0), Button).PerformClick()
                            CType(w.Controls.Find("btnNuevo", True)(0), Button).PerformClick()
                        End Sub)
        Assert.Equal({"P093 Salon|11|30", "P093 Terraza|1|10"}, filas)
        ' The edit form's title carries the name of the selected section.
        Assert.Contains("Editando sección: P093 Terraza", otras)
        Assert.Contains("Nueva sección", otras)
    End Sub

    <Fact>
    Public Sub Eliminar_deletes_the_selected_section_only_when_the_user_says_yes()
        Run(Sub(w)
                Elige(w, "P093 Terraza")
                CType(w.Controls.Find("btnEliminar", True)(0), Button).PerformClick()
                Elige(w, "P093 Salon")
                CType(w.Controls.Find("btnEliminar", True)(0), Button).PerformClick()
            End Sub, DialogResult.No, DialogResult.Yes)
        Assert.Equal({"P093 Terraza"}, Db("SELECT seccion FROM secciones WHERE seccion LIKE 'P093%'").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
    End Sub
End Class
