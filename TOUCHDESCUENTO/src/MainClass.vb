Imports SQLCloudV24

''' <summary>
''' TOUCHDESCUENTO: 091 runs it by name to discount the sale. A user who may authorize (a supervisor of
''' usuarios, with his password) gives the percent. It returns "authorizer;percent" ("SUP;10"), or
''' "CANCELADO" when the user cancels.
''' </summary>
Public Class MainClass
    Public ConnectionString As String = ""
    Public ReturnValue As String = "CANCELADO"
    Public gf As New GlobalFunctions

    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim usuario As String = txtUsuario.Text.Trim.ToUpper
        Dim descuento As Decimal = gf.Val2(txtDescuento.Text)
        Dim dt As New DataTable
        Using cn As New SqlConnection(ConnectionString), da As New SqlDataAdapter("SELECT clave, supervisor FROM usuarios WHERE usuario = @p0", cn)
            da.SelectCommand.Parameters.AddWithValue("@p0", usuario)
            da.Fill(dt)
        End Using
        'La clave se guarda cifrada como en el inicio de sesión (071): el password en mayúsculas, llave 777
        If dt.Rows.Count = 0 OrElse Decrypta(dt.Rows(0)("clave").ToString) <> txtClave.Text.Trim.ToUpper OrElse gf.Val2(dt.Rows(0)("supervisor")) <> 1 Then
            lblMensaje.Text = "Usuario no autorizado"
            Exit Sub
        End If
        If descuento < 0 Or descuento > 100 Then
            lblMensaje.Text = "Descuento no válido"
            Exit Sub
        End If
        ReturnValue = usuario & ";" & gf.FormatoDecimal(descuento)
        Close()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Close()
    End Sub

    ''' <summary>The inverse of the shift usuarios.clave is stored with (Encrypta of 071, llave 777).</summary>
    Private Function Decrypta(ByVal cTexto As String) As String
        Dim cNvo As String = ""
        For Each c As Char In cTexto.Trim
            cNvo &= Chr(Asc(c) - CLng(777 / 256 * 4))
        Next
        Return cNvo
    End Function
End Class
