' Runs a background scheduler that, once a minute, reads interval settings from the fc_Tiempos
' table and keeps up to four worker threads repeatedly running sync scripts for products, stock,
' notes and sales. Main sets the SQL connection and starts the scheduler thread, so
' ConnectionString, scriptsConnectionString and AppPath should be set before Main is called. The
' scheduler and the workers share the nX interval fields, the bX run flags and the trX thread
' fields. A worker loops only while its flag is set and its thread field still points to itself.
' Steps and errors are logged to a daily file and to the console.
Imports SQLCloudV24
Imports System.Threading
Imports System.IO
Imports System.Windows.Forms

Public Class MainClass

    Public scriptsConnectionString As String
    Public ConnectionString As String
    Public Uid As String = "SYS"
    Public Estacion As String = "SYS"
    Public AppPath As String = ""
    Public sql As New SQLServerTools
    Public tools As New SQLCloudTools
    Public gf As New GlobalFunctions
    Public tr As Thread
    Public trP As Thread
    Public trE As Thread
    Public trN As Thread
    Public trV As Thread

    ''' <summary>
    ''' Last parsed interval in milliseconds for each script, where -1 means stop. The value
    ''' persists across scheduler passes when no new fc_Tiempos row is found.
    ''' </summary>
    Public nP As Integer = 0
    Public nE As Integer = 0
    Public nN As Integer = 0
    Public nV As Integer = 0
    ''' <summary>
    ''' Count of consecutive passes with a positive interval. A worker starts only when the count
    ''' reaches 1, and a negative interval resets it to 0 so a later positive interval starts a
    ''' fresh thread.
    ''' </summary>
    Public nP1 As Integer = 0
    Public nE1 As Integer = 0
    Public nN1 As Integer = 0
    Public nV1 As Integer = 0
    ''' <summary>
    ''' Run flags read by the workers. bP is a Boolean; the others are Integers where -1 means run
    ''' and 0 means stop.
    ''' </summary>
    Public bP As Boolean = False
    Public bE As Integer = 0
    Public bN As Integer = 0
    Public bV As Integer = 0

    Public Sub Main()

        Try

            sql.SetConnection(ConnectionString)
            logErrorFile("Iniciando servicio")

            tr = New Thread(AddressOf cloudOperations)
            tr.Start()

        Catch ex As Exception
            logErrorFile("Error al iniciar el servicio:" + ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the value's text trimmed, or an empty string when ToString throws, as it does for
    ''' Nothing.
    ''' </summary>
    Private Function cNull(dato As Object) As String
        Try
            cNull = dato.ToString().Trim
        Catch
            cNull = ""
        End Try
    End Function

    Sub cloudOperations()

        While True

            Try
                ' Only unapplied rows are read. If several exist, the last row's intervals win
                ' because each row overwrites the same fields.
                Dim tb As DataTable = sql.SQLTable("SELECT * FROM fc_Tiempos WHERE Actualizacion = 0")
                For Each dr As DataRow In tb.Rows

                    nP = periodo(cNull(dr("prods")))
                    nE = periodo(cNull(dr("existencias")))
                    nN = periodo(cNull(dr("notas")))
                    nV = periodo(cNull(dr("ventas")))

                    ' The update has no WHERE clause, so it marks every row as applied. If periodo
                    ' throws first, the row stays at 0 and is read again next minute.
                    sql.SQLExec("UPDATE fc_Tiempos SET Actualizacion = 1")

                Next
                tb.Dispose()

                ' Example: "5 M" gives nP = 300000, so nP1 becomes 1 and SincProds starts. On
                ' later passes nP1 keeps growing, so no second thread starts. An interval of
                ' exactly 0 matches neither branch and leaves the worker as it is.
                If nP > 0 Then
                    nP1 = nP1 + 1
                    bP = True
                    If nP1 = 1 Then
                        trP = New Thread(AddressOf SincProds)
                        trP.Start()
                    End If
                End If
                If nP < 0 Then
                    bP = False
                    nP1 = 0
                End If

                If nE > 0 Then
                    nE1 = nE1 + 1
                    bE = -1
                    If nE1 = 1 Then
                        trE = New Thread(AddressOf SincExistencias)
                        trE.Start()
                    End If
                End If
                If nE < 0 Then
                    bE = 0
                    nE1 = 0
                End If

                If nN > 0 Then
                    nN1 = nN1 + 1
                    bN = -1
                    If nN1 = 1 Then
                        trN = New Thread(AddressOf SincNotas)
                        trN.Start()
                    End If
                End If
                If nN < 0 Then
                    bN = 0
                    nN1 = 0
                End If

                If nV > 0 Then
                    nV1 = nV1 + 1
                    bV = -1
                    If nV1 = 1 Then
                        trV = New Thread(AddressOf SincVentas)
                        trV.Start()
                    End If
                End If
                If nV < 0 Then
                    bV = 0
                    nV1 = 0
                End If

            Catch ex As Exception

                logErrorFile("Error al Procesar: " + ex.ToString)

            End Try

            ' Settings are polled once a minute, and any exception above is logged without ending
            ' the loop.
            Thread.Sleep(60000)
        End While

    End Sub

    Sub SincVentas()
        ' Stops when bV is cleared or when a newer thread has replaced trV, so an older worker
        ' does not keep running beside a restarted one.
        While bV <> 0 AndAlso trV Is Thread.CurrentThread
            Try
                logErrorFile("Procesando FC_SINC_VENTAS")
                tools.RunFromDatabase("FC_SINC_VENTAS", ConnectionString, "", Uid, Estacion, AppPath, Nothing, scriptsConnectionString)
            Catch ex As Exception
                logErrorFile("Error en FC_SINC_VENTAS: " + ex.ToString)
            End Try
            ' The interval is read again on each pass, so a changed interval takes effect after
            ' the current wait.
            Thread.Sleep(Math.Max(nV, 0))
        End While
    End Sub

    Sub SincNotas()
        While bN <> 0 AndAlso trN Is Thread.CurrentThread
            Try
                logErrorFile("Procesando FC_SINC_NOTAS")
                tools.RunFromDatabase("FC_SINC_NOTAS", ConnectionString, "", Uid, Estacion, AppPath, Nothing, scriptsConnectionString)
            Catch ex As Exception
                logErrorFile("Error en FC_SINC_NOTAS: " + ex.ToString)
            End Try
            Thread.Sleep(Math.Max(nN, 0))
        End While
    End Sub

    Sub SincProds()
        While bP AndAlso trP Is Thread.CurrentThread
            Try
                logErrorFile("Procesando FC_SINC_PRODS")
                ' Products run through EjecutaNetScript, which compiles the stored code in memory,
                ' while the other three scripts use RunFromDatabase.
                EjecutaNetScript("FC_SINC_PRODS", "", Uid, Estacion, True, "")
                Application.DoEvents()
            Catch ex As Exception
                logErrorFile("Error en FC_SINC_PRODS: " + ex.ToString)
            End Try
            Thread.Sleep(Math.Max(nP, 0))
        End While
    End Sub

    Sub SincExistencias()
        While bE <> 0 AndAlso trE Is Thread.CurrentThread
            Try
                logErrorFile("Procesando FC_SINC_EXISTENCIAS")
                tools.RunFromDatabase("FC_SINC_EXISTENCIAS", ConnectionString, "", Uid, Estacion, AppPath, Nothing, scriptsConnectionString)
            Catch ex As Exception
                logErrorFile("Error en FC_SINC_EXISTENCIAS: " + ex.ToString)
            End Try
            Thread.Sleep(Math.Max(nE, 0))
        End While
    End Sub

    ''' <summary>
    ''' Converts text such as "5 M" or "2 h" (case-insensitive) to milliseconds: "5 M" gives 300000
    ''' and "2 h" gives 7200000. Any text containing " D" gives one day whatever its number, and
    ''' text with none of these markers gives -1. A non-numeric prefix throws from Integer.Parse,
    ''' and a large value such as "40000 M" overflows and throws.
    ''' </summary>
    Function periodo(dato As String) As Integer
        If dato.ToUpper.Contains(" M") Then
            Return Integer.Parse(dato.Substring(0, dato.ToUpper.IndexOf(" M"))) * 60000
        ElseIf dato.ToUpper.Contains(" H") Then
            Return Integer.Parse(dato.Substring(0, dato.ToUpper.IndexOf(" H"))) * 3600000
        ElseIf dato.ToUpper.Contains(" D") Then
            Return 24 * 3600000
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Loads the named script's code, date and references from formatosdelta, runs it through
    ''' RunAssembly and returns that tool's return value. Returns an empty string when no row is
    ''' found, and returns an error message instead of throwing.
    ''' </summary>
    Public Function EjecutaNetScript(Procedimiento As String, Referencias As String, Uid As String, Estacion As String, CompileOnMemory As Boolean, MyParameters As String, Optional NetObject As Object = Nothing) As String
        Try
            Dim sdr As DataTable
            ' This local instance shadows the tools field, so the return value read below comes
            ' from this run.
            Dim tools As New SQLCloudTools
            ' Single quotes in the name are doubled so the name stays inside the SQL string
            ' literal.
            sdr = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If sdr Is Nothing OrElse sdr.Rows.Count = 0 Then Return ""
            ' Caller references come first, joined by a semicolon to the stored ones, in which
            ' {app} is replaced with AppPath.
            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(sdr.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(sdr.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If
            Console.WriteLine(tools.RunAssembly(sdr.Rows(0)("codigo").ToString, Procedimiento, CDate(sdr.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString,
                                                CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return tools.getReturnValue
        Catch ex As Exception
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    Public Sub logErrorFile(sData As String)
        sData &= vbNewLine
        ' The file name ends with the current date as yyyyMMdd, so each day gets a new file under
        ' AppPath\Temp.
        Dim _path As String = String.Format("{0}\Temp\Log Servicio{1:yyyyMMdd}.txt", AppPath, Now)
        ' Write failures, such as a missing Temp folder, are ignored so logging never throws, and
        ' the console copy is still written.
        Try
            File.AppendAllText(_path, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub

End Class
