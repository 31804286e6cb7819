' Copies promotions from a central database into the databases of each registered terminal, and
' records the result of each copy in the central terminals table. Main points the central builder
' at ConnectionString and then calls RecuperaPromociones. That method reads every terminal, builds
' a connection for it and, for each pending 'promo' task, calls EnviaPromo. EnviaPromo uses
' EnviapromoTerminal to copy the promotion, its per-day rules and its article list, and removes
' the task only when that copy succeeds. sql and sql_terminal are shared builders that are reset
' before each statement, and logFile writes to a dated file under AppPath and to the console.
Imports System
Imports SQLCloudV24
Imports System.Data

Public Class MainClass
    ''' <summary>
    ''' Must be assigned before Main runs; Main applies it to sql, and every central query goes
    ''' through sql.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Folder under which logFile expects a Temp subfolder; if that folder is missing, appends fail
    ''' silently and only console output remains.
    ''' </summary>
    Public AppPath As String = ""
    ''' <summary>
    ''' Repointed to each terminal's database inside RecuperaPromociones, so EnviapromoTerminal only
    ''' works after that SetConnection call.
    ''' </summary>
    Public sql_terminal As New SQLServerTools
    Public gf As New GlobalFunctions

    Public Sub Main()
        Try
            ' Has to come before RecuperaPromociones because every central read and status update
            ' uses sql.
            sql.SetConnection(ConnectionString)
            logFile("Inicia SERICIOPROMO")
            RecuperaPromociones()

        Catch ex As Exception
            logFile("Error: " & ex.ToString)
        End Try
    End Sub

    Public Sub RecuperaPromociones()
        Try
            Dim status As String = ""
            Dim terminales As DataTable = sql.SQLTable("SELECT * FROM terminales")
            Dim dt As DataTable

            logFile("Buscando promociones a enviar")
            For Each terminal As DataRow In terminales.Rows
                ' Takes at most 100 task guids per terminal per pass, and GROUP BY sends duplicate
                ' tasks with the same guid only once; tasks beyond 100 stay in the table.
                dt = sql.SQLTable("SELECT TOP 100 guid FROM terminaltareas WHERE mensaje = 'promo' AND emisor = '" & cNull(terminal("terminal")).Replace("'", "''") & "' GROUP BY guid")
                ' Built from the terminal row's own columns; cNull turns null columns into empty
                ' parts instead of throwing.
                Dim terminalConnectionString As String = "Data Source = " & cNull(terminal("data_source")) & ";Initial Catalog=" & cNull(terminal("initial_catalog")) & ";User ID=" & cNull(terminal("user_id")) & ";Password=" & cNull(terminal("password")) & ";Persist Security Info=True"
                sql_terminal.SetConnection(terminalConnectionString)
                For Each r As DataRow In dt.Rows
                    Try

                        ' A failed copy comes back as an "Error:" string rather than an exception,
                        ' and in that case the task row is kept.
                        status = EnviaPromo(terminal, r)

                        sql.Reset()
                        ' The status is written after every task, so the column shows the outcome
                        ' of the last task processed for that terminal.
                        sql.CreateUpdate("terminales", "terminal = '" & terminal("terminal").ToString.Replace("'", "''") & "'")
                        If status.StartsWith("Error:") Then
                            logFile(status)
                            sql.AddField("status", status)
                        Else
                            sql.AddField("status", "Ok.")
                            sql.AddField("ultimocontacto", Now.ToString("yyy-MM-dd HH:mm:ss"))
                        End If
                        sql.Exec()
                    Catch ex As Exception
                        ' Per-task catch: the full exception text goes into the terminal's status
                        ' and the loop moves on to the next task.
                        sql.Reset()
                        sql.CreateUpdate("terminales", "terminal = '" & terminal("terminal").ToString.Replace("'", "''") & "'")
                        sql.AddField("status", "Error: " & ex.ToString)
                        sql.Exec()
                        logFile("Error: " & ex.ToString)
                    End Try
                Next
                dt.Dispose()
            Next
            terminales.Dispose()
        Catch ex As Exception
            ' Only failures outside the per-task catch reach here, such as reading terminals or
            ' building a task list, and they stop every remaining terminal.
            logFile("Error al enviar la promocion: " & ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Returns the copy's error string unchanged on failure; on success it deletes the task and
    ''' returns "Ok.".
    ''' </summary>
    Public Function EnviaPromo(terminal As DataRow, r As DataRow) As String
        Dim status As String = ""

        status = EnviapromoTerminal(r)
        If status.StartsWith("Error:") Then Return status

        ' Removes every task row with this guid for this terminal, matching the GROUP BY that
        ' collapsed them into one send.
        sql.SQLExec("DELETE FROM terminaltareas WHERE guid = '" & r("guid").ToString.Replace("'", "''") & "' AND mensaje = 'promo' AND emisor = '" & cNull(terminal("terminal")).Replace("'", "''") & "'")

        Return "Ok."
    End Function

    ''' <summary>
    ''' The task's guid value is matched against the central promociones.id, while the terminal's
    ''' existing copy is found by the promotion's guid column. Returns "Ok." or "Error: ..." and
    ''' catches its own exceptions.
    ''' </summary>
    Public Function EnviapromoTerminal(r As DataRow) As String
        Try
            Dim status As String = ""
            Dim idpromo As Integer = 0
            Dim Id As Integer = 0

            ' If nothing matches, the loop is skipped and "Ok." is returned, so the task is still
            ' deleted.
            Dim dt As DataTable = sql.SQLTable("SELECT * FROM promociones WHERE id = '" & r("guid").ToString.Replace("'", "''") & "'")

            For i As Integer = 0 To dt.Rows.Count - 1
                idpromo = CInt(dt.Rows(i)("id"))
                Console.WriteLine("Recibiendo idpromo:" & idpromo)
                Id = 0
                Dim dtpromo_terminal As DataTable
                ' Id is the terminal's own id for this promotion, or 0 if it is absent; it can
                ' differ from the central idpromo, so the child deletes below run for both.
                dtpromo_terminal = sql_terminal.SQLTable("SELECT id FROM promociones WHERE guid = '" & dt.Rows(i)("guid").ToString.Trim.Replace("'", "''") & "'")
                If dtpromo_terminal.Rows.Count > 0 Then
                    Id = dtpromo_terminal.Rows(0)("Id")
                End If
                Console.WriteLine(Id)
                dtpromo_terminal.Dispose()
                ' Clears any terminal promotion with the same codigo and then the old local id, so
                ' the insert below does not duplicate it. Each Execute result is only appended to
                ' the console text.
                Console.WriteLine("Elimina promociones: " & cNull(dt.Rows(i)("codigo")) & sql_terminal.Execute("DELETE FROM promociones WHERE codigo = '" & cNull(dt.Rows(i)("codigo")).Replace("'", "''") & "'"))
                Console.WriteLine("Elimina promociones: " & cNull(dt.Rows(i)("codigo")) & sql_terminal.Execute("DELETE FROM promociones WHERE id = '" & Id & "'"))


                sql_terminal.Reset()
                sql_terminal.CreateInsert("promociones")
                sql_terminal.AddField("promocion", cNull(dt.Rows(i)("promocion")))
                sql_terminal.AddField("codigo", cNull(dt.Rows(i)("codigo")))
                sql_terminal.AddField("porcentaje", cNull(dt.Rows(i)("porcentaje")))
                sql_terminal.AddField("descripcion", cNull(dt.Rows(i)("descripcion")))
                sql_terminal.AddField("tipo", cNull(dt.Rows(i)("tipo")))
                sql_terminal.AddField("guid", cNull(dt.Rows(i)("guid")))

                sql_terminal.CreateQuery()
                ' A result not starting with "Error" is treated as a three-character prefix
                ' followed by the new id. For example, "Ok.57" becomes promoid 57.
                status = sql_terminal.SQLExec_id(sql_terminal.SQL())
                Console.WriteLine("Guardando promociones " & status & " Codigo: " & cNull(dt.Rows(0)("codigo")))
                If status.StartsWith("Error") Then
                    Return "Error: " & status
                End If

                ' If the text after the prefix is not numeric, Parse throws, and the outer catch
                ' turns that into an "Error:" result.
                Dim promoid As Integer = Integer.Parse(status.Substring(3))

                ' Child rows are cleared under both the central id and the old local id before
                ' being reinserted under the new promoid.
                Console.WriteLine("Elimina promopordia: " & sql_terminal.Execute("DELETE FROM promopordia WHERE idpromo = " & idpromo))
                Console.WriteLine("Elimina promopordia: " & sql_terminal.Execute("DELETE FROM promopordia WHERE idpromo = " & Id))
                Dim dtpromopordia As DataTable = sql.SQLTable("SELECT * FROM promopordia WHERE idpromo = " & idpromo)
                For k As Integer = 0 To dtpromopordia.Rows.Count - 1
                    ' The value goes through ToString and an implicit conversion to DateTime, so
                    ' parsing follows the current culture. It is then written as an eight-digit
                    ' year-month-day string.
                    Dim fechaInicial As DateTime = dtpromopordia.Rows(k)("fechainicial").ToString
                    Dim fechaFinal As DateTime = dtpromopordia.Rows(k)("fechafinal").ToString
                    sql_terminal.Reset()
                    sql_terminal.CreateInsert("promopordia")
                    sql_terminal.AddField("promocion", cNull(dtpromopordia.Rows(k)("promocion")))
                    sql_terminal.AddField("fechainicial", fechaInicial.ToString("yyyyMMdd"))
                    sql_terminal.AddField("fechafinal", fechaFinal.ToString("yyyyMMdd"))
                    ' Numeric columns pass through gf.Val2 and are stored as Double.
                    sql_terminal.AddField("dias", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("dias"))))
                    sql_terminal.AddField("lunes", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("lunes"))))
                    sql_terminal.AddField("martes", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("martes"))))
                    sql_terminal.AddField("miercoles", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("miercoles"))))
                    sql_terminal.AddField("jueves", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("jueves"))))
                    sql_terminal.AddField("viernes", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("viernes"))))
                    sql_terminal.AddField("sabado", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("sabado"))))
                    sql_terminal.AddField("domingo", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("domingo"))))
                    sql_terminal.AddField("horario", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("horario"))))
                    sql_terminal.AddField("horainicial", cNull(dtpromopordia.Rows(k)("horainicial")))
                    sql_terminal.AddField("horafinal", cNull(dtpromopordia.Rows(k)("horafinal")))
                    sql_terminal.AddField("pordescuento", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("pordescuento"))))
                    sql_terminal.AddField("porcentaje", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("porcentaje"))))
                    sql_terminal.AddField("porcantidad", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("porcantidad"))))
                    sql_terminal.AddField("cantidad1", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("cantidad1"))))
                    sql_terminal.AddField("cantidad2", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("cantidad2"))))
                    sql_terminal.AddField("porcantxprecio", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("porcantxprecio"))))
                    sql_terminal.AddField("cantidad3", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("cantidad3"))))
                    sql_terminal.AddField("importe", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("importe"))))
                    sql_terminal.AddField("productogratis", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("productogratis"))))
                    sql_terminal.AddField("importegratis", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("importegratis"))))
                    sql_terminal.AddField("cantidad4", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("cantidad4"))))
                    sql_terminal.AddField("porprecio", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("porprecio"))))
                    sql_terminal.AddField("precio2", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("precio2"))))
                    sql_terminal.AddField("articulo", cNull(dtpromopordia.Rows(k)("articulo")))
                    sql_terminal.AddField("linea", cNull(dtpromopordia.Rows(k)("linea")))
                    ' Links each rule to the promotion row just inserted on the terminal, not to
                    ' the central id.
                    sql_terminal.AddField("idpromo", promoid)
                    sql_terminal.AddField("activa", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("activa"))))
                    sql_terminal.AddField("DescuentoVP", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("DescuentoVP"))))
                    sql_terminal.AddField("ValorDescuentoVP", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("ValorDescuentoVP"))))
                    sql_terminal.AddField("ImporteVP", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("ImporteVP"))))
                    sql_terminal.AddField("VPiezas", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("VPiezas"))))
                    sql_terminal.AddField("ImporteVP1", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("ImporteVP1"))))
                    sql_terminal.AddField("Importe2x3", Convert.ToDouble(gf.Val2(dtpromopordia.Rows(k)("Importe2x3"))))
                    ' Anything other than exactly "Ok." stops the copy and returns an error, so
                    ' the task stays pending; rows already inserted on the terminal remain.
                    status = sql_terminal.Exec
                    If status <> "Ok." Then
                        Return "Error: " & status
                    End If
                    Console.WriteLine("Guardando promopordia: " & status & " Id: " & promoid)

                Next
                dtpromopordia.Dispose()

                ' The article list is read centrally by the central id and rewritten on the
                ' terminal under promoid, in the same delete-then-insert order as the rules.
                Dim dtpromodet As DataTable = sql.SQLTable("SELECT * FROM promocionesdet WHERE idpromo = " & idpromo)
                Console.WriteLine("Borrando promocionesdet: " & sql_terminal.Execute("DELETE FROM promocionesdet WHERE idpromo = " & Id))

                Console.WriteLine("Borrando promocionesdet: " & sql_terminal.Execute("DELETE FROM promocionesdet WHERE idpromo = " & idpromo))
                For j As Integer = 0 To dtpromodet.Rows.Count - 1
                    sql_terminal.Reset()

                    sql_terminal.CreateInsert("promocionesdet")
                    sql_terminal.AddField("articulo", cNull(dtpromodet.Rows(j)("articulo")))
                    sql_terminal.AddField("idpromo", promoid)
                    status = sql_terminal.Exec
                    If status <> "Ok." Then
                        Return "Error: " & status
                    End If

                    Console.WriteLine("Guardando promocionesdet: " & status & " Articulo: " & cNull(dtpromodet.Rows(j)("articulo")))
                Next
                dtpromodet.Dispose()

            Next
            dt.Dispose()
            Return "Ok."
        Catch ex As Exception
            logFile("Error: " & ex.Message)
            Return "Error: " & ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Returns the trimmed text of any value; DBNull gives an empty string, and any exception from
    ''' ToString, including on Nothing, also gives "".
    ''' </summary>
    Public Function cNull(dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Each call first deletes the log dated exactly ten days earlier. A file from a day with no
    ''' logging therefore stays on disk.
    ''' </summary>
    Public Sub logFile(sData As String)
        sData = sData & vbNewLine
        ' A call on the 15th of a month, for example, deletes the file named for the 5th.
        Dim sRutaAnterior = String.Format("{0}\Temp\Concentrador_Promociones{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10))
        If System.IO.File.Exists(sRutaAnterior) Then
            System.IO.File.Delete(sRutaAnterior)
        End If
        Dim sRuta = String.Format("{0}\Temp\Concentrador_Promociones{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' Write failures are swallowed, so logging never interrupts the sync, and the console
            ' line below is still written.
            System.IO.File.AppendAllText(sRuta, Now.ToString & " --- " & sData)
        Catch
        End Try

        Console.Write(Now.ToString & " --- " & sData)
    End Sub

End Class
