Imports System.Windows.Forms

''' <summary>063_My: the phone number input dialog; ReturnValue is the number once it is valid.</summary>
Public Class Part063Tests
    ' Shows the dialog as Main does and works it once it is on screen; any other form (the
    ' MENSAJE of a refused number) is closed as a user would. Returns the script's ReturnValue.
    Private Shared Function Run(drive As Action(Of Form)) As String
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "063_My.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().Where(Function(x) x.Name <> "frmInputBox").ToList
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            AddHandler CType(f, Form).Shown, Sub(s, e) drive(CType(s, Form))
            f.Main()
        End Using
        Return f.ReturnValue
    End Function

    Private Shared Function Acepta(w As Form, telefono As String) As Boolean
        w.Controls("txtMensaje").Text = telefono
        CType(w.Controls("btnAceptar"), Button).PerformClick()
        Return w.Visible
    End Function

    <Fact>
    Public Sub Aceptar_returns_a_ten_digit_number()
        Assert.Equal("5512345678", Run(Sub(w) Acepta(w, "5512345678")))
    End Sub

    <Fact>
    Public Sub A_number_that_is_not_numeric_or_not_ten_long_is_refused_and_the_dialog_stays()
        Dim abierta As New List(Of Boolean)
        Assert.Equal("", Run(Sub(w)
                                 abierta.Add(Acepta(w, "abcdefghij"))
                                 abierta.Add(Acepta(w, "12345"))
                                 abierta.Add(Acepta(w, "55123456789"))
                                 CType(w.Controls("btnCancelar"), Button).PerformClick()
                             End Sub))
        Assert.Equal({True, True, True}, abierta)
    End Sub
End Class
