''' <summary>
''' RESPALDOCALENDARIO: 140's Fechas runs it by name, with no parameters, for the station in Estacion.
''' It lists the station's backup dates from today on (fechasDeRespaldo) and adds or removes them as
''' they are picked; 140 (to back up by hand) and the scheduled backup read them.
''' </summary>
Public Class MainClass
    Public ConnectionString As String
    Public Estacion As String = ""

    Public Sub Main()
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    Private Sub frmRespaldoCalendario_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Me.Text & " " & Estacion
        dtpFecha.MinDate = Today
        For Each r As DataRow In Consulta("SELECT fecha FROM fechasDeRespaldo WHERE estacion = @p0 AND fecha >= @p1 ORDER BY fecha", Estacion, Today).Rows
            lstFechas.Items.Add(CDate(r("fecha")).Date)
        Next
    End Sub

    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        If lstFechas.Items.Contains(dtpFecha.Value.Date) Then Exit Sub
        Consulta("INSERT INTO fechasDeRespaldo (estacion, fecha) VALUES (@p0, @p1)", Estacion, dtpFecha.Value.Date)
        lstFechas.Items.Add(dtpFecha.Value.Date)
    End Sub

    Private Sub btnQuitar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitar.Click
        If lstFechas.SelectedIndex < 0 Then Exit Sub
        Consulta("DELETE FROM fechasDeRespaldo WHERE estacion = @p0 AND fecha = @p1", Estacion, lstFechas.SelectedItem)
        lstFechas.Items.RemoveAt(lstFechas.SelectedIndex)
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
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
