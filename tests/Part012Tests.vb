Imports System.Windows.Forms

''' <summary>012_part: tests the terminals' databases and queues scripts and forms for the checked terminals.</summary>
Public Class Part012Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' P012A reaches a database of the stand-in on this machine; P012B's server does not answer.
        Db("INSERT INTO terminales (terminal, description, data_source, initial_catalog, user_id, password) VALUES ('P012A', 'Centro', '127.0.0.1,1433', 'suc012', 'sa', 'pos'); INSERT INTO terminales (terminal, description, data_source, initial_catalog, user_id, password) VALUES ('P012B', 'Norte', '127.0.0.1,1', 'suc012', 'sa', 'pos')")
        Db("INSERT INTO formatosdelta (formato, descrip) VALUES ('P012_FMT', 'Formato de prueba'); INSERT INTO formasdelta (forma, descrip) VALUES ('P012_FRM', 'Forma de prueba')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Queued tasks are matched by emisor, which holds the terminal name.
        Db("DELETE FROM terminales WHERE terminal LIKE 'P012%'; DELETE FROM terminaltareas WHERE emisor LIKE 'P012%'; DELETE FROM formatosdelta WHERE formato = 'P012_FMT'; DELETE FROM formasdelta WHERE forma = 'P012_FRM'")
    End Sub

    ' Shows the form as Main does; fill drives it once it is on screen.
    Private Shared Function Run(fill As Action(Of Form)) As Object
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "012_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.AppPath = AppPath
        AddHandler CType(f, Form).Shown, Sub(s, e)
                                             fill(CType(s, Form))
                                             ' Closing after fill lets f.Main return.
                                             CType(s, Form).Close()
                                         End Sub
        Using CierraMensajes()
            f.Main()
        End Using
        Return f
    End Function

    Private Shared Function Ctl(Of T As Control)(w As Form, nombre As String) As T
        ' Find with True searches nested containers as well; Single requires exactly one control
        ' with that name.
        Return CType(w.Controls.Find(nombre, True).Single, T)
    End Function

    Private Shared Function Terminal(w As Form, nombre As String) As ListViewItem
        ' Each lsADN item is a terminal, and its text is the terminal name.
        Return Ctl(Of ListView)(w, "lsADN").Items.Cast(Of ListViewItem).Single(Function(i) i.Text = nombre)
    End Function

    ' The worker thread ends with the message "Proceso completo!!": the user's OK closes it.
    Private Shared Sub Aceptar(w As Form, worker As Threading.Thread)
        ' Wait at most 60 seconds. While the worker runs, every other open form is closed and
        ' DoEvents pumps the UI thread, so the worker's closing message gets its OK and the thread
        ' can finish.
        Dim limite = Now.AddSeconds(60)
        While worker.IsAlive AndAlso Now < limite
            For Each m In FormasAbiertas().Where(Function(x) x IsNot w).ToList
                m.BeginInvoke(New Action(AddressOf m.Close))
            Next
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        End While
    End Sub

    Private Shared Sub Codigo(w As Form, codigo As String)
        Ctl(Of TextBox)(w, "txtFormato").Text = codigo
        ' OnKeyDown is protected, so Enter is raised by reflection; it looks up the code and fills
        ' txtNombre before Agregar adds the row.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Ctl(Of TextBox)(w, "txtFormato"), {New KeyEventArgs(Keys.Return)})
        Ctl(Of Button)(w, "btnAgregar").PerformClick()
    End Sub

    <Fact>
    Public Sub Actualizar_marks_each_terminal_reached_or_not()
        Dim a, b As ListViewItem
        Run(Sub(w)
                Ctl(Of Button)(w, "btnActualizar").PerformClick()
                ' tr is the thread that Actualizar starts.
                Aceptar(w, w.GetType.GetField("tr").GetValue(w))
                a = Terminal(w, "P012A")
                b = Terminal(w, "P012B")
            End Sub)
        ' SubItems(2) holds the status text of each terminal.
        Assert.Equal({"Ok.", "Problema de comunicación (VPN)"}, {a.SubItems(2).Text, b.SubItems(2).Text})
        Assert.Equal({Drawing.Color.LightGreen, Drawing.Color.Red}, {a.BackColor, b.BackColor})
    End Sub

    <Fact>
    Public Sub Guardar_queues_each_listed_script_and_form_for_each_checked_terminal()
        Dim nombres As New List(Of String)
        Run(Sub(w)
                ' Everything is checked, then every terminal outside this test is unchecked, so
                ' tasks go only to P012A and P012B.
                Ctl(Of CheckBox)(w, "chkSeleccionar").Checked = True
                For Each i In Ctl(Of ListView)(w, "lsADN").Items.Cast(Of ListViewItem).Where(Function(x) Not x.Text.StartsWith("P012"))
                    i.Checked = False
                Next
                ' An unknown code is shown as FORMATO NO ENCONTRADO and adds no row.
                Codigo(w, "P012_NADA")
                nombres.Add(Ctl(Of TextBox)(w, "txtNombre").Text)
                Codigo(w, "P012_FMT")
                ' Adding P012_FMT twice leaves two rows; removing the selected row 1 leaves it
                ' once.
                Codigo(w, "P012_FMT")
                Ctl(Of DataGridView)(w, "dgvFormato").Rows(1).Selected = True
                Ctl(Of Button)(w, "btnRemover").PerformClick()
                ' chx_Formas switches the lookup to forms, which is how P012_FRM is found.
                Ctl(Of CheckBox)(w, "chx_Formas").Checked = True
                Codigo(w, "P012_FRM")
                ' Column 1 of the grid holds the names of the listed codes.
                nombres.AddRange(Ctl(Of DataGridView)(w, "dgvFormato").Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))
                Ctl(Of Button)(w, "btnGuardar").PerformClick()
                ' tr1 is the thread that Guardar starts.
                Aceptar(w, w.GetType.GetField("tr1").GetValue(w))
            End Sub)
        Assert.Equal({"FORMATO NO ENCONTRADO", "Formato de prueba", "Forma de prueba"}, nombres)
        Dim tareas = Db("SELECT emisor, guid FROM terminaltareas WHERE emisor LIKE 'P012%' ORDER BY emisor, guid").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "/" & r(1))
        ' One task for each checked terminal and each listed code: 2 × 2 = 4.
        Assert.Equal({"P012A/P012_FMT", "P012A/P012_FRM", "P012B/P012_FMT", "P012B/P012_FRM"}, tareas)
        ' A code taken with Enter gets its type as one found through the search does.
        Dim tipos = Db("SELECT DISTINCT guid, mensaje, tipo FROM terminaltareas WHERE emisor LIKE 'P012%' ORDER BY guid").Rows.Cast(Of DataRow).Select(Function(r) String.Join("/", r.ItemArray))
        Assert.Equal({"P012_FMT/formatos/formatos", "P012_FRM/formas/formas"}, tipos)
    End Sub
End Class
