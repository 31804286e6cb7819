Imports System.Windows.Forms

''' <summary>013_part (ROLSEMANAL): a supplier's weekly visit days, saved with a year of visits.</summary>
Public Class Part013Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Both tables are cleared by supplier prefix, so P013A and P013B start empty.
        Db("DELETE FROM rolDelProveedor WHERE proveedor LIKE 'P013%'; DELETE FROM visitaDeProveedores WHERE proveedor LIKE 'P013%'")
    End Sub

    ' Shows the form as Main does, with the parameters its caller (085) sends; fill drives it.
    Private Shared Function Run(parametros As String, fill As Action(Of Form)) As Object
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "ROLSEMANAL.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.SQLBuilder = New SQLiteBuilder
        f.AppPath = AppPath
        ' parametros starts with the supplier code and may carry further ?key=value pairs;
        ' AniosDelRol=1 matches the year that Dias computes.
        f.MyParameters = "?Usuario=SUP?Estacion=CAJA1?Proveedor=" & parametros & "?AniosDelRol=1"
        AddHandler CType(f, Form).Shown, Sub(s, e) fill(CType(s, Form))
        Using CierraMensajes()
            f.Main()
        End Using
        Return f
    End Function

    Private Shared Function Fechas(proveedor As String) As List(Of String)
        ' Dates are compared as yyyyMMdd, so any time part is ignored.
        Return Db("SELECT fecha FROM visitaDeProveedores WHERE proveedor = @p0 ORDER BY fecha", proveedor).Rows.Cast(Of DataRow).Select(Function(r) CDate(r(0)).ToString("yyyyMMdd")).ToList
    End Function

    ' The dates on the given weekdays from today to the Saturday that ends the 52nd week.
    Private Shared Function Dias(ParamArray dia As DayOfWeek()) As List(Of String)
        ' Sunday is 0 and Saturday is 6, so 6 - DayOfWeek reaches this week's Saturday, and 51
        ' more weeks end on the 52nd. On a Wednesday (3) that is 3 + 357 = 360 days ahead.
        Dim fin = Date.Today.AddDays(6 - Date.Today.DayOfWeek + 51 * 7)
        ' Every day from today to fin inclusive, kept when its weekday is one of those given.
        Return Enumerable.Range(0, CInt((fin - Date.Today).TotalDays) + 1).Select(Function(n) Date.Today.AddDays(n)).Where(Function(d) dia.Contains(d.DayOfWeek)).Select(Function(d) d.ToString("yyyyMMdd")).ToList
    End Function

    <Fact>
    Public Sub Aceptar_saves_the_days_and_a_year_of_visits_for_a_new_supplier()
        Run("P013A?Nombre=Uno?HoraDeVisita=?NotaDelProveedor=", Sub(w)
                                                                    CType(w.Controls("chkLunes"), CheckBox).Checked = True
                                                                    CType(w.Controls("chkJueves"), CheckBox).Checked = True
                                                                    ' 8.25 hours is 08:15.
                                                                    w.Controls.OfType(Of DateTimePicker).Single.Value = Date.Today.AddHours(8.25)
                                                                    w.Controls("txtNota").Text = "Traer factura"
                                                                    CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                                End Sub)
        Dim r = Db("SELECT * FROM rolDelProveedor WHERE proveedor = 'P013A'").Rows.Cast(Of DataRow).Single
        ' The weekday names are stored joined by ", " after ?Dias=; the user SUP comes from the
        ' parameters.
        Assert.Equal({"Semanal", "?Dias=Lunes, Jueves", "08:15:00", "Traer factura", "SUP"}, {r("tipoDeVisita"), r("datosDeVisita"), r("horaAproxDeVisita"), r("nota"), r("usuario")})
        Assert.Equal(Dias(DayOfWeek.Monday, DayOfWeek.Thursday), Fechas("P013A"))
        ' Every visit carries the same time.
        Assert.Equal("08:15:00", Db("SELECT DISTINCT horaVisita FROM visitaDeProveedores WHERE proveedor = 'P013A'").Rows.Cast(Of DataRow).Single()(0))
    End Sub

    <Fact>
    Public Sub Saving_again_keeps_past_and_made_visits_and_replaces_pending_ones()
        ' (target - today + 7) Mod 7 gives 0 to 6 days, and 7 more lands in next week. From a
        ' Monday (1) to Wednesday: (3 - 1 + 7) Mod 7 + 7 = 9 days.
        Dim miercoles = Date.Today.AddDays(((DayOfWeek.Wednesday - Date.Today.DayOfWeek + 7) Mod 7) + 7).ToString("yyyyMMdd")
        Dim martes = Date.Today.AddDays(((DayOfWeek.Tuesday - Date.Today.DayOfWeek + 7) Mod 7) + 7).ToString("yyyyMMdd")
        Dim ayer = Date.Today.AddDays(-1).ToString("yyyyMMdd")
        Db("INSERT INTO rolDelProveedor (proveedor, tipoDeVisita, datosDeVisita) VALUES ('P013B', 'Semanal', '?Dias=Martes')")
        ' The visit yesterday is past, next week's Tuesday is pending, and next week's Wednesday
        ' is already made (realizoLaVisita 1).
        Db("INSERT INTO visitaDeProveedores (proveedor, fecha, realizoLaVisita) VALUES ('P013B', @p0, 0); INSERT INTO visitaDeProveedores (proveedor, fecha, realizoLaVisita) VALUES ('P013B', @p1, 0); INSERT INTO visitaDeProveedores (proveedor, fecha, realizoLaVisita) VALUES ('P013B', @p2, 1)", ayer, martes, miercoles)
        Dim marcados As String = ""
        ' ?Dias=Miércoles in the parameters must arrive as the only checked box.
        Run("P013B?Nombre=Dos?HoraDeVisita=?NotaDelProveedor=?Dias=Miércoles", Sub(w)
                                                                                  marcados = String.Join(",", w.Controls.OfType(Of CheckBox).Where(Function(c) c.Checked).Select(Function(c) c.Name))
                                                                                  CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                                              End Sub)
        Assert.Equal("chkMiercoles", marcados)
        Assert.Equal("?Dias=Miércoles", Db("SELECT datosDeVisita FROM rolDelProveedor WHERE proveedor = 'P013B'").Rows.Cast(Of DataRow).Single()(0))
        Dim esperadas = Dias(DayOfWeek.Wednesday)
        esperadas.Insert(0, ayer)
        ' The pending Tuesday is gone. The made Wednesday is one of the new dates, yet it appears
        ' once, so it was kept and not added a second time.
        Assert.Equal(esperadas, Fechas("P013B"))
        Assert.Equal(1, Db("SELECT realizoLaVisita FROM visitaDeProveedores WHERE proveedor = 'P013B' AND fecha = @p0", miercoles).Rows(0)(0))
    End Sub
End Class
