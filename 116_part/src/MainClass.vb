' Copies pending cash-register cut rows (corteszx) from each terminal database listed in the
' central terminales table into the central database. Main points the central connection at
' ConnectionString and calls IniciaImportacion. IniciaImportacion repoints the shared sql_terminal
' object at each terminal in turn and passes every unexported row to Importacorteszx. That
' function upserts the row centrally by GUID and marks it exported on the terminal only after the
' central write succeeds. Each outcome is written back to the terminal's status row and logged
' through logFile.
Imports SQLCloudV24

Public Class MainClass

    Public ConnectionString As String
    ''' <summary>
    ''' Central database builder; IniciaImportacion, Importacorteszx and TraeSiguiente all share its
    ''' state, so each use starts with Reset or a direct SQLExec.
    ''' </summary>
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Reconnected to a different terminal database on every pass of the terminal loop.
    ''' </summary>
    Public sql_terminal As New SQLServerTools
    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Base folder for the Temp log files written by logFile.
    ''' </summary>
    Public AppPath As String = ""


    Sub Main()
        Try
            ' ConnectionString must be assigned before Main runs.
            sql.SetConnection(ConnectionString)
            IniciaImportacion()
        Catch ex As Exception
            logFile("Error: " & ex.ToString)
        End Try
    End Sub


    Public Sub IniciaImportacion()
        Try
            Dim tblTerminales As DataTable = sql.SQLTable("SELECT * FROM terminales")
            For Each rowSelected As DataRow In tblTerminales.Rows
                Dim terminal_info As DataRow = rowSelected

                ' Each terminal's connection details come from its own row in terminales.
                Dim cnnTrd As String = "Data Source=" & terminal_info("data_source") & ";Initial Catalog=" & terminal_info("initial_catalog") &
                    ";User ID=" & terminal_info("user_id") & ";Password=" & terminal_info("password") & ";Persist Security Info=True"

                Dim estatus As String
                Dim tblCortesxz As DataTable
                sql_terminal.SetConnection(cnnTrd)
                Try
                    ' At most 100 pending rows are taken per terminal per run; the rest stay
                    ' unexported and are picked up on later runs.
                    tblCortesxz = sql_terminal.SQLTable("SELECT TOP 100 * FROM corteszx WHERE exportado IS NULL")
                    For Each corteszx As DataRow In tblCortesxz.Rows
                        estatus = Importacorteszx(corteszx, rowSelected("terminal"))
                        ' Importacorteszx leaves its own query in the shared builder, so it is
                        ' cleared before the status update is built.
                        sql.Reset()
                        sql.CreateUpdate("terminales", "terminal = '" & SqlText(terminal_info("terminal")) & "'")
                        If estatus.StartsWith("Error:") Then
                            logFile(estatus)
                            sql.AddField("status", estatus)
                        Else
                            sql.AddField("status", "Ok.")
                            ' The last-contact time is updated only when the row imported cleanly.
                            sql.AddField("ultimocontacto", Now.ToString("yyy-MM-dd HH:mm:ss"))
                        End If
                        sql.Exec()
                    Next
                Catch ex As Exception
                    ' A failure reading or looping one terminal stores the exception text as that
                    ' terminal's status and moves on to the next terminal.
                    sql.Reset()
                    sql.CreateUpdate("terminales", "terminal = '" & SqlText(terminal_info("terminal")) & "'")
                    sql.AddField("status", "Error: " & ex.ToString)
                    sql.Exec()
                    logFile("Error: " & ex.ToString)
                End Try
            Next
        Catch ex As Exception
            logFile("Error al obtener los cortes: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed text, or "" when ToString throws, so DBNull, blanks and spaces all
    ''' compare equal to "".
    ''' </summary>
    Public Function cNull(ByVal dato As Object) As String
        Try
            Return dato.ToString().Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Doubles single quotes for literal embedding, e.g. O'Brien becomes O''Brien.
    ''' </summary>
    Private Function SqlText(ByVal valor As Object) As String
        Return Convert.ToString(valor).Replace("'", "''")
    End Function


    Public Function Importacorteszx(ByVal corteszx As DataRow, ByVal terminal As String) As String
        Try
            ' A row without a GUID gets a new one stored on the terminal and is re-read, so the
            ' rest of this function uses the stored record.
            If cNull(corteszx("guid")) = "" Then
                Dim nGUID = Guid.NewGuid.ToString.ToUpper
                sql_terminal.SQLExec("UPDATE corteszx SET guid = '" & nGUID & "' WHERE identificador = '" & SqlText(corteszx("identificador")) & "'")
                Dim tbl As DataTable = sql_terminal.SQLTable("SELECT * FROM corteszx WHERE guid = '" & nGUID & "'")
                corteszx = tbl.Rows(0)
            End If

            ' Whether the GUID already exists centrally decides between an update and an insert,
            ' so re-importing a row overwrites it instead of duplicating it.
            Dim oQuery As DataTable = sql.SQLTable("SELECT * FROM corteszx WHERE guid = '" & SqlText(corteszx("GUID")) & "'")
            sql.Reset()
            If oQuery.Rows.Count > 0 Then
                sql.CreateUpdate("corteszx", "GUID = '" & SqlText(corteszx("GUID")) & "'")
            Else
                sql.CreateInsert("corteszx")
                ' The central cut number is assigned only on insert, so later updates keep the
                ' number first given.
                sql.AddField("numeroCorte", TraeSiguiente("corteszx"))
                sql.AddField("guid", corteszx("guid"))
            End If
            sql.AddField("corte", corteszx("corte"))
            sql.AddField("cadenasalida", corteszx("cadenasalida"))
            sql.AddField("totalventas", corteszx("totalventas"))
            sql.AddField("estacion", corteszx("estacion"))
            sql.AddField("usufecha", corteszx("usufecha"))
            sql.AddField("usuhora", corteszx("usuhora"))
            sql.AddField("totalingresos", corteszx("totalingresos"))
            sql.AddField("totalegresos", corteszx("totalegresos"))
            sql.AddField("totalcaja", corteszx("totalcaja"))
            sql.AddField("impuesto", corteszx("impuesto"))
            sql.AddField("redondeo", corteszx("redondeo"))
            sql.AddField("ventascredito", corteszx("ventascredito"))
            sql.AddField("valesemitidos", corteszx("valesemitidos"))
            sql.AddField("valescambio", corteszx("valescambio"))
            sql.AddField("ingresoscobranza", corteszx("ingresoscobranza"))
            sql.AddField("totalventasUnidades", corteszx("totalventasUnidades"))
            sql.AddField("clientesatendidos", corteszx("clientesatendidos"))
            sql.AddField("cajero", corteszx("cajero"))
            sql.AddField("ventasgrabadas", corteszx("ventasgrabadas"))
            sql.AddField("ventasImpuesto10", corteszx("ventasImpuesto10"))
            sql.AddField("impuesto10", corteszx("impuesto10"))
            sql.AddField("ventasImpuesto15", corteszx("ventasImpuesto15"))
            sql.AddField("impuesto15", corteszx("impuesto15"))
            sql.AddField("numero", corteszx("numero"))
            sql.AddField("importeCajero", Convert.ToDouble(gf.Val2(corteszx("importeCajero"))))

            ' Concatenating with "" turns a DBNull into an empty string.
            sql.AddField("numerocorte_terminal", "" & corteszx("numerocorte"))
            sql.AddField("identificador", corteszx("identificador"))
            sql.AddField("terminal", terminal)
            sql.CreateQuery()
            Console.WriteLine(sql.SQL)
            Dim res As String = sql.Exec()
            Console.WriteLine(res)
            ' Any Exec result other than "Ok." is treated as failure and leaves the terminal row
            ' unexported.
            If (res <> "Ok.") Then
                logFile("Error: " & res)
                Return "Error: " & res
            End If

            ' Done only after the central write succeeded, so a failed row is retried on the next
            ' run.
            sql_terminal.SQLExec("UPDATE corteszx SET exportado = 1 WHERE guid = '" & SqlText(corteszx("guid")) & "'")

            oQuery.Dispose()

            Return res

        Catch ex As Exception
            Return "Error: Error al obtener los cortes: " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Reads the counter for sDato, adds one and writes it back: a stored 41 yields and saves 42. A
    ''' missing counter is created at 1 and 1 is returned.
    ''' </summary>
    Public Function TraeSiguiente(ByVal sDato As String) As Integer
        Dim siguiente As Integer = 0
        Try
            'Buscar el consecutivo
            Dim tbl As DataTable = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" & SqlText(sDato) & "'")
            If tbl.Rows.Count > 0 Then
                siguiente = tbl.Rows(0)("consec") + 1
                sql.SQLExec("UPDATE consec SET consec = " & siguiente & " WHERE dato = '" & SqlText(sDato) & "'")
                Return siguiente
            End If
            'Si llega hasta aquí es que no encontró el consecutivo para el dato... procede a insertarlo
            sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & SqlText(sDato) & "')")
            Return 1
        Catch
            ' Errors go to the caller; Importacorteszx turns them into an "Error:" result.
            Throw
        End Try
    End Function


    Public Sub logFile(ByVal sData As String)
        sData = sData & vbCrLf
        ' Deletes only the log dated exactly ten days ago, e.g. on the 20th it removes the file
        ' for the 10th.
        Dim sLog = String.Format("{0}\Temp\Concentrador_cortes{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10))
        If IO.File.Exists(sLog) Then
            IO.File.Delete(sLog)
        End If
        Dim sLogActual = String.Format("{0}\Temp\Concentrador_cortes{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' A failed file write is ignored; the message still reaches the console.
            IO.File.AppendAllText(sLogActual, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub
End Class
