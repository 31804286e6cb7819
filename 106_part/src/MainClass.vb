Imports SQLCloudV24

''' <summary>
''' Modal form that links a sale to a customer chosen by e-mail, creating a minimal customer record
''' when the e-mail is not yet on file.
''' </summary>
Public Class MainClass
    Public ConnectionString As String = ""
    ''' <summary>
    ''' One SQL helper instance is shared by Main and the accept handler, so the connection set in
    ''' Main is the one the button handler later queries and updates.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools
    Public MyParameters As String = ""

    ''' <summary>
    ''' ConnectionString must be set before this call, because the connection is opened from it
    ''' first.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        sql.SetConnection(ConnectionString)

        ' The index on correo serves both the ordered suggestion query below and the lookup by
        ' correo in btnAceptar_Click; the statement runs each time the form is opened.
        sql.SQLExec("CREATE INDEX clients_correo ON clients ( correo )")

        Dim dt As DataTable = sql.SQLTable("SELECT correo FROM clients ORDER BY correo")

        Dim listCorreos As New System.Windows.Forms.AutoCompleteStringCollection

        ' With no customers at all, Main returns before ShowDialog, so the form is never
        ' displayed.
        If dt.Rows.Count = 0 Then Return

        For Each row As DataRow In dt.Rows
            ' Prefixing "" turns a DBNull correo into an empty string instead of throwing.
            listCorreos.Add("" & row("correo"))
        Next

        ' The e-mail box offers the stored addresses as auto-complete suggestions.
        txtCorreo.AutoCompleteCustomSource = listCorreos

        Me.ShowDialog()

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Only an empty box is rejected; text made only of spaces passes and becomes an empty
        ' e-mail after Trim below.
        If String.IsNullOrEmpty(txtCorreo.Text) Then
            MsgBox("Es necesario capturar el correo", vbInformation)
            Return
        End If


        Dim client As String

        Dim dt As DataTable = sql.SQLTable("SELECT * FROM clients WHERE correo = '" & txtCorreo.Text.Trim.ToLower.Replace("'", "''") & "'")

        client = ""

        If dt.Rows.Count = 0 Then
            ' Reset and CreateInsert start a fresh insert on the shared helper; each AddField adds
            ' one column value until Exec runs the statement.
            sql.Reset()
            sql.CreateInsert("clients")
            sql.AddField("cliente", txtCorreo.Text.Trim.ToLower)
            sql.AddField("nombre", txtCorreo.Text.Trim.ToLower)
            sql.AddField("correo", txtCorreo.Text.Trim.ToLower)
            sql.AddField("CALLE", "")
            sql.AddField("NUMERO", "")
            sql.AddField("COLONIA", "")
            sql.AddField("POBLA", "")
            sql.AddField("CIUDAD", "")
            sql.AddField("ESTADO", "")
            sql.AddField("PAIS", "")
            sql.AddField("TELEFONO", "")
            sql.AddField("DIAS", "")
            sql.AddField("CREDITO", 0)
            sql.AddField("DESC1", 0)
            sql.AddField("DESC2", 0)
            sql.AddField("DESC3", 0)
            sql.AddField("DESC4", 0)
            sql.AddField("DESC5", 0)
            sql.AddField("RFC", "")
            sql.AddField("TIPO", "SYS")
            sql.AddField("CONTACTO", "")
            sql.AddField("COBRADOR", "SYS")
            sql.AddField("VEND", "SYS")
            sql.AddField("PRECIO", 1)
            sql.AddField("CP", "")
            sql.AddField("PROSPECT", "")
            sql.AddField("REVISION", "")
            sql.AddField("OBSERV", "")
            sql.AddField("ZONA", "")
            sql.AddField("URL", "")
            sql.AddField("SALDO", 0)
            sql.AddField("USUARIO", "FenriBex")
            ' USUFECHA is stored as an eight-digit year-month-day string and USUHORA as 24-hour
            ' time.
            sql.AddField("USUFECHA", Now.ToString("yyyyMMdd"))
            sql.AddField("USUHORA", Now.ToString("HH:mm:ss"))
            sql.AddField("PROVEEDOR", "")
            sql.AddField("CURB", "")
            sql.AddField("CORTE", "")
            sql.AddField("COBRO", "")
            sql.AddField("CONCEPTO", "")
            sql.AddField("INGRESO", "")
            sql.AddField("bloqueado", 0)
            sql.AddField("claveweb", "")
            sql.AddField("emailcobranza", "")
            sql.AddField("embarcar", "")
            sql.AddField("foto", "")
            sql.AddField("puntos", 0)
            sql.AddField("recomendado", "")
            sql.AddField("comision", 0)
            sql.AddField("nuevo", 1)
            sql.AddField("localidad", "")
            sql.AddField("numerointerior", "")
            sql.AddField("numeroexterior", "")
            ' The result of Exec is only written to the console and is not checked before the sale
            ' is updated.
            Console.WriteLine(sql.Exec)
            ' A new record uses the normalized e-mail as its cliente key, so the sale is assigned
            ' to that same value.
            client = txtCorreo.Text.Trim.ToLower

        Else
            ' An existing customer's sale gets the stored cliente key, which need not equal the
            ' e-mail.
            client = CStr(dt.Rows(0).Item("cliente"))
        End If
        ' MyParameters holds the venta number. Concatenating with "" turns Nothing into an empty
        ' string before Trim.
        sql.SQLExec("UPDATE ventas SET cliente = '" & client.Replace("'", "''") & "' WHERE venta = '" & ("" & Me.MyParameters).Trim.Replace("'", "''") & "'")
        Me.Close()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Cancelling closes the form without touching the sale.
        Me.Close()
    End Sub
End Class
