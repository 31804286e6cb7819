' Fills in origin and destination branch names on transfer records in a SQLCloud database, then
' loads the named transfers' line items into a report and opens its designer. Main runs
' generaReporte and prints any exception. generaReporte connects, adds two name columns, looks up
' each unnamed transfer's branches in dispositivos, writes the names back, then passes the joined
' rows to the report. A service start error is logged through logErrorFile and ends the run.
Imports System.Windows.Forms
Imports SQLCloudV24

Public Class MainClass
    Public sqlite As SQLCloud = New SQLCloud()
    Public r As ReportesCLOUD = New ReportesCLOUD()
    Public ConnectionString As String = ""
    Public AppPath As String = ""
    Public sql As SQLServerTools = New SQLServerTools()
    Public usuario As String = ""
    Public password As String = ""

    Sub Main()
        Try
            generaReporte()
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    Public Sub generaReporte()

        usuario = ""
        password = ""
        sql.SetConnection(ConnectionString)
        sqlite.StartSQLCloud(usuario, password)

        If String.IsNullOrEmpty(sqlite.errorMensaje) = False Then
            logErrorFile("Error en servicio: " + sqlite.errorMensaje())
            Return

        End If

        ' Agregar campos a la tabla para almacenar el nombre de sucursal
        sqlite.SQLExec("ALTER TABLE traspasos ADD COLUMN sucursalOrigenNombre TEXT")
        sqlite.SQLExec("ALTER TABLE traspasos ADD COLUMN sucursalDestinoNombre TEXT")

        r.LoadReport(AppPath & "\configuracion\transferencias.mrt")
        Dim s As Object
        Dim dt As DataTable
        Dim t As DataTable
        Dim dr As DataRow
        ' Only unnamed transfers are picked, so rows filled on an earlier run are not looked up
        ' again.
        s = sqlite.SQLSelectAsDataTable("SELECT * FROM traspasos WHERE sucursalOrigenNombre IS NULL ORDER BY id ")
        For Each dr In s.Rows
            ' Single quotes are doubled so a value like O'Hara becomes O''Hara and stays inside
            ' the SQL literal.
            t = sqlite.SQLSelectAsDataTable("SELECT * FROM dispositivos WHERE dispositivo = '" & Convert.ToString(dr("sucursalOrigen")).Replace("'", "''") & "'")
            dt = sqlite.SQLSelectAsDataTable("SELECT * FROM dispositivos WHERE dispositivo = '" & Convert.ToString(dr("sucursal")).Replace("'", "''") & "'")
            ' Both branches must be found; otherwise the row stays NULL, is retried next run and
            ' is left out of the report query.
            If t.Rows.Count > 0 Then
                If dt.Rows.Count > 0 Then
                    Console.WriteLine("Actualizando-->" & sqlite.SQLExec("UPDATE traspasos SET sucursalOrigenNombre = '" & Convert.ToString(t.Rows(0)("nombre")).Replace("'", "''") & "', sucursalDestinoNombre = '" & Convert.ToString(dt.Rows(0)("nombre")).Replace("'", "''") & "' WHERE id = " & dr("id")))
                End If
            End If
            ' Lets pending window messages run during a long loop.
            Application.DoEvents()
        Next

        s = sqlite.SQLSelectAsDataTable("SELECT traspasos.*, partidastraspasos.* FROM partidastraspasos INNER JOIN traspasos ON traspasos.id = partidastraspasos.idTraspaso WHERE sucursalOrigenNombre IS NOT NULL")
        r.LoadData(s, "Datos")
        r.SincronizaDatos()
        r.DesignReport()

    End Sub

    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbCrLf
        Dim sqltools As SQLCloudTools = New SQLCloudV24.SQLCloudTools
        ' One log file per day, named Log plus the date as yyyyMMdd, under AppPath\interface.
        Dim s As String = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath & "\interface", Now)
        Try
            ' A failed file write is ignored; the message still reaches the console.
            IO.File.AppendAllText(s, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub


End Class
