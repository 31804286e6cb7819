Imports System.Windows.Forms

''' <summary>MENSAJE / MENSAJEENPANTALLA: the message window that the scripts show by name.</summary>
Public Class MessageTests
    <Fact>
    Public Sub A_callers_checked_mistake_shows_its_text_and_title_until_closed()
        Dim vistos As New List(Of String), abierta As Boolean = True
        RunDriving("RES_SUBCLASIFICACION", "?clasificacion=P011 BEBIDAS", "ALTASUBCLASIF",
                   Sub(w)
                       w.Controls("txtSubclasificacion").Text = ""
                       CType(w.Controls("btnAceptar"), Button).PerformClick()
                       ' The form's visibility is read before Close, so it shows whether the form
                       ' was still open after the message was dismissed.
                       abierta = w.Visible
                       w.Close()
                   End Sub, vistos)
        ' Only one message is expected. It is the product title and the text joined by a colon,
        ' raised because the emptied subclassification fails the check on Aceptar.
        Assert.Equal({"FenriBex POS: Es necesario indique la clasificación del menú"}, vistos)
        Assert.True(abierta)
    End Sub
End Class
