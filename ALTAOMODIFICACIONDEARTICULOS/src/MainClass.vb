Imports SQLCloudV24

Public Class MainClass
    'Alta o modificación de un artículo (prods) desde la pantalla táctil
    Public ConnectionString As String = ""
    Public MyParameters As String = ""
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public gf As New GlobalFunctions

    ''' <summary>MyParameters: ?FormatoDecimal ?ArticulosConImpuesto, as 091 passes them.</summary>
    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    Private Sub frmArticulo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboImpuesto.DisplayMember = "impuesto"
        cboImpuesto.ValueMember = "valor"
        cboImpuesto.DataSource = Consulta("SELECT impuesto, valor FROM impuestos ORDER BY impuesto")
    End Sub

    'Al dejar la clave se traen los datos del artículo, si ya existe
    Private Sub txtArticulo_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtArticulo.Leave
        Dim t As DataTable = Consulta("SELECT descrip, linea, marca, unidad, impuesto, precio1 FROM prods WHERE articulo = @p0", txtArticulo.Text.Trim)
        If t.Rows.Count = 0 Then Exit Sub
        txtDescrip.Text = t.Rows(0)("descrip") & ""
        txtLinea.Text = t.Rows(0)("linea") & ""
        txtMarca.Text = t.Rows(0)("marca") & ""
        txtUnidad.Text = t.Rows(0)("unidad") & ""
        cboImpuesto.SelectedIndex = cboImpuesto.FindStringExact(t.Rows(0)("impuesto") & "")
        txtPrecio.Text = Format(gf.Val2(t.Rows(0)("precio1")) * Factor(), ObtieneParametro("FormatoDecimal"))
    End Sub

    'Con ArticulosConImpuesto distinto de 0 el precio se captura con impuesto y prods lo guarda sin él, como en 141 y 142
    Private Function Factor() As Decimal
        If Val(ObtieneParametro("ArticulosConImpuesto")) = 0 Or cboImpuesto.SelectedIndex < 0 Then Return 1
        Return 1 + cboImpuesto.SelectedValue / 100
    End Function

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Close()
    End Sub

    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        Dim articulo As String = txtArticulo.Text.Trim
        If articulo = "" Then Exit Sub
        'Un artículo nuevo entra a la venta, sin costo y sin ser kit, y luego toma lo capturado
        If Consulta("SELECT articulo FROM prods WHERE articulo = @p0", articulo).Rows.Count = 0 Then
            Consulta("INSERT INTO prods (articulo, costo, costo_u, kit, paraventa, invent) VALUES (@p0, 0, 0, 0, 1, 1)", articulo)
        End If
        Consulta("UPDATE prods SET descrip = @p1, linea = @p2, marca = @p3, unidad = @p4, impuesto = @p5, precio1 = @p6, usuario = @p7, usufecha = @p8, usuhora = @p9 WHERE articulo = @p0",
                 articulo, txtDescrip.Text.Trim, txtLinea.Text.Trim, txtMarca.Text.Trim, txtUnidad.Text.Trim, cboImpuesto.Text, gf.Val2(txtPrecio.Text) / Factor(), Uid, Now.ToString("yyyyMMdd"), Now.ToString("HH:mm:ss"))
        Close()
    End Sub

    ''' <summary>Runs SQL with its values as parameters @p0, @p1, ... and returns what it reads.</summary>
    Private Function Consulta(ByVal sSQL As String, ByVal ParamArray valores() As Object) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(ConnectionString), da As New SqlDataAdapter(sSQL, cn)
            For i As Integer = 0 To valores.Length - 1
                da.SelectCommand.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>The value of a "?Name=Value?Name2=Value2" parameter; "" when it is absent.</summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        For Each s As String In MyParameters.Split("?"c)
            If UCase(s).StartsWith(UCase(strParametro) & "=") Then Return Mid(s, Len(strParametro) + 2)
        Next
        Return ""
    End Function

End Class
