' Copies product data from the local database to remote terminal databases reached through linked
' servers. Main sets the connection and calls EnviaProductos, which walks the rows of terminales.
' For each terminal it checks that the server answers, registers it as a linked server if needed,
' stamps its pending sku tasks with a fresh number from TraeSiguiente and hands off to
' RecibeProducto. RecibeProducto pushes the catalogs first, then the tasked products and their
' child rows, and stops at the first message that begins with "Error:". All statements run through
' the shared sql helper on the local connection, remote tables are named with a four-part prefix,
' and each terminal's outcome is written back to its status column.
Imports System.Data.SqlClient
Imports SQLCloudV24

Public Class MainClass

	''' <summary>
	''' Connection string of the local database that holds terminales, terminaltareas, consec and
	''' the source tables. Main passes it to sql, so it has to be assigned before Main runs.
	''' </summary>
	Public ConnectionString As String = ""
	''' <summary>
	''' Shared helper for every local statement in this class. Status writes use the Reset,
	''' CreateUpdate, AddField, Exec sequence, and Reset comes first each time so fields from an
	''' earlier update are not carried over. Elsewhere the code treats a SQLExec return of "Ok." as
	''' success.
	''' </summary>
	Public sql As New SQLServerTools
	Public AppPath As String = ""
	Public uid As String = ""
	Public gf As New GlobalFunctions
	Public MyParameters As String = ""
	''' <summary>
	''' Entry point. Any exception that escapes EnviaProductos is logged here and goes no further.
	''' </summary>
	Sub Main()
		Try
			' Must come before EnviaProductos, because every query in the class goes through this
			' helper.
			sql.SetConnection(ConnectionString)
			logFile("Inicia SERVICIOPRODS")

			EnviaProductos()

			logFile("Fin SERVICIOPRODS")
		Catch ex As Exception
			logFile("Error: " & ex.ToString)
		End Try


	End Sub

	''' <summary>
	''' Processes one terminal per row of terminales. Each terminal follows the same order: check
	''' reachability, ensure the linked server, take a version number, stamp the tasks, check that
	''' there is work, send, record status. A failure in one step writes that terminal's status and
	''' moves to the next row, so one bad terminal does not stop the rest.
	''' </summary>
	Sub EnviaProductos()

		Dim terminal As String = ""
		Dim nVersion As Integer
		Dim cQueryTerminales As String
		Dim dDatos As DataTable
		Dim rTerminales As Object

		Try

			rTerminales = sql.SQLTable("SELECT * FROM terminales")
			Dim Mensaje As String = ""
			For Each oRow As DataRow In rTerminales.Rows

				' Kept in a variable declared outside the loop so that the outer Catch can still
				' mark the terminal it was working on.
				terminal = cNull(oRow("terminal"))
				logFile(terminal)
				' Built from the row's own columns. For example, data_source SRV1 and
				' initial_catalog Tienda give "Data Source = SRV1;Initial Catalog=Tienda;User
				' ID=...". It is used only for the reachability test below, not for the copy.
				Dim cadenaConexion As String = "Data Source = " & cNull(oRow("data_source")) & ";Initial Catalog=" & cNull(oRow("initial_catalog")) & ";User ID=" & cNull(oRow("user_id")) & ";Password=" & cNull(oRow("password")) & ";Persist Security Info=True"
				' Opening a direct connection checks that the terminal is reachable and its
				' credentials are accepted. If Open throws, this terminal gets the error status and
				' the loop moves on to the next terminal.
				Try
					Using conexion As New SqlConnection(cadenaConexion)
						conexion.Open()
						conexion.Close()
						conexion.Dispose()
					End Using
				Catch ex As Exception
					logFile("Error: " & ex.ToString)
					sql.Reset()
					' Writes the exception text into the status column of the terminales row whose
					' terminal column matches this name.
					sql.CreateUpdate("terminales", "terminal = '" & SqlTexto(terminal) & "'")
					sql.AddField("status", "Error: " & ex.ToString)
					sql.Exec()
					Continue For
				End Try

				' The linked server is named after the terminal column, and the four-part prefix
				' built below uses that same name. A terminal is therefore registered only the
				' first time it is seen, and later runs reuse the existing entry.
				dDatos = sql.SQLTable("SELECT 1 FROM sys.servers WHERE name = '" & SqlTexto(cNull(oRow("terminal"))) & "'")
				If (dDatos.Rows.Count = 0) Then
					' Registers the linked server with an empty product name, the SQLNCLI provider
					' and the row's data_source as the target. The helper's return text is logged.
					logFile(sql.SQLExec("EXEC sp_addlinkedserver @server='" & SqlTexto(cNull(oRow("terminal"))) & "', @srvproduct='', @provider='SQLNCLI', @datasrc='" & SqlTexto(cNull(oRow("data_source"))) & "';"))
					' Maps logins to the remote user and password from the row. Because @useself
					' is false, local callers reach the terminal with those credentials instead of
					' their own.
					logFile(sql.SQLExec("EXEC sp_addlinkedsrvlogin @rmtsrvname='" & SqlTexto(cNull(oRow("terminal"))) & "', @useself='false',@rmtuser='" & SqlTexto(cNull(oRow("user_id"))) & "',@rmtpassword='" & SqlTexto(cNull(oRow("password"))) & "';"))
				End If
				dDatos.Dispose()
				' Prefix prepended to every remote table name. For terminal T1 and catalog Tienda
				' it is "[T1].[Tienda].dbo.", so that "lineas" becomes [T1].[Tienda].dbo.lineas.
				' SqlIdentificador keeps a "]" in either name from closing the bracket early.
				cQueryTerminales = "[" & SqlIdentificador(cNull(oRow("terminal"))) & "].[" & SqlIdentificador(cNull(oRow("initial_catalog"))) & "].dbo."
				' Takes a new number on every pass for every reachable terminal, even when that
				' terminal later turns out to have no tasks.
				nVersion = TraeSiguiente("vProds")
				' TraeSiguiente returns 0 only when it throws, so a 0 here means no version was
				' obtained and nothing is sent.
				If nVersion = 0 Then
					sql.Reset()
					sql.CreateUpdate("terminales", "terminal = '" & SqlTexto(terminal) & "'")
					sql.AddField("status", "Error: consec vProds")
					sql.Exec()
					Continue For
				End If

				' Stamps all of this terminal's sku tasks with the new version. From here on, the
				' copy steps and the final delete select tasks by this tipo value, so rows stamped
				' in this pass are the ones sent and then removed.
				sql.SQLExec("UPDATE terminaltareas SET tipo = '" & nVersion & "' WHERE mensaje = 'sku' AND emisor = '" & SqlTexto(cNull(oRow("terminal"))) & "'")

				' Moves tasks whose guid has no row in local prods to tipo 0. That takes them out
				' of this version's set, and since the later delete also filters on the version,
				' they stay in terminaltareas.
				Dim cQuery = "UPDATE terminaltareas SET "
				cQuery += "tipo = '0' "
				cQuery += " WHERE mensaje = 'sku' AND emisor = '" & SqlTexto(cNull(oRow("terminal"))) & "' AND guid NOT IN (SELECT articulo FROM prods )"
				Console.WriteLine(cQuery)
				sql.SQLExec(cQuery)

				' Only asks whether any sku task exists for this terminal. The row's contents are
				' not read.
				dDatos = sql.SQLTable("SELECT TOP 1 * FROM terminaltareas WHERE mensaje = 'sku' AND emisor = '" & SqlTexto(cNull(oRow("terminal"))) & "'  ORDER BY id")
				logFile("Buscando productos a enviar")
				' With no tasks, nothing is sent and the terminal's status and ultimocontacto are
				' left unchanged.
				If dDatos.Rows.Count = 0 Then
				Else
					dDatos.Dispose()
					Try
						' Returns "Ok." or a message that begins with "Error:". That prefix alone
						' decides which status is written below.
						Mensaje = RecibeProducto(cNull(oRow("terminal")), cQueryTerminales, nVersion)
						logFile(Mensaje)
						sql.Reset()
						sql.CreateUpdate("terminales", "terminal = '" & SqlTexto(oRow("terminal").ToString) & "'")
						If Mensaje.StartsWith("Error:") Then
							sql.AddField("status", Mensaje)
						Else
							sql.AddField("status", "Ok.")
							' Contact time is recorded only on success, so a failed pass keeps the
							' previous value.
							sql.AddField("ultimocontacto", Now.ToString("yyy-MM-dd HH:mm:ss"))
						End If
						sql.Exec()
					Catch ex As Exception
						' Covers exceptions thrown while sending or recording status for this
						' terminal. Status is set to the error and the loop goes on with the next
						' row.
						sql.Reset()
						sql.CreateUpdate("terminales", "terminal = '" & SqlTexto(oRow("terminal").ToString) & "'")
						sql.AddField("status", "Error: " & ex.ToString)
						sql.Exec()
						logFile("Error: " & ex.ToString)
					End Try
				End If

			Next
			rTerminales.Dispose()
		Catch ex As Exception
			' Reached when something outside the per-terminal handlers throws, such as reading
			' terminales or building a query. The loop does not resume, so the remaining terminals
			' wait for the next run.
			logFile("Error a validar los productos: " & ex.ToString)
			sql.Reset()
			' terminal holds the name from the row being processed when the failure happened. It
			' is empty if the failure came before the first row, in which case the update's WHERE
			' uses an empty name.
			sql.CreateUpdate("terminales", "terminal = '" & SqlTexto(terminal) & "'")
			sql.AddField("status", "Error: " & ex.ToString)
			sql.Exec()
			logFile("productos: " & ex.ToString)

		End Try

	End Sub

	''' <summary>
	''' Sends one terminal's data in dependency order and returns the first error message or "Ok.".
	''' The catalogs go first, so the linea, marca, ubicacion, fabricante and impuesto values that
	''' products carry already exist on the terminal when the products arrive. The tasks are deleted
	''' only after every step has succeeded. After a failure they remain, so the next run stamps
	''' them with a new version and sends them again.
	''' </summary>
	Function RecibeProducto(terminal As String, sBase As String, nVersion As Integer) As String

		Dim Mensaje As String = ""
		Dim cCondicionSKU As String = ""
		Mensaje = SalvaLinea(sBase)
		If Mensaje.StartsWith("Error:") Then
			Return Mensaje
		End If
		Mensaje = SalvaMarca(sBase)
		If Mensaje.StartsWith("Error:") Then
			Return Mensaje
		End If
		Mensaje = SalvaUbicacion(sBase)
		If Mensaje.StartsWith("Error:") Then
			Return Mensaje
		End If
		Mensaje = Salvafabricantes(sBase)
		If Mensaje.StartsWith("Error:") Then
			Return Mensaje
		End If
		Mensaje = SalvaImpuestos(sBase)
		If Mensaje.StartsWith("Error:") Then
			Return Mensaje
		End If
		' Subquery text, not a result. It lists the distinct task guids of this version for this
		' terminal and is pasted after IN in the child-table statements of SalvaProds, where it
		' runs on the local server.
		cCondicionSKU = "(SELECT guid FROM terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'sku' AND emisor = '" & SqlTexto(cNull(terminal)) & "' GROUP BY guid)"
		logFile(cCondicionSKU)
		Mensaje = SalvaProds(sBase, terminal, nVersion, cCondicionSKU)
		If Mensaje.StartsWith("Error:") Then
			Return Mensaje
		End If
		' Removes exactly the tasks that were sent. The tipo 0 rows and any task that does not
		' carry this version stay.
		sql.SQLExec("DELETE FROM terminaltareas WHERE tipo = '" & nVersion & "' AND  mensaje = 'sku' AND emisor = '" & SqlTexto(terminal) & "' ")
		Return "Ok."
	End Function


	''' <summary>
	''' Syncs the whole lineas table, not only the rows the tasks use, keyed on linea. It first
	''' updates the remote rows that share a key with a local row, then inserts the local rows whose
	''' key is missing remotely. The result is that the terminal holds every local linea with local
	''' values. Any remote-only rows are left in place.
	''' </summary>
	Function SalvaLinea(sBase As String) As String
		Dim Mensaje As String = ""
		Try
			'----------------------------------------------'
			'--lineas------------------------------
			'----------------------------------------------'

			Dim cQuery As String = "UPDATE " & sBase & "lineas SET "
			cQuery += "descrip = l.descrip, "
			cQuery += "usuario = l.usuario, "
			cQuery += "usufecha = l.usufecha, "
			cQuery += "usuhora = l.usuhora "
			cQuery += "FROM lineas l INNER JOIN " & sBase & "lineas l1 "
			cQuery += "ON l.linea = l1.linea "
			Console.WriteLine(cQuery)
			' The update's message is checked before the insert runs, so an update failure stops
			' the function before any insert.
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: lineas Update " & Mensaje
			End If

			cQuery = "INSERT INTO " & sBase & "lineas( "
			cQuery += "linea, "
			cQuery += "descrip, "
			cQuery += "usuario, "
			cQuery += "usufecha, "
			cQuery += "usuhora) "

			cQuery += "SELECT "
			cQuery += "l.linea, "
			cQuery += "l.descrip, "
			cQuery += "l.usuario, "
			cQuery += "l.usufecha, "
			cQuery += "l.usuhora "

			cQuery += "FROM lineas l "
			' The NOT IN test against the remote table keeps keys that already exist remotely from
			' being inserted twice, since the update above has already refreshed them.
			cQuery += "WHERE l.linea NOT IN (SELECT linea FROM " & sBase & "lineas) "

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: lineas Insert " & Mensaje
			End If

			Return "Ok."
		Catch ex As Exception
			logFile("Error: lineas: " & ex.ToString)
		End Try
	End Function

	''' <summary>
	''' Same update-then-insert sync as SalvaLinea, applied to marcas and keyed on marca. The alias
	''' l names the remote table in the update and the local table in the insert.
	''' </summary>
	Function SalvaMarca(sBase As String) As String
		Dim Mensaje As String = ""
		Try

			'----------------------------------------------'
			'---marcas-----------------------------------'
			'----------------------------------------------'

			Dim cQuery As String = "UPDATE " & sBase & "marcas SET "
			cQuery += "descrip = m.descrip, "
			cQuery += "usuario = m.usuario, "
			cQuery += "usufecha = m.usufecha, "
			cQuery += "usuhora = m.usuhora "
			cQuery += "FROM marcas m INNER JOIN " & sBase & "marcas l "
			cQuery += "ON m.marca = l.marca "
			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: marcas Update " & Mensaje
			End If

			cQuery = "INSERT INTO " & sBase & "marcas( "
			cQuery += "marca, "
			cQuery += "descrip, "
			cQuery += "usuario, "
			cQuery += "usufecha, "
			cQuery += "usuhora) "

			cQuery += "SELECT "
			cQuery += "l.marca, "
			cQuery += "l.descrip, "
			cQuery += "l.usuario, "
			cQuery += "l.usufecha, "
			cQuery += "l.usuhora "

			cQuery += "FROM marcas l "
			cQuery += "WHERE l.marca NOT IN (SELECT marca FROM " & sBase & "marcas) "

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: marcas Insert " & Mensaje
			End If
			Return "Ok."
		Catch ex As Exception
			logFile("Error: marcas: " & ex.ToString)
		End Try
	End Function

	''' <summary>
	''' Same update-then-insert sync as SalvaLinea, applied to ubicacion and keyed on the ubicacion
	''' column.
	''' </summary>
	Function SalvaUbicacion(sBase As String) As String
		Dim Mensaje As String = ""
		Try

			'----------------------------------------------'
			'---ubicacion-----------------------------------'
			'----------------------------------------------'

			Dim cQuery As String = "UPDATE " & sBase & "ubicacion SET "
			cQuery += "descrip = u.descrip, "
			cQuery += "usuario = u.usuario, "
			cQuery += "usufecha = u.usufecha, "
			cQuery += "usuhora = u.usuhora "
			cQuery += "FROM ubicacion u INNER JOIN " & sBase & "ubicacion l "
			cQuery += "ON u.ubicacion = l.ubicacion "
			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: ubicacion Update " & Mensaje
			End If

			cQuery = "INSERT INTO " & sBase & "ubicacion( "
			cQuery += "ubicacion, "
			cQuery += "descrip, "
			cQuery += "usuario, "
			cQuery += "usufecha, "
			cQuery += "usuhora) "

			cQuery += "SELECT "
			cQuery += "l.ubicacion, "
			cQuery += "l.descrip, "
			cQuery += "l.usuario, "
			cQuery += "l.usufecha, "
			cQuery += "l.usuhora "

			cQuery += "FROM ubicacion l "
			cQuery += "WHERE l.ubicacion NOT IN (SELECT ubicacion FROM " & sBase & "ubicacion) "

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: ubicacion Insert " & Mensaje
			End If
			Return "Ok."
		Catch ex As Exception
			logFile("Error: ubicación: " & ex.ToString)
		End Try
	End Function

	''' <summary>
	''' Same update-then-insert sync, applied to fabricantes and keyed on fabricante. Only the
	''' nombre column is carried, with no usuario or date fields.
	''' </summary>
	Function Salvafabricantes(sBase As String) As String
		Dim Mensaje As String = ""
		Try

			'----------------------------------------------'
			'---fabricantes-----------------------------------'
			'----------------------------------------------'

			Dim cQuery As String = "UPDATE " & sBase & "fabricantes SET "

			cQuery += "nombre = f.nombre "
			cQuery += "FROM fabricantes f INNER JOIN " & sBase & "fabricantes l "
			cQuery += "ON f.fabricante = l.fabricante "
			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: fabricantes Update " & Mensaje
			End If

			cQuery = "INSERT INTO " & sBase & "fabricantes( "
			cQuery += "fabricante, "
			cQuery += "nombre "
			cQuery += ") "

			cQuery += "SELECT "
			cQuery += "l.fabricante, "
			cQuery += "l.nombre "

			cQuery += "FROM fabricantes l "
			cQuery += "WHERE l.fabricante NOT IN (SELECT fabricante FROM " & sBase & "fabricantes) "

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: fabricantes Insert " & Mensaje
			End If
			Return "Ok."
		Catch ex As Exception
			logFile("Error: fabricantes: " & ex.ToString)
		End Try
	End Function

	''' <summary>
	''' Same update-then-insert sync, applied to impuestos and keyed on impuesto. It also copies
	''' valor, so a rate changed locally reaches the terminal on the next pass.
	''' </summary>
	Function SalvaImpuestos(sBase As String) As String
		Dim Mensaje As String = ""
		Try

			'----------------------------------------------'
			'---impuestos-----------------------------------'
			'----------------------------------------------'

			Dim cQuery As String = "UPDATE " & sBase & "impuestos SET "

			cQuery += "descrip = i.descrip, "
			cQuery += "valor = i.valor, "
			cQuery += "usuario = i.usuario, "
			cQuery += "usufecha = i.usufecha, "
			cQuery += "usuhora = i.usuhora "

			cQuery += "FROM impuestos i INNER JOIN " & sBase & "impuestos l "
			cQuery += "ON i.impuesto = l.impuesto "
			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: impuestos Update " & Mensaje
			End If

			cQuery = "INSERT INTO " & sBase & "impuestos( "
			cQuery += "impuesto, "
			cQuery += "descrip, "
			cQuery += "valor, "
			cQuery += "usuario, "
			cQuery += "usufecha, "
			cQuery += "usuhora) "


			cQuery += "SELECT "
			cQuery += "l.impuesto, "
			cQuery += "l.descrip, "
			cQuery += "l.valor, "
			cQuery += "l.usuario, "
			cQuery += "l.usufecha, "
			cQuery += "l.usuhora "

			cQuery += "FROM impuestos l "
			cQuery += "WHERE l.impuesto NOT IN (SELECT impuesto FROM " & sBase & "impuestos) "

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: impuestos Insert " & Mensaje
			End If
			Return "Ok."


		Catch ex As Exception
			logFile("Error: impuestos: " & ex.ToString)
		End Try
	End Function

	''' <summary>
	''' Sends the products named by this version's tasks, then replaces their child rows on the
	''' terminal. The child rows are clavesadd, componen, comppart and compopt. Components and
	''' option articles referenced by those rows are sent through SalvaProds2. nVersion arrives as
	''' text, so a version of 42 is written into the SQL as tipo = '42'.
	''' </summary>
	Function SalvaProds(sBase As String, terminal As String, nVersion As String, cCondicionSKU As String) As String
		Dim Mensaje As String = ""
		Try

			' The first statement refreshes products the terminal already has. The second inserts
			' the ones it lacks.
			Dim cQuery As String = ""

			'----------------------------------------------'
			'---products-----------------------------------'
			'----------------------------------------------'

			cQuery = "UPDATE " & sBase & "prods SET "
			cQuery += "descrip = p.descrip, "
			cQuery += "linea = p.linea, "
			cQuery += "marca = p.marca, "
			cQuery += "ubicacion = p.ubicacion, "
			cQuery += "fabricante = p.fabricante, "
			cQuery += "impuesto = p.impuesto, "
			cQuery += "c2 = p.c2, "
			cQuery += "c3 = p.c3, "
			cQuery += "c4 = p.c4, "
			cQuery += "c5 = p.c5, "
			cQuery += "c6 = p.c6, "
			cQuery += "c7 = p.c7, "
			cQuery += "c8 = p.c8, "
			cQuery += "c9 = p.c9, "
			cQuery += "c10 = p.c10, "
			cQuery += "precio1 = p.precio1, "
			cQuery += "precio2 = p.precio2, "
			cQuery += "precio3 = p.precio3, "
			cQuery += "precio4 = p.precio4, "
			cQuery += "precio5 = p.precio5, "
			cQuery += "precio6 = p.precio6, "
			cQuery += "precio7 = p.precio7, "
			cQuery += "precio8 = p.precio8, "
			cQuery += "precio9 = p.precio9, "
			cQuery += "precio10 = p.precio10, "
			cQuery += "familia = p.familia, "
			cQuery += "subfamilia = p.subfamilia, "
			cQuery += "subfam1 = p.subfam1, "
			cQuery += "subfam2 = p.subfam2, "
			cQuery += "costo = p.costo, "
			cQuery += "costo_u = p.costo_u, "
			cQuery += "paraventa = p.paraventa, "
			cQuery += "invent = p.invent, "
			cQuery += "ensambladoenlinea = p.ensambladoenlinea, "
			cQuery += "kit = p.kit, "
			cQuery += "sinvolumen = p.sinvolumen, "
			cQuery += "granel = p.granel, "
			cQuery += "claveprodserv = p.claveprodserv, "
			cQuery += "claveunidad = p.claveunidad, "
			cQuery += "unidad = p.unidad, "
			cQuery += "usuario = p.usuario, "
			cQuery += "usufecha = p.usufecha, "
			cQuery += "usuhora = p.usuhora, "
			cQuery += "TopVenta = p.TopVenta, "
			cQuery += "esblister = p.esblister, "
			cQuery += "blistercant = p.blistercant, "
			cQuery += "comvendedora = p.comvendedora, "
			cQuery += "Misc01 = p.Misc01, "
			cQuery += "Misc02 = p.Misc02, "
			cQuery += "Misc03 = p.Misc03, "
			cQuery += "claveSAT = p.claveSAT, "
			cQuery += "claveUnidadSAT = p.claveUnidadSAT, "
			cQuery += "bloqueado = p.bloqueado, "
			cQuery += "OBSERV = p.OBSERV, "
			cQuery += "IMAGEN = p.IMAGEN, "
			cQuery += "URL = p.URL, "
			cQuery += "MODIFICAPRECIO = p.MODIFICAPRECIO, "
			cQuery += "CLAVEPROVEEDOR = p.CLAVEPROVEEDOR "
			' The distinct subquery gives one row per tasked guid. A product with several tasks is
			' therefore joined to only one row and updated once.
			cQuery += "FROM prods p INNER JOIN( SELECT distinct t.guid FROM terminaltareas t "
			cQuery += "WHERE tipo = '" & nVersion & "' AND mensaje = 'sku' AND emisor = '" & SqlTexto(terminal) & "') As t2 "
			cQuery += "ON p.articulo = t2.guid  "
			' The inner join to the remote prods limits the update to articles already on the
			' terminal. New articles are handled by the insert that follows.
			cQuery += "INNER JOIN " & sBase & "prods AS p2 ON p.articulo = p2.articulo  "

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)
			If Mensaje <> "Ok." Then
				Return "Error: prods Update " & Mensaje
			End If

			cQuery = "INSERT INTO " & sBase & "prods( "
			cQuery += "articulo, "
			cQuery += "descrip, "
			cQuery += "linea, "
			cQuery += "marca, "
			cQuery += "ubicacion, "
			cQuery += "fabricante, "
			cQuery += "impuesto, "
			cQuery += "c2, "
			cQuery += "c3, "
			cQuery += "c4, "
			cQuery += "c5, "
			cQuery += "c6, "
			cQuery += "c7, "
			cQuery += "c8, "
			cQuery += "c9, "
			cQuery += "c10, "
			cQuery += "precio1, "
			cQuery += "precio2, "
			cQuery += "precio3, "
			cQuery += "precio4, "
			cQuery += "precio5, "
			cQuery += "precio6, "
			cQuery += "precio7, "
			cQuery += "precio8, "
			cQuery += "precio9, "
			cQuery += "precio10, "
			cQuery += "familia, "
			cQuery += "subfamilia, "
			cQuery += "subfam1, "
			cQuery += "subfam2, "
			cQuery += "costo, "
			cQuery += "costo_u, "
			cQuery += "paraventa, "
			cQuery += "invent, "
			cQuery += "ensambladoenlinea, "
			cQuery += "kit, "
			cQuery += "sinvolumen, "
			cQuery += "granel, "
			cQuery += "claveprodserv, "
			cQuery += "claveunidad, "
			cQuery += "unidad, "
			cQuery += "usuario, "
			cQuery += "usufecha, "
			cQuery += "usuhora, "
			cQuery += "TopVenta, "
			cQuery += "esblister, "
			cQuery += "blistercant, "
			cQuery += "comvendedora, "
			cQuery += "Misc01, "
			cQuery += "Misc02, "
			cQuery += "Misc03, "
			cQuery += "claveSAT, "
			cQuery += "claveUnidadSAT, "
			cQuery += "OBSERV, "
			cQuery += "IMAGEN, "
			cQuery += "URL, "
			cQuery += "MODIFICAPRECIO, "
			cQuery += "CLAVEPROVEEDOR, "
			cQuery += "bloqueado) "

			cQuery += "SELECT "
			cQuery += "p.articulo, "
			cQuery += "p.descrip, "
			cQuery += "p.linea, "
			cQuery += "p.marca, "
			cQuery += "p.ubicacion, "
			cQuery += "p.fabricante, "
			cQuery += "p.impuesto, "
			cQuery += "p.c2, "
			cQuery += "p.c3, "
			cQuery += "p.c4, "
			cQuery += "p.c5, "
			cQuery += "p.c6, "
			cQuery += "p.c7, "
			cQuery += "p.c8, "
			cQuery += "p.c9, "
			cQuery += "p.c10, "
			cQuery += "p.precio1, "
			cQuery += "p.precio2, "
			cQuery += "p.precio3, "
			cQuery += "p.precio4, "
			cQuery += "p.precio5, "
			cQuery += "p.precio6, "
			cQuery += "p.precio7, "
			cQuery += "p.precio8, "
			cQuery += "p.precio9, "
			cQuery += "p.precio10, "
			cQuery += "p.familia, "
			cQuery += "p.subfamilia, "
			cQuery += "p.subfam1, "
			cQuery += "p.subfam2, "
			cQuery += "p.costo, "
			cQuery += "p.costo_u, "
			cQuery += "p.paraventa, "
			cQuery += "p.invent, "
			cQuery += "p.ensambladoenlinea, "
			cQuery += "p.kit, "
			cQuery += "p.sinvolumen, "
			cQuery += "p.granel, "
			cQuery += "p.claveprodserv, "
			cQuery += "p.claveunidad, "
			cQuery += "p.unidad, "
			cQuery += "p.usuario, "
			cQuery += "p.usufecha, "
			cQuery += "p.usuhora, "
			cQuery += "p.TopVenta, "
			cQuery += "p.esblister, "
			cQuery += "p.blistercant, "
			cQuery += "p.comvendedora, "
			cQuery += "p.Misc01, "
			cQuery += "p.Misc02, "
			cQuery += "p.Misc03, "
			cQuery += "p.claveSAT, "
			cQuery += "p.claveUnidadSAT, "
			cQuery += "p.OBSERV, "
			cQuery += "p.IMAGEN, "
			cQuery += "p.URL, "
			cQuery += "p.MODIFICAPRECIO, "
			cQuery += "p.CLAVEPROVEEDOR, "
			cQuery += "p.bloqueado "
			' A plain join to terminaltareas repeats a product once per matching task. For
			' example, two task rows for guid X give two identical rows, and the GROUP BY over
			' every selected column folds them into one, so X is inserted once.
			cQuery += "FROM prods p INNER JOIN terminaltareas t ON p.articulo = t.guid  "
			cQuery += "WHERE tipo = '" & nVersion & "' AND mensaje = 'sku' AND emisor = '" & SqlTexto(terminal) & "' "
			' Skips articles already on the terminal, since the update above has already refreshed
			' them.
			cQuery += "AND NOT EXISTS (SELECT 1 FROM " & sBase & "prods p1 WHERE  p1.articulo = p.articulo ) "
			cQuery += "GROUP BY "
			cQuery += "p.articulo, "
			cQuery += "p.descrip, "
			cQuery += "p.linea, "
			cQuery += "p.marca, "
			cQuery += "p.ubicacion, "
			cQuery += "p.fabricante, "
			cQuery += "p.impuesto, "
			cQuery += "p.c2, "
			cQuery += "p.c3, "
			cQuery += "p.c4, "
			cQuery += "p.c5, "
			cQuery += "p.c6, "
			cQuery += "p.c7, "
			cQuery += "p.c8, "
			cQuery += "p.c9, "
			cQuery += "p.c10, "
			cQuery += "p.precio1, "
			cQuery += "p.precio2, "
			cQuery += "p.precio3, "
			cQuery += "p.precio4, "
			cQuery += "p.precio5, "
			cQuery += "p.precio6, "
			cQuery += "p.precio7, "
			cQuery += "p.precio8, "
			cQuery += "p.precio9, "
			cQuery += "p.precio10, "
			cQuery += "p.familia, "
			cQuery += "p.subfamilia, "
			cQuery += "p.subfam1, "
			cQuery += "p.subfam2, "
			cQuery += "p.costo, "
			cQuery += "p.costo_u, "
			cQuery += "p.paraventa, "
			cQuery += "p.invent, "
			cQuery += "p.ensambladoenlinea, "
			cQuery += "p.kit, "
			cQuery += "p.sinvolumen, "
			cQuery += "p.granel, "
			cQuery += "p.claveprodserv, "
			cQuery += "p.claveunidad, "
			cQuery += "p.unidad, "
			cQuery += "p.usuario, "
			cQuery += "p.usufecha, "
			cQuery += "p.usuhora, "
			cQuery += "p.TopVenta, "
			cQuery += "p.esblister, "
			cQuery += "p.blistercant, "
			cQuery += "p.comvendedora, "
			cQuery += "p.Misc01, "
			cQuery += "p.Misc02, "
			cQuery += "p.Misc03, "
			cQuery += "p.claveSAT, "
			cQuery += "p.claveUnidadSAT, "
			cQuery += "p.OBSERV, "
			cQuery += "p.IMAGEN, "
			cQuery += "p.URL, "
			cQuery += "p.MODIFICAPRECIO, "
			cQuery += "p.CLAVEPROVEEDOR, "
			cQuery += "p.bloqueado "
			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)
			If Mensaje <> "Ok." Then
				Return "Error: prods Insert " & Mensaje
			End If

			' Child rows are replaced rather than merged: the terminal's rows for these articles
			' are deleted and the local ones inserted. This way, rows removed locally also
			' disappear remotely. Only the insert's message is checked.
			sql.SQLExec("DELETE FROM " & sBase & "clavesadd WHERE articulo IN " & cCondicionSKU)

			cQuery = "INSERT INTO " & sBase & "clavesadd( "
			cQuery += "clave, "
			cQuery += "dato1, "
			cQuery += "dato2, "
			cQuery += "articulo, "
			cQuery += "cantidad, "
			cQuery += "unidad, "
			cQuery += "imagen, "
			cQuery += "precio, "
			cQuery += "usuario, "
			cQuery += "usufecha, "
			cQuery += "usuhora) "


			cQuery += "SELECT "
			cQuery += "l.clave, "
			cQuery += "l.dato1, "
			cQuery += "l.dato2, "
			cQuery += "l.articulo, "
			cQuery += "l.cantidad, "
			cQuery += "l.unidad, "
			cQuery += "l.imagen, "
			cQuery += "l.precio, "
			cQuery += "l.usuario, "
			cQuery += "l.usufecha, "
			cQuery += "l.usuhora "

			cQuery += "FROM clavesadd l "
			cQuery += "WHERE l.articulo IN  " & cCondicionSKU

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: clavesadd Insert " & Mensaje
			End If


			' Same delete-then-insert replacement for componen, limited to the tasked articles.
			sql.SQLExec("DELETE FROM " & sBase & "componen WHERE articulo IN " & cCondicionSKU)

			cQuery = "INSERT INTO " & sBase & "componen( "
			cQuery += "articulo, "
			cQuery += "Coment, "
			cQuery += "minimo ) "

			cQuery += "SELECT "
			cQuery += "l.articulo, "
			cQuery += "l.Coment, "
			cQuery += "l.minimo "

			cQuery += "FROM componen l "
			cQuery += "WHERE l.articulo IN  " & cCondicionSKU

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: componen Insert " & Mensaje
			End If
			' Same replacement for comppart. These rows also feed the component list and the
			' option ids built below, so this step has to run before those.
			sql.SQLExec("DELETE FROM " & sBase & "comppart WHERE articulo IN " & cCondicionSKU)

			cQuery = "INSERT INTO " & sBase & "comppart( "
			cQuery += "articulo, "
			cQuery += "componente, "
			cQuery += "observ, "
			cQuery += "cantidad, "
			cQuery += "almacen, "
			cQuery += "idpartida, "
			cQuery += "tiempo ) "

			cQuery += "SELECT "
			cQuery += "l.articulo, "
			cQuery += "l.componente, "
			cQuery += "l.observ, "
			cQuery += "l.cantidad, "
			cQuery += "l.almacen, "
			cQuery += "l.idpartida, "
			cQuery += "l.tiempo "

			cQuery += "FROM comppart l "
			cQuery += "WHERE l.articulo IN  " & cCondicionSKU

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: comppart Insert " & Mensaje
			End If
			Dim cQuerySKUS As String = ""

			cQuerySKUS = ""
			' Builds a query whose single cell is the distinct componente values, each in quotes
			' with embedded quotes doubled, joined by ", ". FOR XML PATH concatenates them, and
			' STUFF removes the leading ", ". For components A1 and B'2 the cell is 'A1', 'B''2'.
			' When there are no components the cell is NULL, which SalvaProds2 treats as nothing
			' to send.
			cQuerySKUS += "SELECT STUFF((SELECT ', ''' + REPLACE(CAST(componente AS VARCHAR(255)), '''', '''''') + '''' "
			cQuerySKUS += "FROM comppart WHERE articulo IN " & cCondicionSKU & " "
			cQuerySKUS += "GROUP BY componente "
			cQuerySKUS += "FOR XML PATH('')), 1, 2, '') AS articulos_concatenados; "
			' Sends the kit components too, even when they have no task of their own. A failed
			' copy stops the pass with an Error return.
			Mensaje = SalvaProds2(sBase, terminal, nVersion, cQuerySKUS)
			If Mensaje <> "Ok." Then
				Return "Error: componentes " & Mensaje
			End If

			' Selects the comppart partida ids of the tasked articles. compopt rows are matched to
			' them by id, which is why the comppart copy has to finish first.
			Dim cCondicionOPT As String = "(SELECT idpartida FROM comppart WHERE articulo IN " & cCondicionSKU & ")"
			' Replaces the remote compopt rows for those partidas with the local ones, delete
			' first and then insert, as for the other child tables.
			sql.SQLExec("DELETE FROM " & sBase & "compopt WHERE id IN " & cCondicionOPT)

			cQuery = "INSERT INTO " & sBase & "compopt( "
			cQuery += "id, "
			cQuery += "articulo, "
			cQuery += "idOpcion ) "

			cQuery += "SELECT "
			cQuery += "l.id, "
			cQuery += "l.articulo, "
			cQuery += "l.idOpcion "
			cQuery += "FROM compopt l "
			cQuery += "WHERE l.id IN  " & cCondicionOPT

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: compopt Insert " & Mensaje
			End If

			Dim cQueryOpt As String = ""
			cQueryOpt = ""
			' Same quoted, comma-joined list as for components, built from the articulo column of
			' the selected compopt rows. These option articles are then sent as products.
			cQueryOpt += "SELECT STUFF((SELECT ', ''' + REPLACE(CAST(articulo AS VARCHAR(255)), '''', '''''') + '''' "
			cQueryOpt += "FROM compopt WHERE id IN " & cCondicionOPT & " "
			cQueryOpt += "GROUP BY articulo "
			cQueryOpt += "FOR XML PATH('')), 1, 2, '') AS articulos_concatenados; "

			' Sends the option articles with their own children. Their results are checked like
			' the components'.
			Mensaje = SalvaProds2(sBase, terminal, nVersion, cQueryOpt)
			If Mensaje <> "Ok." Then
				Return "Error: opciones " & Mensaje
			End If

			Return "Ok."

		Catch ex As Exception
			logFile("Error: prods: " & ex.ToString)
		End Try


	End Function
	''' <summary>
	''' Runs the list query it is given and sends the articles it names, in the same order of steps
	''' as SalvaProds. It does not join to terminaltareas. It then calls itself with the components
	''' and option articles of that list, so each call goes one level deeper. The recursion stops at
	''' a level whose list query returns no row or an empty cell.
	''' </summary>
	Function SalvaProds2(sBase As String, terminal As String, nVersion As String, cCondicionSKU As String) As String
		Dim Mensaje As String = ""
		Try

			Dim newSku As DataTable
			Dim cQuery As String = ""

			'----------------- Validamos si hay productos complementarios ------------------
			newSku = sql.SQLTable(cCondicionSKU)
			' No row means nothing to send at this level. Returning "Ok." lets the caller
			' continue.
			If newSku.Rows.Count = 0 Then
				newSku.Dispose()
				Return "Ok."
			End If
			' A list query over no rows yields NULL, and cNull turns DBNull into "". The "NULL"
			' text is checked as well. Either way this level ends with "Ok.".
			If cNull(newSku.Rows(0).Item(0)) = "" Or cNull(newSku.Rows(0).Item(0)) = "NULL" Then
				newSku.Dispose()
				Return "Ok."
			End If

			' Wraps the comma-joined list in parentheses so it can follow IN. For example, 'A1',
			' 'B''2' becomes ('A1', 'B''2'). From here on, the parameter holds a literal list
			' rather than a query.
			cCondicionSKU = "(" & cNull(newSku.Rows(0).Item(0)) & ")"
			Console.WriteLine(cCondicionSKU)
			'----------------------------------------------------------------------------------

			'----------------------------------------------'
			'---products-----------------------------------'
			'----------------------------------------------'

			cQuery = "UPDATE " & sBase & "prods SET "
			cQuery += "descrip = p.descrip, "
			cQuery += "linea = p.linea, "
			cQuery += "marca = p.marca, "
			cQuery += "ubicacion = p.ubicacion, "
			cQuery += "fabricante = p.fabricante, "
			cQuery += "impuesto = p.impuesto, "
			cQuery += "c2 = p.c2, "
			cQuery += "c3 = p.c3, "
			cQuery += "c4 = p.c4, "
			cQuery += "c5 = p.c5, "
			cQuery += "c6 = p.c6, "
			cQuery += "c7 = p.c7, "
			cQuery += "c8 = p.c8, "
			cQuery += "c9 = p.c9, "
			cQuery += "c10 = p.c10, "
			cQuery += "precio1 = p.precio1, "
			cQuery += "precio2 = p.precio2, "
			cQuery += "precio3 = p.precio3, "
			cQuery += "precio4 = p.precio4, "
			cQuery += "precio5 = p.precio5, "
			cQuery += "precio6 = p.precio6, "
			cQuery += "precio7 = p.precio7, "
			cQuery += "precio8 = p.precio8, "
			cQuery += "precio9 = p.precio9, "
			cQuery += "precio10 = p.precio10, "
			cQuery += "familia = p.familia, "
			cQuery += "subfamilia = p.subfamilia, "
			cQuery += "subfam1 = p.subfam1, "
			cQuery += "subfam2 = p.subfam2, "
			cQuery += "costo = p.costo, "
			cQuery += "costo_u = p.costo_u, "
			cQuery += "paraventa = p.paraventa, "
			cQuery += "invent = p.invent, "
			cQuery += "ensambladoenlinea = p.ensambladoenlinea, "
			cQuery += "kit = p.kit, "
			cQuery += "sinvolumen = p.sinvolumen, "
			cQuery += "granel = p.granel, "
			cQuery += "claveprodserv = p.claveprodserv, "
			cQuery += "claveunidad = p.claveunidad, "
			cQuery += "unidad = p.unidad, "
			cQuery += "usuario = p.usuario, "
			cQuery += "usufecha = p.usufecha, "
			cQuery += "usuhora = p.usuhora, "
			cQuery += "TopVenta = p.TopVenta, "
			cQuery += "esblister = p.esblister, "
			cQuery += "blistercant = p.blistercant, "
			cQuery += "comvendedora = p.comvendedora, "
			cQuery += "Misc01 = p.Misc01, "
			cQuery += "Misc02 = p.Misc02, "
			cQuery += "Misc03 = p.Misc03, "
			cQuery += "claveSAT = p.claveSAT, "
			cQuery += "claveUnidadSAT = p.claveUnidadSAT, "
			cQuery += "bloqueado = p.bloqueado, "
			cQuery += "OBSERV = p.OBSERV, "
			cQuery += "IMAGEN = p.IMAGEN, "
			cQuery += "URL = p.URL, "
			cQuery += "MODIFICAPRECIO = p.MODIFICAPRECIO, "
			cQuery += "CLAVEPROVEEDOR = p.CLAVEPROVEEDOR "
			cQuery += "FROM prods p "
			cQuery += "WHERE p.articulo IN  " & cCondicionSKU
			' The unaliased prods names the remote target table, so each remote row is matched to
			' the local row with the same articulo. Rows not yet on the terminal are left to the
			' insert below.
			cQuery += " AND prods.articulo = p.articulo"
			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: prods Update " & Mensaje
			End If

			cQuery = "INSERT INTO " & sBase & "prods( "
			cQuery += "articulo, "
			cQuery += "descrip, "
			cQuery += "linea, "
			cQuery += "marca, "
			cQuery += "ubicacion, "
			cQuery += "fabricante, "
			cQuery += "impuesto, "
			cQuery += "c2, "
			cQuery += "c3, "
			cQuery += "c4, "
			cQuery += "c5, "
			cQuery += "c6, "
			cQuery += "c7, "
			cQuery += "c8, "
			cQuery += "c9, "
			cQuery += "c10, "
			cQuery += "precio1, "
			cQuery += "precio2, "
			cQuery += "precio3, "
			cQuery += "precio4, "
			cQuery += "precio5, "
			cQuery += "precio6, "
			cQuery += "precio7, "
			cQuery += "precio8, "
			cQuery += "precio9, "
			cQuery += "precio10, "
			cQuery += "familia, "
			cQuery += "subfamilia, "
			cQuery += "subfam1, "
			cQuery += "subfam2, "
			cQuery += "costo, "
			cQuery += "costo_u, "
			cQuery += "paraventa, "
			cQuery += "invent, "
			cQuery += "ensambladoenlinea, "
			cQuery += "kit, "
			cQuery += "sinvolumen, "
			cQuery += "granel, "
			cQuery += "claveprodserv, "
			cQuery += "claveunidad, "
			cQuery += "unidad, "
			cQuery += "usuario, "
			cQuery += "usufecha, "
			cQuery += "usuhora, "
			cQuery += "TopVenta, "
			cQuery += "esblister, "
			cQuery += "blistercant, "
			cQuery += "comvendedora, "
			cQuery += "Misc01, "
			cQuery += "Misc02, "
			cQuery += "Misc03, "
			cQuery += "claveSAT, "
			cQuery += "claveUnidadSAT, "
			cQuery += "OBSERV, "
			cQuery += "IMAGEN, "
			cQuery += "URL, "
			cQuery += "MODIFICAPRECIO, "
			cQuery += "CLAVEPROVEEDOR, "
			cQuery += "bloqueado) "


			cQuery += "SELECT "
			cQuery += "p.articulo, "
			cQuery += "p.descrip, "
			cQuery += "p.linea, "
			cQuery += "p.marca, "
			cQuery += "p.ubicacion, "
			cQuery += "p.fabricante, "
			cQuery += "p.impuesto, "
			cQuery += "p.c2, "
			cQuery += "p.c3, "
			cQuery += "p.c4, "
			cQuery += "p.c5, "
			cQuery += "p.c6, "
			cQuery += "p.c7, "
			cQuery += "p.c8, "
			cQuery += "p.c9, "
			cQuery += "p.c10, "
			cQuery += "p.precio1, "
			cQuery += "p.precio2, "
			cQuery += "p.precio3, "
			cQuery += "p.precio4, "
			cQuery += "p.precio5, "
			cQuery += "p.precio6, "
			cQuery += "p.precio7, "
			cQuery += "p.precio8, "
			cQuery += "p.precio9, "
			cQuery += "p.precio10, "
			cQuery += "p.familia, "
			cQuery += "p.subfamilia, "
			cQuery += "p.subfam1, "
			cQuery += "p.subfam2, "
			cQuery += "p.costo, "
			cQuery += "p.costo_u, "
			cQuery += "p.paraventa, "
			cQuery += "p.invent, "
			cQuery += "p.ensambladoenlinea, "
			cQuery += "p.kit, "
			cQuery += "p.sinvolumen, "
			cQuery += "p.granel, "
			cQuery += "p.claveprodserv, "
			cQuery += "p.claveunidad, "
			cQuery += "p.unidad, "
			cQuery += "p.usuario, "
			cQuery += "p.usufecha, "
			cQuery += "p.usuhora, "
			cQuery += "p.TopVenta, "
			cQuery += "p.esblister, "
			cQuery += "p.blistercant, "
			cQuery += "p.comvendedora, "
			cQuery += "p.Misc01, "
			cQuery += "p.Misc02, "
			cQuery += "p.Misc03, "
			cQuery += "p.claveSAT, "
			cQuery += "p.claveUnidadSAT, "
			cQuery += "p.OBSERV, "
			cQuery += "p.IMAGEN, "
			cQuery += "p.URL, "
			cQuery += "p.MODIFICAPRECIO, "
			cQuery += "p.CLAVEPROVEEDOR, "
			cQuery += "p.bloqueado "
			cQuery += "FROM prods p "
			cQuery += "WHERE p.articulo IN  " & cCondicionSKU
			' Only articles still missing on the terminal are inserted. The list came from a GROUP
			' BY, so it has no duplicates and no grouping is needed here.
			cQuery += " AND NOT  EXISTS (SELECT 1 FROM " & sBase & "prods p1 WHERE p1.ARTICULO = p.ARTICULO)"
			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)
			If Mensaje <> "Ok." Then
				Return "Error: prods Insert " & Mensaje
			End If

			' Same delete-then-insert replacement of clavesadd as in SalvaProds, applied to the
			' literal list.
			sql.SQLExec("DELETE FROM " & sBase & "clavesadd WHERE articulo IN " & cCondicionSKU)

			cQuery = "INSERT INTO " & sBase & "clavesadd( "
			cQuery += "clave, "
			cQuery += "dato1, "
			cQuery += "dato2, "
			cQuery += "articulo, "
			cQuery += "cantidad, "
			cQuery += "unidad, "
			cQuery += "imagen, "
			cQuery += "precio, "
			cQuery += "usuario, "
			cQuery += "usufecha, "
			cQuery += "usuhora) "


			cQuery += "SELECT "
			cQuery += "l.clave, "
			cQuery += "l.dato1, "
			cQuery += "l.dato2, "
			cQuery += "l.articulo, "
			cQuery += "l.cantidad, "
			cQuery += "l.unidad, "
			cQuery += "l.imagen, "
			cQuery += "l.precio, "
			cQuery += "l.usuario, "
			cQuery += "l.usufecha, "
			cQuery += "l.usuhora "

			cQuery += "FROM clavesadd l "
			cQuery += "WHERE l.articulo IN  " & cCondicionSKU

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: clavesadd Insert " & Mensaje
			End If


			sql.SQLExec("DELETE FROM " & sBase & "componen WHERE articulo IN " & cCondicionSKU)

			' As in SalvaProds, this copy of componen carries Coment.
			cQuery = "INSERT INTO " & sBase & "componen( "
			cQuery += "articulo, "
			cQuery += "Coment, "
			cQuery += "minimo ) "

			cQuery += "SELECT "
			cQuery += "l.articulo, "
			cQuery += "l.Coment, "
			cQuery += "l.minimo "

			cQuery += "FROM componen l "
			cQuery += "WHERE l.articulo IN  " & cCondicionSKU

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: componen Insert " & Mensaje
			End If


			' Replaces comppart for the listed articles. As in SalvaProds, this has to come before
			' the next component list and the option ids are built from it.
			sql.SQLExec("DELETE FROM " & sBase & "comppart WHERE articulo IN " & cCondicionSKU)
			cQuery = "INSERT INTO " & sBase & "comppart( "
			cQuery += "articulo, "
			cQuery += "componente, "
			cQuery += "observ, "
			cQuery += "cantidad, "
			cQuery += "almacen, "
			cQuery += "idpartida, "
			cQuery += "tiempo ) "

			cQuery += "SELECT "
			cQuery += "l.articulo, "
			cQuery += "l.componente, "
			cQuery += "l.observ, "
			cQuery += "l.cantidad, "
			cQuery += "l.almacen, "
			cQuery += "l.idpartida, "
			cQuery += "l.tiempo "

			cQuery += "FROM comppart l "
			cQuery += "WHERE l.articulo IN  " & cCondicionSKU

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: comppart Insert " & Mensaje
			End If

			Dim cQuerySKUS As String = ""

			cQuerySKUS = ""
			' Components of the articles at this level. They become the list for the next, deeper
			' call.
			cQuerySKUS += "SELECT STUFF((SELECT ', ''' + REPLACE(CAST(componente AS VARCHAR(255)), '''', '''''') + '''' "
			cQuerySKUS += "FROM comppart WHERE articulo IN " & cCondicionSKU & " "
			cQuerySKUS += "GROUP BY componente "
			cQuerySKUS += "FOR XML PATH('')), 1, 2, '') AS articulos_concatenados; "
			' A recursive call. Its message is checked like any other step, so an error at any
			' depth goes back up and stops the whole pass.
			Mensaje = SalvaProds2(sBase, terminal, nVersion, cQuerySKUS)
			If Mensaje <> "Ok." Then
				Return "Error: componentes " & Mensaje
			End If

			' Option ids of this level's comppart rows. They select the compopt rows to replace
			' and the option articles to send next.
			Dim cCondicionOPT As String = "(SELECT idpartida FROM comppart WHERE articulo IN " & cCondicionSKU & ")"
			sql.SQLExec("DELETE FROM " & sBase & "compopt WHERE id IN " & cCondicionOPT)

			cQuery = "INSERT INTO " & sBase & "compopt( "
			cQuery += "id, "
			cQuery += "articulo, "
			cQuery += "idOpcion ) "

			cQuery += "SELECT "
			cQuery += "l.id, "
			cQuery += "l.articulo, "
			cQuery += "l.idOpcion "
			cQuery += "FROM compopt l "
			cQuery += "WHERE l.id IN  " & cCondicionOPT

			Console.WriteLine(cQuery)
			Mensaje = sql.SQLExec(cQuery)

			If Mensaje <> "Ok." Then
				Return "Error: compopt Insert " & Mensaje
			End If

			Dim cQueryOpt As String = ""
			cQueryOpt = ""
			cQueryOpt += "SELECT STUFF((SELECT ', ''' + REPLACE(CAST(articulo AS VARCHAR(255)), '''', '''''') + '''' "
			cQueryOpt += "FROM compopt WHERE id IN " & cCondicionOPT & " "
			cQueryOpt += "GROUP BY articulo "
			cQueryOpt += "FOR XML PATH('')), 1, 2, '') AS articulos_concatenados; "

			' Sends this level's option articles through the same recursion.
			Mensaje = SalvaProds2(sBase, terminal, nVersion, cQueryOpt)
			If Mensaje <> "Ok." Then
				Return "Error: opciones " & Mensaje
			End If
			Return "Ok."

		Catch ex As Exception
			logFile("Error: prods2: " & ex.ToString)
		End Try


	End Function

	''' <summary>
	''' Turns any value into trimmed text. DBNull gives "". Nothing makes ToString throw, and that
	''' is caught and turned into "" as well. Callers compare the result with "", so a missing value
	''' and a blank value behave the same.
	''' </summary>
	Function cNull(dato As Object) As String
		Try
			Return dato.ToString.Trim
		Catch ex As Exception
			Return ""
		End Try
	End Function

	''' <summary>
	''' Escapes text for a single-quoted SQL literal by doubling each quote, so O'Neil becomes
	''' O''Neil. Nothing becomes "". Callers still add the surrounding quotes themselves.
	''' </summary>
	Private Function SqlTexto(dato As String) As String
		If dato Is Nothing Then Return ""
		Return dato.Replace("'", "''")
	End Function

	''' <summary>
	''' Escapes a name for use inside square brackets by doubling "]". For example, a]b becomes
	''' a]]b. Nothing becomes "".
	''' </summary>
	Private Function SqlIdentificador(dato As String) As String
		If dato Is Nothing Then Return ""
		Return dato.Replace("]", "]]")
	End Function

	''' <summary>
	''' Returns the next number from the consec counter row whose dato matches the argument. The
	''' read and the update are separate statements.
	''' </summary>
	Public Function TraeSiguiente(sDato As String) As Integer
		Dim nCons As Integer = 0
		Dim dDatos As DataTable
		Try
			dDatos = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" & SqlTexto(sDato) & "'")
			If dDatos.Rows.Count > 0 Then
				' If the stored consec is 41, the returned value is 42 and 42 is also written
				' back, so the next call returns 43.
				nCons = dDatos.Rows(0).Item("consec") + 1
				sql.SQLExec("UPDATE consec SET consec = " & nCons & " WHERE dato = '" & SqlTexto(sDato) & "'")
				Return nCons
			End If
			' The first call for a given dato creates its counter at 1 and returns 1.
			sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & SqlTexto(sDato) & "')")
			Return 1
		Catch ex As Exception
			' Any failure returns 0. EnviaProductos reads 0 as "no version" and marks the terminal
			' with an error.
			Return 0
		End Try
	End Function

	''' <summary>
	''' Appends a timestamped line to a daily text file under C:\Temp and echoes the same text to
	''' the console. Each call also deletes the file named for ten days before today. Only that
	''' single day's file is removed, on each call.
	''' </summary>
	Sub logFile(sData As String)
		sData += vbNewLine
		Dim cUnidad As String = "C:"

		' The file name takes its date from Now minus ten days, formatted yyyyMMdd.
		Dim cFileName As String = String.Format("{0}\Temp\zalbezo_ConcentradorProds{1:yyyyMMdd}.txt", cUnidad, Now.AddDays(-10))


		If IO.File.Exists(cFileName) Then
			IO.File.Delete(cFileName)
		End If
		' Today's file is reused all day. AppendAllText creates it on the first write.
		cFileName = String.Format("{0}\Temp\zalbezo_ConcentradorProds{1:yyyyMMdd}.txt", cUnidad, Now)
		Try
			' Write errors are ignored, so a missing C:\Temp or a locked file never stops the
			' sync. The line still goes to the console below.
			IO.File.AppendAllText(cFileName, Now.ToString() & " --- " & sData)

		Catch ex As Exception

		End Try
		Console.Write(Now.ToString() & " --- " & sData)
	End Sub


End Class
