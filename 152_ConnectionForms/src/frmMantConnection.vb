''' <summary>
''' The connection-profile window that 133's script builds on (Inherits ConnectionForms.frmMantConnection):
''' the profiles in dgv, the data and scripts connection strings of the selected one in rtbData and
''' rtbScripts, messages in txtMensajes, and the buttons Agregar, Eliminar, Probar, Aceptar and Salir.
''' The caller calls the Public InitializeComponent and wires the buttons; Salir closes the window.
''' </summary>
Public Class frmMantConnection
    Inherits Form
    ''' <summary>
    ''' These Public WithEvents fields stay Nothing until InitializeComponent runs, so handlers and
    ''' callers can use them only after that call.
    ''' </summary>
    Public WithEvents topPanel As Panel
    Public WithEvents picLogo As PictureBox
    Public WithEvents lblTitle As Label
    Public WithEvents dgv As DataGridView
    Public WithEvents lblData As Label
    Public WithEvents rtbData As RichTextBox
    Public WithEvents lblScripts As Label
    Public WithEvents rtbScripts As RichTextBox
    Public WithEvents txtMensajes As RichTextBox
    Public WithEvents btnAdd As Button
    Public WithEvents btnDelete As Button
    Public WithEvents btnTest As Button
    Public WithEvents btnConfirm As Button
    Public WithEvents btnOut As Button

    Public Sub InitializeComponent()
        topPanel = New Panel With {.Name = "topPanel", .Dock = DockStyle.Top, .Height = 91, .BackColor = Color.FromArgb(30, 81, 123)}
        picLogo = New PictureBox With {.Name = "picLogo", .Location = New Point(12, 10), .Size = New Size(70, 70), .SizeMode = PictureBoxSizeMode.Zoom}
        lblTitle = New Label With {.Name = "lblTitle", .Text = "Conexiones a bases de datos", .AutoSize = True, .ForeColor = Color.White, .Location = New Point(95, 30)}
        topPanel.Controls.AddRange({picLogo, lblTitle})
        dgv = New DataGridView With {.Name = "dgv", .Location = New Point(12, 100), .Size = New Size(330, 330), .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
        lblData = New Label With {.Name = "lblData", .Text = "Datos", .AutoSize = True, .Location = New Point(355, 100)}
        rtbData = New RichTextBox With {.Name = "rtbData", .Location = New Point(355, 122), .Size = New Size(420, 120)}
        lblScripts = New Label With {.Name = "lblScripts", .Text = "Scripts", .AutoSize = True, .Location = New Point(355, 250)}
        rtbScripts = New RichTextBox With {.Name = "rtbScripts", .Location = New Point(355, 272), .Size = New Size(420, 120)}
        txtMensajes = New RichTextBox With {.Name = "txtMensajes", .Location = New Point(12, 440), .Size = New Size(763, 90), .ReadOnly = True}
        btnAdd = Boton("btnAdd", "&Agregar", 0)
        btnDelete = Boton("btnDelete", "&Eliminar", 1)
        btnTest = Boton("btnTest", "&Probar", 2)
        btnConfirm = Boton("btnConfirm", "A&ceptar", 3)
        btnOut = Boton("btnOut", "&Salir", 4)
        Controls.AddRange({topPanel, dgv, lblData, rtbData, lblScripts, rtbScripts, txtMensajes, btnAdd, btnDelete, btnTest, btnConfirm, btnOut})
        ClientSize = New Size(920, 545)
        Name = "frmMantConnection"
        Me.Text = "Conexiones"
    End Sub

    ''' <summary>
    ''' Stacks the buttons at x 790 by index. Each is 78 high with a step of 86, so index 2 starts
    ''' at y 272 and index 4 at y 444.
    ''' </summary>
    Private Shared Function Boton(nombre As String, texto As String, i As Integer) As Button
        Return New Button With {.Name = nombre, .Text = texto, .Location = New Point(790, 100 + i * 86), .Size = New Size(118, 78),
            .BackColor = Color.FromArgb(192, 192, 0), .TextImageRelation = TextImageRelation.ImageAboveText}
    End Function

    Private Sub btnOut_Click(sender As Object, e As EventArgs) Handles btnOut.Click
        Close()
    End Sub
End Class
