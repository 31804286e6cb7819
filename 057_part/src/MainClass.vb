' Builds and shows a modal window with two view-only data grids side by side in a split view. Main
' must run first: it calls inicializaComponentes to create and wire the controls, then blocks in
' ShowDialog until the window closes. The public fields hold connection and session values for
' other code to assign before Main, and nothing here reads them.
Imports System.Windows.Forms

Public Class MainClass

    ''' <summary>
    ''' Fields declared without As are typed Object, so calls on them are late-bound and checked
    ''' only at run time.
    ''' </summary>
    Public PanrentClass
    Public ConnectionString As String
    Public SQLCloud
    Public POS
    Public SQLBuilder
    ''' <summary>
    ''' Uid and Estacion default to "SYS" until a caller assigns them.
    ''' </summary>
    Public Uid As String = "SYS"
    Public Estacion As String = "SYS"
    Public AppPath As String = ""
    Public GlobalFunctions

    Public Sub Main()
        Call inicializaComponentes()
        Me.ShowDialog()
    End Sub

    Sub inicializaComponentes()
        '
        ' CENTRAR PANTALLA
        ' 
        Me.StartPosition = FormStartPosition.CenterScreen

        '
        ' CAPTION
        '
        Me.Text = "POS Cloud"

        ' Controls are rescaled against these 11 by 21 base dimensions when the form's actual font
        ' measures differently.
        Me.AutoScaleDimensions = New System.Drawing.SizeF(11.0!, 21.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(600, 355)
        ' Bold Arial at 10.8 points, and the trailing 0 is the GDI character set.
        Me.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' Because the form opens maximized, the ClientSize above only sets the restored size.
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized


        '
        ' DataGridView1
        ' 
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Dim DataGridCellStyle1 As System.Windows.Forms.DataGridViewCellStyle

        ' BeginInit and EndInit bracket the property settings so the grid applies them as one
        ' batch.
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        DataGridCellStyle1 = New System.Windows.Forms.DataGridViewCellStyle
        DataGridCellStyle1.BackColor = System.Drawing.SystemColors.ButtonFace

        Me.DataGridView1.AlternatingRowsDefaultCellStyle = DataGridCellStyle1
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.TabIndex = 0

        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        ' EditProgrammatically blocks user edits, so cells change only through code, and with
        ' adding and deleting rows also off the grid is view-only.
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False

        ' A control has only one parent, so when the grid is later added to a split panel it moves
        ' there and Panel1 ends up owning it.
        Me.Controls.Add(Me.DataGridView1)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()

        '
        ' DataGridView2
        ' 
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Dim DataGridCellStyle2 As System.Windows.Forms.DataGridViewCellStyle

        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        DataGridCellStyle2 = New System.Windows.Forms.DataGridViewCellStyle
        DataGridCellStyle2.BackColor = System.Drawing.SystemColors.ButtonFace

        Me.DataGridView2.AlternatingRowsDefaultCellStyle = DataGridCellStyle2
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.TabIndex = 0

        Me.DataGridView2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView2.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False

        Me.Controls.Add(Me.DataGridView2)
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()


        '
        ' SplitContainer1
        ' 
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()

        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.SuspendLayout()

        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(2)
        Me.SplitContainer1.Name = "SplitContainer1"

        ' Each grid's Dock Fill makes it fill its own panel, giving the two halves of the split.
        Me.SplitContainer1.Panel1.Controls.Add(Me.DataGridView1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.DataGridView2)

        Me.Controls.Add(Me.SplitContainer1)

        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout()

        Me.ResumeLayout(False)

    End Sub


End Class
