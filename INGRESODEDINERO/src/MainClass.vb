Imports SQLCloudV24

Public Class MainClass
    'Pantalla que registra el dinero que entra al cajón (INGRESODEDINERO) o sale de él (EGRESODEDINERO)
    'como renglón de flujo que suma el CORTE X, e imprime su comprobante
    Public ConnectionString As String = ""
    Public MyParameters As String = ""
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public gf As New GlobalFunctions

    ''' <summary>
    ''' MyParameters: ?Empresa ?PorPantalla ?Impresora ?FormatoDecimal, as 091 passes them. IngEg
    ''' (Movimiento.vb of each part) is "I" for money in and "E" for money out.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    Private Sub frmCaja_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = If(IngEg = "I", "Ingreso de dinero", "Egreso de dinero")
        'Los conceptos con que el CORTE X lista los ingresos (coningre) y los egresos (conegre)
        cboConcepto.DisplayMember = "descrip"
        cboConcepto.ValueMember = "concepto"
        cboConcepto.DataSource = Consulta("SELECT concepto, descrip FROM " & If(IngEg = "I", "coningre", "conegre") & " ORDER BY descrip")
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Close()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim importe As Decimal = gf.Val2(txtImporte.Text)
        If cboConcepto.SelectedIndex < 0 Or importe <= 0 Then Exit Sub

        'En efectivo (concepto2 EFE) y sin corte (corte 0): la estación lo suma en su siguiente corte
        Consulta("INSERT INTO flujo (ing_eg, concepto, concepto2, importe, estacion, usuario, fecha, hora, usufecha, usuhora, corte, modulo, moneda, tipo_cam, abono) VALUES (@p0, @p1, 'EFE', @p2, @p3, @p4, @p5, @p6, @p5, @p6, 0, 'CAJA', 'MXN', 1, 0)",
                 IngEg, cboConcepto.SelectedValue, importe, Estacion, Uid, Now.ToString("yyyyMMdd"), Now.ToString("HH:mm:ss"))

        Dim r As New ReportesCLOUD
        r.LoadReport(AppPath & "\mrt\MovimientoCaja.mrt")
        r.AddVariable("Empresa", ObtieneParametro("Empresa"))
        r.AddVariable("Movimiento", Text)
        r.AddVariable("Concepto", cboConcepto.Text)
        r.AddVariable("Importe", Format(importe, ObtieneParametro("FormatoDecimal")))
        r.AddVariable("usuario", Uid)
        r.AddVariable("estacion", Estacion)
        r.AddVariable("Fecha", Now.ToString("dd/MM/yyyy HH:mm"))
        'En pantalla con PorPantalla distinto de 0 o sin impresora; si no, a la impresora
        If Val(ObtieneParametro("PorPantalla")) <> 0 Or ObtieneParametro("Impresora") = "" Then r.ShowReport() Else r.PrintReport(ObtieneParametro("Impresora"), False)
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
