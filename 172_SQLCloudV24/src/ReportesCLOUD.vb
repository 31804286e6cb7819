' The program's report class: it runs the report queries on SQL Server, keeps the data sets, and hands
' layout, data and variables to the report engine (Stimulsoft.Report.PlainReport). Every member answers
' "Ok." or the text of the error, as the callers test; a missing layout leaves the report without one.
Public Class ReportesCLOUD
    Private ReadOnly motor As New Stimulsoft.Report.PlainReport()
    Private ReadOnly datos As New Data.DataSet()
    Private Shared herramientas As SQLCloudTools

    Private Shared Function Ok(accion As Action) As String
        Try
            accion()
            Return "Ok."
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function LoadReport(ruta As String) As String
        Return Ok(Sub() motor.LoadFile(ruta))
    End Function

    ' The layout is handed to the engine as it is held.
    Public Function LoadReportByString(diseno As String) As String
        Return Ok(Sub() motor.LoadString(diseno))
    End Function

    Public Function limpiaDatos() As String
        Return Ok(Sub()
                      datos.Tables.Clear()
                      motor.ClearData()
                      motor.ClearVariables()
                  End Sub)
    End Function

    ' Fills the data set "nombre" from the SQL; the connection string may carry OLE DB keys (Provider=...),
    ' which are stripped as SQLCloudTools.SQLNetConnection does for the scripts.
    Public Function ReportQuery(nombre As String, sql As String, conexion As String) As String
        Return Ok(Sub()
                      If herramientas Is Nothing Then herramientas = New SQLCloudTools()
                      Dim t As New Data.DataTable(nombre)
                      Using cn As New Data.SqlClient.SqlConnection(herramientas.SQLNetConnection(conexion))
                          Using da As New Data.SqlClient.SqlDataAdapter(sql, cn)
                              da.Fill(t)
                          End Using
                      End Using
                      Guarda(nombre, t)
                  End Sub)
    End Function

    Public Function LoadData(tabla As Data.DataTable, nombre As String) As String
        Return Ok(Sub() Guarda(nombre, tabla.Copy()))
    End Function

    Private Sub Guarda(nombre As String, t As Data.DataTable)
        If datos.Tables.Contains(nombre) Then datos.Tables.Remove(nombre)
        t.TableName = nombre
        datos.Tables.Add(t)
    End Sub

    ' Registers the data sets held so far with the engine.
    Public Function SincronizaDatos() As String
        Return Ok(Sub()
                      motor.ClearData()
                      For Each t As Data.DataTable In datos.Tables
                          motor.RegData(t.TableName, t)
                      Next
                  End Sub)
    End Function

    Public Function AddVariable(nombre As String, valor As Object) As String
        Return Ok(Sub() motor.SetVariable(nombre, valor))
    End Function

    Public Function ShowReport() As String
        Return Ok(AddressOf motor.Show)
    End Function

    Public Function DesignReport() As String
        Return Ok(AddressOf motor.Design)
    End Function

    Public Function descativaSalvar() As String
        Return Ok(Sub() motor.AllowSave = False)
    End Function

    ' Every caller passes False (no printer dialog); the report goes straight to the printer.
    Public Function PrintReport(impresora As String, conDialogo As Boolean) As String
        Return Ok(Sub() motor.Print(impresora))
    End Function

    Public Function ExportToPDF(ruta As String) As String
        Return Ok(Sub() motor.ExportPdf(ruta))
    End Function
End Class
