Imports System.Windows.Forms

''' <summary>011_part (RES_SECCIONES): picks a restaurant section, answering "seccion/ARGB of its button".</summary>
Public Class Part011Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' Two sections, in seccion order Patio then Salon.
        Db("INSERT INTO secciones (seccion, fumar) VALUES ('P011 Patio', 1); INSERT INTO secciones (seccion, fumar) VALUES ('P011 Salon', 0)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM secciones WHERE seccion LIKE 'P011%'")
    End Sub

    ' Shows the picker as Main does; pick drives it once it is on screen.
    Private Shared Function Run(pick As Action(Of Form)) As Object
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "RES_SECCIONES.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.AppPath = AppPath
        ' The handler does not close the form: a click on a section closes it, and a test that
        ' makes no pick must close it itself.
        AddHandler CType(f, Form).Shown, Sub(s, e) pick(CType(s, Form))
        Using CierraMensajes()
            f.Main()
        End Using
        ' The instance is returned so ReturnValue can be read once Main has returned.
        Return f
    End Function

    Private Shared Function Boton(w As Form, seccion As String) As Button
        ' Single throws unless exactly one visible button carries the section's text.
        Return w.Controls.OfType(Of Button).Single(Function(b) b.Visible AndAlso b.Text = seccion)
    End Function

    <Fact>
    Public Sub Clicking_a_section_returns_its_name_and_its_buttons_colour()
        Dim icono As Drawing.Image = Nothing
        Dim f = Run(Sub(w)
                        Dim b = Boton(w, "P011 Salon")
                        icono = b.BackgroundImage
                        b.PerformClick()
                    End Sub)
        ' Every section button is drawn with a background image.
        Assert.NotNull(icono)
        ' Second in seccion order, so the second button and colour of the palette.
        Assert.Equal("P011 Salon/" & Drawing.Color.FromArgb(201, 199, 254).ToArgb, f.ReturnValue)
        ' A pick hides the form.
        Assert.False(CType(f, Form).Visible)
    End Sub

    <Fact>
    Public Sub A_section_deleted_meanwhile_keeps_the_picker_open()
        Dim abierta As Boolean
        Dim f = Run(Sub(w)
                        ' Deleted after the buttons were built, so the button for Patio is still
                        ' on screen.
                        Db("DELETE FROM secciones WHERE seccion = 'P011 Patio'")
                        Boton(w, "P011 Patio").PerformClick()
                        abierta = w.Visible
                        ' The click no longer closes the picker, so the test closes it.
                        w.Close()
                    End Sub)
        Assert.True(abierta)
        ' Nothing was picked, so ReturnValue stays empty.
        Assert.Equal("", f.ReturnValue)
    End Sub
End Class
