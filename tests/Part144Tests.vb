''' <summary>144_My (C#): the restaurant schema update adds the columns that the restaurant scripts need, once.</summary>
Public Class Part144Tests
    ''' <summary>
    ''' A separate catalog, so the update's schema changes never touch pos.
    ''' </summary>
    Private Shared ReadOnly Otra As String = ConnectionString.Replace("Initial Catalog=pos", "Initial Catalog=scratch144")

    Private Shared Function Columnas() As String()
        Dim t As New DataTable
        Using da As New SqlDataAdapter("SELECT TABLE_NAME + '.' + COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME IN ('r_comandas', 'r_seleccioncomensal', 'reservaciones')", Otra)
            da.Fill(t)
        End Using
        ' Names are lowercased so the check ignores the case the update used.
        Return t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)).ToLower).ToArray
    End Function

    <Fact>
    Public Sub The_update_adds_the_missing_restaurant_columns_and_can_run_again()
        ' Run twice: the second pass must neither fail nor add a column again.
        For i = 1 To 2
            Call New SQLCloudTools().RunFromDatabase("144_My", Otra, "", "SUP", "CAJA1", AppPath, Nothing, ConnectionString)
        Next
        Dim c = Columnas()
        For Each esperada In {"r_comandas.observacion", "r_comandas.confcomandera", "r_comandas.actualizado", "r_seleccioncomensal.actualizado", "r_seleccioncomensal.idcomanda2", "reservaciones.hora"}
            Assert.Contains(esperada, c)
        Next
        ' No table and column pair may appear twice.
        Assert.Equal(c.Length, c.Distinct.Count)
    End Sub
End Class
