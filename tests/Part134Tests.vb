''' <summary>134_part (PERMISOSPORGRUPO): gives a user the rights of a role (MyParameters), after clearing the old ones.</summary>
Public Class Part134Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' The old bar "vieja" and right "Vieja" are the ones a role must clear. The format P134REP
        ' in group Ventas is the report an administrator should get.
        Db("INSERT INTO usuarios (usuario, nombre) VALUES ('P134U', 'Usuario 134'); " &
           "INSERT INTO barras (usuario, barra) VALUES ('P134U', 'vieja'); INSERT INTO derechos (USUARIO, LLAVE, PERMISO) VALUES ('P134U', 'Vieja', 1); " &
           "INSERT INTO formatosdelta (formato, descrip, tipo, grupo) VALUES ('P134REP', 'Ventas del dia', 'Reporte', 'Ventas')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose clears every table the script fills for the user, so each test starts with only
        ' the rows inserted above.
        Db("DELETE FROM usuarios WHERE usuario = 'P134U'; DELETE FROM barras WHERE usuario = 'P134U'; DELETE FROM opcionesBarra WHERE usuario = 'P134U'; " &
           "DELETE FROM derechos WHERE usuario = 'P134U'; DELETE FROM usurep WHERE usuario = 'P134U'; DELETE FROM usuventas WHERE usuario = 'P134U'; DELETE FROM formatosdelta WHERE formato = 'P134REP'")
    End Sub

    ' Runs the script's MainClass for user P134U as the host would hand it the role.
    Private Shared Sub Run(rol As String)
        ' s is an Object, so the members set below are reached by name at run time.
        Dim s As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "PERMISOSPORGRUPO.dll")).GetType("MainClass"))
        s.ConnectionString = ConnectionString
        s.scriptsConnectionString = ConnectionString
        s.Uid = "P134U"
        s.MyParameters = rol
        s.Main()
    End Sub

    Private Shared Function Filas(sql As String) As String()
        Return Db(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub A_cashier_gets_the_point_of_sale_bar_and_no_supervisor_or_business_rights()
        ' A padded, lowercase role is still taken as the cashier role.
        Run(" cajero ")
        Assert.Equal({"ventas"}, Filas("SELECT barra FROM barras WHERE usuario = 'P134U'"))
        Assert.Equal({"Caja", "puntodeventa", "puntodeventaclasico", "touchscreen", "verificador"}, Filas("SELECT opcion FROM opcionesBarra WHERE usuario = 'P134U' ORDER BY opcion"))
        ' The Business right is written with PERMISO 0 rather than left out.
        Assert.Equal({"Business|0"}, Filas("SELECT LLAVE, PERMISO FROM derechos WHERE usuario = 'P134U'"))
        Assert.Equal({"0"}, Filas("SELECT supervisor FROM usuarios WHERE usuario = 'P134U'"))
        Assert.Empty(Filas("SELECT formato FROM usurep WHERE usuario = 'P134U'"))
    End Sub

    <Fact>
    Public Sub An_administrator_gets_the_reports_of_its_groups_and_is_supervisor()
        Run("ADMIN")
        ' The format comes from formatosdelta's group Ventas, with its description.
        Assert.Equal({"P134REP|Ventas del dia"}, Filas("SELECT formato, descrip FROM usurep WHERE usuario = 'P134U'"))
        Assert.Equal({"1"}, Filas("SELECT supervisor FROM usuarios WHERE usuario = 'P134U'"))
        Assert.Equal({"Business|1"}, Filas("SELECT LLAVE, PERMISO FROM derechos WHERE usuario = 'P134U'"))
        ' The purchases bar is made once, and the sales rights are the user's own.
        Assert.Equal({"compras"}, Filas("SELECT barra FROM barras WHERE usuario = 'P134U' AND barra = 'compras'"))
        Assert.Equal({"1"}, Filas("SELECT precio FROM usuventas WHERE usuario = 'P134U'"))
    End Sub

    <Fact>
    Public Sub An_unknown_role_leaves_the_user_without_rights_and_no_role_changes_nothing()
        ' With an empty role, the old bar "vieja" is still there, so nothing was cleared.
        Run("")
        Assert.Equal({"vieja"}, Filas("SELECT barra FROM barras WHERE usuario = 'P134U'"))
        ' An unknown role clears the old bar and right and gives no new ones.
        Run("INVITADO")
        Assert.Empty(Filas("SELECT barra FROM barras WHERE usuario = 'P134U'"))
        Assert.Empty(Filas("SELECT LLAVE FROM derechos WHERE usuario = 'P134U'"))
    End Sub
End Class
