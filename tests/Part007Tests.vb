Imports System.Windows.Forms

''' <summary>007_part (DERECHOSDEBARRA): a user's task-bar groups (barras) and their options (opcionesBarra).</summary>
Public Class Part007Tests
    Implements IDisposable
    ''' <summary>
    ''' These are the ids of T007's two options, in orden order. Controls are named after them, e.g.
    ''' chkBoxOpcion&lt;id&gt;, btnBajarOpc&lt;id&gt; and btnSubirOpc&lt;id&gt;.
    ''' </summary>
    Private ReadOnly Opcion As Integer()

    Public Sub New()
        Dispose()
        ' VENTAS is expanded and active, and INVENT is collapsed and inactive. Of VENTAS's two
        ' options, the second is inactive.
        Db("INSERT INTO usuarios (usuario, nombre) VALUES ('T007', 'Usuario de barras');
            INSERT INTO barras (usuario, barra, descripcion, orden, ordenTemporal, expand, activa, abierta) VALUES ('T007', 'VENTAS', 'Ventas', 1, 1, 1, 1, 0);
            INSERT INTO barras (usuario, barra, descripcion, orden, ordenTemporal, expand, activa, abierta) VALUES ('T007', 'INVENT', 'Inventario', 2, 2, 0, 0, 1);
            INSERT INTO opcionesBarra (usuario, barra, barraTemporal, descripcion, orden, ordenTemporal, activa, imagen) VALUES ('T007', 'VENTAS', 'VENTAS', 'Punto de venta', 1, 1, 1, 'aceptar.jpg');
            INSERT INTO opcionesBarra (usuario, barra, barraTemporal, descripcion, orden, ordenTemporal, activa, imagen) VALUES ('T007', 'VENTAS', 'VENTAS', 'Cortes', 2, 2, 0, 'informe.jpg')")
        ' The ids are read after the inserts because the database assigns them.
        Opcion = Db("SELECT id FROM opcionesBarra WHERE usuario = 'T007' ORDER BY orden").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Rows are deleted in the order options, bars, user.
        Db("DELETE FROM opcionesBarra WHERE usuario = 'T007'; DELETE FROM barras WHERE usuario = 'T007'; DELETE FROM usuarios WHERE usuario = 'T007'")
    End Sub

    ' Shows the form for user T007 as Main does with the host's fields; drive works it (and closes it) once on screen.
    Private Shared Sub Run(drive As Action(Of Form))
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "DERECHOSDEBARRA.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        f.SQLBuilder = New SQLiteBuilder
        ' UsuarioBarra names whose bars are edited. Usuario SUP is the user the Guardar test finds
        ' in usuUsuario.
        f.MyParameters = "?Usuario=SUP?Estacion=CAJA1?UsuarioBarra=T007"
        ' drive must close the form itself or through a closing button, or Main won't return.
        AddHandler CType(f, Form).Shown, Sub(s, e) drive(CType(s, Form))
        Using CierraMensajes()
            f.Main()
        End Using
    End Sub

    Private Shared Sub Clic(w As Form, boton As String)
        CType(w.Controls(boton), Button).PerformClick()
    End Sub

    Private Shared Function Barras() As String()
        ' The columns are barra|orden|ordenTemporal|activa|expand, sorted by barra so the array's
        ' order is fixed.
        Return Db("SELECT barra, orden, ordenTemporal, activa, expand FROM barras WHERE usuario = 'T007' ORDER BY barra").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub Load_draws_the_users_bars_and_the_options_of_expanded_bars()
        Dim visto As String() = Nothing
        Run(Sub(w)
                ' A bar's check shows activa, and an option's check shows its activa. The second
                ' option is drawn only because VENTAS is expanded.
                visto = {w.Controls("txtNombre").Text, CType(w.Controls("chkBoxBarraVENTAS"), CheckBox).Checked, CType(w.Controls("chkBoxBarraINVENT"), CheckBox).Checked,
                         CType(w.Controls("chkBoxOpcion" & Opcion(0)), CheckBox).Checked, CType(w.Controls("chkBoxOpcion" & Opcion(1)), CheckBox).Text}.Select(Function(v) CStr(v)).ToArray
                w.Close()
            End Sub)
        Assert.Equal({"Usuario de barras", "True", "False", "True", "Cortes"}, visto)
    End Sub

    <Fact>
    Public Sub Expand_collapses_a_bar_at_once_and_hides_its_options()
        Dim opciones As Boolean = True
        Run(Sub(w)
                Clic(w, "btnExpandVENTAS")
                ' After the collapse the option's control is removed from the form, not just
                ' hidden.
                opciones = w.Controls.ContainsKey("chkBoxOpcion" & Opcion(0))
                w.Close()
            End Sub)
        Assert.False(opciones)
        ' expand of VENTAS is already 0 with no Guardar, while the order and activa columns are
        ' unchanged.
        Assert.Equal({"INVENT|2|2|0|0", "VENTAS|1|1|1|0"}, Barras())
    End Sub

    <Fact>
    Public Sub Guardar_saves_the_moved_order_and_the_checks()
        Run(Sub(w)
                ' Moving INVENT up swaps its place with VENTAS, and the check marks INVENT active.
                Clic(w, "btnSubirBarraINVENT")
                CType(w.Controls("chkBoxBarraINVENT"), CheckBox).Checked = True
                Clic(w, "btnGuardar")
                w.Close()
            End Sub)
        ' orden and ordenTemporal both hold the swap: INVENT goes from 2 to 1 and VENTAS from 1 to
        ' 2. INVENT's activa goes from 0 to 1.
        Assert.Equal({"INVENT|1|1|1|0", "VENTAS|2|2|1|1"}, Barras())
        Assert.Equal("SUP", Db("SELECT usuUsuario FROM barras WHERE usuario = 'T007' AND barra = 'INVENT'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub Salir_drops_the_moves_not_saved()
        Dim movida As String() = Nothing
        Run(Sub(w)
                ' Moving VENTAS down writes only ordenTemporal at once: VENTAS goes from 1 to 2
                ' and INVENT from 2 to 1, while orden keeps 1 and 2.
                Clic(w, "btnBajarBarraVENTAS")
                movida = Barras()
                Clic(w, "btnSalir")
            End Sub)
        Assert.Equal({"INVENT|2|1|0|0", "VENTAS|1|2|1|1"}, movida)
        ' After Salir, ordenTemporal is back to orden for both bars.
        Assert.Equal({"INVENT|2|2|0|0", "VENTAS|1|1|1|1"}, Barras())
    End Sub

    <Fact>
    Public Sub An_option_moved_down_swaps_places_with_the_next_and_Aceptar_saves_it()
        Run(Sub(w)
                ' Punto de venta, at orden 1, goes below Cortes.
                Clic(w, "btnBajarOpc" & Opcion(0))
                Clic(w, "btnAceptar")
            End Sub)
        Assert.Equal({"Cortes", "Punto de venta"}, Db("SELECT descripcion FROM opcionesBarra WHERE usuario = 'T007' ORDER BY orden").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray)
    End Sub

    <Fact>
    Public Sub An_option_without_an_image_moves_up_and_a_redraw_keeps_the_move_for_Aceptar()
        ' The second option loses its image, so it is drawn without one.
        Db("UPDATE opcionesBarra SET imagen = '' WHERE id = @p0", Opcion(1))
        Run(Sub(w)
                Clic(w, "btnSubirOpc" & Opcion(1))
                ' Expanding INVENT redraws the form, and the pending move must survive the redraw
                ' to be saved by Aceptar.
                Clic(w, "btnExpandINVENT")
                Clic(w, "btnAceptar")
            End Sub)
        Assert.Equal({"Cortes", "Punto de venta"}, Db("SELECT descripcion FROM opcionesBarra WHERE usuario = 'T007' ORDER BY orden").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray)
    End Sub

    <Fact>
    Public Sub With_twenty_options_an_option_moves_up_past_the_row_above_not_past_row_20_something()
        ' Options Op03 to Op20 are added at orden 3 to 20, giving VENTAS twenty options. @p1 is
        ' used for both orden and ordenTemporal.
        For n = 3 To 20
            Db("INSERT INTO opcionesBarra (usuario, barra, barraTemporal, descripcion, orden, ordenTemporal, activa, imagen) VALUES ('T007', 'VENTAS', 'VENTAS', @p0, @p1, @p1, 1, '')", "Op" & n.ToString("00"), n)
        Next
        ' The id of Op03, the option moved up below.
        Dim tercera = CInt(Db("SELECT id FROM opcionesBarra WHERE usuario = 'T007' AND orden = 3").Rows(0)(0))
        Run(Sub(w)
                For i = 1 To 19 ' the first option goes down to row 21, the last of VENTAS
                    Clic(w, "btnBajarOpc" & Opcion(0))
                Next
                Clic(w, "btnSubirOpc" & tercera) ' row 3 takes the place of row 2
                Clic(w, "btnAceptar")
            End Sub)
        Dim orden = Db("SELECT descripcion FROM opcionesBarra WHERE usuario = 'T007' ORDER BY orden").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray
        ' After the downs, Cortes is first and Op03 second. Moving Op03 up swaps it with the row
        ' above, giving Op03, Cortes, Op04, and Punto de venta stays last.
        Assert.Equal({"Op03", "Cortes", "Op04"}, orden.Take(3).ToArray)
        Assert.Equal("Punto de venta", orden.Last())
    End Sub

    <Fact>
    Public Sub A_bar_that_still_has_options_is_not_deleted()
        Run(Sub(w)
                ' VENTAS still has two options, so the delete is refused and both bars remain.
                Clic(w, "btnDelBarraVENTAS")
                w.Close()
            End Sub)
        Assert.Equal(2, Barras().Length)
    End Sub
End Class
