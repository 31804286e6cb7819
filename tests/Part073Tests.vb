Imports System.Windows.Forms

''' <summary>073_part (AZUREADPARAMETROS): the Azure AD parameters form; an empty shell, it only shows.</summary>
Public Class Part073Tests
    <Fact>
    Public Sub Main_shows_the_form_with_its_images()
        ' Only AppPath is set, so the form opens with no connection string.
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "AZUREADPARAMETROS.dll")).GetType("MainClass"))
        f.AppPath = AppPath
        Dim visto As String = Nothing
        ' The handler records the title and whether PictureBox1 has an image, then closes the form
        ' so Main returns; the Boolean concatenates as True or False.
        AddHandler CType(f, Form).Shown, Sub(s, e)
                                             Dim w = CType(s, Form)
                                             visto = w.Text & ":" & (CType(w.Controls("PictureBox1"), PictureBox).Image IsNot Nothing)
                                             w.Close()
                                         End Sub
        f.Main()
        Assert.Equal("Parametros de Azure AD:True", visto)
    End Sub
End Class
