Imports System.Windows.Forms

''' <summary>152_ConnectionForms: the new-connection dialog (ConnectionForms.newConnection, out/ConnectionForms.dll) that
''' its callers build with InitializeComponent, show, wire and read.</summary>
Public Class Part152Tests
    <Fact>
    Public Sub The_dialog_shows_its_fields_and_Cancelar_closes_it_as_cancelled()
        ' The dialog is built by reflection; InitializeComponent is then called late-bound, as its
        ' callers do.
        Dim f As Form = Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "ConnectionForms.dll")).GetType("ConnectionForms.newConnection"))
        CObj(f).InitializeComponent()
        Dim campos As String = ""
        ' Shown fires once the dialog is on screen; Find(...).Single throws if any of the nine
        ' fields is missing or repeated.
        AddHandler f.Shown, Sub()
                                campos = String.Join("|", {"txtNombreConexion", "txtDataSource", "txtDataDatabase", "txtDataLogin", "txtDataPassword", "txtScriptDataSource", "txtScriptsDataBase", "txtScriptsLogin", "txtScriptsPassword"}.Select(Function(n) f.Controls.Find(n, True).Single.Name))
                                ' BeginInvoke queues the click until after Shown returns, so
                                ' ShowDialog's loop is already running when Cancelar closes the
                                ' dialog.
                                f.BeginInvoke(Sub() CType(f.Controls.Find("btnOut", True).Single, Button).PerformClick())
                            End Sub
        Using f
            Assert.Equal(DialogResult.Cancel, f.ShowDialog())
        End Using
        ' If Shown never ran, campos would stay empty and split into a single element, so 9 shows
        ' that all the fields were found.
        Assert.Equal(9, campos.Split("|"c).Length)
    End Sub
End Class
