Imports System.Windows.Forms

''' <summary>165_part (RES_IMPRESORAS): the restaurant's printers; Agregar and Modificar run RES_RIMPRESORA,
''' Eliminar asks first, Aceptar answers the selected printer.</summary>
Public Class Part165Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        ' The second column is the Windows printer, shown after "=" by Lista.
        Db("INSERT INTO r_impresoras (impresora, impresora_windows) VALUES ('P165 BARRA', 'EPSON-BARRA'), ('P165 COCINA', 'EPSON-COCINA')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM r_impresoras WHERE impresora LIKE 'P165%'")
    End Sub

    ' Runs the script as the host does. Once its form (Form3) is up, drive works it, then Salir closes it;
    ' RES_RIMPRESORA's form (Form4) is filled by printer; a message box is answered with respuesta.
    Private Shared Function Run(drive As Action(Of Form), Optional printer As Action(Of Form) = Nothing, Optional respuesta As String = "No") As String
        ' HashSet.Add returns True only the first time, so each form is handled once although
        ' ticks go on until it closes.
        Dim vistas As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().Where(Function(f) vistas.Add(f)).ToList
                                       Select Case w.Name
                                           Case "Form3"
                                               ' BeginInvoke runs drive after the tick returns. The
                                               ' Form4 dialogs and message boxes that drive opens
                                               ' are then still found by later ticks.
                                               w.BeginInvoke(New MethodInvoker(Sub()
                                                                                   drive(w)
                                                                                   ' Aceptar closes the form itself, so Salir is
                                                                                   ' clicked only if it is still visible.
                                                                                   If w.Visible Then CType(w.Controls("btnSalir"), Button).PerformClick()
                                                                               End Sub))
                                           Case "Form4"
                                               ' printer defaults to Nothing, so a test whose drive
                                               ' opens Form4 must pass it.
                                               w.BeginInvoke(New MethodInvoker(Sub() printer(w)))
                                           Case Else
                                               ' Any other form is treated as a message box. Its
                                               ' button whose text, with "&" markers removed,
                                               ' equals respuesta is clicked. First throws if there
                                               ' is none.
                                               CType(w.Controls.Cast(Of Control).First(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = respuesta), Button).PerformClick()
                                       End Select
                                   Next
                               End Sub
            t.Start()
            ' The result is the script's answer, the printer chosen by Aceptar.
            Return RunScript("RES_IMPRESORAS")
        End Using
    End Function

    Private Shared Function Grid(w As Form) As DataGridView
        Return CType(w.Controls("DataGridView1"), DataGridView)
    End Function

    Private Shared Sub Elige(w As Form, impresora As String)
        ' Setting CurrentCell moves the selection to that row, which Aceptar, Modificar and
        ' Eliminar act on. First throws if the printer is not listed.
        Grid(w).CurrentCell = Grid(w).Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = impresora).Cells(0)
    End Sub

    Private Shared Function Lista(w As Form) As String
        ' Only P165 rows, each as printer=Windows printer, in grid order.
        Return String.Join(",", Grid(w).Rows.Cast(Of DataGridViewRow).Where(Function(r) CStr(r.Cells(0).Value).StartsWith("P165")).Select(Function(r) r.Cells(0).Value & "=" & r.Cells(1).Value))
    End Function

    Private Shared Sub Clic(w As Form, boton As String)
        CType(w.Controls(boton), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub Aceptar_answers_the_selected_printer()
        Assert.Equal("P165 COCINA", Run(Sub(w)
                                            Elige(w, "P165 COCINA")
                                            Clic(w, "btnAceptar")
                                        End Sub))
    End Sub

    <Fact>
    Public Sub Agregar_and_Modificar_run_RES_RIMPRESORA_for_a_new_or_the_selected_printer_and_list_it_again()
        Dim listas As New List(Of String)
        Run(Sub(w)
                Clic(w, "btnAgregar")
                listas.Add(Lista(w))
                Elige(w, "P165 COCINA")
                Clic(w, "btnModificar")
                listas.Add(Lista(w))
            End Sub,
            Sub(p)
                ' For Agregar the name box is enabled, so a new printer P165 CAJA is typed with
                ' PDF. For Modificar it is disabled, and the selected printer's Windows printer
                ' becomes PDF- followed by its name.
                If p.Controls("txtImpresora").Enabled Then p.Controls("txtImpresora").Text = "P165 CAJA"
                p.Controls("ComboBox1").Text = If(p.Controls("txtImpresora").Enabled, "PDF", "PDF-" & p.Controls("txtImpresora").Text)
                Clic(p, "btnAceptar")
            End Sub)
        ' The list comes back in name order, with CAJA between BARRA and COCINA. After Modificar,
        ' COCINA's Windows printer is PDF-P165 COCINA.
        Assert.Equal({"P165 BARRA=EPSON-BARRA,P165 CAJA=PDF,P165 COCINA=EPSON-COCINA",
                      "P165 BARRA=EPSON-BARRA,P165 CAJA=PDF,P165 COCINA=PDF-P165 COCINA"}, listas)
    End Sub

    <Fact>
    Public Sub Eliminar_deletes_the_selected_printer_only_when_confirmed()
        Dim listas As New List(Of String)
        Run(Sub(w)
                Elige(w, "P165 COCINA")
                Clic(w, "btnEliminar")
                listas.Add(Lista(w))
            End Sub, respuesta:="No")
        Run(Sub(w)
                Elige(w, "P165 COCINA")
                Clic(w, "btnEliminar")
                listas.Add(Lista(w))
            End Sub, respuesta:="Yes")
        Assert.Equal({"P165 BARRA=EPSON-BARRA,P165 COCINA=EPSON-COCINA", "P165 BARRA=EPSON-BARRA"}, listas)
    End Sub
End Class
