Imports SQLCloudV24

Public Class MainClass
    'Pantalla que registra las visitas del proveedor en las fechas que se eligen en el calendario
    Public ConnectionString, scriptsConnectionString As String
    Public MyParameters As String = ""
    Public AppPath As String = ""
    Public sProveedor As String = "", sUsuario As String = ""

    ''' <summary>
    ''' AppPath must be set before this call because InitializeComponent loads the button images
    ''' from it. MyParameters is the one ROLSEMANAL takes, without Dias and with OpcionSeleccionada.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    Private Sub frmCalendario_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        sUsuario = ObtieneParametro("Usuario")
        sProveedor = ObtieneParametro("Proveedor")
        ' Dates can be picked from today up to the years of the rol.
        dtpFecha.MinDate = Today
        dtpFecha.MaxDate = Today.AddYears(Val(ObtieneParametro("AniosDelRol")))
        If ObtieneParametro("HoraDeVisita") <> "" Then dtpHora.Value = CDate(Today.ToString("yyyy-MM-dd") & " " & ObtieneParametro("HoraDeVisita"))
        txtNota.Text = ObtieneParametro("NotaDelProveedor")
        lblProveedor.Text = lblProveedor.Text & " " & sProveedor & " -- " & ObtieneParametro("Nombre")

        'Las visitas pendientes desde hoy
        For Each r As DataRow In Consulta("SELECT fecha FROM visitaDeProveedores WHERE proveedor = @p0 AND fecha >= @p1 AND realizoLaVisita <> 1 ORDER BY fecha", sProveedor, Today.ToString("yyyyMMdd")).Rows
            lstFechas.Items.Add(CDate(r("fecha")).Date)
        Next
    End Sub

    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        If Not lstFechas.Items.Contains(dtpFecha.Value.Date) Then lstFechas.Items.Add(dtpFecha.Value.Date)
    End Sub

    Private Sub btnQuitar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitar.Click
        If lstFechas.SelectedIndex >= 0 Then lstFechas.Items.RemoveAt(lstFechas.SelectedIndex)
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Close()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim sHora As String = dtpHora.Value.ToString("HH:mm:ss")
        If lstFechas.Items.Count = 0 Then
            Call New SQLCloudTools().RunFromDatabase("MENSAJEENPANTALLA", ConnectionString, "?Mensaje=Debe seleccionar por lo menos un día de visita?Imagen=1?Titulo=Rol del proveedor", sUsuario, ObtieneParametro("Estacion"), AppPath, Nothing, scriptsConnectionString)
            Exit Sub
        End If

        'Guarda el rol del proveedor, uno por proveedor
        If Consulta("SELECT proveedor FROM rolDelProveedor WHERE proveedor = @p0", sProveedor).Rows.Count = 0 Then Consulta("INSERT INTO rolDelProveedor (proveedor) VALUES (@p0)", sProveedor)
        Consulta("UPDATE rolDelProveedor SET tipoDeVisita = 'Calendario', datosDeVisita = '', horaAproxDeVisita = @p1, nota = @p2, opcionSeleccionada = @p3, usuario = @p4, usufecha = @p5, usuhora = @p6 WHERE proveedor = @p0",
                 sProveedor, sHora, txtNota.Text.Trim, CInt(Val(ObtieneParametro("OpcionSeleccionada"))), sUsuario, Now.ToString("yyyyMMdd"), Now.ToString("HH:mm:ss"))

        'Elimina las visitas pendientes desde hoy y crea las de las fechas elegidas, como ROLSEMANAL
        Consulta("DELETE FROM visitaDeProveedores WHERE proveedor = @p0 AND fecha >= @p1 AND realizoLaVisita <> 1", sProveedor, Today.ToString("yyyyMMdd"))
        For Each d As Date In lstFechas.Items
            If Consulta("SELECT id FROM visitaDeProveedores WHERE proveedor = @p0 AND fecha = @p1", sProveedor, d.ToString("yyyyMMdd")).Rows.Count = 0 Then
                Consulta("INSERT INTO visitaDeProveedores (proveedor, fecha, horaVisita, usuario, usufecha, usuhora) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                         sProveedor, d.ToString("yyyyMMdd"), sHora, sUsuario, Now.ToString("yyyyMMdd"), Now.ToString("HH:mm:ss"))
            End If
        Next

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
