' A product search dialog that returns the chosen article code. Main settles which query to run:
' if MyParameters is empty it builds a default one. It then opens the SQL connection, builds the
' controls in code and shows the form modally. Load fills the grid from that query and formats
' columns 0 to 3 by position, so any query must return code, description, price and stock in that
' order. Accepting, clicking a cell or pressing Enter leaves the first cell of the selected row in
' ReturnValue and closes the form. Cancel leaves it empty.
Partial Public Class MainClass

    Public GlobalFunctions As SQLCloudV24.GlobalFunctions
    Public sql As New SQLCloudV24.SQLServerTools
    Public tools As New SQLCloudV24.SQLCloudTools
    ''' <summary>
    ''' The same connection string is used for SetConnection, SQLTable and the remote stock call.
    ''' </summary>
    Public ConnectionString As String = ""
    Public scriptsConnectionString As String
    Public SQLBuilder
    ''' <summary>
    ''' Base folder for the button images. It must be set before Main, because inicializaComponentes
    ''' loads files from it.
    ''' </summary>
    Public AppPath As String = ""
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Holds SQL text, not parameters. When it is empty, Main puts the default product query here.
    ''' </summary>
    Public MyParameters As String = ""

    ''' <summary>
    ''' Receives the result of the EXISTENCIAREMOTA call made by cmdExistencia.
    ''' </summary>
    Private sValue = ""

    Sub Main()
        '
        ' Se crea el objeto que trae
        ' la mayoria de las funcionalidades del sistema
        '
        Try

            Dim strSQL As String
            strSQL = ""
            strSQL = strSQL & "SELECT "
            strSQL = strSQL & "prods.articulo, "
            strSQL = strSQL & "prods.descrip, "
            ' Applies the tax percentage to the base price. For example, precio1 100 with valor 16
            ' gives 100 * 1.16 = 116.
            strSQL = strSQL & "prods.precio1 * (1 + ( impuestos.valor / 100 )) As 'precio1', "
            strSQL = strSQL & "prods.existencia As Existencia "
            strSQL = strSQL & "FROM prods INNER JOIN impuestos ON impuestos.impuesto = prods.impuesto "
            strSQL = strSQL & "WHERE prods.articulo <> 'RECARGA' "
            strSQL = strSQL & "ORDER BY descrip "

            ' A query supplied by the caller takes precedence over the default one.
            If String.IsNullOrEmpty(MyParameters) Then
                MyParameters = strSQL
            End If

            ' Replaces the instance created by the field initializer before setting its
            ' connection.
            sql = New SQLCloudV24.SQLServerTools()
            sql.SetConnection(ConnectionString)

            '
            ' Se fija los componentes
            '
            inicializaComponentes()

            ' Load and Activated fire inside ShowDialog. If anything before this line throws, for
            ' example a missing image file, the dialog is never shown and the error is only
            ' written to the console.
            Me.ShowDialog()

        Catch ex As Exception
            Console.WriteLine("Error BUSCAPRODUCTOS: " + ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Activated fires each time the form regains focus, so the current cell returns to row 0 on
    ''' every activation. On an empty grid this throws and the exception is ignored.
    ''' </summary>
    Private Sub form1_activate(sender As Object, e As EventArgs) Handles Me.Activated

        Try
            '
            ' Fija el primer registro como el seleccionado
            '
            DataGridView1.CurrentCell = DataGridView1(1, 0)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            ' With AcceptButton set, Enter anywhere on the form triggers btnAceptar as well.
            AcceptButton = btnAceptar
            CancelButton = btnCancelar

            Console.WriteLine(MyParameters)

            ' The query runs again on every Load, so the grid always shows fresh data.
            DataGridView1.DataSource = sql.SQLTable(MyParameters, ConnectionString)

            DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect

            '
            ' Ajuste del grid
            '
            With DataGridView1.Columns(0)
                ' Columns are addressed by index. If the query returns fewer than four columns, an
                ' exception stops the remaining formatting.
                .Width = 160
                .HeaderText = "Artículo"
            End With
            With DataGridView1.Columns(1)
                .Width = 430
                .HeaderText = "Descripción"
            End With
            With DataGridView1.Columns(2)
                .Width = 120
                .HeaderText = "Precio"
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                ' The c2 format shows the value as currency with two decimals in the current
                ' culture, for example 116 as the local form of 116.00.
                .DefaultCellStyle.Format = "c2"

            End With
            With DataGridView1.Columns(3)
                .Width = 120
                .HeaderText = "Existencia"
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End With

        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click

        returnControl()

    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click

        ' An empty ReturnValue tells the caller that nothing was chosen.
        ReturnValue = ""
        Me.Close()

    End Sub

    Private Sub cmdExistencia_Click(sender As Object, e As EventArgs) Handles cmdExistencia.Click

        ' The remote stock lookup needs a selected row. Its code goes into the argument string, so
        ' article A100 becomes ?Articulo=A100.
        If Not DataGridView1.SelectedRows.Count = 0 Then
            sValue = tools.RunFromDatabase("EXISTENCIAREMOTA", ConnectionString, String.Format("?Articulo={0}", DataGridView1.Rows(DataGridView1.SelectedRows(0).Index).Cells(0).Value), "", "", AppPath, Nothing, scriptsConnectionString)
        Else
            MessageBox.Show("Para buscar, debe de seleccionar un articulo con las flechas arriba o abajo.")
        End If

    End Sub

    ''' <summary>
    ''' A single click on a cell chooses the selected row and closes the dialog.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick

        returnControl()

    End Sub

    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown

        If e.KeyValue = Keys.Enter Then
            If DataGridView1.SelectedRows.Count = 0 Then Return

            ReturnValue = DataGridView1.Rows(DataGridView1.SelectedRows(0).Index).Cells(0).Value
            returnControl()
        End If

    End Sub

    ''' <summary>
    ''' Shared close path for accepting, clicking a cell and pressing Enter.
    ''' </summary>
    Private Sub returnControl()

        Try
            ' If no row is selected, SelectedRows(0) throws. The catch still closes the form, and
            ' ReturnValue keeps its previous value.
            ReturnValue = DataGridView1.Rows(DataGridView1.SelectedRows(0).Index).Cells(0).Value
            Me.Close()

        Catch ex As Exception
            Console.WriteLine(ex.ToString())

            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Creates the grid and buttons in code. It must run before the form loads, because Form1_Load
    ''' uses DataGridView1 and the buttons.
    ''' </summary>
    Sub inicializaComponentes()

        ''
        '' DataGridView de la consulta
        ''
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        ' BeginInit and EndInit bracket the grid setup so its property changes are applied
        ' together.
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DataGridView1.RowsDefaultCellStyle.BackColor = Color.White
        Me.DataGridView1.AlternatingRowsDefaultCellStyle.BackColor = Color.Cyan
        Me.DataGridView1.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(33, 32)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowTemplate.Height = 30
        Me.DataGridView1.Size = New System.Drawing.Size(797, 457)
        Me.DataGridView1.TabIndex = 0
        Me.DataGridView1.Dock = DockStyle.Top
        ' Cells can only be changed from code, so the user cannot edit the results.
        Me.DataGridView1.EditMode = DataGridViewEditMode.EditProgrammatically
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False

        Me.Controls.Add(Me.DataGridView1)

        '
        ' Botones de busqueda
        ' 
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.btnAceptar.Location = New System.Drawing.Point(15, 465)
        Me.btnAceptar.Name = "btnBuscar"
        Me.btnAceptar.Size = New System.Drawing.Size(250, 96)
        Me.btnAceptar.TabIndex = 7
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnAceptar.UseVisualStyleBackColor = True
        Me.btnAceptar.BackColor = Color.White
        ' Image.FromFile throws if the file is missing under AppPath, which aborts Main before the
        ' dialog opens.
        Me.btnAceptar.Image = ResizeImage(Image.FromFile(AppPath & "/interface/imagenes/oksmall.jpg"))
        Me.Controls.Add(Me.btnAceptar)

        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnCancelar.Location = New System.Drawing.Point(280, 465)
        Me.btnCancelar.Name = "btnBuscar"
        Me.btnCancelar.Size = New System.Drawing.Size(250, 96)
        Me.btnCancelar.TabIndex = 8
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnCancelar.UseVisualStyleBackColor = True
        Me.btnCancelar.Image = ResizeImage(Image.FromFile(AppPath & "/interface/imagenes/salir.jpg"))
        Me.btnCancelar.BackColor = Color.White
        Me.Controls.Add(Me.btnCancelar)

        Me.cmdExistencia = New System.Windows.Forms.Button
        Me.cmdExistencia.Location = New System.Drawing.Point(550, 465)
        Me.cmdExistencia.Name = "cmdExistencia"
        Me.cmdExistencia.Size = New System.Drawing.Size(250, 96)
        Me.cmdExistencia.TabIndex = 8
        Me.cmdExistencia.Text = "&Exitencia"
        Me.cmdExistencia.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdExistencia.UseVisualStyleBackColor = True
        Me.cmdExistencia.Image = ResizeImage(Image.FromFile(AppPath & "/interface/imagenes/buscar.jpg"))
        Me.cmdExistencia.BackColor = Color.White
        Me.Controls.Add(Me.cmdExistencia)

        ' Font-based scaling adjusts the layout to the 10.8 point bold Arial set below.
        Me.AutoScaleDimensions = New System.Drawing.SizeF(11.0!, 21.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(600, 355)
        Me.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Busqueda de Artículos"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Scales any image to a fixed 30 by 30 pixels without keeping its aspect ratio, so every
    ''' button icon is the same size.
    ''' </summary>
    Public Shared Function ResizeImage(InputImage As Image) As Image
        Return New Bitmap(InputImage, New Size(30, 30))
    End Function

End Class
