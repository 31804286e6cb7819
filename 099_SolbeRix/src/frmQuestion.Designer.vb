Partial Friend Class frmQuestion
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.topPanel = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnConfirm = New System.Windows.Forms.Button
        Me.btnOut = New System.Windows.Forms.Button
        Me.txtMensajes = New System.Windows.Forms.RichTextBox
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
        Me.topPanel.Size = New System.Drawing.Size(728, 59)
        Me.topPanel.TabIndex = 13
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(14, 21)
        Me.Label4.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(154, 18)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "¿Que desea hacer?"
        '
        'btnConfirm
        '
        Me.btnConfirm.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnConfirm.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConfirm.Location = New System.Drawing.Point(0, 189)
        Me.btnConfirm.Margin = New System.Windows.Forms.Padding(6)
        Me.btnConfirm.Name = "btnConfirm"
        Me.btnConfirm.Size = New System.Drawing.Size(275, 74)
        Me.btnConfirm.TabIndex = 0
        Me.btnConfirm.Text = "&Aceptar"
        Me.btnConfirm.UseVisualStyleBackColor = False
        '
        'btnOut
        '
        Me.btnOut.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnOut.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOut.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOut.Location = New System.Drawing.Point(287, 192)
        Me.btnOut.Margin = New System.Windows.Forms.Padding(6)
        Me.btnOut.Name = "btnOut"
        Me.btnOut.Size = New System.Drawing.Size(241, 71)
        Me.btnOut.TabIndex = 1
        Me.btnOut.Text = "&Cancelar"
        Me.btnOut.UseVisualStyleBackColor = False
        '
        'txtMensajes
        '
        Me.txtMensajes.BackColor = System.Drawing.Color.Black
        Me.txtMensajes.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtMensajes.ForeColor = System.Drawing.Color.Lime
        Me.txtMensajes.Location = New System.Drawing.Point(0, 59)
        Me.txtMensajes.Name = "txtMensajes"
        Me.txtMensajes.ReadOnly = True
        Me.txtMensajes.Size = New System.Drawing.Size(728, 120)
        Me.txtMensajes.TabIndex = 16
        Me.txtMensajes.Text = ""
        '
        'frmMensajes
        '
        Me.AcceptButton = Me.btnConfirm
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnOut
        Me.ClientSize = New System.Drawing.Size(728, 270)
        Me.Controls.Add(Me.txtMensajes)
        Me.Controls.Add(Me.btnOut)
        Me.Controls.Add(Me.btnConfirm)
        Me.Controls.Add(Me.topPanel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "frmMensajes"
        Me.Text = "Question"
        Me.topPanel.ResumeLayout(False)
        Me.topPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents topPanel As System.Windows.Forms.Panel
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents btnConfirm As System.Windows.Forms.Button
    Public WithEvents btnOut As System.Windows.Forms.Button
    Public WithEvents txtMensajes As System.Windows.Forms.RichTextBox

End Class
