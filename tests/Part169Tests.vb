Imports System.Reflection
Imports System.Windows.Forms

''' <summary>169_part: the characters that stand for { } [ ] " : in the program's JSON (table jsonCaracteres, one row).</summary>
Public Class Part169Tests
    Implements IDisposable

    ''' <summary>
    ''' The box names follow the column order llaveA…dosPuntos, so index i matches the i-th
    ''' character of the strings the tests type.
    ''' </summary>
    Private Shared ReadOnly Cajas As String() = {"txtLlaveA", "txtLlaveC", "txtCorcheteA", "txtCorcheteC", "txtComillaD", "txtDosPuntos"}

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The whole table is cleared because it holds a single row.
        Db("DELETE FROM jsonCaracteres")
    End Sub

    ' Runs the script as the host does; once its form is up, drive works it (outside the timer's tick, which
    ' meanwhile closes any message, keeping its text), then Salir closes it if it is still open.
    Private Shared Function Run(drive As Action(Of Form)) As List(Of String)
        ' avisos collects the text of each other form the tick closes, in the order they appear.
        Dim hecho As Boolean, avisos As New List(Of String)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' Any open form other than frmReemplazo is taken as a
                                       ' message. Its lblMensaje text is kept and it is closed, so
                                       ' drive, waiting behind the message, can go on.
                                       If w.Name <> "frmReemplazo" Then
                                           avisos.Add(w.Controls("lblMensaje").Text)
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           ' drive runs outside the tick, so the timer can keep
                                           ' firing and close messages while drive is blocked on
                                           ' one.
                                           w.BeginInvoke(New MethodInvoker(Sub()
                                                                               drive(w)
                                                                               If w.Visible Then CType(w.Controls("btnSalir"), Button).PerformClick()
                                                                           End Sub))
                                       End If
                                   Next
                               End Sub
            t.Start()
            Assert.Equal("", RunScript("169_part"))
        End Using
        Return avisos
    End Function

    <Fact>
    Public Sub Aceptar_keeps_the_six_characters_and_the_form_shows_them_again()
        ' A row with other letters exists first, so the single-row assertion shows that Aceptar
        ' overwrote it rather than adding a second row.
        Db("INSERT INTO jsonCaracteres (llaveA, llaveC, corcheteA, corcheteC, ComillaDoble, dosPuntos) VALUES ('a', 'b', 'c', 'd', 'e', 'f')")
        Dim vistos As String = Nothing
        Run(Sub(w)
                For i = 0 To 5
                    ' Indexing a String gives a Char, so box i gets the i-th character of
                    ' "<>()';".
                    w.Controls(Cajas(i)).Text = "<>()';"(i)
                Next
                CType(w.Controls("btnAceptar"), Button).PerformClick()
            End Sub)
        ' There must be exactly one row: the six characters in box order, then usuario SUP.
        Assert.Equal({"<|>|(|)|'|;|SUP"}, Db("SELECT llaveA, llaveC, corcheteA, corcheteC, ComillaDoble, dosPuntos, usuario FROM jsonCaracteres").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        Run(Sub(w) vistos = String.Concat(Cajas.Select(Function(c) w.Controls(c).Text)))
        Assert.Equal("<>()';", vistos)
    End Sub

    <Fact>
    Public Sub Letters_and_digits_are_not_typed_and_an_empty_box_is_refused()
        Dim bloqueadas As New List(Of Boolean)
        Dim avisos = Run(Sub(w)
                             For Each c In "a7#"
                                 Dim e As New KeyPressEventArgs(c)
                                 ' The KeyPress handler is private, so it is called by reflection
                                 ' with its sender and args. e.Handled set to True means the key
                                 ' was blocked.
                                 w.GetType.GetMethod("txtDosPuntos_KeyPress", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(w, {w.Controls("txtDosPuntos"), e})
                                 bloqueadas.Add(e.Handled)
                             Next
                             ' Only the first five boxes are filled, so the dos puntos box is left
                             ' empty.
                             For i = 0 To 4
                                 w.Controls(Cajas(i)).Text = "<>()'"(i)
                             Next
                             CType(w.Controls("btnAceptar"), Button).PerformClick()
                         End Sub)
        ' The expected result is that 'a' and '7' are blocked while '#' goes through.
        Assert.Equal({True, True, False}, bloqueadas)
        Assert.Equal({"Error, dos puntos no valido"}, avisos)
        ' A refused Aceptar writes no row at all.
        Assert.Equal(0, Db("SELECT * FROM jsonCaracteres").Rows.Count)
    End Sub
End Class
