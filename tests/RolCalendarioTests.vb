Imports System.Reflection
Imports System.Windows.Forms

''' <summary>ROLCALENDARIO: a supplier's visits on dates picked in a calendar, run by 085's Otro.</summary>
Public Class RolCalendarioTests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' The seed is a supplier, a Quincenal rol with hour, note and option 2, and one pending
        ' visit for tomorrow stored as yyyyMMdd.
        Db("INSERT INTO proveed (proveedor, nombre) VALUES ('PRC1', 'Lacteos del Sur');
            INSERT INTO rolDelProveedor (proveedor, tipoDeVisita, datosDeVisita, horaAproxDeVisita, nota, opcionSeleccionada) VALUES ('PRC1', 'Quincenal', '', '12:00', 'Llamar antes', 2);
            INSERT INTO visitaDeProveedores (proveedor, fecha, realizoLaVisita) VALUES ('PRC1', @p0, 0)", Today.AddDays(1).ToString("yyyyMMdd"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM proveed WHERE proveedor = 'PRC1'; DELETE FROM rolDelProveedor WHERE proveedor = 'PRC1'; DELETE FROM visitaDeProveedores WHERE proveedor = 'PRC1'")
    End Sub

    <Fact>
    Public Sub Otro_of_085_adds_a_picked_date_to_the_pending_visits_and_saves_the_rol_as_Calendario()
        ' The 085 script is loaded from its DLL, and its MainClass is driven through late-bound
        ' members.
        Dim f As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "085_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        ' Parameters are ?name=value pairs. The test expects Usuario=SUP to come back as the rol's
        ' usuario.
        f.MyParameters = "?Usuario=SUP?Estacion=CAJA1?AniosDelRol=1"
        Dim listadas As String = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' listadas doubles as the run-once flag. The calendar's list is
                                   ' captured on the tick, before the date is added.
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible AndAlso v.Name = "frmCalendario" AndAlso listadas Is Nothing).ToList
                                       listadas = String.Join(",", CType(w.Controls("lstFechas"), ListBox).Items.Cast(Of Date).Select(Function(d) d.ToString("yyyyMMdd")))
                                       w.BeginInvoke(New MethodInvoker(Sub()
                                                                           ' The day after tomorrow is added to the list, and
                                                                           ' then Aceptar is clicked.
                                                                           CType(w.Controls("dtpFecha"), DateTimePicker).Value = Today.AddDays(2)
                                                                           CType(w.Controls("btnAgregar"), Button).PerformClick()
                                                                           CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                                       End Sub))
                                   Next
                               End Sub
            ' On Shown the supplier code is typed and the private Leave handler is called by
            ' reflection to load it. Then Otro is clicked and the form is closed, so f.Main can
            ' return.
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 CType(s, Form).Controls.Find("txtProveedor", True)(0).Text = "PRC1"
                                                 s.GetType.GetMethod("txtProveedor_Leave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(s, {Nothing, EventArgs.Empty})
                                                 CType(CType(s, Form).Controls.Find("btnOtro", True)(0), Button).PerformClick()
                                                 CType(s, Form).Close()
                                             End Sub
            t.Start()
            ' Main shows the form, and the Shown handler together with the timer do the rest.
            f.Main()
        End Using
        ' The calendar must have listed only tomorrow's pending visit.
        Assert.Equal(Today.AddDays(1).ToString("yyyyMMdd"), listadas)
        Dim r = Db("SELECT tipoDeVisita, horaAproxDeVisita, nota, opcionSeleccionada, usuario FROM rolDelProveedor WHERE proveedor = 'PRC1'").Rows.Cast(Of DataRow).Single
        ' The rol is expected to be saved as Calendario with its hour, note and option kept and
        ' usuario SUP. The hour comes back as "12:00:00" through CStr.
        Assert.Equal({"Calendario", "12:00:00", "Llamar antes", "2", "SUP"}, r.ItemArray.Select(Function(v) CStr(v)).ToArray)
        ' Both dates must now be pending visits: tomorrow's from the seed and the day after
        ' tomorrow added from the calendar.
        Assert.Equal({Today.AddDays(1).ToString("yyyyMMdd"), Today.AddDays(2).ToString("yyyyMMdd")}, Db("SELECT fecha FROM visitaDeProveedores WHERE proveedor = 'PRC1' ORDER BY fecha").Rows.Cast(Of DataRow).Select(Function(x) CDate(x(0)).ToString("yyyyMMdd")).ToArray)
    End Sub
End Class
