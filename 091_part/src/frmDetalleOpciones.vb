' Provides a dialog for editing the quantity of one option button while showing its price and
' description read-only. The constructor stores the caller's values and a shared list of
' touchScreen buttons. It also wires Enter and Leave handlers so the numeric keypad button is
' enabled only while an editable text box or the keypad button has focus. The keypad result goes
' into the last editable text box left, kept in objActivo. Accepting checks the summed quantities
' of all buttons against maxCantidad, writes the new quantity into the matching button and clears
' cancelado, which the caller reads after the form closes.
Imports SQLCloudV24
Imports SolbeRix
Friend Class frmDetalleOpciones
    Inherits System.Windows.Forms.Form
    Public cantidad As Decimal
    Public precio As Decimal
    Public descripcion As String
    Public maxCantidad As Decimal = 0
    Public butons As System.Collections.Generic.List(Of System.Windows.Forms.Button)
    ''' <summary>
    ''' Starts True, so any close other than a successful Aceptar reports a cancellation.
    ''' </summary>
    Public cancelado As Boolean = True
    Public usados As Decimal = 0
    Public buttonActive As String = ""
    Public buttons As System.Collections.Generic.List(Of touchScreen.Button)
    Public gf As New GlobalFunctions
    Public mensaje As mensajes
    Public strConexion As String = ""
    Public tools As New SQLCloudTools
    Public Uid As String = ""
    Public Estacion As String = ""
    Public AppPath As String = ""

    Public Sub New(ByVal buttonActive As String, ByVal cantidad As String, ByVal precio As String, ByVal descripcion As String, ByVal maxCantidad As Decimal, _
                    ByVal buttons As List(Of touchScreen.Button), ByVal ConnectionString As String, ByVal AppPath As String)
        Me.AppPath = AppPath
        Me.InitializeComponent()
        Me.strConexion = ConnectionString
        'Tratamiento de los controles para los eventos enter y leave
        Dim ct As Control
        ' Only direct children of the form are walked, so text boxes or buttons inside containers
        ' get none of these handlers.
        For Each ct In Me.Controls
            If TypeOf (ct) Is TextBox Then
                AddHandler ct.Enter, AddressOf txt_Enter
                AddHandler ct.Leave, AddressOf txt_Leave
            ElseIf TypeOf (ct) Is Button Then
                AddHandler ct.Enter, AddressOf btn_Enter
            End If
        Next
        ' cantidad and precio arrive as strings and are implicitly converted to Decimal here, so a
        ' non-numeric string throws.
        Me.cantidad = cantidad
        Me.precio = precio
        Me.descripcion = descripcion
        Me.maxCantidad = maxCantidad
        Me.buttons = buttons
        Me.txtCantidad.Text = Me.cantidad.ToString
        ' "c2" formats as currency with two decimals in the current culture.
        Me.txtPrecio.Text = Me.precio.ToString("c2")
        Me.txtProducto.Text = Me.descripcion
        Me.txtProducto.Enabled = False
        Me.txtPrecio.Enabled = False
        Me.buttonActive = buttonActive
        Me.mensaje = New mensajes()
    End Sub

    Private Sub txt_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        If (CType(sender, TextBox).Name = "txtProducto") Then
            buttonTeclado.Enabled = False
        Else
            buttonTeclado.Enabled = True
        End If
    End Sub

    Private Sub txt_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        If (CType(sender, TextBox).Name <> "txtProducto") Then
            ' Clicking the keypad button makes the text box fire Leave first, so objActivo holds
            ' the box the keypad result should fill.
            Me.objActivo = CType(sender, TextBox)
        End If
    End Sub

    Private Sub btn_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        If (CType(sender, Button).Name <> "buttonTeclado") Then
            buttonTeclado.Enabled = False
        Else
            buttonTeclado.Enabled = True
        End If
    End Sub

    Public objActivo As Object
    Public Sub buttonTeclado_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonTeclado.Click
        objActivo.Text = tools.RunFromDatabase("TECLADONUMERICO", strConexion, "", Uid, Estacion, AppPath, Nothing, "")
        objActivo.Focus()
        ' Focusing the filled box and sending TAB moves focus off it again, firing its Leave so
        ' objActivo stays on that box.
        SendKeys.Send("{TAB}")
        Exit Sub
    End Sub

    Public Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        ' Zero is accepted and only negative quantities are refused.
        If (gf.Val2(Me.txtCantidad.Text) < 0) Then
            mensaje.showMessage("Se debe de indicar una cantidad al menos mayor o igual a cero", "FenriBex POS")
            Return
        End If

        usados = 0
        'Obtiene los usados de todos los botones
        For Each but As touchScreen.Button In buttons
            usados += but.cantidad
        Next
        ' Swaps this button's previous quantity for the typed one. With buttons holding 2 and 3,
        ' cantidad 2 and a typed 4, usados = 5 - 2 + 4 = 7, which is refused when maxCantidad is
        ' 6.
        usados = usados - cantidad + gf.Val2(Me.txtCantidad.Text)

        If usados > maxCantidad Then
            mensaje.showMessage("No puede capturar más de la cantidad permitida: " & maxCantidad, "FenriBex POS")
            Return
        End If

        For Each but As touchScreen.Button In Me.buttons
            ' Drops the first 14 characters of buttonActive to get the ButtonName. A shorter
            ' string throws ArgumentOutOfRangeException.
            If (but.ButtonName = buttonActive.Substring(14)) Then
                but.cantidad = gf.Val2(Me.txtCantidad.Text)
            End If
        Next

        Me.cancelado = False
        Me.Close()
    End Sub

    Public Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Me.cancelado = True
        Me.Close()
    End Sub

    Public Sub buttonMas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonMas.Click
        Me.txtCantidad.Text = gf.Val2(Me.txtCantidad.Text) + 1
    End Sub

    Public Sub buttonMenos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonMenos.Click
        Me.txtCantidad.Text = gf.Val2(Me.txtCantidad.Text) - 1
        ' Clamps at zero, so the minus button never leaves a negative quantity.
        If (gf.Val2(Me.txtCantidad.Text) < 0) Then
            Me.txtCantidad.Text = "0"
        End If
    End Sub
End Class
