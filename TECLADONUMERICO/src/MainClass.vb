''' <summary>
''' The on-screen numeric keypad TECLADONUMERICO: 025, 050, 091 and NETINPUTBOX run it by name, with
''' no parameters, to fill an amount or a quantity on a touch screen. It returns the number typed,
''' or "" when the user cancels.
''' </summary>
Public Class MainClass
    Public ReturnValue As String = ""

    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    Private Sub frmTecladoNumerico_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The keys, three a row as on a calculator; C clears the number.
        For Each tecla As String In {"7", "8", "9", "4", "5", "6", "1", "2", "3", ".", "0", "C"}
            Dim btn As New Button With {.Name = "btn" & tecla, .Text = tecla, .Size = New Size(70, 60), .Font = btnAceptar.Font, .BackColor = Color.White}
            AddHandler btn.Click, AddressOf Tecla_Click
            flpTeclas.Controls.Add(btn)
        Next
    End Sub

    Private Sub Tecla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender.Text = "C" Then
            txtNumero.Text = ""
        Else
            txtNumero.Text &= sender.Text
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ReturnValue = txtNumero.Text.Trim
        Me.Close()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub
End Class
