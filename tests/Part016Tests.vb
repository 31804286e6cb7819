Imports System.Windows.Forms

''' <summary>016_part (NETNUMCUENTA): the form that asks for the account, folio and reference of a payment.</summary>
Public Class Part016Tests
    ' Shows the script's form as Main does; fill drives it once it is on screen.
    Private Shared Function Run(fill As Action(Of Form)) As Object
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "NETNUMCUENTA.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        AddHandler CType(f, Form).Shown, Sub(s, e) fill(CType(s, Form))
        Using CierraMensajes()
            f.Main()
        End Using
        Return f
    End Function

    Private Shared Sub Fill(w As Form, cuenta As String, folio As String, referencia As String, boton As String)
        w.Controls("txtCuenta").Text = cuenta
        w.Controls("txtFolio").Text = folio
        w.Controls("txtReferencia").Text = referencia
        CType(w.Controls(boton), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub Aceptar_returns_Ok_and_the_three_fields_trimmed()
        Dim f = Run(Sub(w) Fill(w, " BANAMEX ", "F-12", "  REF 9 ", "btnAceptar"))
        Assert.Equal("Ok.|BANAMEX|F-12|REF 9", f.ReturnValue)
    End Sub

    <Fact>
    Public Sub Cancelar_returns_nothing_whatever_was_typed()
        Dim f = Run(Sub(w) Fill(w, "BANAMEX", "F-12", "REF 9", "btnCancelar"))
        Assert.Equal("", f.ReturnValue)
    End Sub
End Class
