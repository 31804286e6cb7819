Imports System.Windows.Forms

''' <summary>078_part (LISTADEVENTASPORFACTURAR): lists the closed, cloud-synced sales not yet invoiced; Correo runs
''' ENVIARCORREO for the chosen sale; Facturar opens the self-invoicing portal (setting AutoFacturaUrl) and answers VENTA.</summary>
Public Class Part078Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        Db("INSERT INTO clients (cliente, nombre) VALUES ('P078C', 'Cliente 78')")
        ' Only 97801 and 97802 are expected in the list: 97803 is marked invoiced, 97804 lacks
        ' statusazure Ok., and 97805 is of type FAC. Series ' A ' carries spaces that the list
        ' shows trimmed.
        For Each v In {"97801, ' A ', 100, 16, 'p078-1', 'Ok.', 'REM', NULL", "97802, 'B', 50, 8, 'p078-2', 'Ok.', 'DEV', NULL", "97803, 'A', 10, 1, 'p078-3', 'Ok.', 'REM', 1", "97804, 'A', 10, 1, 'p078-4', NULL, 'REM', NULL", "97805, 'A', 10, 1, 'p078-5', 'Ok.', 'FAC', NULL"}
            Db("INSERT INTO ventas (venta, seriedocumento, importe, impuesto, guid, statusazure, tipo_doc, facturado, cliente, estado) VALUES (" & v & ", 'P078C', 'CO')")
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' rfcAzure is matched with its spaces and case exactly as inserted.
        Db("DELETE FROM ventas WHERE venta BETWEEN 97801 AND 97805; DELETE FROM clients WHERE cliente = 'P078C'; DELETE FROM cfd_datos WHERE rfcAzure = ' p078rfc '")
    End Sub

    ' Runs the script as the host does; once its form is up, fill drives it; any other form (a message box, the
    ' ENVIARCORREO window) is handed to otra and closed, as a user would.
    Private Shared Function Run(fill As Action(Of Form), Optional otra As Action(Of Form) = Nothing) As String
        ' hecho makes fill run only once. BeginInvoke posts fill, so the Tick handler returns
        ' first and the timer keeps closing other forms, message boxes included, while fill is
        ' still running.
        Dim hecho As Boolean
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       If w.Text <> "Crear factura por medio del portal" Then
                                           otra?.Invoke(w)
                                           w.Close()
                                       ElseIf Not hecho Then
                                           hecho = True
                                           w.BeginInvoke(New MethodInvoker(Sub() fill(w)))
                                       End If
                                   Next
                               End Sub
            t.Start()
            Return RunScript("LISTADEVENTASPORFACTURAR")
        End Using
    End Function

    ''' <summary>
    ''' The row is found by the sale number in column 0 and made current through column 1; First
    ''' throws if the sale is not listed.
    ''' </summary>
    Private Shared Function Fila(w As Form, venta As Integer) As DataGridViewRow
        Dim g = CType(w.Controls("DataGridView1"), DataGridView)
        Dim r = g.Rows.Cast(Of DataGridViewRow).First(Function(x) CInt(x.Cells(0).Value) = venta)
        g.CurrentCell = r.Cells(1)
        Return r
    End Function

    <Fact>
    Public Sub Main_lists_the_synced_sales_not_yet_invoiced_newest_first_and_Cancelar_answers_empty()
        Dim filas As String() = Nothing
        Dim respuesta = Run(Sub(w)
                                ' Column 5 holds the guid, which is used to skip other sales in
                                ' the database. The amounts add importe and impuesto: 100+16 gives
                                ' $116.00 and 50+8 gives $58.00. 97802 comes before 97801, newest
                                ' first.
                                filas = CType(w.Controls("DataGridView1"), DataGridView).Rows.Cast(Of DataGridViewRow).Where(Function(r) CStr(r.Cells(5).Value).StartsWith("p078")).Select(Function(r) String.Join("|", r.Cells(0).Value, r.Cells(1).Value, r.Cells(2).Value, r.Cells(4).FormattedValue)).ToArray
                                w.CancelButton.PerformClick()
                            End Sub)
        Assert.Equal({"97802|Cliente 78|B|$58.00", "97801|Cliente 78|A|$116.00"}, filas)
        Assert.Equal("", respuesta)
    End Sub

    <Fact>
    Public Sub Correo_runs_ENVIARCORREO_with_the_chosen_sale_guid()
        Dim guid As String = ""
        ' otra reads the ENVIARCORREO window before the timer closes it, so its sGUID is the one
        ' the chosen sale passed.
        Run(Sub(w)
                Dim g = CType(w.Controls("DataGridView1"), DataGridView)
                ' This raises a click on column 9, the Correo cell, through DataGridView's
                ' protected OnCellClick, as a mouse click would.
                GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(g, {New DataGridViewCellEventArgs(9, Fila(w, 97801).Index)})
                w.CancelButton.PerformClick()
            End Sub, Sub(o) If o.Name = "frmEnviarCorreo" Then guid = CObj(o).sGUID)
        Assert.Equal("p078-1", guid)
    End Sub

    <Fact>
    Public Sub Facturar_without_the_cloud_account_data_warns_and_keeps_the_list_open()
        ' Without the account's data, Facturar brings up one other form, the warning. The list
        ' stays visible, and the answer is empty after Cancelar.
        Dim avisos As Integer, abierta As Boolean
        Dim respuesta = Run(Sub(w)
                                Fila(w, 97802)
                                w.AcceptButton.PerformClick()
                                abierta = w.Visible
                                w.CancelButton.PerformClick()
                            End Sub, Sub(o) avisos += 1)
        Assert.Equal(1, avisos)
        Assert.True(abierta)
        Assert.Equal("", respuesta)
    End Sub

    <Fact>
    Public Sub Facturar_opens_the_portal_for_the_account_and_the_chosen_sale_and_answers_the_sale()
        ' The RFC is stored in lower case with spaces. The expected address shows it trimmed and
        ' in upper case, followed by the chosen sale's guid as cuid, and the answer is the sale
        ' number.
        Db("INSERT INTO cfd_datos (rfcAzure) VALUES (' p078rfc ')")
        Dim respuesta As String = Nothing
        Dim url = Abierto(Sub() respuesta = Run(Sub(w)
                                                    Fila(w, 97801)
                                                    w.AcceptButton.PerformClick()
                                                End Sub))
        Assert.Equal(Configuration.ConfigurationManager.AppSettings("AutoFacturaUrl") & "?rfc=P078RFC&cuid=p078-1", url)
        Assert.Equal("97801", respuesta)
    End Sub
End Class
