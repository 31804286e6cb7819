' A modal dialog for editing or removing one sale line (a partvta row chosen by id_salida) on a
' touch station. Main loads the row into the text boxes and shows the dialog. The accept, delete
' and cancel buttons each close it after setting ReturnValue to "ACCEPT", "DELETE" or "CANCEL" for
' the caller to read. Prices are shown with tax included but stored without it. The on-screen
' keypad writes into whichever numeric box last lost focus.
Imports SQLCloudV24

Public Class MainClass

    Public ConnectionString As String = ""
    ''' <summary>
    ''' Holds the id_salida of the sale line to edit; Main rewrites it as a plain integer string
    ''' before it is concatenated into every partvta query.
    ''' </summary>
    Public MyParameters As String = ""

    Public sql As SQLServerTools

    'Para utilizar la clase mensajes
    Public mensajes As SolbeRix.mensajes

    Public gf As New SQLCloudV24.GlobalFunctions


    'RETURN VALUE
    Public ReturnValue As String = "CANCEL"

    Public sqlLocal As New SQLServerTools
    Public tools As New SQLCloudTools

    'Atributos
    Public Uid As String = ""
    Public Estacion As String = ""
    Public AppPath As String = ""

    ''' <summary>
    ''' Set by the Leave handlers of the price, quantity and discount boxes, so it names the last of
    ''' those boxes to lose focus; clicking the keypad button moves focus away, which is when it
    ''' gets set.
    ''' </summary>
    Public objActivo As Object


    ''' <summary>
    ''' The connection string and MyParameters must be assigned before this is called, because both
    ''' connections and both queries are built from them here.
    ''' </summary>
    Public Sub Main()
        Try


            Me.InitializeComponent()

            'local
            Me.sqlLocal.SetConnection(Me.ConnectionString)
            'Leer la configuracion de la estacion
            Dim rw As Object = Me.sqlLocal.SQLTable("SELECT * FROM configtouch", Me.ConnectionString)


            Me.sql = New SQLServerTools
            Me.sql.SetConnection(Me.ConnectionString)

            ' With no id the method returns before ShowDialog, so the dialog is never shown and
            ' ReturnValue stays "CANCEL".
            If String.IsNullOrEmpty(Me.MyParameters) Then
                Exit Sub
            End If
            ' CLng throws on a non-numeric value; the Catch below only writes the error to the
            ' console, so the dialog is not shown in that case either.
            Me.MyParameters = CLng(Me.MyParameters).ToString()
            Dim rw1 As Object = Me.sql.SQLTable("SELECT * FROM partvta WHERE id_salida = " + Me.MyParameters, Me.ConnectionString)

            Dim desc As Decimal
            Dim prec As Decimal
            If rw1.Rows.Count > 0 Then

                Me.txtDescripcion.Text = rw1.Rows(0)("observ")
                ' The stored price excludes tax, so it is grossed up for display: precio 100 with
                ' impuesto 16 gives 100 * 1.16 = 116.00.
                prec = rw1.Rows(0)("precio") * (1 + rw1.Rows(0)("impuesto") / 100)
                desc = rw1.Rows(0)("descuento")

                Me.txtPrecio.Text = prec.ToString("##,##0.00")
                Me.txtCantidad.Text = rw1.Rows(0)("cantidad")
                Me.txtDescuento.Text = desc.ToString("##,##0.00")

            End If


            ' The discount label and box are hidden unless the current user passes ValidaDatos, so
            ' only such users see and edit a discount.
            If Not Me.ValidaDatos Then
                Me.Label4.Visible = False
                Me.txtDescuento.Visible = False
            End If


            'Mensajes
            Me.mensajes = New SolbeRix.mensajes

            'Establece boton de retorno
            Me.CancelButton = Me.buttonCancel

            'Ejecuta la MyForm

            Me.ShowDialog()

        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when Uid has a row in usuarios and also a row in usuventas whose descuento
    ''' column is not "0"; a missing table, a missing row or a "0" gives False.
    ''' </summary>
    Private Function ValidaDatos() As Boolean
        'Validar datos del servidor
        Dim rwU As DataTable

        rwU = Me.sql.SQLTable("SELECT * FROM usuarios WHERE usuario = '" + Me.Uid.Replace("'", "''") + "'", Me.ConnectionString)

        If Not rwU Is Nothing Then
            If rwU.Rows.Count <= 0 Then
                Return False
            End If
        Else
            Return False
        End If

        Dim rws As DataTable

        rws = Me.sql.SQLTable("SELECT * FROM usuventas WHERE usuario = '" + Me.Uid.Replace("'", "''") + "'", Me.ConnectionString)

        If Not rws Is Nothing Then
            If rws.Rows.Count > 0 Then
                ' Only the first usuventas row is checked, and the test compares text, so a value
                ' that prints as anything other than exactly "0" still allows a discount.
                If rws.Rows(0).Item("descuento").ToString = "0" Then Return False
            Else
                Return False
            End If
            rwU = Nothing
            rws = Nothing
            Return True
        Else
            Return False
        End If

    End Function


    Private Sub buttonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonCancel.Click
        Me.ReturnValue = "CANCEL"
        Me.Close()
    End Sub
    ''' <summary>
    ''' Checks run in form order and stop at the first failure, focusing that box. The row is then
    ''' re-read so tax comes from the database rather than the form.
    ''' </summary>
    Private Sub buttonAceptar_Click(sender As Object, e As EventArgs) Handles buttonAceptar.Click
        'Validar
        If String.IsNullOrEmpty(Me.txtDescripcion.Text) Then
            Me.mensajes.showMessage("Es necesario que describa este producto", "FenriBex POS")
            Me.txtDescripcion.Focus()
            Exit Sub
        End If
        If Me.gf.Val2(Me.txtPrecio.Text) <= 0 Then
            Me.mensajes.showMessage("No ha indicado el precio del producto", "FenriBex POS")
            Me.txtPrecio.Focus()
            Exit Sub
        End If
        If Me.gf.Val2(Me.txtCantidad.Text) <= 0 Then
            Me.mensajes.showMessage("No ha indicado la cantidad que desea vender", "FenriBex POS")
            Me.txtCantidad.Focus()
            Exit Sub
        End If
        ' Both bounds are inclusive, so 0 and 100 are accepted and 100.01 is rejected.
        If Me.gf.Val2(Me.txtDescuento.Text) < 0 Or Me.gf.Val2(Me.txtDescuento.Text) > 100 Then
            Me.mensajes.showMessage("El descuento no puede ser menor a cero ni mayor a cien", "FenriBex POS")
            Me.txtDescuento.Focus()
            Exit Sub
        End If

        Dim desc As Decimal

        Dim prec As Decimal
        Dim impuesto As Decimal

        'Obtener los datos necesarios
        Dim tbl As Object = Me.sql.SQLTable("SELECT * FROM partvta WHERE id_salida = " + Me.MyParameters, Me.ConnectionString)
        ' If the line was removed after the dialog opened, nothing is updated and the dialog stays
        ' open.
        If tbl Is Nothing OrElse tbl.Rows.Count <= 0 Then
            Me.mensajes.showMessage("No se encontro este producto en la venta", "FenriBex POS")
            Exit Sub
        End If

        Me.sql.Reset()
        Me.sql.CreateUpdate("partvta", "id_salida = " + Me.MyParameters)

        Me.sql.AddField("observ", Me.txtDescripcion.Text)
        impuesto = Me.gf.Val2(tbl.Rows(0)("impuesto"))
        desc = Me.gf.Val2(Me.txtDescuento.Text)

        prec = Me.gf.Val2(Me.txtPrecio.Text)
        ' This undoes the display gross-up before storing: an entered 116.00 with impuesto 16
        ' becomes 116 / 1.16 = 100.
        prec = prec / (1 + impuesto / 100)

        Me.sql.AddField("precio", System.Convert.ToDouble(prec))
        Me.sql.AddField("descuento", System.Convert.ToDouble(desc))
        Me.sql.AddField("cantidad", System.Convert.ToDouble(Me.gf.Val2(Me.txtCantidad.Text)))

        Me.sql.Exec()

        ' Set only after Exec returns, so an exception from the update leaves ReturnValue at
        ' "CANCEL".
        Me.ReturnValue = "ACCEPT"
        Me.Close()
    End Sub


    Public Sub buttonPlus_Click(sender As Object, e As EventArgs) Handles buttonPlus.Click
        Dim cantidad As Decimal
        cantidad = Me.gf.Val2(Me.txtCantidad.Text) + 1
        Me.txtCantidad.Text = cantidad.ToString("##,##0.00")
    End Sub

    Public Sub buttonLess_Click(sender As Object, e As EventArgs) Handles buttonLess.Click
        Dim cantidad As Decimal
        ' Nothing stops the count going to zero or below here; a quantity of 1.00 becomes 0.00,
        ' which the accept checks then reject.
        cantidad = Me.gf.Val2(Me.txtCantidad.Text) - 1
        Me.txtCantidad.Text = cantidad.ToString("##,##0.00")
    End Sub

    Public Sub buttonDelete_Click(sender As Object, e As EventArgs) Handles buttonDelete.Click
        Dim eliminar As MsgBoxResult
        ' DefaultButton2 makes No the default answer, so pressing Enter on the prompt keeps the
        ' line.
        eliminar = MsgBox("Desea eliminar este producto de la venta: " + Me.txtDescripcion.Text, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question)
        If eliminar = MsgBoxResult.No Then
            Exit Sub
        End If
        'ELIMINADO SI O NO
        Me.sql.SQLExec("DELETE FROM partvta WHERE id_salida = " + Me.MyParameters)
        Me.ReturnValue = "DELETE"
        Me.Close()

    End Sub

    Public Sub buttonTeclado_Click(sender As Object, e As EventArgs) Handles buttonTeclado.Click
        ' The keypad result replaces the whole text of the target box. The simulated Enter then
        ' fires that box's KeyPress handler, which moves focus to the next control in the chain.
        objActivo.Text = Me.tools.RunFromDatabase("TECLADONUMERICO", Me.ConnectionString, "", Uid, Estacion, AppPath, Nothing, "")
        objActivo.Focus()
        SendKeys.Send("{ENTER}")
    End Sub


    Private Sub txtDescripcion_Enter(sender As Object, e As EventArgs) Handles txtDescripcion.Enter
        buttonTeclado.Enabled = False
    End Sub


    Private Sub txtPrecio_Enter(sender As Object, e As EventArgs) Handles txtPrecio.Enter
        buttonTeclado.Enabled = True
    End Sub
    Private Sub txtPrecio_Leave(sender As Object, e As EventArgs) Handles txtPrecio.Leave
        ' Recorded on Leave rather than Enter because pressing the keypad button is what takes
        ' focus away from the box.
        objActivo = Me.txtPrecio
    End Sub
    Private Sub txtPrecio_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPrecio.KeyPress
        ' Enter moves focus along the chain price → discount → accept button. From quantity it
        ' goes to the plus button instead.
        If Asc(e.KeyChar) = Keys.Enter Then
            Me.txtDescuento.Focus()
        End If
    End Sub
    Private Sub txtCantidad_Enter(sender As Object, e As EventArgs) Handles txtCantidad.Enter
        buttonTeclado.Enabled = True
    End Sub
    Private Sub txtCantidad_Leave(sender As Object, e As EventArgs) Handles txtCantidad.Leave
        objActivo = Me.txtCantidad
    End Sub

    Private Sub txtCantidad_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCantidad.KeyPress
        If Asc(e.KeyChar) = Keys.Enter Then
            Me.buttonPlus.Focus()
        End If
    End Sub

    Private Sub buttonPlus_Enter(sender As Object, e As EventArgs) Handles buttonPlus.Enter
        buttonTeclado.Enabled = False

    End Sub
    Private Sub buttonLess_Enter(sender As Object, e As EventArgs) Handles buttonLess.Enter
        buttonTeclado.Enabled = False
    End Sub

    Private Sub txtDescuento_Enter(sender As Object, e As EventArgs) Handles txtDescuento.Enter
        buttonTeclado.Enabled = True
    End Sub
    Private Sub txtDescuento_Leave(sender As Object, e As EventArgs) Handles txtDescuento.Leave
        objActivo = Me.txtDescuento
    End Sub
    Private Sub txtDescuento_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDescuento.KeyPress
        If Asc(e.KeyChar) = Keys.Enter Then
            Me.buttonAceptar.Focus()
        End If
    End Sub

    Private Sub buttonAceptar_Enter(sender As Object, e As EventArgs) Handles buttonAceptar.Enter
        buttonTeclado.Enabled = False
    End Sub
    Private Sub buttonCancel_Enter(sender As Object, e As EventArgs) Handles buttonCancel.Enter
        buttonTeclado.Enabled = False
    End Sub
    Private Sub buttonDelete_Enter(sender As Object, e As EventArgs) Handles buttonDelete.Enter
        buttonTeclado.Enabled = False
    End Sub

End Class
