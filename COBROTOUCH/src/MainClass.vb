Imports SQLCloudV24

''' <summary>
''' COBROTOUCH: 091 runs it by name with the sale's total (rounded to 2 places) as its whole parameter
''' text. It returns "" when the user cancels, "CREDITO" for a sale on credit, or the payments as
''' "CONCEPT,amount" pairs joined by ";", with "CAM,amount" for the change: "EFE,200;CAM,50".
''' </summary>
Public Class MainClass
    Public ConnectionString As String = ""
    Public MyParameters As String = ""
    Public ReturnValue As String = ""
    Public gf As New GlobalFunctions
    Private total As Decimal

    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    Private Sub frmCobro_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        total = gf.Val2(MyParameters)
        lblTotal.Text = "Total: " & total.ToString("c2")
        'Las formas de pago que ofrece también el cobro de 025 (vista = 1)
        Dim dt As New DataTable
        Using cn As New SqlConnection(ConnectionString), da As New SqlDataAdapter("SELECT clave_con, descrip FROM concxc WHERE vista = 1 ORDER BY orden DESC, descrip", cn)
            da.Fill(dt)
        End Using
        For Each r As DataRow In dt.Rows
            dgvPagos.Rows.Add(r("clave_con"), r("descrip"), "")
        Next
    End Sub

    Private Sub btnCobrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCobrar.Click
        Dim pagos As New List(Of String)
        Dim pagado As Decimal = 0
        For Each r As DataGridViewRow In dgvPagos.Rows
            Dim importe As Decimal = gf.Val2(r.Cells("importe").Value)
            If importe > 0 Then
                pagos.Add(r.Cells("clave").Value & "," & gf.FormatoDecimal(importe))
                pagado += importe
            End If
        Next
        If pagado < total Then
            lblCambio.Text = "Falta: " & (total - pagado).ToString("c2")
            Exit Sub
        End If
        If pagado > total Then pagos.Add("CAM," & gf.FormatoDecimal(pagado - total))
        ReturnValue = String.Join(";", pagos)
        Close()
    End Sub

    Private Sub btnCredito_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCredito.Click
        ReturnValue = "CREDITO"
        Close()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Close()
    End Sub
End Class
