Imports SQLCloudV24

''' <summary>
''' The input box NETINPUTBOX: 025 runs it by name with "?Titulo=?Mensaje=?Texto=?Valida=?Teclado=" to
''' ask for one text (a voucher number). It shows Mensaje under Titulo with Texto to edit and returns
''' the text accepted, or "" when the user cancels. Valida=Si refuses an empty answer; Teclado=1
''' offers the on-screen numeric keypad, the script TECLADONUMERICO.
''' </summary>
Public Class MainClass
    Public ConnectionString, scriptsConnectionString As String
    Public Uid As String = "", Estacion As String = ""
    Public AppPath As String = ""
    Public MyParameters As String = ""
    Public ReturnValue As String = ""

    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    Private Sub frmInputBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If ObtieneParametro("Titulo") <> "" Then Me.Text = ObtieneParametro("Titulo")
        lblMensaje.Text = ObtieneParametro("Mensaje")
        txtTexto.Text = ObtieneParametro("Texto")
        btnTeclado.Visible = (ObtieneParametro("Teclado") = "1")
    End Sub

    Private Sub btnTeclado_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTeclado.Click
        txtTexto.Text = New SQLCloudTools().RunFromDatabase("TECLADONUMERICO", ConnectionString, "", Uid, Estacion, AppPath, Nothing, scriptsConnectionString)
        txtTexto.Focus()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If UCase(ObtieneParametro("Valida")) = "SI" And txtTexto.Text.Trim = "" Then
            txtTexto.Focus()
            Exit Sub
        End If
        ReturnValue = txtTexto.Text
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
