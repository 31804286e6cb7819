Imports System.Reflection
Imports System.Windows.Forms

''' <summary>090_part: the editor of the receivable concepts (concxc): loads the concept of ?Clave=, saves it, and queues
''' it for every terminal.</summary>
Public Class Part090Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' The screen values checked in the first test come from this row: descrip Tarjeta,
        ' tipo_cxc A shown as Abono, and formato P090FMT.
        Db("INSERT INTO concxc (clave_con, descrip, tipo_cxc, fijo, ingreso, solicitarcuenta, formato, comision, vista, Orden, nControl) VALUES ('P090A', 'Tarjeta', 'A', 1, 0, 1, 'P090FMT', 2.5, 1, '3', '65')")
        ' Two terminals, so the save can be shown to queue a task for each of them.
        Db("INSERT INTO terminales (terminal) VALUES ('P090T1'), ('P090T2')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' terminaltareas rows are matched by guid, which holds the concept key P090A.
        Db("DELETE FROM concxc WHERE clave_con LIKE 'P090%'; DELETE FROM terminaltareas WHERE guid LIKE 'P090%'; DELETE FROM terminales WHERE terminal LIKE 'P090%'")
    End Sub

    ' Runs the script's form as the engine does with ?Clave=; drive works it once it is up. Other forms (the
    ' MENSAJE it shows) are closed. Gives whether the form closed itself.
    Private Shared Function Run(clave As String, drive As Action(Of Form)) As Boolean
        Dim f As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "090_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        f.Uid = "SUP"
        f.MyParameters = "?Clave=" & clave
        ' Stays True unless Shown runs and drive leaves the editor visible.
        Dim cerrada As Boolean = True
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' Every visible form other than the editor frmConceptosCobro is
                                   ' closed without an answer, including the message boxes it
                                   ' shows.
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).Where(Function(x) x.Name <> "frmConceptosCobro").ToList
                                       w.Close()
                                   Next
                               End Sub
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(CType(s, Form))
                                                 ' A successful save closes the editor; a refused
                                                 ' save leaves it visible, which gives False.
                                                 cerrada = Not CType(s, Form).Visible
                                                 CType(s, Form).Close()
                                             End Sub
            t.Start()
            f.Main()
        End Using
        Return cerrada
    End Function

    Private Shared Function C(w As Form, nombre As String) As Control
        ' The True argument also searches nested containers; indexing the result throws if no
        ' control has the name.
        Return w.Controls.Find(nombre, True)(0)
    End Function

    <Fact>
    Public Sub A_concept_is_loaded_and_saved_changed_and_queued_for_every_terminal()
        Dim vistos As String = Nothing
        Dim cerrada = Run("P090A", Sub(w)
                                       ' Read before any edit: the description, the Abono choice,
                                       ' the interno box, the format, and whether the key box is
                                       ' read-only for an existing concept.
                                       vistos = String.Join("|", C(w, "txtDescripcion").Text, CType(C(w, "rdbAbono"), RadioButton).Checked, CType(C(w, "chkInterno"), CheckBox).Checked, C(w, "txtFormato").Text, CType(C(w, "txtClave"), TextBox).ReadOnly)
                                       C(w, "txtDescripcion").Text = "Tarjeta de credito"
                                       ' Choosing Cargo is saved as tipo_cxc C.
                                       CType(C(w, "rdbCargo"), RadioButton).Checked = True
                                       CType(C(w, "btnAceptar"), Button).PerformClick()
                                   End Sub)
        Assert.Equal("Tarjeta|True|True|P090FMT|True", vistos)
        Assert.True(cerrada)
        Assert.Equal({"Tarjeta de credito", "C"}, Db("SELECT descrip, tipo_cxc FROM concxc WHERE clave_con = 'P090A'").Rows(0).ItemArray.Select(Function(o) o.ToString))
        ' The save adds one FPago task per terminal, with the terminal in emisor and the key in
        ' guid. The filter keeps only this test's terminals, since other terminals may exist.
        Assert.Equal({"P090T1", "P090T2"}, Db("SELECT emisor FROM terminaltareas WHERE guid = 'P090A' AND mensaje = 'FPago' AND emisor LIKE 'P090%' ORDER BY emisor").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
    End Sub

    <Fact>
    Public Sub A_new_concept_without_description_or_with_a_negative_commission_is_refused()
        ' An empty key opens the editor for a new concept.
        Dim cerrada = Run("", Sub(w)
                                  C(w, "txtClave").Text = "P090B"
                                  ' The first accept has no description and is refused. The second
                                  ' has a description but a commission of -1 and is refused too,
                                  ' so nothing is inserted and the form stays open.
                                  CType(C(w, "btnAceptar"), Button).PerformClick()
                                  C(w, "txtDescripcion").Text = "Vales"
                                  C(w, "txtComision").Text = "-1"
                                  CType(C(w, "btnAceptar"), Button).PerformClick()
                              End Sub)
        Assert.False(cerrada)
        Assert.Empty(Db("SELECT * FROM concxc WHERE clave_con = 'P090B'").Rows)
    End Sub

    <Fact>
    Public Sub Enter_in_Formato_accepts_a_registered_script()
        Dim mensajes As New List(Of String)
        RunDriving("090_part", "?Clave=P090A", "frmConceptosCobro", Sub(w)
                                                                       C(w, "txtFormato").Text = "MENSAJE"
                                                                       ' OnKeyDown is protected, so it is invoked by
                                                                       ' reflection to press Return in the format box;
                                                                       ' MENSAJE is a script name the test expects to be
                                                                       ' accepted without any message.
                                                                       GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(C(w, "txtFormato"), {New KeyEventArgs(Keys.Return)})
                                                                       w.Close()
                                                                   End Sub, mensajes)
        Assert.Empty(mensajes)
    End Sub
End Class
