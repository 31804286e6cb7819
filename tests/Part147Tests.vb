Imports System.Reflection
Imports System.Windows.Forms

''' <summary>147_part: stock transfers between branches through the cloud. Run from the start it stops at the cloud
''' licence check; the saving of a transfer is tested behind it, on the script's own form (out/SourceScript/147_part.dll).</summary>
Public Class Part147Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clears what earlier runs left: the transfer lines and header for the test branch, the
        ' consec row named P147salida, and the credential row the licence test inserts.
        Db("DELETE FROM salpart WHERE articulo = 'P147A'; DELETE FROM salidas WHERE sucursal = 'P147DEST'; DELETE FROM consec WHERE dato = 'P147salida'; DELETE FROM cfd_datos WHERE usuarioAzure = 'C147USER'")
        ' Cleanup for the kit test: the kit product, its parts, componen and entry lines, and any
        ' entry or exit header marked ensamble = 1 with the fixed issue date that test uses.
        Db("DELETE FROM prods WHERE articulo = 'P147K'; DELETE FROM comppart WHERE articulo = 'P147K'; DELETE FROM componen WHERE articulo = 'P147K'; DELETE FROM entpart WHERE articulo = 'P147K'; DELETE FROM entradas WHERE f_emision = '20010407' AND ensamble = 1; DELETE FROM salidas WHERE f_emision = '20010407' AND ensamble = 1")
    End Sub

    ' Any form other than the transfer's own (a message through MENSAJE) is closed as a user would.
    Private Shared Function CierraOtras() As Timer
        ' This Windows Forms timer ticks on the UI thread while the script or form waits modally,
        ' so every 100 ms it closes each open form not named traspasos; callers hold it in Using,
        ' and disposing it stops the ticks.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each w In FormasAbiertas().Where(Function(f) f.Name <> "traspasos").ToList
                                   w.Close()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    <Fact>
    Public Sub Main_upgrades_the_schema_then_stops_at_the_licence_check()
        ' With a credential row present, the script gets as far as the cloud licence check;
        ' Dispose removes the row afterwards.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure) VALUES ('C147USER', 'pw147')")
        Using t = CierraOtras()
            ' The script answers an empty string; the timer closes any message it shows on the
            ' way.
            Assert.Equal("", RunScript("147_part", "?Operacion=ALTA"))
        End Using
        ' The azuretable table existing after the run shows the schema upgrade happened before the
        ' stop, and no transfer header was written.
        Assert.Equal(1, Db("SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'azuretable'").Rows.Count)
        Assert.Equal(0, Db("SELECT * FROM salidas WHERE sucursal = 'P147DEST'").Rows.Count)
    End Sub

    <Fact>
    Public Sub A_pending_transfer_is_saved_with_its_lines_and_one_without_branch_is_refused()
        ' The form is built straight from the compiled script without running Main, so the test
        ' sets the fields Main would otherwise fill.
        Using m As Form = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "147_part.dll")).GetType("MainClass"))
            Dim s As Object = m
            ' InitializeComponent is not public, so it is invoked through reflection; the controls
            ' that Controls.Find looks up below come from it.
            m.GetType.GetMethod("InitializeComponent", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m, Nothing)
            s.ConnectionString = ConnectionString
            s.scriptsConnectionString = ConnectionString
            s.AppPath = AppPath
            ' The sql object receives the connection on its own; setting the string fields above
            ' does not reach it.
            s.sql.SetConnection(ConnectionString)
            s.sOperacion = "ALTA"
            s.sUsuario = "SUP"
            s.sEstacion = "P147"
            ' The header is filled by control name, with the destination branch as the only thing
            ' that varies, and Pendiente is ticked so the transfer is saved as pending.
            Dim campos = Sub(sucursal As String)
                             For Each c In {("txtConcepto", "TRA"), ("txtDescrConcepto", "TRASPASO"), ("txtSucursal", sucursal), ("txtDescrSucursal", "DESTINO"), ("txtAlmacenO", "1")}
                                 m.Controls.Find(c.Item1, True).Single.Text = c.Item2
                             Next
                             CType(m.Controls.Find("chkPendiente", True).Single, CheckBox).Checked = True
                         End Sub
            ' btnAceptar_Click is not public; it is invoked with the form as sender, just as a
            ' click would do.
            Dim acepta = Sub() m.GetType.GetMethod("btnAceptar_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m, {m, EventArgs.Empty})
            Using t = CierraOtras()
                ' One line: 2 units of P147A, given 100 and 16; the line stored below has a price
                ' of 116 from those two values.
                s.AgregaPartida("2", "P147A", "P147 Agua", "100", "16", "0", "", "2", "PZA", 1D)
                ' With an empty branch the save is refused and no line is written, which is
                ' checked straight afterwards.
                campos("")
                acepta()
                Assert.Equal(0, Db("SELECT * FROM salpart WHERE articulo = 'P147A'").Rows.Count)
                ' This is the same form, now with a branch; the line added earlier is still on it
                ' and is saved with the header.
                campos("P147DEST")
                acepta()
            End Using
        End Using
        Dim sal = Db("SELECT salida, estado, ocupado, esparasucursal, folio FROM salidas WHERE sucursal = 'P147DEST'")
        Assert.Equal(1, sal.Rows.Count)
        ' The header is pending (estado PE), with ocupado 0, esparasucursal 1 and folio 1.
        Assert.Equal({CObj("PE"), 0, 1, 1}, {sal.Rows(0)(1), CInt(sal.Rows(0)(2)), CInt(sal.Rows(0)(3)), CInt(sal.Rows(0)(4))})
        ' @p0 is bound to the header's salida number, so only the line saved under that header is
        ' counted.
        Dim par = Db("SELECT cantidad, precio FROM salpart WHERE salida = @p0 AND articulo = 'P147A'", sal.Rows(0)(0))
        Assert.Equal(1, par.Rows.Count)
        Assert.Equal({2D, 116D}, {CDec(par.Rows(0)(0)), CDec(par.Rows(0)(1))})
    End Sub

    ' A kit whose parts are listed but whose componen row (minimo) is missing cannot be assembled: the error reaches
    ' the caller instead of a cost of 0, which a kit of free parts would give. With its minimo it is assembled
    ' under an exit header of its own.
    <Fact>
    Public Sub A_kit_is_assembled_under_its_exit_header_and_one_that_cannot_be_raises_instead_of_costing_zero()
        ' The kit has one part, two units of P147A for each kit; there is no componen row yet.
        Db("INSERT INTO prods (articulo, descrip, kit) VALUES ('P147K', 'P147 Kit', 1); INSERT INTO comppart (articulo, componente, cantidad) VALUES ('P147K', 'P147A', 2)")
        ' InitializeComponent is not invoked here; only the connection string and AppPath are set
        ' before EnsambleProducto is called.
        Using m As Form = Activator.CreateInstance(Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "147_part.dll")).GetType("MainClass"))
            Dim s As Object = m
            s.ConnectionString = ConnectionString
            s.AppPath = AppPath
            Db("INSERT INTO componen (articulo, minimo) VALUES ('P147K', 1)")
            ' Assembles 3 kits on the fixed date used in Dispose's cleanup.
            s.EnsambleProducto("P147K", 3D, New Date(2001, 4, 7), "SUP")
            Assert.Equal(1, Db("SELECT * FROM salidas WHERE f_emision = '20010407' AND ensamble = 1").Rows.Count)
            ' prCantidad times cantidad gives 3, the number of kits assembled, on the kit's entry
            ' line.
            Assert.Equal(3D, CDec(Db("SELECT prCantidad * cantidad FROM entpart WHERE articulo = 'P147K'").Rows(0)(0)))
            ' Without the componen row the same assembly must raise an error instead of going
            ' through.
            Db("DELETE FROM componen WHERE articulo = 'P147K'")
            Assert.ThrowsAny(Of Exception)(Sub() s.EnsambleProducto("P147K", 3D, New Date(2001, 4, 7), "SUP"))
        End Using
    End Sub
End Class
