' Copies cash-flow rows from every remote terminal listed in the local terminales table into the
' local flujo table, reaching each terminal through a SQL Server linked server. Main points the
' shared sql helper at ConnectionString, then IniciaImportacion loops over the terminals. For each
' terminal it tests the connection, creates the linked server if needed, and stamps pending remote
' rows with a batch number from TraeSiguiente. ImportaFlujo then updates matching local rows,
' inserts the rest, and marks the remote rows exportado = 1. The outcome is written back to
' terminales, and logFile records problems in a daily file and on the console.
Imports System.Data.SqlClient
Imports SQLCloudV24

Public Class MainClass
    ''' <summary>
    ''' Must be assigned before Main runs, because Main hands it to the sql helper.
    ''' </summary>
    Public ConnectionString As String
    ''' <summary>
    ''' Shared by every method here, and its update-builder state (Reset, CreateUpdate, AddField,
    ''' Exec) carries over between calls, so each builder sequence starts with Reset.
    ''' </summary>
    Public sql As New SQLServerTools
    Public gf As New GlobalFunctions
    Public AppPath As String = ""

    Sub Main()
        Try
            sql.SetConnection(ConnectionString)

            IniciaImportacion()

        Catch ex As Exception
            logFile("Error: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the next value of the named counter in table consec and stores it back. If the
    ''' stored value is 7, it returns and saves 8. A missing row is created with 1 and 1 is
    ''' returned. Any exception yields 0.
    ''' </summary>
    Function TraeSiguiente(sDato As String) As Integer
        TraeSiguiente = 0
        Try
            Dim dt As DataTable = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" & Replace(sDato, "'", "''") & "'")

            If dt.Rows.Count > 0 Then
                TraeSiguiente = dt.Rows(0)("consec") + 1
                sql.SQLExec("UPDATE consec SET consec = " & TraeSiguiente & " WHERE dato = '" & Replace(sDato, "'", "''") & "'")
            Else
                sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & Replace(sDato, "'", "''") & "')")
                TraeSiguiente = 1
            End If
        Catch ex As Exception
            TraeSiguiente = 0
        End Try
    End Function

    Sub IniciaImportacion()
        Try
            Dim dt As DataTable = sql.SQLTable("SELECT * FROM terminales")
            Console.WriteLine(dt.Rows.Count)

            ' The batch number tags the remote rows handled in this run. A fresh counter returns
            ' 1, but 1 already means "exported" in remote flujo.exportado, so a second call moves
            ' the batch to 2 to keep the two meanings apart.
            Dim nVersion As Integer = TraeSiguiente("importaFlujo")
            Dim resultado As String = ""
            If nVersion = 1 Then
                nVersion = TraeSiguiente("importaFlujo")
            End If

            For Each dr As DataRow In dt.Rows
                ' The connection string is assembled from this terminal's stored server, catalog
                ' and credentials. It is used only for the reachability test below; all data work
                ' goes through the linked server.
                Dim connString As String = "Data Source=" & dr("data_source") & ";Initial Catalog=" & dr("initial_catalog") & ";User ID=" & dr("user_id") & ";Password=" & dr("password") & ";Persist Security Info=True"

                logFile(dr("terminal"))
                Console.WriteLine("Data Source=" & dr("data_source") & ";Initial Catalog=" & dr("initial_catalog") & ";User ID=" & dr("user_id"))
                'Probando conexión al servidor de la terminal remota 
                Try
                    ' Opening and closing the connection only proves the terminal is reachable. On
                    ' failure the error is logged and the terminal is skipped, so its status row
                    ' is not touched.
                    Using connection As New SqlConnection(connString)
                        connection.Open()
                        connection.Close()
                        connection.Dispose()
                    End Using
                Catch ex As Exception
                    logFile("Error al conectar: " & ex.ToString)
                    Continue For
                End Try

                ' The linked server is named after the terminal. It is created once, together with
                ' a login mapping that uses the stored remote user and password. SQLExec returns a
                ' result string, which is logged.
                Dim socio As DataTable = sql.SQLTable("SELECT 1 FROM sys.servers WHERE name = '" & cNull(dr("terminal")).Replace("'", "''") & "'")
                If socio.Rows.Count = 0 Then
                    logFile(sql.SQLExec("EXEC sp_addlinkedserver @server='" & cNull(dr("terminal")).Replace("'", "''") & "', @srvproduct='', @provider='SQLNCLI', @datasrc='" & cNull(dr("data_source")).Replace("'", "''") & "';"))
                    logFile(sql.SQLExec("EXEC sp_addlinkedsrvlogin @rmtsrvname='" & cNull(dr("terminal")).Replace("'", "''") & "', @useself='false',@rmtuser='" & cNull(dr("user_id")).Replace("'", "''") & "',@rmtpassword='" & cNull(dr("password")).Replace("'", "''") & "';"))
                End If
                socio.Dispose()

                ' Builds the four-part name prefix, doubling any ']' so bracketed names stay
                ' valid. Terminal T and catalog C give "[T].[C].dbo.", which is then followed by
                ' the table name.
                Dim sBase As String = "[" & cNull(dr("terminal")).Replace("]", "]]") & "].[" & cNull(dr("initial_catalog")).Replace("]", "]]") & "].dbo."
                Console.WriteLine("UPDATE " & sBase & "flujo SET exportado = " & nVersion & " WHERE exportado <> 1 ")
                ' Claims every remote row not yet exported, including rows with NULL, for this
                ' batch. Rows written on the terminal after this point keep their old value and
                ' wait for a later run.
                Console.WriteLine(sql.SQLExec("UPDATE " & sBase & "flujo SET exportado = " & nVersion & " WHERE exportado <> 1 OR exportado IS NULL "))


                Try
                    ' Resetting first clears builder state left by the previous terminal before
                    ' the status update for this one is composed.
                    sql.Reset()
                    sql.CreateUpdate("terminales", "terminal = '" & Replace(CStr(dr("terminal")), "'", "''") & "'")

                    resultado = ImportaFlujo(nVersion, sBase, dr("terminal"))
                    Console.WriteLine(resultado)
                    ' ImportaFlujo reports failure through text beginning with "Error:". Only
                    ' success records ultimocontacto, so that column reflects the last good
                    ' import.
                    If resultado.StartsWith("Error:") Then
                        sql.AddField("status", resultado)
                    Else
                        sql.AddField("status", "Ok.")
                        sql.AddField("ultimocontacto", Now.ToString("yyy-MM-dd HH:mm:ss"))
                    End If

                    sql.Exec()

                Catch ex As Exception
                    ' The builder is rebuilt from scratch here because the exception may have left
                    ' it half-composed.
                    sql.Reset()
                    sql.CreateUpdate("terminales", "terminal = '" & Replace(CStr(dr("terminal")), "'", "''") & "'")
                    sql.AddField("status", "Error: " & ex.ToString)
                    sql.Exec()
                    logFile("Error: " & ex.ToString)
                End Try
            Next
            dt.Dispose()
        Catch ex As Exception
            logFile("Error al obtener los registros: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Two passes over the remote rows tagged with nVersion. First, local rows with the same guid
    ''' are overwritten, and those remote rows are set to 1. Next, the remote rows still tagged are
    ''' inserted and then set to 1. Running the update first keeps the insert from duplicating a
    ''' guid. Returns "Ok." on success, or an error text otherwise.
    ''' </summary>
    Function ImportaFlujo(nVersion As String, sBase As String, terminal As String) As String
        Try
            Dim resultado As String = ""
            Dim Comando As String = "UPDATE flujo SET "
            Comando += "abono = l.abono, "
            Comando += "concepto = l.concepto, "
            Comando += "ing_eg = l.ing_eg, "
            Comando += "importe = l.importe, "
            Comando += "fecha = l.fecha, "
            Comando += "hora = l.hora, "
            Comando += "moneda = l.moneda, "
            Comando += "estacion = l.estacion, "
            Comando += "usuario = l.usuario, "
            Comando += "usufecha = l.usufecha, "
            Comando += "usuhora = l.usuhora, "
            Comando += "modulo = l.modulo, "
            Comando += "venta = l.venta, "
            Comando += "corte = l.corte, "
            Comando += "cierretienda = l.cierretienda, "
            Comando += "tipo_cam = l.tipo_cam, "
            Comando += "cargo = l.cargo, "
            Comando += "concepto2 = l.concepto2, "
            Comando += "banco = l.banco, "
            Comando += "cheque = l.cheque, "
            Comando += "verificado = l.verificado, "
            Comando += "id_cobdet = l.id_cobdet, "
            Comando += "observaciones = l.observaciones, "
            Comando += "numerocorte = l.numerocorte, "
            Comando += "fechacorte = l.fechacorte, "
            Comando += "enlanube = l.enlanube, "
            Comando += "entrega = l.entrega, "
            Comando += "recibe = l.recibe, "
            Comando += "tipoflujo = l.tipoflujo, "
            ' The remote row's own flujo value is kept in flujo_terminal, and the terminal name is
            ' added so local rows from different terminals can be told apart.
            Comando += "flujo_terminal = l.flujo, "
            Comando += "terminal = '" & Replace(terminal, "'", "''") & "' "
            Comando += "FROM " & sBase & "flujo l INNER JOIN flujo lt "
            Comando += "ON l.guid = lt.guid "
            Comando += "WHERE l.exportado = " & nVersion
            Console.WriteLine(Comando)

            resultado = sql.SQLExec(Comando)
            If resultado <> "Ok." Then
                Return "Error: flujo Update: " & resultado
            Else
                ' Marks as exported only the remote rows that matched a local guid, leaving the
                ' unmatched ones tagged for the insert that follows.
                resultado = sql.SQLExec("UPDATE " & sBase & "flujo SET exportado = 1 FROM flujo lt INNER JOIN " & sBase & "flujo l ON lt.guid = l.guid  WHERE l.exportado = " & nVersion)
                If resultado <> "Ok." Then
                    Return "Error: flujo Update exportado 1: " & resultado
                End If
            End If

            Comando = "INSERT INTO flujo( "
            Comando += "abono, "
            Comando += "concepto, "
            Comando += "ing_eg, "
            Comando += "importe, "
            Comando += "fecha, "
            Comando += "hora, "
            Comando += "moneda, "
            Comando += "estacion, "
            Comando += "usuario, "
            Comando += "usufecha, "
            Comando += "usuhora, "
            Comando += "modulo, "
            Comando += "venta, "
            Comando += "corte, "
            Comando += "cierretienda, "
            Comando += "tipo_cam, "
            Comando += "cargo, "
            Comando += "concepto2, "
            Comando += "banco, "
            Comando += "cheque, "
            Comando += "verificado, "
            Comando += "id_cobdet, "
            Comando += "observaciones, "
            Comando += "numerocorte, "
            Comando += "fechacorte, "
            Comando += "enlanube, "
            Comando += "entrega, "
            Comando += "recibe, "
            Comando += "tipoflujo, "
            Comando += "guid, "
            Comando += "flujo_terminal, "
            Comando += "terminal)"
            Comando += "SELECT "
            Comando += "l.abono, "
            Comando += "l.concepto, "
            Comando += "l.ing_eg, "
            Comando += "l.importe, "
            Comando += "l.fecha, "
            Comando += "l.hora, "
            Comando += "l.moneda, "
            Comando += "l.estacion, "
            Comando += "l.usuario, "
            Comando += "l.usufecha, "
            Comando += "l.usuhora, "
            Comando += "l.modulo, "
            Comando += "l.venta, "
            Comando += "l.corte, "
            Comando += "l.cierretienda, "
            Comando += "l.tipo_cam, "
            Comando += "l.cargo, "
            Comando += "l.concepto2, "
            Comando += "l.banco, "
            Comando += "l.cheque, "
            Comando += "l.verificado, "
            Comando += "l.id_cobdet, "
            Comando += "l.observaciones, "
            Comando += "l.numerocorte, "
            Comando += "l.fechacorte, "
            Comando += "l.enlanube, "
            Comando += "l.entrega, "
            Comando += "l.recibe, "
            Comando += "l.tipoflujo, "
            Comando += "l.guid, "
            Comando += "l.flujo, "
            ' The terminal name is inserted as a literal, escaped for quotes, to fill the terminal
            ' column.
            Comando += "'" & Replace(terminal, "'", "''") & "' As 'Terminal' "
            Comando += "FROM " & sBase & "flujo l "
            Comando += "WHERE l.exportado = " & nVersion
            Console.WriteLine(Comando)

            resultado = sql.SQLExec(Comando)
            If resultado <> "Ok." Then
                Return "Error: flujo insert: " & resultado
            Else
                ' Any row still carrying the batch number at this point was just inserted, so all
                ' of them can be marked exported.
                resultado = sql.SQLExec("UPDATE " & sBase & "flujo SET exportado = 1  WHERE exportado = " & nVersion)
                If resultado <> "Ok." Then
                    Return "Error: flujo Update exportado 2: " & resultado
                End If
            End If

            Return resultado

        Catch ex As Exception
            logFile("Error al guardar flujo: " & ex.ToString)
            Return "Error al guardar flujo: " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Returns the value's text with surrounding spaces removed. A DBNull gives an empty string
    ''' through ToString, and a null reference throws inside, which also yields an empty string.
    ''' </summary>
    Function cNull(dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Sub logFile(sData As String)
        Dim path As String
        sData &= vbCrLf

        ' On each call, the file whose date suffix is exactly ten days back is deleted. Older
        ' files are removed only if a call happens on the day they turn ten days old.
        Dim nombreArchivo = String.Format("{0}\Temp\Concentrador_flujo{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10))
        If IO.File.Exists(nombreArchivo) Then
            IO.File.Delete(nombreArchivo)
        End If

        path = String.Format("{0}\Temp\Concentrador_flujo{1:yyyyMMdd}.txt", AppPath, Now)
        ' A failed write to the file is ignored, and the message still reaches the console.
        Try
            IO.File.AppendAllText(path, Now.ToString & " --- " & sData)
        Catch

        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub
End Class
