Imports System.Text

Namespace touchScreen

    ''' <summary>A button of the touch screen's menus: what it shows and the action its link asks for.</summary>
    Public Class Button
        Public Property ButtonName As String = ""
        Public Property ButtonText As String = ""
        Public Property ButtonImage As String = ""
        Public Property actionType As String = ""
        Public Property precio As Decimal
        Public Property cantidad As Decimal
        Public Property forzoso As Boolean
    End Class

    ''' <summary>
    ''' The touch screen's menus as HTML pages in a WebBrowser: each button is a link to
    ''' "AppPath\interface\ACTION_BUTTON", which the page's owner reads in its Navigating event and cancels.
    ''' A supervisor also gets the links that edit the buttons (MODIFICAR_, NUEVO_BOTON_IZQUIERDO/DERECHO).
    ''' </summary>
    Public Class interfaceWeb
        Private ReadOnly supervisor As Boolean
        Private ReadOnly izquierda As New List(Of Button), derecha As New List(Of Button), opciones As New List(Of Button)

        Public Property backGroundImage As String = ""

        Public Sub New(esSupervisor As Boolean)
            supervisor = esSupervisor
        End Sub

        Public Sub AddLeftButton(name As String, text As String, image As String, action As String)
            izquierda.Add(New Button With {.ButtonName = name, .ButtonText = text, .ButtonImage = image, .actionType = action})
        End Sub

        Public Sub AddRightButton(name As String, text As String, image As String, action As String)
            derecha.Add(New Button With {.ButtonName = name, .ButtonText = text, .ButtonImage = image, .actionType = action})
        End Sub

        Public Sub AddOptionsButton(name As String, text As String, image As String, action As String, precio As Decimal, cantidad As Decimal, forzoso As Boolean)
            opciones.Add(New Button With {.ButtonName = name, .ButtonText = text, .ButtonImage = image, .actionType = action, .precio = precio, .cantidad = cantidad, .forzoso = forzoso})
        End Sub

        Public Sub createLeft(AppPath As String, title As String, web As WebBrowser)
            Muestra(AppPath, "izquierda.html", title, izquierda, "NUEVO_BOTON_IZQUIERDO", web)
        End Sub

        Public Sub createRight(AppPath As String, navigation As String, web As WebBrowser)
            Muestra(AppPath, "derecha.html", navigation, derecha.Concat(opciones).ToList, "NUEVO_BOTON_DERECHO", web)
        End Sub

        Private Sub Muestra(AppPath As String, archivo As String, title As String, botones As List(Of Button), nuevo As String, web As WebBrowser)
            Dim carpeta As String = AppPath & "\interface\"
            Dim html As New StringBuilder("<html><head><meta charset=""utf-8""/></head><body")
            If backGroundImage <> "" Then html.Append(" background=""").Append(backGroundImage).Append("""")
            html.Append("><h3>").Append(title).Append("</h3>")
            For Each b In botones
                html.Append("<a href=""").Append(carpeta).Append(b.actionType).Append("_").Append(b.ButtonName).Append("""><img src=""").Append(b.ButtonImage)
                html.Append(""" width=""64""/><br/>").Append(b.ButtonText).Append("</a>")
                If supervisor Then html.Append(" <a href=""").Append(carpeta).Append("MODIFICAR_").Append(b.ButtonName).Append(""">*</a>")
                html.Append("<br/>")
            Next
            If supervisor Then html.Append("<a href=""").Append(carpeta).Append(nuevo).Append(""">+</a>")
            html.Append("</body></html>")
            Directory.CreateDirectory(carpeta)
            File.WriteAllText(carpeta & archivo, html.ToString)
            ' Mono's WebBrowser, which has no engine to draw with here, can fail in Navigate; the page is written either way.
            Try
                web.Navigate(carpeta & archivo)
            Catch ex As NullReferenceException
            End Try
        End Sub
    End Class

End Namespace
