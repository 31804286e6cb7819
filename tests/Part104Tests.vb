Imports System.Windows.Forms

''' <summary>104_part: lists the web-report programs (formatosdelta WR_*) and runs the chosen one, telling its
''' result through MENSAJE.</summary>
Public Class Part104Tests
    Implements IDisposable

    ' A web report as a user registers one: it answers "Ok." when there is data and "Sin Datos." otherwise.
    Private Const Reporte As String = "Public Class MainClass" & vbLf & "    Public ReturnValue As String = """"" & vbLf & "    Public ConnectionString As String = """"" & vbLf &
        "    Public Sub Main()" & vbLf & "        Dim t As New SQLCloudV24.SQLServerTools" & vbLf & "        t.SetConnection(ConnectionString)" & vbLf &
        "        ReturnValue = If(t.SQLTable(""SELECT cliente FROM clients WHERE cliente LIKE 'P104%'"").Rows.Count > 0, ""Ok."", ""Sin Datos."")" & vbLf &
        "    End Sub" & vbLf & "End Class"

    Public Sub New()
        Dispose()
        Db("INSERT INTO formatosdelta (formato, codigo, referencias, csharp, usufecha, usuhora, descrip, tipo) VALUES ('WR_P104VENTAS', @p0, '{app}\SQLCloudV24.dll', '0', @p1, '00:00:00', 'Ventas P104', 'Programa .NET');
            INSERT INTO formatosdelta (formato, codigo, tipo, descrip) VALUES ('P104OTRO', '', 'Programa .NET', 'No es reporte web')", Reporte, Now)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM formatosdelta WHERE formato IN ('WR_P104VENTAS', 'P104OTRO'); DELETE FROM clients WHERE cliente LIKE 'P104%'")
        File.Delete(Path.Combine(AppPath, "SourceScript", "WR_P104VENTAS.dll"))
    End Sub

    ' Runs the script as the host does; once its form is up alone, drive works it (outside the timer, which
    ' must go on closing messages) and then Cerrar closes it.
    ' The messages shown through MENSAJE are closed as a user would, and their text is kept.
    Private Shared Sub Run(drive As Action(Of Form, DataGridView), mensajes As List(Of String))
        Dim hecho As Boolean, fallo As Exception = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim abiertas = FormasAbiertas().ToList
                                   For Each w In abiertas.Where(Function(f) f.Name <> "Form4")
                                       mensajes.Add(w.Controls("lblMensaje")?.Text)
                                       w.Close()
                                   Next
                                   If abiertas.Count = 1 AndAlso abiertas(0).Name = "Form4" AndAlso abiertas(0).Visible AndAlso Not hecho Then
                                       hecho = True
                                       Dim w = abiertas(0)
                                       w.BeginInvoke(Sub()
                                                         Try
                                                             drive(w, CType(w.Controls("DataGridView1"), DataGridView))
                                                         Catch ex As Exception
                                                             fallo = ex
                                                         End Try
                                                         CType(w.Controls("btnCerrar"), Button).PerformClick()
                                                     End Sub)
                                   End If
                               End Sub
            t.Start()
            RunScript("104_part")
            If fallo IsNot Nothing Then Throw fallo
        End Using
    End Sub

    <Fact>
    Public Sub Lists_the_web_reports_and_Actualizar_runs_the_chosen_one_and_tells_its_result()
        Dim listados As String() = Nothing, mensajes As New List(Of String)
        Run(Sub(w, g)
                listados = g.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Reporte").Value)).ToArray
                g.CurrentCell = g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Reporte").Value) = "P104VENTAS").Cells(0)
                Dim actualizar = CType(w.Controls("btnActualizar"), Button)
                actualizar.PerformClick()
                Db("INSERT INTO clients (cliente, nombre) VALUES ('P104A', 'Cliente P104')")
                actualizar.PerformClick()
            End Sub, mensajes)
        Assert.Contains("P104VENTAS", listados)
        Assert.DoesNotContain(listados, Function(r) r.Contains("P104OTRO"))
        Assert.Equal({"Reporte sin datos. No se actualizo", "Reporte Actualizado."}, mensajes)
    End Sub
End Class
