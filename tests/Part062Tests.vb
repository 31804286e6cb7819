Imports System.Windows.Forms

''' <summary>062_part: assigns the reports and graphs of formatosdelta to a user (table usurep).</summary>
Public Class Part062Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        Db("INSERT INTO formatosdelta (formato, descrip, grupo, tipo) VALUES ('P062_VENTAS', 'Ventas', 'VENTAS', 'Reporte'); INSERT INTO formatosdelta (formato, descrip, grupo, tipo) VALUES ('P062_GRAF', 'Grafica', 'VENTAS', 'Graficos');
            INSERT INTO formatosdelta (formato, descrip, grupo, tipo) VALUES ('P062_MRT', 'Impreso', 'VENTAS', 'Reporte MRT'); INSERT INTO formatosdelta (formato, descrip, grupo, tipo) VALUES ('P062_SINGRUPO', 'Suelto', '', 'Reporte');
            INSERT INTO usurep (usuario, formato, descrip) VALUES ('P062U', 'P062_GRAF', 'Grafica')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM formatosdelta WHERE formato LIKE 'P062%'; DELETE FROM usurep WHERE usuario = 'P062U'")
    End Sub

    ' Shows the form as Main does and works it once it is on screen (any other form, MENSAJE or
    ' PREGUNTA, is closed as a user would), then Salir closes it.
    Private Shared Sub Run(drive As Action(Of Object, DataGridView))
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "062_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        ' MyParameters uses the ?Key=Value form, so the form loads the assignments of user P062U.
        f.MyParameters = "?Usuario=P062U?Nombre=Usuario 62"
        ' A Windows Forms timer ticks on the UI thread while the form's message loop runs. Each
        ' tick closes any other form, so a MENSAJE or PREGUNTA cannot block the test.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' ToList takes a snapshot of the open forms before any of them
                                   ' is closed.
                                   For Each w In FormasAbiertas().Where(Function(x) x.Name <> "frmReportes").ToList
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            ' Shown fires once the form is visible and its grid is filled. The test's actions run
            ' there, then btnOut closes the form.
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(f, CType(CType(s, Form).Controls("dgv"), DataGridView))
                                                 CType(CType(s, Form).Controls("Panel1").Controls("btnOut"), Button).PerformClick()
                                             End Sub
            ' Run relies on Main returning only after the form has closed, so values captured in
            ' drive are ready when Run returns.
            f.Main()
        End Using
    End Sub

    Private Shared Function Filas(g As DataGridView) As String()
        ' Column 2 holds the formato and column 0 the Activa tick, which gives entries such as
        ' "P062_GRAF=True". Rows not starting with P062 belong to other data and are skipped.
        Return g.Rows.Cast(Of DataGridViewRow).Where(Function(r) CStr(r.Cells(2).Value).StartsWith("P062")).Select(Function(r) CStr(r.Cells(2).Value & "=" & r.Cells(0).Value)).ToArray
    End Function

    Private Shared Function Asignados() As String()
        ' The assignments are read straight from usurep rather than from the grid.
        Return Db("SELECT formato FROM usurep WHERE usuario = 'P062U' AND formato LIKE 'P062%' ORDER BY formato").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray
    End Function

    <Fact>
    Public Sub Load_lists_grouped_reports_and_graphs_ticking_those_the_user_has()
        Dim lista As String() = Nothing
        Run(Sub(f, g) lista = Filas(g))
        ' P062_MRT (tipo "Reporte MRT") and P062_SINGRUPO (empty grupo) are not listed. P062_GRAF
        ' is ticked because the constructor assigned it.
        Assert.Equal({"P062_GRAF=True", "P062_VENTAS=False"}, lista)
    End Sub

    <Fact>
    Public Sub Clicking_Activa_assigns_or_removes_one_report()
        Run(Sub(f, g)
                ' The private click handler is invoked by reflection with column 0 of the row
                ' holding that formato, the same event a click on the Activa cell raises.
                Dim clic = Sub(formato As String) f.GetType.GetMethod("dgv_CellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {g, New DataGridViewCellEventArgs(0, g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(2).Value) = formato).Index)})
                ' VENTAS starts unassigned and is added; GRAF starts assigned and is removed,
                ' which leaves only P062_VENTAS.
                clic("P062_VENTAS")
                clic("P062_GRAF")
            End Sub)
        Assert.Equal({"P062_VENTAS"}, Asignados())
    End Sub

    <Fact>
    Public Sub Select_all_assigns_every_grouped_report_MRT_included_and_clearing_it_removes_them()
        Dim todos As String() = Nothing
        Run(Sub(f, g)
                Dim chk = CType(CType(f, Form).Controls("chkST"), CheckBox)
                chk.Checked = True
                ' Ticking chkST writes to usurep at once, so the assignments are read while the
                ' form is still open.
                todos = Asignados()
                chk.Checked = False
            End Sub)
        ' Select all also assigns P062_MRT, which the grid does not list, but not P062_SINGRUPO,
        ' which has no group.
        Assert.Equal({"P062_GRAF", "P062_MRT", "P062_VENTAS"}, todos)
        Assert.Empty(Asignados())
    End Sub
End Class
