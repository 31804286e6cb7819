Imports SQLCloudV24

''' <summary>
''' The blind cut: the cashier types the cash counted without seeing the expected figures, and it is
''' recorded in corteszx (corte "C", importeCajero) beside the figures of the open cut, which it
''' leaves open.
''' </summary>
Public Class MainClass
    Public ConnectionString As String = ""
    Public AppPath As String = ""
    Public Estacion As String = ""
    Public Uid As String = ""
    Public MyParameters As String = ""
    Public gf As New GlobalFunctions

    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Close()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        GuardaCorte("C", gf.Val2(txtImporte.Text))
        Close()
    End Sub
End Class
