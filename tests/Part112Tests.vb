Imports System.Windows.Forms

''' <summary>112_part: the restaurant menu editor (classifications, subclassifications, dishes) and the printed menu.</summary>
Public Class Part112Tests
    Implements IDisposable

    ''' <summary>
    ''' Id is the r_menu id of Cola P112, read back after the insert. It builds the article code and
    ''' the dish caption the tests click.
    ''' </summary>
    Private ReadOnly Id As Integer
    ''' <summary>
    ''' The file that printing to printer P112IMP is expected to produce. The first test reads it
    ''' and Dispose deletes it.
    ''' </summary>
    Private ReadOnly Impreso As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "P112IMP.txt")

    Public Sub New()
        Dispose()
        ' P112 BEBIDAS is seeded in the menu (1) and P112 POSTRES out of it (0). Flan's
        ' subclassification P112 Dulces has no r_subclasificacion row. Station P112CAJA's ImpFact
        ' names printer P112IMP.
        Db("INSERT INTO r_clasificacion (clasificacion, incluirencarta) VALUES ('P112 BEBIDAS', 1); INSERT INTO r_clasificacion (clasificacion, incluirencarta) VALUES ('P112 POSTRES', 0);
            INSERT INTO r_subclasificacion (subclasificacion, clasificacion) VALUES ('P112 Refrescos', 'P112 BEBIDAS');
            INSERT INTO r_menu (descripcion1, clasificacion, subclasificacion, incluirencarta, precio) VALUES ('Cola P112', 'P112 BEBIDAS', 'P112 Refrescos', 1, 25);
            INSERT INTO r_menu (descripcion1, clasificacion, subclasificacion, incluirencarta, precio) VALUES ('Flan P112', 'P112 POSTRES', 'P112 Dulces', 1, 30);
            INSERT INTO estaciones (estacion, ImpFact) VALUES ('P112CAJA', 'P112IMP')")
        Id = CInt(Db("SELECT id FROM r_menu WHERE descripcion1 = 'Cola P112'").Rows(0)(0))
        ' The menu row and a prods row share the article code "P" plus six digits. That shared
        ' code is what the test of deleting a dish checks through prods.
        Db("UPDATE r_menu SET articulo = @p0 WHERE id = @p1; INSERT INTO prods (articulo, descrip) VALUES (@p0, 'Cola P112')", "P" & Id.ToString("000000"), Id)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' LIKE '%P112' also catches Soda P112, which one test inserts.
        Db("DELETE FROM r_clasificacion WHERE clasificacion LIKE 'P112%'; DELETE FROM r_subclasificacion WHERE subclasificacion LIKE 'P112%'; DELETE FROM r_menu WHERE descripcion1 LIKE '%P112';
            DELETE FROM prods WHERE descrip = 'Cola P112'; DELETE FROM estaciones WHERE estacion = 'P112CAJA'")
        File.Delete(Impreso)
    End Sub

    ' Shows the form as Main does, at station P112CAJA; drive works it once it is on screen (outside the timer, which
    ' closes MENSAJE keeping its text and answers Yes to a question), then the form is closed.
    Private Shared Sub Run(drive As Action(Of Form), Optional mensajes As List(Of String) = Nothing)
        ' The compiled script is loaded and MainClass is created directly, so that Uid and
        ' Estacion can be set before Main. The members are reached late-bound through Object.
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "112_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        f.Uid = "SUP"
        f.Estacion = "P112CAJA"
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' Every visible form other than CATEGORIASMENU has its
                                   ' lblMensaje text kept. MENSAJE is closed, and any other form
                                   ' gets DialogResult Yes.
                                   For Each w In FormasAbiertas().Where(Function(x) x.Name <> "CATEGORIASMENU" AndAlso x.Visible).ToList
                                       mensajes?.Add(w.Controls("lblMensaje")?.Text)
                                       If w.Name = "MENSAJE" Then w.Close() Else w.DialogResult = DialogResult.Yes
                                   Next
                               End Sub
            Dim fallo As Exception = Nothing
            ' drive is queued from the Shown event, so it runs once the form is on screen. The
            ' form is then always closed, which lets Main return.
            AddHandler CType(f, Form).Shown, Sub(s, e) CType(s, Form).BeginInvoke(Sub()
                                                                                     Try
                                                                                         drive(CType(s, Form))
                                                                                     Catch ex As Exception
                                                                                         fallo = ex
                                                                                     End Try
                                                                                     CType(s, Form).Close()
                                                                                 End Sub)
            t.Start()
            ' Main shows the form and returns after it is closed; only then is drive's exception
            ' rethrown.
            f.Main()
            If fallo IsNot Nothing Then Throw fallo
        End Using
    End Sub

    Private Shared Sub Pulsa(w As Form, caption As String)
        ' First throws when no visible button has the caption, so a missing choice fails the test
        ' at that click.
        w.Controls.OfType(Of Button).First(Function(b) b.Visible AndAlso b.Text = caption).PerformClick()
    End Sub

    <Fact>
    Public Sub Imprimir_prints_the_dishes_of_the_classifications_in_the_menu_on_the_stations_printer()
        Run(Sub(w) Pulsa(w, "Imprimir Menú"))
        Dim texto = File.ReadAllText(Impreso)
        ' The expected layout is the classification between asterisks followed by underscores, a
        ' blank line, then the dish name, 59 spaces and " :  $25.00".
        Assert.Contains(" *P112 BEBIDAS*  _________________________________" & vbCrLf & vbCrLf & "Cola P112" & Space(59) & " :  $25.00", texto)
        ' Flan's classification, P112 POSTRES, is out of the menu, so Flan must not be printed.
        Assert.DoesNotContain("Flan P112", texto)
    End Sub

    <Fact>
    Public Sub Aplicar_sets_whether_the_classification_goes_in_the_menu()
        Dim mensajes As New List(Of String)
        Run(Sub(w)
                Pulsa(w, "P112 POSTRES")
                ' POSTRES starts at 0, so checking the box and applying must store True.
                CType(w.Controls("chkIncluirencarta"), CheckBox).Checked = True
                Pulsa(w, "Aplicar Cambios")
            End Sub, mensajes)
        Assert.Equal(True, Db("SELECT incluirencarta FROM r_clasificacion WHERE clasificacion = 'P112 POSTRES'").Rows(0)(0))
        Assert.Equal({"Cambio en el estatus de la clasificiación aplicado"}, mensajes)
    End Sub

    <Fact>
    Public Sub The_last_dish_deleted_leaves_no_button_and_a_subclassification_goes_only_from_its_classification()
        ' A second P112 Refrescos row is added under P112 POSTRES, with the dish Soda P112 in it,
        ' to show that the deletion below touches only the chosen classification.
        Db("INSERT INTO r_subclasificacion (subclasificacion, clasificacion) VALUES ('P112 Refrescos', 'P112 POSTRES');
            INSERT INTO r_menu (descripcion1, clasificacion, subclasificacion, incluirencarta, precio) VALUES ('Soda P112', 'P112 POSTRES', 'P112 Refrescos', 1, 20)")
        Dim visible As Boolean = True
        Run(Sub(w)
                Pulsa(w, "P112 BEBIDAS")
                Pulsa(w, "P112 Refrescos")
                Pulsa(w, Id.ToString("000000") & " : Cola P112")
                CType(w.Controls("btnEliminarProd"), Button).PerformClick()
                ' Checks for any visible button whose caption ends in ": Cola P112"; after the
                ' delete there should be none.
                visible = w.Controls.OfType(Of Button).Any(Function(b) b.Visible AndAlso b.Text.EndsWith(": Cola P112"))
                Pulsa(w, "P112 Refrescos")
                ' With P112 BEBIDAS chosen, deleting P112 Refrescos must leave its POSTRES row and
                ' Soda P112 in place.
                CType(w.Controls("btnEliminarSub"), Button).PerformClick()
            End Sub)
        Assert.False(visible)
        Assert.Equal({"P112 POSTRES"}, Db("SELECT clasificacion FROM r_subclasificacion WHERE subclasificacion = 'P112 Refrescos'").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.Equal(1, Db("SELECT * FROM r_menu WHERE descripcion1 = 'Soda P112'").Rows.Count)
    End Sub

    <Fact>
    Public Sub Deleting_a_dish_drops_its_product_and_deleting_a_classification_drops_its_whole_tree()
        Dim mensajes As New List(Of String)
        Run(Sub(w)
                ' Pressed with no dish chosen, this gives the first message the test checks.
                CType(w.Controls("btnEliminarProd"), Button).PerformClick()
                Pulsa(w, "P112 BEBIDAS")
                Pulsa(w, "P112 Refrescos")
                ' The dish opens its editor (RES_ALTADEPLATILLO), which is closed untouched.
                Pulsa(w, Id.ToString("000000") & " : Cola P112")
                ' Deleting the dish is expected to remove its prods row too, through the shared
                ' article code.
                CType(w.Controls("btnEliminarProd"), Button).PerformClick()
                Pulsa(w, "P112 POSTRES")
                ' Deleting P112 POSTRES is expected to take its subclassifications and dishes with
                ' it. Cola P112 was deleted just before, so no P112 dish should remain and only
                ' P112 BEBIDAS should be left.
                CType(w.Controls("btnEliminar"), Button).PerformClick()
            End Sub, mensajes)
        Assert.Equal("Primero debe seleccionar que producto desea eliminar", mensajes(0))
        Assert.Equal(0, Db("SELECT * FROM prods WHERE descrip = 'Cola P112'").Rows.Count)
        Assert.Equal({"P112 BEBIDAS"}, Db("SELECT clasificacion FROM r_clasificacion WHERE clasificacion LIKE 'P112%'").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.Equal(0, Db("SELECT * FROM r_menu WHERE descripcion1 LIKE '%P112'").Rows.Count)
    End Sub
End Class
