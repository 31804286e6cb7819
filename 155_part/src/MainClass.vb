' A selection dialog that fills a grid with rows from GlobalFunctions.SQLTable, using MyParameters
' and ConnectionString, and reports the chosen row's first cell through ReturnValue. The caller
' sets these fields before calling Main, because the load handler runs the query with them.
' Accept, a cell click or Enter stores the selected value and closes the form. Cancel clears
' ReturnValue.
Imports System.Windows.Forms

Public Class MainClass
    Public GlobalFunctions As Object
    Public ConnectionString As String
    Public SQLBuilder As Object
    Public AppPath As String = ""
    Public ReturnValue As String = ""
    Public MyParameters As String = ""
    Sub Main()
        inicializaComponentes()
        ShowDialog()
    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.AcceptButton = btnAceptar
        Me.CancelButton = btnCancelar
        setButtonColumn("proveedor", 180, "Proveedor")
        setButtonColumn("nombre", 500, "Nombre")
        ' GlobalFunctions is typed Object, so this call is late-bound and resolved only at run
        ' time.
        DataGridView1.DataSource = GlobalFunctions.SQLTable(MyParameters, ConnectionString)
        DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ' Preselecting the first row lets Enter or Accept work without a click. An empty result
        ' leaves nothing selected.
        If DataGridView1.Rows.Count > 0 Then
            DataGridView1.Rows(0).Selected = True
        End If
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        returnControl()
    End Sub
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ReturnValue = ""
        Me.Close()
    End Sub
    Private Sub DataGridView1_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        ' Header clicks report RowIndex -1 and are ignored.
        If e.RowIndex < 0 Then
            Exit Sub
        End If
        returnControl()
    End Sub
    Private Sub DataGridView1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyValue = Windows.Forms.Keys.Enter Then
            If DataGridView1.SelectedRows.Count = 0 Then
                Exit Sub
            Else
                ' returnControl reads this same value again before closing.
                ReturnValue = CStr(DataGridView1.Rows(DataGridView1.SelectedRows.Item(0).Index).Cells(0).Value)
                returnControl()
            End If
        End If
    End Sub

    Private Sub returnControl()
        ' With no selected row the dialog stays open and ReturnValue keeps its previous value.
        If DataGridView1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        ' Cells(0) is the first grid column, so the returned value depends on column order.
        ReturnValue = CStr(DataGridView1.Rows(DataGridView1.SelectedRows.Item(0).Index).Cells(0).Value)
        Me.Close()
    End Sub


    Sub setButtonColumn(ByVal sColumn As String, ByVal intWidth As Integer, sCaption As String, Optional align As String = "", Optional sFormat As String = "")
        ' Typed Object, so the property assignments below are late-bound.
        Dim c As Object = New System.Windows.Forms.DataGridViewButtonColumn
        c.Width = intWidth
        c.HeaderText = sCaption
        ' The match is case-sensitive. Any other value keeps the default alignment.
        If align = "Right" Then
            c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If


        If align = "Left" Then
            c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End If

        If Not String.IsNullOrEmpty(sFormat) Then
            c.DefaultCellStyle.Format = sFormat
        End If
        c.DataPropertyName = sColumn
        c.Name = sColumn
        DataGridView1.Columns.Add(c)

    End Sub

End Class
