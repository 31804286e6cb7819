' Copies pending "formas" change records from the central database to each terminal database
' listed in the terminales table, reaching each terminal through a linked server. Main sets the
' shared SQLServerTools connection and runs IniciaImportacion, which walks the terminals, checks
' that each can be reached, registers it as a linked server if needed, and calls EnviaForma.
' EnviaForma claims the terminal's tasks under a batch number from TraeSiguiente, pushes matching
' formasdelta rows, then deletes the claimed tasks. Each terminal's outcome is written back to its
' terminales row, and progress goes to a dated log file.
Imports System.Data.SqlClient
Imports SQLCloudV24

Public Class MainClass
    ''' <summary>
    ''' Must be set before Main, because Main hands it to the shared sql object that every later
    ''' query uses.
    ''' </summary>
    Public ConnectionString As String
    Public sql As New SQLServerTools
    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Root folder for the log files, so AppPath plus a Temp subfolder must exist for logFile to
    ''' write to disk.
    ''' </summary>
    Public AppPath As String = ""

    Public Sub Main()
        Try
            sql.SetConnection(ConnectionString)
            IniciaImportacion()
        Catch ex As Exception
            logFile("Error: " & ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Returns the next value of the counter stored for sDato, creating it at 1 on first use. For
    ''' example, a stored consec of 41 is rewritten as 42 and 42 is returned. Any exception gives 0,
    ''' which EnviaForma treats as a failure, so 0 is never a valid batch number.
    ''' </summary>
    Public Function TraeSiguiente(sDato As String) As Integer
        Dim iSig As Integer = 0, dt As DataTable
        Try
            dt = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" & SqlText(sDato) & "'")
            If dt.Rows.Count > 0 Then
                iSig = dt.Rows(0)("consec") + 1
                sql.SQLExec("UPDATE consec SET consec = " & iSig & " WHERE dato = '" & SqlText(sDato) & "'")
                Return iSig
            Else
                sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & SqlText(sDato) & "')")
                Return 1
            End If

        Catch ex As Exception
            Return 0
        End Try
    End Function

    Sub IniciaImportacion()
        'se leen los mensajes de la tabla terminaltareas

        Try
            Dim dt As DataTable = sql.SQLTable("SELECT * FROM terminales")
            Console.WriteLine(dt.Rows.Count)

            Dim status As String = ""
            For Each dr As DataRow In dt.Rows
                Dim sBase As String, dt2 As DataTable
                Dim ConnectionS As String = "Data Source=" & dr("data_source") & ";Initial Catalog=" & _
                    dr("initial_catalog") & ";User ID=" & dr("user_id") & ";Password=" & dr("password") & _
                    ";Persist Security Info=True"

                ' Logs the terminal name before any connection attempt, so a failing terminal can
                ' still be identified in the log.
                logFile(dr("terminal"))
                Console.WriteLine("Data Source=" & dr("data_source") & ";Initial Catalog=" & dr("initial_catalog"))
                ' Opening the connection only checks that the terminal can be reached. If it
                ' throws, the error is stored for this terminal and the loop goes on with the next.
                Try
                    Using oConn As New SqlClient.SqlConnection(ConnectionS)
                        oConn.Open()
                        oConn.Close()
                        oConn.Dispose()
                    End Using
                Catch ex As Exception
                    GuardaError(dr, ex)
                    Continue For
                End Try

                ' Registers the terminal as a linked server named after its terminal column, with
                ' its own login, only when sys.servers lacks that name. The four-part names built
                ' below depend on this.
                dt2 = sql.SQLTable("SELECT 1 FROM sys.servers WHERE name = '" & SqlText(cNull(dr("terminal"))) & "'")
                If dt2.Rows.Count = 0 Then
                    ' Here SQLExec's returned text is logged.
                    logFile(sql.SQLExec("EXEC sp_addlinkedserver @server='" & SqlText(cNull(dr("terminal"))) & "', @srvproduct='', @provider='SQLNCLI', @datasrc='" & SqlText(cNull(dr("data_source"))) & "';"))
                    logFile(sql.SQLExec("EXEC sp_addlinkedsrvlogin @rmtsrvname='" & SqlText(cNull(dr("terminal"))) & "', @useself='false',@rmtuser='" & SqlText(cNull(dr("user_id"))) & "',@rmtpassword='" & SqlText(cNull(dr("password"))) & "';"))
                End If
                dt2.Dispose()

                ' Builds a four-part prefix, doubling any "]" so the bracketed names stay valid.
                ' For terminal T1 and catalog Ventas the result is "[T1].[Ventas].dbo.".
                sBase = "[" & cNull(dr("terminal")).Replace("]", "]]") & "].[" & cNull(dr("initial_catalog")).Replace("]", "]]") & "].dbo."
                Try
                    ' The shared builder is reset first because an earlier terminal, or
                    ' GuardaError, may have left it holding fields. The order Reset, CreateUpdate,
                    ' AddField, Exec is kept each time.
                    sql.Reset()
                    sql.CreateUpdate("terminales", "terminal = '" & SqlText(dr("terminal")) & "'")
                    status = EnviaForma(sBase, dr("terminal"))
                    Console.WriteLine(status)

                    ' Only a result starting with "Error" counts as a failure. Any other result
                    ' stores "Ok." and updates the last contact time.
                    If status.StartsWith("Error") Then
                        sql.AddField("status", status)
                    Else
                        sql.AddField("status", "Ok.")
                        sql.AddField("ultimocontacto", Now.ToString("yyy-MM-dd HH:mm:ss"))
                    End If
                    sql.Exec()
                Catch ex As Exception
                    GuardaError(dr, ex)
                End Try
            Next
            dt.Dispose()

        Catch ex As Exception
            logFile("Error al obtener los registros: " & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Every failure path returns text starting with "Error", and success returns "Ok.", which
    ''' matches the check in IniciaImportacion. SQLExec results other than "Ok." stop the process at
    ''' that step.
    ''' </summary>
    Public Function EnviaForma(sBase As String, terminal As String) As String
        Try
            Dim dt As DataTable, resp As String = "", cadsql As String = ""
            ' The batch number is taken before checking for tasks, so the counter advances even
            ' when the terminal has nothing pending.
            Dim Reg As Integer = TraeSiguiente("vProds")

            dt = sql.SQLTable("SELECT TOP 1 * FROM terminaltareas WHERE mensaje = 'formas' AND emisor = '" & SqlText(terminal) & "'")
            If dt.Rows.Count = 0 Then
                dt.Dispose()
                Return "Ok."
            End If
            dt.Dispose()
            If Reg = 0 Then
                Return "Error: consec vProds"
            End If

            ' Claims all of this terminal's "formas" tasks by stamping them with the batch number.
            ' Later statements select and delete only by that stamp.
            sql.SQLExec("UPDATE terminaltareas SET tipo = '" & Reg & "' WHERE mensaje = 'formas' AND emisor = '" & SqlText(cNull(terminal)) & "'")

            ' Resets to '0' any claimed task whose guid has no formasdelta row. These tasks then
            ' fall outside the batch, so they are neither sent nor deleted and stay pending.
            cadsql = "UPDATE terminaltareas SET "
            cadsql &= "tipo = '0' "
            cadsql &= " WHERE mensaje = 'formas' AND emisor = '" & SqlText(cNull(terminal)) & _
                "' AND guid NOT IN (SELECT forma FROM formasdelta )"
            Console.WriteLine(cadsql)
            sql.SQLExec(cadsql)

            ' Overwrites, on the terminal, formasdelta rows that already exist there with the
            ' local values for the claimed forms. Rows missing on the terminal are handled by the
            ' INSERT below.
            cadsql = "UPDATE " & sBase & "formasdelta SET "
            cadsql &= "descrip = p.descrip, "
            cadsql &= "frm = p.frm, "
            cadsql &= "proyecto = p.proyecto, "
            cadsql &= "codigo = p.codigo, "
            cadsql &= "usuario = p.usuario, "
            cadsql &= "usufecha = p.usufecha, "
            cadsql &= "usuhora = p.usuhora, "
            cadsql &= "sincronizado1 = p.sincronizado1 "
            cadsql &= "FROM formasdelta p INNER JOIN" & _
                "( SELECT distinct t.guid FROM terminaltareas t "
            cadsql &= "WHERE t.tipo = '" & Reg & "' AND mensaje = 'formas' AND emisor = '" & SqlText(terminal) & "') As t2 "
            cadsql &= "ON p.forma = t2.guid  "
            cadsql &= "INNER JOIN " & sBase & "formasdelta AS p2 ON p.forma = p2.forma  "

            Console.WriteLine(cadsql)
            resp = sql.SQLExec(cadsql)
            If resp <> "Ok." Then
                Return "Error: formasdelta Update " & resp
            End If

            cadsql = "INSERT INTO " & sBase & "formasdelta( "
            cadsql &= "forma, "
            cadsql &= "descrip, "
            cadsql &= "frm, "
            cadsql &= "codigo, "
            cadsql &= "proyecto, "
            cadsql &= "usuario, "
            cadsql &= "usufecha, "
            cadsql &= "usuhora, "
            cadsql &= "sincronizado1) "
            cadsql &= "SELECT "
            cadsql &= "p.forma, "
            cadsql &= "p.descrip, "
            cadsql &= "p.frm, "
            cadsql &= "p.codigo, "
            cadsql &= "p.proyecto, "
            cadsql &= "p.usuario, "
            cadsql &= "p.usufecha, "
            cadsql &= "p.usuhora, "
            cadsql &= "p.sincronizado1 "
            ' The GROUP BY collapses duplicate task rows for the same form into one inserted row.
            ' NOT EXISTS skips forms the terminal already has, which the UPDATE above has
            ' refreshed.
            cadsql &= "FROM formasdelta p INNER JOIN terminaltareas t ON p.forma = t.guid  "
            cadsql &= "WHERE t.tipo = '" & Reg & "' AND mensaje = 'formas' AND emisor = '" & SqlText(terminal) & "' "
            cadsql &= "AND NOT EXISTS (SELECT 1 FROM " & sBase & "formasdelta p1 WHERE  p1.forma = p.forma ) "
            cadsql &= "GROUP BY "
            cadsql &= "p.forma, "
            cadsql &= "p.descrip, "
            cadsql &= "p.frm, "
            cadsql &= "p.codigo, "
            cadsql &= "p.proyecto, "
            cadsql &= "p.usuario, "
            cadsql &= "p.usufecha, "
            cadsql &= "p.usuhora, "
            cadsql &= "p.sincronizado1 "
            Console.WriteLine(cadsql)

            resp = sql.SQLExec(cadsql)
            If resp <> "Ok." Then
                Return "Error: formasdelta Insert " & resp
            End If

            ' Removes only the tasks stamped with this batch, after both the update and the insert
            ' returned "Ok.".
            resp = sql.SQLExec("DELETE FROM terminaltareas WHERE tipo = '" & Reg & "' AND  mensaje = 'formas' AND emisor = '" & SqlText(terminal) & "' ")
            If resp <> "Ok." Then
                Return "Error: delete formato: " & resp
            End If

            ' At this point resp can only be "Ok.".
            Return resp

        Catch ex As Exception
            logFile("Error al guardar formasdelta: " & ex.ToString())
            Return ("Error al guardar formasdelta: " & ex.ToString())
        End Try
    End Function

    ''' <summary>Writes the exception as the terminal's status and to the log.</summary>
    Sub GuardaError(dr As DataRow, ex As Exception)
        ' Resets first because the caller may have failed partway through building an update on
        ' the same shared builder.
        sql.Reset()
        sql.CreateUpdate("terminales", "terminal = '" & SqlText(dr("terminal")) & "'")
        sql.AddField("status", "Error: " & ex.ToString())
        sql.Exec()
        logFile("Error: " & ex.ToString())
    End Sub

    ''' <summary>
    ''' Turns a value into trimmed text. If ToString throws, as on Nothing, the result is "".
    ''' </summary>
    Public Function cNull(dato As Object) As String
        Try
            Return dato.ToString().Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Doubles single quotes for use inside a quoted SQL literal, so O'Brien becomes O''Brien. A
    ''' value of Nothing becomes an empty string.
    ''' </summary>
    Private Function SqlText(ByVal dato As Object) As String
        Return Convert.ToString(dato).Replace("'", "''")
    End Function

    Public Sub logFile(ByVal sData As String)
        sData &= vbNewLine

        ' Deletes only the log file dated exactly ten days back, so logs from days when nothing
        ' ran are not removed by this step.
        Dim sFile As Object = (String.Format("{0}\Temp\Concentrador_Formas{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10)))
        If System.IO.File.Exists(sFile) Then
            System.IO.File.Delete(sFile)
        End If

        sFile = (String.Format("{0}\Temp\Concentrador_Formas{1:yyyyMMdd}.txt", AppPath, Now))
        Try
            ' Write errors are swallowed so logging never stops processing. The console line below
            ' is written in either case.
            System.IO.File.AppendAllText(sFile, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(Now.ToString() + " --- " & sData)
    End Sub
End Class
