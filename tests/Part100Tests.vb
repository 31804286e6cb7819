Imports System.Reflection
Imports System.Windows.Forms

''' <summary>100_part: the list of the terminals to sync, with their state and last contact; new and edit through
''' frmMantTerminales, delete after the SolbeRix question.</summary>
Public Class Part100Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' P100A has status Ok. and a last contact; P100B has an error status and a NULL contact.
        ' These are the two cases the list should colour green and red.
        Db("INSERT INTO terminales (terminal, description, status, ultimocontacto) VALUES ('P100A', 'Norte', 'Ok.', '2026-12-15 06:00:00'), ('P100B', 'Sur', 'Error: sin red', NULL)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM terminales WHERE terminal LIKE 'P100%'")
    End Sub

    ' Shows the script's form as the engine does; drive works it once it is up. Other forms are handled by otra
    ' (their name and the form), then closed unless otra closed them.
    Private Shared Sub Run(drive As Action(Of Form), otra As Action(Of Form))
        Dim f As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "100_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.AppPath = AppPath
        f.Uid = "SUP"
        ' vistas remembers the forms already handed to otra, so a form still open on a later tick
        ' is not handled twice; all of them are disposed once Main returns.
        Dim vistas As New List(Of Form)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' Forms named Form1 are left out, so the form that drive works
                                   ' is never passed to otra.
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).Where(Function(x) x.Name <> "Form1" AndAlso Not vistas.Contains(x)).ToList
                                       vistas.Add(w)
                                       otra(w)
                                       ' otra may already have closed the form, for example by
                                       ' clicking Aceptar, so the form is closed only if it is
                                       ' still visible.
                                       If w.Visible Then w.Close()
                                   Next
                               End Sub
            ' Shown fires once the script's form first appears; drive runs there and then closes
            ' the form, which lets Main return.
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(CType(s, Form))
                                                 CType(s, Form).Close()
                                             End Sub
            t.Start()
            ' Main blocks while its form is open, so the timer keeps ticking through the whole
            ' drive.
            f.Main()
        End Using
        vistas.ForEach(Sub(w) w.Dispose())
        CType(f, Form).Dispose()
    End Sub

    Private Shared Function Grid(w As Form) As DataGridView
        Return CType(w.Controls.Find("grid", True)(0), DataGridView)
    End Function

    Private Shared Sub Elige(w As Form, terminal As String)
        ' Column 1 holds the terminal code; First throws if the terminal is not listed.
        Dim fila = Grid(w).Rows.Cast(Of DataGridViewRow).First(Function(r) Convert.ToString(r.Cells(1).Value) = terminal)
        ' Both the current cell and the row selection are set, so the row counts as chosen
        ' whichever of the two the script reads.
        Grid(w).CurrentCell = fila.Cells(1)
        fila.Selected = True
    End Sub

    Private Shared Sub Clic(w As Form, nombre As String)
        CType(w.Controls.Find(nombre, True)(0), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub The_list_shows_each_terminal_coloured_by_its_state_with_its_last_contact()
        Dim filas As String() = Nothing
        ' Column 2 is the description, column 3 carries the state colour, and column 4 is the last
        ' contact. A Nothing value compares equal to "" in Visual Basic, so the NULL contact of
        ' P100B gives False.
        Run(Sub(w) filas = Grid(w).Rows.Cast(Of DataGridViewRow).Where(Function(r) Convert.ToString(r.Cells(1).Value).StartsWith("P100")).Select(Function(r) String.Join("|", r.Cells(1).Value, r.Cells(2).Value, r.Cells(3).Style.BackColor.Name, r.Cells(4).Value <> "")).ToArray,
            Sub(o)
            End Sub)
        Assert.Equal({"P100A|Norte|Green|True", "P100B|Sur|Red|False"}, filas)
    End Sub

    <Fact>
    Public Sub Nueva_and_Editar_save_the_terminal_through_its_form()
        ' Nueva opens an empty terminal form and Editar opens one filled for P100A; otra tells
        ' them apart by whether txtterminal is empty.
        Run(Sub(w)
                Clic(w, "btnNewTerminal")
                Elige(w, "P100A")
                Clic(w, "btnEditar")
            End Sub,
            Sub(o)
                If o.Controls("txtterminal").Text = "" Then
                    o.Controls("txtterminal").Text = "P100C"
                    o.Controls("txtdata_source").Text = "127.0.0.1,1433"
                Else
                    o.Controls("txtdescription").Text = "Norte centro"
                End If
                Clic(o, "btnAceptar")
            End Sub)
        Assert.Equal("127.0.0.1,1433", Db("SELECT data_source FROM terminales WHERE terminal = 'P100C'").Rows(0)(0))
        Assert.Equal("Norte centro", Db("SELECT description FROM terminales WHERE terminal = 'P100A'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub Eliminar_deletes_the_terminal_only_when_the_question_is_accepted()
        ' Answers are used in order: the question for P100A is refused with btnOut and the one for
        ' P100B is accepted, so only P100A remains.
        Dim respuestas As New Queue(Of String)({"btnOut", "btnConfirm"})
        Run(Sub(w)
                Elige(w, "P100A")
                Clic(w, "btnEliminar")
                Elige(w, "P100B")
                Clic(w, "btnEliminar")
            End Sub,
            Sub(o) Clic(o, respuestas.Dequeue))
        Assert.Equal({"P100A"}, Db("SELECT terminal FROM terminales WHERE terminal LIKE 'P100%'").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
    End Sub
End Class
