Imports System.Windows.Forms

''' <summary>133_part: the connection profiles of configuracion/config.db (SQLite): list, show, edit, test, delete.</summary>
Public Class Part133Tests
    Implements IDisposable
    ''' <summary>
    ''' This file reads the real config.db under AppPath, which is why only profiles named P133 are
    ''' inserted and deleted.
    ''' </summary>
    Private ReadOnly Config As New SQLiteTools

    Public Sub New()
        ' The host finds ConnectionForms.dll beside it in AppPath; this process starts elsewhere.
        Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "ConnectionForms.dll"))
        Config.SetConnection("Data Source=" & Path.Combine(AppPath, "configuracion", "config.db"))
        Dispose()
        ' The profile has a data connection string but no scripts string.
        Config.SQLExec("INSERT INTO configuracion (nombre, cadenadeconexion) VALUES ('P133 SUCURSAL', 'Data Source=uno')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Config.SQLExec("DELETE FROM configuracion WHERE nombre LIKE 'P133%'")
    End Sub

    ' Runs the script as the host does; once its window is up, drive works it (outside the timer's tick).
    ' The questions it asks (SolbeRix frmMensajes) are answered yes; other windows are closed.
    Private Shared Function Run(drive As Action(Of Form)) As String
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' Message windows are checked first. Otherwise they would
                                       ' fall into the next branch and be closed instead of
                                       ' answered.
                                       If w.Name = "frmMensajes" Then
                                           ' Find with true searches nested containers too. The
                                           ' index 0 throws if the window has no btnConfirm.
                                           CType(w.Controls.Find("btnConfirm", True)(0), Button).PerformClick()
                                       ElseIf w.Name <> "frmMantConnection" Then
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           w.BeginInvoke(drive, w)
                                       End If
                                   Next
                               End Sub
            t.Start()
            Return RunScript("133_part")
        End Using
    End Function

    Private Shared Sub Elige(w As Form, nombre As String)
        Dim g = CType(w.Controls("dgv"), DataGridView)
        ' The row whose first cell equals the name becomes current, which shows that profile.
        ' First throws if the name is not listed.
        g.CurrentCell = g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = nombre).Cells(0)
    End Sub

    Private Shared Sub Clic(w As Form, boton As String)
        CType(w.Controls(boton), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub A_profile_shown_and_edited_is_saved_with_its_scripts_connection()
        Dim datos As String = Nothing
        Run(Sub(w)
                Elige(w, "P133 SUCURSAL")
                ' Both boxes are read before anything is edited, so they show the profile as
                ' stored.
                datos = w.Controls("rtbData").Text & "|" & w.Controls("rtbScripts").Text
                w.Controls("rtbScripts").Text = "Data Source=dos"
                Clic(w, "btnConfirm")
                ' btnOut closes the window, which lets RunScript return.
                Clic(w, "btnOut")
            End Sub)
        ' With no scripts string of its own, a profile's scripts use its data connection.
        Assert.Equal("Data Source=uno|Data Source=uno", datos)
        ' The data string is unchanged and only the scripts string was replaced. Single fails if
        ' more than one row has the name.
        Assert.Equal("Data Source=uno|Data Source=dos", Config.SQLTable("SELECT cadenadeconexion, scripts FROM configuracion WHERE nombre = 'P133 SUCURSAL'").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)).Single)
    End Sub

    <Fact>
    Public Sub Probar_tests_the_data_and_the_scripts_connections_apart()
        Dim mensajes As String = Nothing
        Run(Sub(w)
                Elige(w, "P133 SUCURSAL")
                ' The data box gets a working connection string.
                w.Controls("rtbData").Text = ConnectionString
                ' Port 1 with a one-second timeout makes the scripts connection fail quickly, so
                ' the two messages differ.
                w.Controls("rtbScripts").Text = ConnectionString.Replace("1433", "1") & ";Connect Timeout=1"
                Clic(w, "btnTest")
                mensajes = w.Controls("txtMensajes").Text
                Clic(w, "btnOut")
            End Sub)
        Assert.Contains("Conexiones de datos exitosa", mensajes)
        Assert.Contains("Error en conexión de scripts", mensajes)
    End Sub

    <Fact>
    Public Sub Eliminar_removes_the_profile_from_the_file()
        Run(Sub(w)
                Elige(w, "P133 SUCURSAL")
                Clic(w, "btnDelete")
                Clic(w, "btnOut")
            End Sub)
        ' The check goes to the file itself through Config, not to the window's grid.
        Assert.Equal(0, Config.SQLTable("SELECT * FROM configuracion WHERE nombre LIKE 'P133%'").Rows.Count)
    End Sub
End Class
