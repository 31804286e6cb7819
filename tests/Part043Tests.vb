Imports System.Windows.Forms

''' <summary>043_part (RES_RIMPRESORA): adds a kitchen printer, or edits the Windows printer of the one named in ?IMPRESORA=.</summary>
Public Class Part043Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every printer these tests write is named with the P043 prefix, so this one statement
        ' clears them all.
        Db("DELETE FROM r_impresoras WHERE impresora LIKE 'P043%'")
    End Sub

    ' Runs the script as the host does; once its form is up, fill drives it (outside the timer's
    ' tick, which meanwhile closes any other form, such as the MENSAJE a refusal shows).
    Private Shared Function Run(parametros As String, fill As Action(Of Form)) As String
        ' Keeps fill to a single run even though the timer keeps ticking over Form4.
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' Form4 is the printer form. Anything else open, such as
                                       ' the message shown on a refusal, is closed as it appears.
                                       If w.Name <> "Form4" Then
                                           w.Close()
                                       ElseIf Not hecho Then
                                           ' Set before queuing, so a tick that arrives before
                                           ' fill starts does not queue it a second time.
                                           hecho = True
                                           w.BeginInvoke(New MethodInvoker(Sub() fill(w)))
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' The script's answer is returned but not checked; the tests judge by the table and
            ' the form's visibility.
            Return RunScript("RES_RIMPRESORA", parametros)
        End Using
    End Function

    Private Shared Function Aceptar(w As Form, nombre As String, windows As String) As Boolean
        ' The name is typed only when the field is enabled, because editing locks it.
        If w.Controls("txtImpresora").Enabled Then w.Controls("txtImpresora").Text = nombre
        w.Controls("ComboBox1").Text = windows
        CType(w.Controls("btnAceptar"), Button).PerformClick()
        ' After the click, False means the form closed after saving, and True means the entry was
        ' refused and the form stayed open.
        Return w.Visible
    End Function

    Private Shared Function Impresoras() As String()
        ' Each printer becomes "name|windows printer", which lets one string array compare the
        ' whole table.
        Return Db("SELECT impresora, impresora_windows FROM r_impresoras WHERE impresora LIKE 'P043%'").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & "|" & r(1))).ToArray
    End Function

    <Fact>
    Public Sub Aceptar_adds_the_printer_and_closes()
        Dim abierta As Boolean = True
        Run("", Sub(w) abierta = Aceptar(w, "P043 COCINA", "EPSON"))
        Assert.False(abierta)
        Assert.Equal({"P043 COCINA|EPSON"}, Impresoras())
    End Sub

    <Fact>
    Public Sub Editing_loads_the_named_printer_locks_its_name_and_changes_only_its_windows_printer()
        Db("INSERT INTO r_impresoras (impresora, impresora_windows) VALUES ('P043 BARRA', 'EPSON')")
        Dim cargada As String = ""
        Run("?IMPRESORA=P043 BARRA", Sub(w)
                                          ' Read before Aceptar, so the captured values are what
                                          ' the ?IMPRESORA= parameter loaded. The disabled field
                                          ' keeps "P043 OTRA" from ever being written.
                                          cargada = w.Controls("txtImpresora").Text & "|" & w.Controls("ComboBox1").Text & "|" & w.Controls("txtImpresora").Enabled
                                          Aceptar(w, "P043 OTRA", "STAR")
                                      End Sub)
        Assert.Equal("P043 BARRA|EPSON|False", cargada)
        ' Still one row, keeping the original name; only the windows printer changed from EPSON to
        ' STAR.
        Assert.Equal({"P043 BARRA|STAR"}, Impresoras())
    End Sub

    <Fact>
    Public Sub A_name_typed_with_a_leading_space_changes_the_printer_of_that_name()
        Db("INSERT INTO r_impresoras (impresora, impresora_windows) VALUES ('P043 BARRA', 'EPSON')")
        ' The typed name has a leading space, yet the existing row is updated rather than a second
        ' one added.
        Run("", Sub(w) Aceptar(w, " P043 BARRA", "STAR"))
        Assert.Equal({"P043 BARRA|STAR"}, Impresoras())
    End Sub

    <Fact>
    Public Sub An_empty_field_is_refused_and_the_form_stays_open()
        Dim abierta As New List(Of Boolean)
        Run("", Sub(w)
                    ' An empty name, then an empty windows printer: each click is refused with the
                    ' form still visible.
                    abierta.Add(Aceptar(w, "", "EPSON"))
                    abierta.Add(Aceptar(w, "P043 COCINA", ""))
                    ' Cancel is what finally closes the form and lets RunScript return.
                    CType(w.Controls("btnCancelar"), Button).PerformClick()
                End Sub)
        Assert.Equal({True, True}, abierta)
        Assert.Empty(Impresoras())
    End Sub
End Class
