' Copies pending "formatos" task data from a central database to each registered terminal's
' database through linked servers, and records each terminal's result. Main points the shared sql
' helper at the central database and calls IniciaImportacion. IniciaImportacion loops over the
' terminales rows, tests each terminal with a direct connection, registers a linked server named
' after the terminal if it is missing, and calls EnviaFormato. EnviaFormato tags the terminal's
' pending tasks with a new number from TraeSiguiente, updates and inserts remote formatosdelta
' rows, then deletes the tagged tasks. Errors go to the log file and to the terminal's status
' column.
Imports System.Data.SqlClient

Public Class MainClass
	''' <summary>
	''' Main hands this to the shared helper, so it must be set before Main runs.
	''' </summary>
	Public ConnectionString As String
	Public sql As New SQLCloudV24.SQLServerTools
	Public gf As New SQLCloudV24.GlobalFunctions
	''' <summary>
	''' logFile builds its file paths under AppPath\Temp.
	''' </summary>
	Public AppPath As String = ""

	Public Sub Main()
		Try
			sql.SetConnection(ConnectionString)
			IniciaImportacion()
		Catch ex As Exception
			logFile("Error: " & ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Returns the next value of the counter named sDato from table consec by reading it, adding
	''' one and writing it back, or by inserting 1 when no row exists. For example, a stored 41 is
	''' written and returned as 42. Any exception returns 0, which EnviaFormato treats as failure.
	''' </summary>
	Function TraeSiguiente(sDato As String) As Integer
		Dim itm As Integer = 0
		Try
			Dim dt1 As DataTable = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" & Replace(sDato, "'", "''") & "'")
			If dt1.Rows.Count > 0 Then
				itm = CInt(dt1.Rows(0)("consec") + 1)
				sql.SQLExec("UPDATE consec SET consec = " & itm & " WHERE dato = '" & Replace(sDato, "'", "''") & "'")
				Return itm
			Else
				sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & Replace(sDato, "'", "''") & "')")
				Return 1
			End If
		Catch ex As Exception
			logFile("Error: consec " & ex.ToString)
			Return 0
		End Try
	End Function
	Sub IniciaImportacion()
		Try
			Dim dt As DataTable = sql.SQLTable("SELECT * FROM terminales")
			Console.WriteLine(dt.Rows.Count)
			Dim status As String = ""
			For Each row As DataRow In dt.Rows
				' These credentials are used for the direct test here and are later passed to
				' sp_addlinkedsrvlogin.
				Dim connectionString As String = "Data Source=" & row("data_source") & ";Initial Catalog=" & row("initial_catalog") & ";User ID=" & row("user_id") & ";Password=" & row("password") & ";Persist Security Info=True"
				logFile(row("terminal"))
				Console.WriteLine("Data Source=" & row("data_source") & ";Initial Catalog=" & row("initial_catalog") & ";User ID=" & row("user_id"))
				' Opens and closes a direct connection to check the terminal. A failure here is
				' written to the terminal's status and the loop moves on to the next terminal.
				Try
					Using connection As New SqlConnection(connectionString)
						connection.Open()
						connection.Close()
						connection.Dispose()
					End Using
				Catch ex As Exception
					GuardaError(row, ex)
					Continue For
				End Try

				' start, add the server for the session
				Dim dt1 As DataTable = sql.SQLTable("SELECT 1 FROM sys.servers WHERE name = '" & Replace(cNull(row("terminal")), "'", "''") & "'")
				If dt1.Rows.Count = 0 Then
					logFile(sql.SQLExec("EXEC sp_addlinkedserver @server='" & Replace(cNull(row("terminal")), "'", "''") & "', @srvproduct='', @provider='SQLNCLI', @datasrc='" & Replace(cNull(row("data_source")), "'", "''") & "';"))
					logFile(sql.SQLExec("EXEC sp_addlinkedsrvlogin @rmtsrvname='" & Replace(cNull(row("terminal")), "'", "''") & "', @useself='false',@rmtuser='" & Replace(cNull(row("user_id")), "'", "''") & "',@rmtpassword='" & Replace(cNull(row("password")), "'", "''") & "';"))
				End If
				dt1.Dispose()
				' end, add the server for the session


				Dim sBase As String = "[" & Replace(cNull(row("terminal")), "]", "]]") & "].[" & Replace(cNull(row("initial_catalog")), "]", "]]") & "].dbo."
				Try
					' Starts a pending update of this terminal's row on the shared helper. Fields
					' are added after EnviaFormato returns and are sent by Exec. If an exception
					' is thrown, GuardaError resets the helper and writes its own status instead.
					sql.Reset()
					sql.CreateUpdate("terminales", "terminal = '" & Replace(row("terminal").ToString(), "'", "''") & "'")

					status = EnviaFormato(sBase, row("terminal"))
					Console.WriteLine(status)
					' Any result other than exactly "Ok." is stored as the status, and
					' ultimocontacto is set only on success.
					If status <> "Ok." Then
						sql.AddField("status", status)
					Else
						sql.AddField("status", "Ok.")
						sql.AddField("ultimocontacto", Now.ToString("yyy-MM-dd HH:mm:ss"))
					End If
					sql.Exec()
				Catch ex As Exception
					GuardaError(row, ex)
				End Try
			Next
			dt.Dispose()
		Catch ex As Exception
			logFile("Error al obtener los registros: " & ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Returns "Ok." when the terminal has no pending tasks or every step succeeded. Otherwise it
	''' returns a text beginning "Error" that names the failed step.
	''' </summary>
	Function EnviaFormato(sBase As String, terminal As String) As String
		Try
			Dim sSql As String = ""
			Dim status As String = ""
			' The fresh number tags the tasks claimed in this run, so that the copy and delete
			' below act only on those rows.
			Dim siguiente As Integer = TraeSiguiente("vProds")
			If siguiente = 0 Then
				Return "Error: consec vProds"
			End If

			' Having no pending tasks counts as success, so the caller still records the
			' terminal's last contact.
			Dim dt As DataTable = sql.SQLTable("SELECT TOP 1 * FROM terminaltareas WHERE mensaje = 'formatos' AND emisor = '" & Replace(terminal, "'", "''") & "'")
			If dt.Rows.Count = 0 Then
				Console.WriteLine("SELECT TOP 1 * FROM terminaltareas WHERE mensaje = 'formatos' AND emisor = '" & Replace(terminal, "'", "''") & "'")
				dt.Dispose()
				Return "Ok."
			End If
			dt.Dispose()

			' Every formatos task of this terminal gets this run's number. Tasks left behind by an
			' earlier failed run are retagged here as well.
			sql.SQLExec("UPDATE terminaltareas SET tipo = '" & siguiente & "' WHERE mensaje = 'formatos' AND emisor = '" & Replace(cNull(terminal), "'", "''") & "'")
			' Tasks whose guid has no local formatosdelta row are set to '0'. This takes them out
			' of the copy and the delete, so they stay pending.
			sSql = "UPDATE terminaltareas SET "
			sSql = sSql & "tipo = '0' "
			sSql = sSql & " WHERE mensaje = 'formatos' AND emisor = '" & Replace(cNull(terminal), "'", "''") & "' AND guid NOT IN (SELECT formato FROM formatosdelta )"
			Console.WriteLine(sSql)
			sql.SQLExec(sSql)

			' Updates the remote rows that already exist for the tagged tasks, matched on formato,
			' copying every column except formato from the local row.
			sSql = "UPDATE " & sBase & "formatosdelta SET "
			sSql = sSql & "catalogo = p.catalogo, "
			sSql = sSql & "codigo = p.codigo, "
			sSql = sSql & "descrip = p.descrip, "
			sSql = sSql & "grupo = p.grupo, "
			sSql = sSql & "observ = p.observ, "
			sSql = sSql & "tipo = p.tipo, "
			sSql = sSql & "proyecto = p.proyecto, "
			sSql = sSql & "usuario = p.usuario, "
			sSql = sSql & "usufecha = p.usufecha, "
			sSql = sSql & "usuhora = p.usuhora, "
			sSql = sSql & "mrt = p.mrt, "
			sSql = sSql & "referencias = p.referencias, "
			sSql = sSql & "csharp = p.csharp, "
			sSql = sSql & "sincronizado1 = p.sincronizado1 "
			sSql = sSql & "FROM formatosdelta p INNER JOIN( SELECT distinct t.guid FROM terminaltareas t "
			sSql = sSql & "WHERE t.tipo = '" & siguiente & "' AND mensaje = 'formatos' AND emisor = '" & Replace(terminal, "'", "''") & "') As t2 "
			sSql = sSql & "ON p.formato = t2.guid  "
			sSql = sSql & "INNER JOIN " & sBase & "formatosdelta AS p2 ON p.formato = p2.formato  "
			Console.WriteLine(sSql)
			status = sql.SQLExec(sSql)
			' A failure returns before the insert and the delete, so the tagged tasks remain and
			' are retried on the next run.
			If status <> "Ok." Then
				Return "Error: formatosdelta Update " & status
			End If

			' Inserts local rows for tagged tasks that have no remote row with the same formato.
			' The GROUP BY over all columns removes duplicates that arise when several tasks share
			' a guid.
			sSql = "INSERT INTO " & sBase & "formatosdelta( "
			sSql = sSql & "catalogo, "
			sSql = sSql & "codigo, "
			sSql = sSql & "descrip, "
			sSql = sSql & "formato, "
			sSql = sSql & "grupo, "
			sSql = sSql & "observ, "
			sSql = sSql & "tipo, "
			sSql = sSql & "proyecto, "
			sSql = sSql & "usuario, "
			sSql = sSql & "usufecha, "
			sSql = sSql & "usuhora, "
			sSql = sSql & "mrt, "
			sSql = sSql & "referencias, "
			sSql = sSql & "csharp, "
			sSql = sSql & "sincronizado1) "
			sSql = sSql & "SELECT "
			sSql = sSql & "p.catalogo, "
			sSql = sSql & "p.codigo, "
			sSql = sSql & "p.descrip, "
			sSql = sSql & "p.formato, "
			sSql = sSql & "p.grupo, "
			sSql = sSql & "p.observ, "
			sSql = sSql & "p.tipo, "
			sSql = sSql & "p.proyecto, "
			sSql = sSql & "p.usuario, "
			sSql = sSql & "p.usufecha, "
			sSql = sSql & "p.usuhora, "
			sSql = sSql & "p.mrt, "
			sSql = sSql & "p.referencias, "
			sSql = sSql & "p.csharp, "
			sSql = sSql & "p.sincronizado1 "
			sSql = sSql & "FROM formatosdelta p INNER JOIN terminaltareas t ON p.formato = t.guid  "
			sSql = sSql & "WHERE t.tipo = '" & siguiente & "' AND mensaje = 'formatos' AND emisor = '" & Replace(terminal, "'", "''") & "' "
			sSql = sSql & "AND NOT EXISTS (SELECT 1 FROM " & sBase & "formatosdelta p1 WHERE  p1.formato = p.formato ) "
			sSql = sSql & "GROUP BY "
			sSql = sSql & "p.catalogo, "
			sSql = sSql & "p.codigo, "
			sSql = sSql & "p.descrip, "
			sSql = sSql & "p.formato, "
			sSql = sSql & "p.grupo, "
			sSql = sSql & "p.observ, "
			sSql = sSql & "p.tipo, "
			sSql = sSql & "p.proyecto, "
			sSql = sSql & "p.usuario, "
			sSql = sSql & "p.usufecha, "
			sSql = sSql & "p.usuhora, "
			sSql = sSql & "p.mrt, "
			sSql = sSql & "p.referencias, "
			sSql = sSql & "p.csharp, "
			sSql = sSql & "p.sincronizado1 "

			Console.WriteLine(sSql)
			status = sql.SQLExec(sSql)
			If status <> "Ok." Then
				Return "Error: formatosdelta Insert " & status
			End If


			' Deletes only the tasks tagged in this run, that is, those just copied. Tasks set to
			' '0' are kept.
			status = sql.SQLExec("DELETE FROM terminaltareas WHERE tipo = '" & siguiente & "' AND  mensaje = 'formatos' AND emisor = '" & Replace(terminal, "'", "''") & "' ")
			If status <> "Ok." Then
				Return "Error: delete formato: " & status
			End If
			Return status
		Catch ex As Exception
			' The exception text is both logged and returned, so the caller also stores it as the
			' terminal's status.
			logFile("Error al guardar formato: " & ex.ToString)
			Return "Error al guardar formato: " & ex.ToString
		End Try
	End Function

	''' <summary>Writes the exception as the terminal's status and to the log.</summary>
	Sub GuardaError(row As DataRow, ex As Exception)
		' The reset comes first because the caller may already have started its own update on the
		' shared helper.
		sql.Reset()
		sql.CreateUpdate("terminales", "terminal = '" & Replace(row("terminal").ToString(), "'", "''") & "'")
		sql.AddField("status", "Error: " & ex.ToString)
		sql.Exec()
		logFile("Error: " & ex.ToString)
	End Sub

	''' <summary>
	''' Returns a value as trimmed text. A null reference makes ToString throw, which is caught and
	''' returned as "", and DBNull also turns into an empty string.
	''' </summary>
	Function cNull(dato As Object) As String
		Try
			Return dato.ToString.Trim()
		Catch
			Return ""
		End Try
	End Function

	''' <summary>
	''' Appends a timestamped line to a daily file named with yyyyMMdd. On each call it deletes the
	''' file from exactly ten days earlier, so older files are left untouched. Write failures are
	''' ignored, but the line is still written to the console.
	''' </summary>
	Sub logFile(sData As String)
		sData = sData & vbCrLf
		Dim sLogAnterior As String = String.Format("{0}\Temp\Concentrador_Formato{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10))
		If IO.File.Exists(sLogAnterior) Then IO.File.Delete(sLogAnterior)
		Dim sLogActual As String = String.Format("{0}\Temp\Concentrador_Formato{1:yyyyMMdd}.txt", AppPath, Now)
		Try
			IO.File.AppendAllText(sLogActual, Now.ToString() & " --- " & sData)
		Catch
		End Try
		Console.Write(Now.ToString() & " --- " & sData)
	End Sub
End Class
