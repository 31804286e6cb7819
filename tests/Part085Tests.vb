Imports System.Reflection
Imports System.Windows.Forms

''' <summary>085_part: a supplier's visit schedule. The supplier's code shows his name and when he visits; Semanal
''' hands him to ROLSEMANAL (013) with his stored plan.</summary>
Public Class Part085Tests
    Implements IDisposable

    ''' <summary>
    ''' The first day of the current month; the visits are placed from it.
    ''' </summary>
    Private ReadOnly mes As New Date(Today.Year, Today.Month, 1)

    Public Sub New()
        Dispose()
        Db("INSERT INTO proveed (proveedor, nombre) VALUES ('P085A', 'Abarrotes del Norte'), ('P085B', 'Lacteos del Sur')")
        ' P085A visits weekly on the listed days; P085B is Quincenal with no Dias data, so its
        ' days come from visitaDeProveedores.
        Db("INSERT INTO rolDelProveedor (proveedor, tipoDeVisita, datosDeVisita, horaAproxDeVisita, nota, opcionSeleccionada) VALUES ('P085A', 'Semanal', '?Dias=Lunes, Jueves, Sábado', '10:00', 'Trae factura', 0), ('P085B', 'Quincenal', '', '12:00', 'Llamar antes', 2)")
        ' Day 1 plus 2, 9 and 16 days gives the 3rd, 10th and 17th of this month; the visit a
        ' month back must not appear in this month's list.
        For Each d In {mes.AddDays(2), mes.AddDays(9), mes.AddDays(16), mes.AddMonths(-1)}
            ' The date is stored as yyyyMMdd text.
            Db("INSERT INTO visitaDeProveedores (proveedor, fecha) VALUES ('P085B', @p0)", d.ToString("yyyyMMdd"))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM proveed WHERE proveedor LIKE 'P085%'; DELETE FROM rolDelProveedor WHERE proveedor LIKE 'P085%'; DELETE FROM visitaDeProveedores WHERE proveedor LIKE 'P085%'")
    End Sub

    ' Shows the script's form as the engine does; drive works it once it is up. Other forms (ROLSEMANAL) are
    ' closed as a user would, and the texts they showed are given back.
    Private Shared Function Run(drive As Action(Of Object)) As List(Of String)
        Dim f As Object = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "085_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        ' The parameters set user, station and AniosDelRol for the script.
        f.MyParameters = "?Usuario=SUP?Estacion=CAJA1?AniosDelRol=1"
        Dim otras As New List(Of String)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' Every other visible form, such as ROLSEMANAL, has its direct
                                   ' controls' texts collected before it is closed, so tests can
                                   ' check what it showed.
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).Where(Function(x) x.Name <> "frmRolProveedor").ToList
                                       otras.AddRange(w.Controls.Cast(Of Control).Select(Function(c) c.Text))
                                       w.Close()
                                   Next
                               End Sub
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 ' drive gets the form as Object so it can reach the
                                                 ' script's members by late binding.
                                                 drive(s)
                                                 CType(s, Form).Close()
                                             End Sub
            t.Start()
            f.Main()
        End Using
        Return otras
    End Function

    ' Types a supplier's code and leaves the box, as a user does with Enter.
    Private Shared Function Proveedor(f As Object, codigo As String) As String
        ' Find searches nested containers too, as the boxes may not sit on the form itself.
        CType(f, Form).Controls.Find("txtProveedor", True)(0).Text = codigo
        ' Setting Text does not raise Leave, so the handler is called through reflection as if the
        ' user left the box.
        f.GetType.GetMethod("txtProveedor_Leave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty})
        ' Gives the name and the note shown, joined by " | ".
        Return CType(f, Form).Controls.Find("txtNombre", True)(0).Text & " | " & CType(f, Form).Controls.Find("txtNota", True)(0).Text
    End Function

    <Fact>
    Public Sub A_suppliers_code_shows_his_name_and_his_weekly_days_or_this_months_visits()
        Dim vistos As New List(Of String)
        Run(Sub(f)
                vistos.Add(Proveedor(f, "P085A"))
                vistos.Add(Proveedor(f, "P085B"))
                vistos.Add(Proveedor(f, "P085Z"))
            End Sub)
        ' The month in upper case, taken by index Today.Month - 1, as the P085B note names it.
        Dim nombreMes = {"ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}(Today.Month - 1)
        ' The Dias list "Lunes, Jueves, Sábado" reads back joined with "y" and the last day in
        ' plural; P085B lists days 03, 10 and 17; an unknown code gets the not-found texts.
        Assert.Equal({"Abarrotes del Norte | Este proveedor te visita cada semana los días: Lunes, Jueves y Sábados",
                      "Lacteos del Sur | Este proveedor te visitó ó visitará los días: 03, 10 y 17 de " & nombreMes,
                      "PROVEEDOR NO LOCALIZADO | A este proveedor aún no se le asigna ningún día de visita"}, vistos)
    End Sub

    <Fact>
    Public Sub Semanal_opens_ROLSEMANAL_for_a_known_supplier_only()
        Dim otras = Run(Sub(f)
                            ' With an unknown supplier Semanal must open no other form, so nothing
                            ' is collected.
                            Proveedor(f, "P085Z")
                            CType(CType(f, Form).Controls.Find("btnSemanal", True)(0), Button).PerformClick()
                        End Sub)
        Assert.Empty(otras)
        otras = Run(Sub(f)
                        Proveedor(f, "P085A")
                        CType(CType(f, Form).Controls.Find("btnSemanal", True)(0), Button).PerformClick()
                    End Sub)
        ' A known supplier opens ROLSEMANAL, whose label names his code and name.
        Assert.Contains("Proveedor: P085A -- Abarrotes del Norte", otras)
    End Sub

    <Fact>
    Public Sub Semanal_for_a_supplier_without_a_plan_does_not_send_the_previous_suppliers_plan()
        ' P085C has a name but no rolDelProveedor row.
        Db("INSERT INTO proveed (proveedor, nombre) VALUES ('P085C', 'Carnes del Centro')")
        Dim otras = Run(Sub(f)
                            ' P085A is loaded first so its note would be what carries over to
                            ' P085C's plan.
                            Proveedor(f, "P085A")
                            Proveedor(f, "P085C")
                            CType(CType(f, Form).Controls.Find("btnSemanal", True)(0), Button).PerformClick()
                        End Sub)
        Assert.Contains("Proveedor: P085C -- Carnes del Centro", otras)
        Assert.DoesNotContain("Trae factura", otras)
    End Sub
End Class
