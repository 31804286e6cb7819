''' <summary>
''' The message script MENSAJE (and MENSAJEENPANTALLA, the same script under its other name): the
''' scripts run it by name with "?Mensaje=<text>?Imagen=<n>?Titulo=<title>" to tell the user what
''' happened. It shows the text under the title in a modal window with the icon that Imagen selects
''' (1 information, 2 warning, 4 error) and returns when the user closes it.
''' </summary>
Public Class MainClass
    Public AppPath As String = ""
    Public MyParameters As String = ""
    Public ReturnValue As String = ""

    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    Private Sub frmMensaje_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMensaje.Text = ObtieneParametro("Mensaje")
        If ObtieneParametro("Titulo") <> "" Then Me.Text = ObtieneParametro("Titulo")
        Select Case ObtieneParametro("Imagen")
            Case "2"
                ptbImagen.Image = SystemIcons.Warning.ToBitmap()
            Case "4"
                ptbImagen.Image = SystemIcons.Error.ToBitmap()
            Case Else
                ptbImagen.Image = SystemIcons.Information.ToBitmap()
        End Select
        btnAceptar.Focus()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Me.Close()
    End Sub

    ''' <summary>The value of a name of MyParameters ("?name=value?name=value"); "" where it is absent.</summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        For Each par As String In MyParameters.Split("?"c)
            Dim i As Integer = par.IndexOf("=")
            If i > 0 AndAlso UCase(par.Substring(0, i)) = UCase(strParametro) Then Return par.Substring(i + 1)
        Next
        Return ""
    End Function
End Class
