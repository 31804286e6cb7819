Imports System.Windows.Forms

''' <summary>128_part (RES_RCLASIFICACION): adds a menu classification ("Nueva Clasificación").</summary>
Public Class Part128Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM r_clasificacion WHERE clasificacion LIKE 'P128%'")
    End Sub

    ' Runs the script as the host does; once its form is up, fill drives it. Any other form (a
    ' message the script shows through MENSAJE) is closed as a user would.
    Private Shared Function Run(fill As Action(Of Form)) As String
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       If w.Name <> "Form7" Then
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           ' Outside the tick, so that the timer goes on closing the messages fill brings up.
                                           w.BeginInvoke(fill, w)
                                       End If
                                   Next
                               End Sub
            t.Start()
            Return RunScript("RES_RCLASIFICACION", "?IMPRESORA=0")
        End Using
    End Function

    Private Shared Function Aceptar(w As Form, nombre As String) As Boolean
        w.Controls("txtClasificacion").Text = nombre
        CType(w.Controls("btnAceptar"), Button).PerformClick()
        Return w.Visible
    End Function

    <Fact>
    Public Sub Aceptar_adds_the_classification_with_its_menu_flag_and_closes()
        Dim abierta As Boolean = True
        Run(Sub(w)
                CType(w.Controls("chkIncluirenCarta"), CheckBox).Checked = True
                abierta = Aceptar(w, "P128 POSTRES")
            End Sub)
        Assert.False(abierta)
        Assert.Equal({"P128 POSTRES|True"}, Db("SELECT descripcion, incluirencarta FROM r_clasificacion WHERE clasificacion = 'P128 POSTRES'").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)).ToArray)
    End Sub

    <Fact>
    Public Sub An_empty_or_existing_name_is_refused_and_the_form_stays_open()
        Db("INSERT INTO r_clasificacion (clasificacion, descripcion, incluirencarta) VALUES ('P128 BEBIDAS', 'P128 BEBIDAS', 0)")
        Dim abierta As New List(Of Boolean)
        Run(Sub(w)
                abierta.Add(Aceptar(w, ""))
                abierta.Add(Aceptar(w, "P128 BEBIDAS"))
                CType(w.Controls("btnCancelar"), Button).PerformClick()
            End Sub)
        Assert.Equal({True, True}, abierta)
        Assert.Equal(1, Db("SELECT COUNT(*) FROM r_clasificacion WHERE clasificacion LIKE 'P128%'").Rows(0)(0))
    End Sub
End Class
