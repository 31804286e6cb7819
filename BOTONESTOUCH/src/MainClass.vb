''' <summary>
''' BOTONESTOUCH: 091 runs it by name with "unit,button,side,parent" (side IZQUIERDA or DERECHA) to edit
''' a button of its menus, or to add one where the button is empty; the new one goes under the parent
''' (the category on screen). It writes the touchscreen row that 091 draws its menus from and returns
''' "Ok." once it is saved.
''' </summary>
Public Class MainClass
    Public ConnectionString As String = ""
    Public MyParameters As String = ""
    Public ReturnValue As String = ""
    Private p() As String

    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    Private Sub frmBoton_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        p = (MyParameters & ",,,").Split(","c)
        'Las acciones de los enlaces que 091 atiende en sus páginas
        cboAccion.Items.AddRange({"PROCEDIMIENTO", "BOTONES", "PRODUCTO", "OPCIONES"})
        If p(1) = "" Then Exit Sub
        txtBoton.Text = p(1)
        txtBoton.ReadOnly = True
        Dim dt As DataTable = Consulta("SELECT * FROM touchscreen WHERE unidaddenegocio = @p0 AND boton = @p1", p(0), p(1))
        If dt.Rows.Count = 0 Then Exit Sub
        txtDescripcion.Text = dt.Rows(0)("descripcion").ToString
        cboAccion.Text = dt.Rows(0)("accion").ToString
        txtOrden.Text = dt.Rows(0)("orden").ToString
        txtImagen.Text = dt.Rows(0)("imagen").ToString
        txtParametro.Text = dt.Rows(0)("parametro").ToString
        txtOpciones.Text = dt.Rows(0)("opciones").ToString
    End Sub

    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        If txtBoton.Text.Trim = "" Then Exit Sub
        Dim valores() As Object = {p(0), txtBoton.Text.Trim, txtDescripcion.Text, cboAccion.Text, Val(txtOrden.Text), txtImagen.Text, txtParametro.Text, txtOpciones.Text, LCase(p(2)), p(3)}
        If Consulta("SELECT boton FROM touchscreen WHERE unidaddenegocio = @p0 AND boton = @p1", p(0), txtBoton.Text.Trim).Rows.Count > 0 Then
            Consulta("UPDATE touchscreen SET descripcion = @p2, accion = @p3, orden = @p4, imagen = @p5, parametro = @p6, opciones = @p7 WHERE unidaddenegocio = @p0 AND boton = @p1", valores)
        Else
            'El lado se guarda como lo lee 091 (izquierda, derecha)
            Consulta("INSERT INTO touchscreen (unidaddenegocio, boton, descripcion, accion, orden, imagen, parametro, opciones, izquierdaderecha, botonpadre) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", valores)
        End If
        ReturnValue = "Ok."
        Close()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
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
End Class
