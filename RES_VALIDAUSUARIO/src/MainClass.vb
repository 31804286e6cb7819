''' <summary>
''' RES_VALIDAUSUARIO: 166 runs it by name with "?Titulo=?Mensaje=" to ask for a waiter's account and
''' password. It returns "user password" (one space between), or "" when the user cancels; the caller
''' checks them against usuarios.
''' </summary>
Public Class MainClass
    Public MyParameters As String = ""
    Public ReturnValue As String = ""

    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    Private Sub frmValidaUsuario_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If ObtieneParametro("Titulo") <> "" Then Me.Text = ObtieneParametro("Titulo")
        lblMensaje.Text = ObtieneParametro("Mensaje")
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ReturnValue = txtUsuario.Text.Trim & " " & txtClave.Text
        Me.Close()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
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
