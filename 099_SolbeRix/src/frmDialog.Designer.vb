Partial Friend Class frmDialog
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.topPanel = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnConfirm = New System.Windows.Forms.Button()
        Me.txtMensajes = New System.Windows.Forms.RichTextBox()
        Me.topPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'topPanel
        '
        Me.topPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.topPanel.Controls.Add(Me.Label4)
        Me.topPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.topPanel.Location = New System.Drawing.Point(0, 0)
        Me.topPanel.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.topPanel.Name = "topPanel"
        Me.topPanel.Size = New System.Drawing.Size(728, 52)
        Me.topPanel.TabIndex = 13
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(14, 21)
        Me.Label4.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 18)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Mensaje"
        '
        'btnConfirm
        '
        Me.btnConfirm.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnConfirm.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConfirm.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConfirm.Location = New System.Drawing.Point(0, 189)
        Me.btnConfirm.Margin = New System.Windows.Forms.Padding(6)
        Me.btnConfirm.Name = "btnConfirm"
        Me.btnConfirm.Size = New System.Drawing.Size(728, 74)
        Me.btnConfirm.TabIndex = 0
        Me.btnConfirm.Text = "&Aceptar"
        Me.btnConfirm.UseVisualStyleBackColor = False
        '
        'txtMensajes
        '
        Me.txtMensajes.BackColor = System.Drawing.Color.Black
        Me.txtMensajes.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtMensajes.ForeColor = System.Drawing.Color.Lime
        Me.txtMensajes.Location = New System.Drawing.Point(0, 52)
        Me.txtMensajes.Name = "txtMensajes"
        Me.txtMensajes.ReadOnly = True
        Me.txtMensajes.Size = New System.Drawing.Size(728, 134)
        Me.txtMensajes.TabIndex = 16
        Me.txtMensajes.Text = ""
        '
        'Form4
        '
        Me.AcceptButton = Me.btnConfirm
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnConfirm
        Me.ClientSize = New System.Drawing.Size(728, 270)
        Me.Controls.Add(Me.txtMensajes)
        Me.Controls.Add(Me.btnConfirm)
        Me.Controls.Add(Me.topPanel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "Form4"
        Me.Text = "Question"
        Me.topPanel.ResumeLayout(False)
        Me.topPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents topPanel As System.Windows.Forms.Panel
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents btnConfirm As System.Windows.Forms.Button
    Public WithEvents txtMensajes As System.Windows.Forms.RichTextBox

End Class
