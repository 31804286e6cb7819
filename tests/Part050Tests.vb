Imports System.Windows.Forms

''' <summary>050_part (MODIFICAPARTIDA): edits or deletes one line of a sale; answers ACCEPT, DELETE or CANCEL.</summary>
Public Class Part050Tests
    Implements IDisposable

    ''' <summary>
    ''' Id of the partvta row the constructor inserts; Run hands it to the script as its parameter
    ''' and Partida reads that row back.
    ''' </summary>
    Private ReadOnly Id As Integer

    Public Sub New()
        ' Clears rows left by an earlier run first, so the fixture starts from only the rows
        ' inserted below.
        Dispose()
        ' Sets up one sale line of article P050 with price 100, tax 16 and quantity 2, and two
        ' users: P050U has the usuventas discount flag set to 1 and P050N has it set to 0, which
        ' decides whether the discount box is offered.
        Db("INSERT INTO partvta (venta, articulo, observ, precio, impuesto, descuento, cantidad) VALUES (5001, 'P050', 'P050 Refresco cola', 100, 16, 0, 2);
            INSERT INTO usuarios (usuario, nombre) VALUES ('P050U', 'Con descuento'); INSERT INTO usuventas (usuario, descuento) VALUES ('P050U', 1);
            INSERT INTO usuarios (usuario, nombre) VALUES ('P050N', 'Sin descuento'); INSERT INTO usuventas (usuario, descuento) VALUES ('P050N', 0)")
        ' The insert gives no id_salida, so the new line's key is read back, and MAX picks the
        ' newest P050 row.
        Id = CInt(Db("SELECT MAX(id_salida) FROM partvta WHERE articulo = 'P050'").Rows(0)(0))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletes by the P050 markers used in the inserts; LIKE 'P050%' catches both users in
        ' usuarios and usuventas.
        Db("DELETE FROM partvta WHERE articulo = 'P050'; DELETE FROM usuarios WHERE usuario LIKE 'P050%'; DELETE FROM usuventas WHERE usuario LIKE 'P050%'")
    End Sub

    ' Shows the form as Main does for the line and the user; drive works it once it is on screen. Any
    ' other form (a message, the question before deleting) is answered Yes or closed as a user would;
    ' on the keypad (TECLADONUMERICO) teclado is typed and accepted.
    Private Function Run(uid As String, drive As Action(Of Form), Optional teclado As String = "") As String
        ' The script is loaded from its compiled dll and MainClass is created as Object, so the
        ' property sets and the Main call below are late bound and resolved at run time.
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "MODIFICAPARTIDA.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        f.AppPath = AppPath
        f.Uid = uid
        ' The line's id_salida is passed as text through MyParameters.
        f.MyParameters = CStr(Id)
        ' A Windows Forms timer ticks on this thread's message loop, so it keeps firing while Main
        ' shows the form and can answer the dialogs the form opens.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' On each tick every open form except the script's own is
                                   ' handled; ToList copies the set first because clicking or
                                   ' closing forms changes it.
                                   For Each w In FormasAbiertas().Where(Function(x) x IsNot f).ToList
                                       ' Looks for a Yes button, stripping the & mnemonic marker
                                       ' from its text.
                                       Dim si = w.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
                                       ' On the keypad each character of teclado clicks its btn
                                       ' button, so "3" clicks btn3, and then btnAceptar accepts
                                       ' the entry.
                                       If w.Name = "frmTecladoNumerico" Then
                                           For Each c In teclado
                                               CType(w.Controls.Find("btn" & c, True)(0), Button).PerformClick()
                                           Next
                                           CType(w.Controls("btnAceptar"), Button).PerformClick()
                                       ElseIf si IsNot Nothing Then
                                           si.PerformClick()
                                       Else
                                           ' Any form without a Yes button, such as a plain
                                           ' message, is closed.
                                           w.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' drive runs once the form is on screen; if drive left the form open it is closed
            ' here, so that Main can return.
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(CType(s, Form))
                                                 If CType(s, Form).Visible Then CType(s, Form).Close()
                                             End Sub
            ' Blocks until the form closes, while the timer answers dialogs in the meantime.
            f.Main()
        End Using
        CType(f, Form).Dispose()
        ' The answer is read late bound from MainClass after the form is disposed.
        Return f.ReturnValue
    End Function

    Private Function Partida() As String
        ' Returns the saved row as observ|precio|cantidad|descuento with each value converted by
        ' CStr, which is why the expected text carries four decimals.
        Return String.Join("|", Db("SELECT observ, precio, cantidad, descuento FROM partvta WHERE id_salida = @p0", Id).Rows(0).ItemArray.Select(Function(v) CStr(v)))
    End Function

    <Fact>
    Public Sub Aceptar_saves_the_line_with_the_price_taken_back_to_before_tax()
        Dim cargada As String = ""
        Assert.Equal("ACCEPT", Run("P050U", Sub(w)
                                                ' Records what the form loaded: the price with tax
                                                ' included, 100 × 1.16 = 116.00, and the quantity
                                                ' 2.0000.
                                                cargada = w.Controls("txtPrecio").Text & "|" & w.Controls("txtCantidad").Text
                                                w.Controls("txtDescripcion").Text = "P050 Refresco light"
                                                ' 232 is entered with tax included; on accept it is
                                                ' saved before tax, 232 / 1.16 = 200.
                                                w.Controls("txtPrecio").Text = "232"
                                                ' buttonPlus raises the quantity by one, from 2 to
                                                ' 3, as the saved 3.0000 shows.
                                                CType(w.Controls("buttonPlus"), Button).PerformClick()
                                                ' P050U has discount rights, so the discount box can
                                                ' be set and 10 is stored.
                                                w.Controls("txtDescuento").Text = "10"
                                                CType(w.Controls("buttonAceptar"), Button).PerformClick()
                                            End Sub))
        Assert.Equal("116.00|2.0000", cargada)
        Assert.Equal("P050 Refresco light|200.0000|3.0000|10.0000", Partida())
    End Sub

    <Fact>
    Public Sub Eliminar_deletes_the_line_once_confirmed()
        ' Run's timer presses Yes on the confirmation, so the script answers DELETE and the row is
        ' removed.
        Assert.Equal("DELETE", Run("P050U", Sub(w) CType(w.Controls("buttonDelete"), Button).PerformClick()))
        Assert.Equal(0, Db("SELECT * FROM partvta WHERE id_salida = @p0", Id).Rows.Count)
    End Sub

    <Fact>
    Public Sub A_user_without_discount_rights_sees_no_discount_and_wrong_values_are_refused()
        Dim estado As New List(Of Boolean)
        Assert.Equal("CANCEL", Run("P050N", Sub(w)
                                                ' P050N's usuventas flag is 0, so the discount box
                                                ' is expected to be hidden (the first False).
                                                estado.Add(w.Controls("txtDescuento").Visible)
                                                ' A quantity of 0 must be refused, so the form is
                                                ' still visible after Aceptar.
                                                w.Controls("txtCantidad").Text = "0"
                                                CType(w.Controls("buttonAceptar"), Button).PerformClick()
                                                estado.Add(w.Visible)
                                                w.Controls("txtCantidad").Text = "1"
                                                ' With the quantity valid, a discount of 120 is
                                                ' refused as well; Run then closes the form, which
                                                ' gives CANCEL and leaves the row as inserted.
                                                w.Controls("txtDescuento").Text = "120"
                                                CType(w.Controls("buttonAceptar"), Button).PerformClick()
                                                estado.Add(w.Visible)
                                            End Sub))
        Assert.Equal({False, True, True}, estado)
        Assert.Equal("P050 Refresco cola|100.0000|2.0000|0.0000", Partida())
    End Sub

    <Fact>
    Public Sub The_keypad_fills_the_quantity_box_left_last()
        Dim cantidad As String = ""
        Assert.Equal("ACCEPT", Run("P050U", Sub(w)
                                                ' txtCantidad_Leave is private, so reflection
                                                ' invokes it to make the quantity box the one left
                                                ' last.
                                                w.GetType.GetMethod("txtCantidad_Leave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(w, {Nothing, EventArgs.Empty})
                                                ' Opens the keypad; Run's timer types "3" on it and
                                                ' accepts, which fills the quantity box.
                                                CObj(w).buttonTeclado_Click(Nothing, EventArgs.Empty)
                                                cantidad = w.Controls("txtCantidad").Text
                                                CType(w.Controls("buttonAceptar"), Button).PerformClick()
                                            End Sub, "3"))
        Assert.Equal("3", cantidad)
        ' The quantity from the keypad, 3, is what gets saved.
        Assert.Equal("P050 Refresco cola|100.0000|3.0000|0.0000", Partida())
    End Sub
End Class
