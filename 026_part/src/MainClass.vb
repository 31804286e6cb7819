' Runs a background loop that keeps local copies of variables stored in a cloud table. Each pass
' reads credentials from the SQL Server table cfd_datos, authorizes the SQLCloud client if needed,
' and reports the connection when a copyid file exists. It then fetches cloud items newer than a
' timestamp kept in a local SQLite database and writes each item to a text file under Temp.
' Finally it stores the newest item timestamp, so the next pass starts from there. Every pass,
' including a failed one, ends with a sleep of dormir milliseconds.
Imports SQLCloudV24
Imports System.Threading
Imports System.Windows.Forms


Public Class MainClass
    Public th As Thread
    Public ConnectionString As String = ""
    Public Estacion As String = ""
    Public sq As New SQLCloud
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Pause between passes in milliseconds: 900000 ms is 15 minutes.
    ''' </summary>
    Public dormir As Integer = 900000
    Public sucursal As String = ""
    Public iddispositivo As String = ""
    Public AppPath As String = ""

    ''' <summary>
    ''' Starts startProcess on a new thread and returns at once; that thread loops forever.
    ''' </summary>
    Sub [Main]()
        th = New Thread(New ThreadStart(AddressOf Me.startProcess))
        th.Start()
    End Sub

    Sub startProcess()
        Dim tcBaseDato As String
        Dim ultimoTimeStamp As String
        Do While True
            Try
                Me.sql.SetConnection(ConnectionString)
                Dim currentTable As DataTable = Me.sql.SQLTable("SELECT usuarioazure, passwordazure, areadenegocio, iddispositivo FROM cfd_datos")
                ' Sign-in happens only while the client is not yet authorized, so an authorized
                ' client skips this block on later passes.
                If Not sq.authorizedAccess Then
                    If currentTable.Rows.Count = 0 Then
                        logErrorFile("No se ha definido cuenta de cydaro")
                        Thread.Sleep(dormir)
                        Continue Do
                    Else
                        sq.StartSQLCloud(CStr(currentTable.Rows(0)("usuarioazure")), CStr(currentTable.Rows(0)("passwordazure")))
                        If Not (sq.authorizedAccess()) Then
                            logErrorFile("No se ha autorizado la cuenta de cydaro")
                            Thread.Sleep(dormir)
                            Continue Do
                        End If
                    End If
                End If
                If IO.File.Exists(AppPath & "\configuracion\copyid.txt") Then
                    Dim copyid As String = IO.File.ReadAllText(AppPath & "\configuracion\copyid.txt")
                    Dim resConection As String = sq.reporteConexion(copyid, CStr(currentTable.Rows(0)("iddispositivo")), (Now().ToString("yyyy-MM-dd HH:mm:ss")))
                    ' A reply starting with "1" creates the startService.txt marker; any other
                    ' reply removes it.
                    If resConection.Substring(0, 1) = "1" Then
                        IO.File.WriteAllText(AppPath & "\configuracion\startService.txt", "Ok.")
                    Else
                        If IO.File.Exists(AppPath & "\configuracion\startService.txt") Then
                            IO.File.Delete(AppPath & "\configuracion\startService.txt")
                        End If
                    End If
                End If
                ' This local shadows the SQLServerTools field, which is why the earlier query goes
                ' through Me.sql.
                Dim sql As New SQLiteTools
                tcBaseDato = ("Data Source=" & AppPath & "\configuracion\variables.db;Version=3;New=True;")
                sql.SetConnection(tcBaseDato)
                Dim resCreate As String = sql.SQLExec("CREATE TABLE IF NOT EXISTS timestamp (timestamp)")
                If resCreate <> "Ok." Then
                    ' The failure is logged and the pass is retried after the sleep.
                    logErrorFile(resCreate)
                    Thread.Sleep(dormir)
                    Continue Do
                End If
                Dim currentTs As DataTable = sql.SQLTable("SELECT timestamp FROM timestamp")
                ' With no stored row, the fetch starts from this fixed default.
                Dim timeStamp As String = "2018-01-01T00:00:00Z"
                If currentTs.Rows.Count > 0 Then
                    timeStamp = CStr(currentTs.Rows(0).Item(0))
                End If
                Dim cloudRows As New cloudData(sq, "")
                ' tcBaseDato no longer holds a connection string; it now holds the timestamp to
                ' save. Starting it at the fetched timestamp means that value is written back
                ' unchanged when no newer item arrives.
                tcBaseDato = timeStamp
                Dim tm As DataTable = sql.SQLTable("SELECT * FROM timestamp")
                ultimoTimeStamp = ""
                If tm.Rows.Count > 0 Then
                    ultimoTimeStamp = CStr(tm.Rows(0).Item("timestamp"))
                Else
                    ultimoTimeStamp = timeStamp
                End If
                ' Keeps requesting pages for the same timestamp and stops only when
                ' ContinuationTocken is Nothing.
                Do While True
                    Dim resD As List(Of cloudData) = cloudRows.getItemsByTimeStamp(sq, timeStamp)
                    For Each d As cloudData In resD
                        saveVariable(d.RowKey, d.sData)
                        ' This is a plain string comparison. It orders correctly because the
                        ' format has fixed width, so "2019-…" is greater than "2018-…" at the
                        ' first digit that differs.
                        If d.Timestamp.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ") > ultimoTimeStamp Then
                            ultimoTimeStamp = d.Timestamp.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ")
                            tcBaseDato = d.Timestamp.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ")
                        End If
                    Next
                    If cloudRows.ContinuationTocken Is Nothing Then
                        Exit Do
                    End If
                Loop
                ' Reset clears the builder state before the insert or update is composed.
                sql.Reset()
                tm = sql.SQLTable("SELECT * FROM timestamp")
                If tm.Rows.Count = 0 Then
                    sql.CreateInsert("timestamp")
                Else
                    ' The condition matches every row, so the table is kept to one stored
                    ' timestamp.
                    sql.CreateUpdate("timestamp", "1 = 1")
                End If
                sql.AddField("timestamp", tcBaseDato)
                sql.Exec()
                Application.DoEvents()
            Catch ex As Exception
                logErrorFile(ex.ToString())
            End Try
            Thread.Sleep(dormir)
        Loop
    End Sub
    ''' <summary>
    ''' Appends to a file named with the yyyyMMdd date, giving one error log per day. A failed write
    ''' is ignored, but the text still reaches the console.
    ''' </summary>
    Sub logErrorFile(sData As String)
        sData = sData & vbCrLf
        Dim sFile As Object = String.Format("{0}\Temp\LogErrorBackGround{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            IO.File.AppendAllText(CStr(sFile), Now.ToString() & " --- " & sData)
        Catch
        End Try
        Console.Write(Now.ToString() & " --- " & sData)
    End Sub
    ''' <summary>
    ''' Same as logErrorFile but writes to the general log file.
    ''' </summary>
    Sub logFile(sData As String)
        sData = sData & vbCrLf
        Dim sFile As Object = String.Format("{0}\Temp\LogBackGround{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            IO.File.AppendAllText(CStr(sFile), Now.ToString() & " --- " & sData)
        Catch
        End Try
        Console.Write(Now.ToString() & " --- " & sData)
    End Sub
    ''' <summary>
    ''' Overwrites a Temp file named after the variable, so only the latest value is kept.
    ''' </summary>
    Sub saveVariable(VariableName As String, sData As String)
        sData = sData & vbCrLf
        Dim sFile As Object = String.Format("{0}\Temp\{1}.txt", AppPath, VariableName)
        Try
            Dim baseDir As String = IO.Path.GetFullPath(String.Format("{0}\Temp\", AppPath))
            sFile = IO.Path.GetFullPath(CStr(sFile))
            ' GetFullPath resolves ".." segments. A name such as "..\x" becomes AppPath\x, fails
            ' this prefix check, and is not written.
            If Not CStr(sFile).StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
                Exit Sub
            End If
            IO.File.WriteAllText(CStr(sFile), sData)
            Console.WriteLine(sData)
        Catch ex As IO.IOException
            ' A locked file ends the pass before the timestamp is stored, so it is fetched again.
            Throw
        Catch
        End Try
    End Sub
End Class
