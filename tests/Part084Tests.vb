Imports System.Reflection
Imports System.Windows.Forms

''' <summary>084_My: attendance. A user identifies by finger (DigitalPersona reader, stand-in stubs/DigitalPersona/DPFP)
''' or by typing "user password"; the first time he becomes an employee, and each time an asistencia row is written.</summary>
Public Class Part084Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' The password 1234 as the program keeps it in usuarios.clave.
        Db("INSERT INTO usuarios (usuario, nombre, clave) VALUES ('P084U', 'Ana Lopez', '=>?@'), ('P084V', 'Beto Ruiz', '=>?@')")
        Db("INSERT INTO usuarioshuella (usuario, huella) VALUES ('P084V', @p0)", New Byte() {1, 2, 3})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM usuarios WHERE usuario LIKE 'P084%'; DELETE FROM usuarioshuella WHERE usuario LIKE 'P084%'; DELETE FROM empleados WHERE empleado LIKE 'P084%'; DELETE FROM asistencia WHERE empleado LIKE 'P084%'")
    End Sub

    ' Runs the script as the host does; once its form is up, drive works it. Other forms (a message box) are
    ' closed as a user would. Gives the message the form shows last.
    Private Shared Function Run(drive As Action(Of Object)) As String
        Dim mensaje As String = Nothing, cerradas As New List(Of Form)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().Where(Function(v) v.Visible).ToList
                                       If w.Name <> "VerificationForm" Then
                                           w.Close()
                                           cerradas.Add(w)
                                       ElseIf mensaje Is Nothing Then
                                           mensaje = ""
                                           w.BeginInvoke(Sub()
                                                             drive(w)
                                                             mensaje = w.Controls("txtMensajes").Text
                                                             w.Close()
                                                         End Sub)
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' The host finds the reader's DPFP.dll beside it in AppPath; this process starts elsewhere.
            Assembly.LoadFrom(Path.Combine(AppPath, "DPFP.dll"))
            RunScript("084_My")
        End Using
        ' Mono's message boxes are not disposed when they close; their finalizer would fail at exit.
        cerradas.ForEach(Sub(w) w.Dispose())
        Return mensaje
    End Function

    Private Shared Sub Teclea(f As Object, texto As String)
        CType(f, Form).Controls("txtName").Text = texto
        f.GetType.GetMethod("txtName_KeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, New KeyEventArgs(Keys.Return)})
    End Sub

    <Fact>
    Public Sub Typing_user_and_password_records_the_attendance_and_makes_the_employee_once()
        Dim mensaje = Run(Sub(f)
                              Teclea(f, "P084U 1234")
                              Teclea(f, "P084U 1234")
                          End Sub)
        Assert.StartsWith("Ana Lopez " & Now.ToString("dd-MM-yyyy"), mensaje)
        Assert.Equal(1, Db("SELECT * FROM empleados WHERE empleado = 'P084U' AND nombre = 'Ana Lopez'").Rows.Count)
        Dim a = Db("SELECT id FROM asistencia WHERE empleado = 'P084U' ORDER BY id")
        Assert.Equal(2, a.Rows.Count)
        Assert.Equal(CInt(a.Rows(0)(0)) + 1, CInt(a.Rows(1)(0)))
    End Sub

    <Fact>
    Public Sub A_wrong_password_an_unknown_user_or_no_space_records_nothing()
        Run(Sub(f)
                Teclea(f, "P084U 9999")
                Teclea(f, "P084X 1234")
                Teclea(f, "P084U")
            End Sub)
        Assert.Equal(0, Db("SELECT * FROM asistencia WHERE empleado LIKE 'P084%'").Rows.Count)
    End Sub

    <Fact>
    Public Sub A_finger_that_matches_a_users_template_records_his_attendance()
        Run(Sub(f)
                ' The reader's types as the script itself took them.
                Dim dpfp = CType(f, Object).GetType.GetMethod("OnComplete").GetParameters()(1).ParameterType.Assembly
                For Each b In {New Byte() {9, 9}, New Byte() {1, 2, 3}}
                    Dim dedo As Object = Activator.CreateInstance(dpfp.GetType("DPFP.FeatureSet"))
                    dedo.DeSerialize(b)
                    f.OnComplete(Nothing, dedo, Activator.CreateInstance(dpfp.GetType("DPFP.Gui.EventHandlerStatus")))
                Next
            End Sub)
        Assert.Equal({"P084V"}, Db("SELECT empleado FROM asistencia WHERE empleado LIKE 'P084%'").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
    End Sub
End Class
