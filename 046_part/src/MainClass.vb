''' <summary>
''' Reads credentials from the first row of cfd_datos, signs into the SQLCloud service with them,
''' then deletes one named variable, stopping with a console message if there is no row or access is
''' refused.
''' </summary>
Public Class MainClass
    Public ConnectionString As String = "" 'ACA VA LA CADENA DE CONEXION DE SQL
    Public sq As New SQLCloudV24.SQLCloud
    Public sql As New SQLCloudV24.SQLServerTools
    Sub Main()
        sql.SetConnection(ConnectionString)
        Dim ta As DataTable
        ta = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

        ' Without this guard, reading Rows(0) below would throw on an empty table.
        If ta.Rows.Count = 0 Then Console.WriteLine("No se han capturado datos de la cuenta cydaro") : Exit Sub

        ' Only the first row is used, so any other rows are ignored.
        sq.StartSQLCloud(CStr(ta.Rows(0).Item("usuarioAzure")), CStr(ta.Rows(0).Item("passwordazure")))

        If sq.authorizedAccess() = False Then Console.WriteLine("No se puede ingresar en la cuenta") : Exit Sub

        ' Runs only once authorizedAccess has returned True.
        sq.DeleteVariable("Nombre de variable (Nombre de reporte)")
    End Sub

End Class
