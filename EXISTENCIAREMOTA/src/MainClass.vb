Public Class MainClass
    'Muestra la existencia de un artículo en cada terminal
    Public ConnectionString As String
    Public AppPath As String = ""
    Public MyParameters As String = ""
    Public sql As New SQLCloudV24.SQLServerTools

    ''' <summary>
    ''' MyParameters: "?Articulo=code". Each terminal of terminales is reached through its own
    ''' connection data, as the terminals monitor (040) does; one that does not answer shows so.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        sql.SetConnection(ConnectionString)
        Dim sArticulo As String = ObtieneParametro("Articulo")
        lblArticulo.Text = "Artículo: " & sArticulo & " -- " & Lee(ConnectionString, "SELECT descrip FROM prods WHERE articulo = @articulo", sArticulo)

        For Each row As DataRow In sql.SQLTable("SELECT * FROM terminales ORDER BY terminal").Rows
            Dim sExistencia As String
            Try
                Dim oExistencia As Object = Lee("Data Source=" & row("data_source") & ";Initial Catalog=" & row("initial_catalog") & ";User ID=" & row("user_id") & ";Password=" & row("password") & ";Persist Security Info=True", "SELECT existencia FROM prods WHERE articulo = @articulo", sArticulo)
                sExistencia = If(oExistencia Is Nothing, "No existe el artículo", "" & oExistencia)
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                sExistencia = "Sin comunicación con la terminal"
            End Try
            dgvExistencias.Rows.Add(row("terminal"), "" & row("description"), sExistencia)
        Next
        ShowDialog()
    End Sub

    ''' <summary>The first value that the SQL reads with @articulo; Nothing when it reads no row.</summary>
    Private Function Lee(ByVal sConexion As String, ByVal sSQL As String, ByVal sArticulo As String) As Object
        Using cn As New SqlConnection(sConexion), cmd As New SqlCommand(sSQL, cn)
            cmd.Parameters.AddWithValue("@articulo", sArticulo)
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Close()
    End Sub

    ''' <summary>The value of a "?Name=Value?Name2=Value2" parameter; "" when it is absent.</summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        For Each s As String In MyParameters.Split("?"c)
            If UCase(s).StartsWith(UCase(strParametro) & "=") Then Return Mid(s, Len(strParametro) + 2)
        Next
        Return ""
    End Function

End Class
