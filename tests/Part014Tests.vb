Imports System.Windows.Forms

''' <summary>014_part (RES_SUBCLASIFICACION): adds a menu subclassification under the caller's classification.</summary>
Public Class Part014Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only subclassifications with the P014 prefix are removed.
        Db("DELETE FROM r_subclasificacion WHERE subclasificacion LIKE 'P014%'")
    End Sub

    ' Runs the script as the host does; once its form is up, fill drives it.
    Private Shared Function Run(fill As Action(Of Form)) As String
        ' The string that comes back is the script's answer; a successful add leaves it empty.
        Return RunDriving("RES_SUBCLASIFICACION", "?clasificacion=P014 BEBIDAS", "ALTASUBCLASIF", fill)
    End Function

    Private Shared Function Aceptar(w As Form, nombre As String) As Boolean
        w.Controls("txtSubclasificacion").Text = nombre
        CType(w.Controls("btnAceptar"), Button).PerformClick()
        ' Visible after the click tells whether Aceptar closed the form.
        Return w.Visible
    End Function

    <Fact>
    Public Sub Aceptar_adds_the_subclassification_under_the_callers_classification()
        Dim abierta As Boolean = True
        ' A successful add closes the form and returns "".
        Assert.Equal("", Run(Sub(w) abierta = Aceptar(w, "P014 Refrescos")))
        Assert.False(abierta)
        Dim t = Db("SELECT clasificacion, descripcion FROM r_subclasificacion WHERE subclasificacion = 'P014 Refrescos'")
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal("P014 BEBIDAS", t.Rows(0)("clasificacion"))
        Assert.Equal("P014 Refrescos", t.Rows(0)("descripcion"))
    End Sub

    <Fact>
    Public Sub An_empty_or_existing_name_is_refused_and_the_form_stays_open()
        ' The existing name sits under another classification, yet it is still refused.
        Db("INSERT INTO r_subclasificacion (subclasificacion, clasificacion, descripcion) VALUES ('P014 Cafe', 'P014 OTRA', 'P014 Cafe')")
        Dim abierta As New List(Of Boolean)
        Run(Sub(w)
                abierta.Add(Aceptar(w, ""))
                abierta.Add(Aceptar(w, "P014 Cafe"))
                ' Cancelar closes the form so Run can return.
                CType(w.Controls("btnCancelar"), Button).PerformClick()
            End Sub)
        Assert.Equal({True, True}, abierta)
        ' Only the row inserted above remains.
        Assert.Equal(1, Db("SELECT * FROM r_subclasificacion WHERE subclasificacion LIKE 'P014%'").Rows.Count)
    End Sub
End Class
