Imports System.Data.SqlClient

''' <summary>
''' Adds or edits one row of terminales: the terminal's name and description and how to reach its database
''' (data_source, initial_catalog, user_id, password), as the terminal list (MainClass) opens it.
''' </summary>
Public Class frmMantTerminales
    Inherits Form

    ''' <summary>
    ''' The caller sets this before NewTerminal or EditTerminal. Each query here opens its own
    ''' connection with it.
    ''' </summary>
    Public ConnectionString As String = ""
    Public Uid As String = ""
    Public AppPath As String = ""

    ''' <summary>
    ''' campos and etiquetas are parallel: index i gives a terminales column and its label. campos
    ''' also keys cajas and names the SQL parameters.
    ''' </summary>
    Private ReadOnly campos As String() = {"terminal", "description", "data_source", "initial_catalog", "user_id", "password"}
    Private ReadOnly etiquetas As String() = {"Terminal", "Descripción", "Servidor", "Base de datos", "Usuario", "Contraseña"}
    Private ReadOnly cajas As New Dictionary(Of String, TextBox)
    ''' <summary>
    ''' True makes Aceptar_Click check uniqueness and INSERT; False makes it UPDATE the existing
    ''' row.
    ''' </summary>
    Private nueva As Boolean = True

    Public Sub New()
        Name = "frmMantTerminales"
        Text = "Terminal"
        ClientSize = New Size(420, 260)
        StartPosition = FormStartPosition.CenterScreen
        ' Fields are spaced 32 pixels apart, so the third box sits at y = 12 + 2 × 32 = 76.
        For i = 0 To campos.Length - 1
            Controls.Add(New Label With {.Text = etiquetas(i), .Location = New Point(12, 15 + i * 32), .AutoSize = True})
            Dim t As New TextBox With {.Name = "txt" & campos(i), .Location = New Point(130, 12 + i * 32), .Width = 270}
            If campos(i) = "password" Then t.PasswordChar = "*"c
            cajas(campos(i)) = t
            Controls.Add(t)
        Next
        Dim aceptar As New Button With {.Name = "btnAceptar", .Text = "&Aceptar", .Location = New Point(214, 215)}
        ' Cancel closes the dialog through its DialogResult, and nothing is saved.
        Dim cancelar As New Button With {.Name = "btnCancelar", .Text = "&Cancelar", .Location = New Point(310, 215), .DialogResult = DialogResult.Cancel}
        AddHandler aceptar.Click, AddressOf Aceptar_Click
        Controls.AddRange({aceptar, cancelar})
        AcceptButton = aceptar
        CancelButton = cancelar
    End Sub

    Public Sub NewTerminal()
        nueva = True
        ShowDialog()
    End Sub

    Public Sub EditTerminal(terminal As String)
        nueva = False
        Dim t As New DataTable
        ' The row is read with a parameterized query. When no terminal matches, the method returns
        ' without showing the form.
        Using cn As New SqlConnection(ConnectionString), da As New SqlDataAdapter("SELECT * FROM terminales WHERE terminal = @terminal", cn)
            da.SelectCommand.Parameters.AddWithValue("@terminal", terminal)
            da.Fill(t)
        End Using
        If t.Rows.Count = 0 Then Return
        For Each c In campos
            ' Convert.ToString turns a NULL column into an empty string.
            cajas(c).Text = Convert.ToString(t.Rows(0)(c))
        Next
        ' The name is the key of the UPDATE, so it cannot be edited here.
        cajas("terminal").ReadOnly = True
        ShowDialog()
    End Sub

    ' A terminal needs a name, unique among the terminals when it is new.
    Private Sub Aceptar_Click(sender As Object, e As EventArgs)
        ' The trimmed name is the value that is both checked and saved.
        Dim terminal As String = cajas("terminal").Text.Trim
        If terminal = "" Then
            MessageBox.Show("Indique el nombre de la terminal", Text)
            Return
        End If
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            If nueva Then
                Using existe As New SqlCommand("SELECT COUNT(*) FROM terminales WHERE terminal = @terminal", cn)
                    existe.Parameters.AddWithValue("@terminal", terminal)
                    If Convert.ToInt32(existe.ExecuteScalar()) > 0 Then
                        MessageBox.Show("La terminal " & terminal & " ya existe", Text)
                        Return
                    End If
                End Using
            End If
            Dim sentencia As String = If(nueva,
                "INSERT INTO terminales (terminal, description, data_source, initial_catalog, user_id, password) VALUES (@terminal, @description, @data_source, @initial_catalog, @user_id, @password)",
                "UPDATE terminales SET description = @description, data_source = @data_source, initial_catalog = @initial_catalog, user_id = @user_id, password = @password WHERE terminal = @terminal")
            Using cmd As New SqlCommand(sentencia, cn)
                For Each c In campos
                    ' Every value is trimmed and bound to the parameter named after its column. A
                    ' column added to campos also needs to be added to both statements.
                    cmd.Parameters.AddWithValue("@" & c, If(c = "terminal", terminal, cajas(c).Text.Trim))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' OK is set only after the statement has run.
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
