' Uploads locally stored collection records, cobranza headers and their cobdet movements, from a
' SQL Server database to cloud tables reached through an SQLCloud session, then marks each
' uploaded record locally. Main reads the configuration, opens the cloud session and checks the
' device. It then calls ActualizaBasesDeDatos to add tracking columns locally and create the cloud
' tables, and only after that runs the two upload methods. Cloud rows are matched on RFC plus
' guid, with puid added for movements, so sending a record again updates it instead of duplicating
' it. The local statusazure column, set to 'Ok.' after a successful upload, decides what is still
' pending.
Imports System.IO
Imports SQLCloudV24
Imports System.Data.SqlClient
Imports System.Globalization


Public Class MainClass
'	Variables que son obtenidas por la consola cuando inicia la ejecución
	Public ConnectionString As String
	''' <summary>
	''' Connection string for the database that holds formatosdelta; EjecutaNetScript uses it for
	''' the lookup and also hands it to RunAssembly.
	''' </summary>
	Public scriptsConnectionString As String
	''' <summary>
	''' Cloud session shared by every method. StartSQLCloud in Main must succeed before any other
	''' call on it, and statements are built one at a time on it with CreateInsert/CreateUpdate,
	''' AddField and Exec.
	''' </summary>
	Public sqlite = New SQLCloudV24.SQLCloud
	'Parámetros que se mandan al método Main
	Public MyParameters As String = ""
	Public POS As Object
	''' <summary>
	''' Folder for the daily log files; also replaces the {app} placeholder in script references.
	''' </summary>
	Public AppPath As String = ""
	Public gf As New SQLCloudV24.GlobalFunctions
	''' <summary>
	''' Result reported to the caller: "Ok.", an error text, or still "" when Main leaves early.
	''' </summary>
	Public ReturnValue As String = ""

	Public idDispositivo As String = ""

	Public Sub Main()

		Try

			'Trae los datos de configuración y el ID del dispositivo que tiene asignado
			Dim Dt As Object
			' Only the first row of cfd_datos is used, for device id, cloud credentials and RFC.
			Dt = gf.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

			'Si no se encontró algún dispositivo entonces sale
			If Dt.Rows.Count = 0 Then
				' Without configuration nothing runs, and ReturnValue stays "".
				Exit Sub
			End If

			idDispositivo = Dt.Rows(0)("iddispositivo").ToString

			' The user name is trimmed and the password is not, so stray spaces in the stored
			' password are sent as they are.
			sqlite.StartSQLCloud(Dt.Rows(0)("usuarioAzure").ToString.Trim(), Dt.Rows(0)("passwordazure").ToString)
			' A non-empty errorMensaje is the only failure signal checked after the session
			' starts.
			If Not String.IsNullOrEmpty(sqlite.errorMensaje) Then
				logErrorFile("Error en ENVIACOBRANZA: " & sqlite.errorMensaje)
				Exit Sub
			End If

			Dim vResp As Object

			vResp = sqlite.obtenerDispostivo(Dt.Rows(0)("rfcAzure").ToString, Dt.Rows(0)("iddispositivo").ToString)

			' The response is plain text, and "Error:" anywhere in it stops the run after logging
			' it.
			If vResp.IndexOf("Error:") >= 0 Then
				logErrorFile(vResp)
				Exit Sub
			End If

			'Actualiza las bases de datos de la nube de acuerdo al código actual de cobranza
			If ActualizaBasesDeDatos() Then

				'Actualiza todos los registros de la tabla cobranza que aun no han sido enviados a la nube
				EnviaCobranzaALaNube(cNull(Dt.Rows(0)("rfcAzure").ToString), idDispositivo)

				' Runs after the header pass to catch new movements whose header is already marked
				' 'Ok.', which the first pass no longer selects. The header pass result is
				' ignored, so this runs even if that pass failed.
				EnviaMovimientosNuevosDeCobdetALaNube(cNull(Dt.Rows(0)("rfcAzure").ToString), idDispositivo)

				' Set whenever the schema step succeeds; the Boolean results of both upload
				' methods are not checked.
				ReturnValue = "Ok."
			Else
				ReturnValue = "Error, no se pudo actualizar la base de datos"
			End If

		Catch ex As Exception
			' Any exception is logged, printed and returned in full as ReturnValue.
			logErrorFile("Error en ENVIACOBRANZA: " & ex.ToString)
			Console.WriteLine(ex.ToString)
			ReturnValue = ex.ToString()
		End Try

	End Sub

	''' <summary>
	''' Upserts cobranza headers and all their cobdet movements into the cloud, marking each local
	''' row 'Ok.' after it is stored. With no guid it takes the next pending batch; with a guid it
	''' resends that one header, whatever its status.
	''' </summary>
	Public Function EnviaCobranzaALaNube(ByVal sRFC As String, ByVal sDispositivo As String,
	  Optional ByVal sGuidEspecifico As String = "") As Boolean

		Dim tbCobranza As System.Data.DataTable
		Dim tbCobdet As System.Data.DataTable
		Dim tbRecordExiste As System.Data.DataTable
		Dim s As String
		Dim sGuid As String
		Dim x As Integer, y As Integer

		Try
			s = ""
			sGuid = ""

			'Obtiene los nuevos del 1 al 100 que hayan sido ingresados desde que se inicio Delta
			If sGuidEspecifico = "" Then
				' At most 100 headers per run; marked rows drop out of the filter, so later runs
				' take the following ones.
				tbCobranza = gf.SQLTable("SELECT TOP 100 * FROM cobranza WHERE statusazure IS NULL AND GUID IS NOT NULL", ConnectionString)
			Else
				'Se ejecuta sólo cuando se quiere mandar un código específico
				tbCobranza = gf.SQLTable("SELECT * FROM cobranza WHERE guid = '" & Replace(sGuidEspecifico, "'", "''") & "'", ConnectionString)
			End If

			For x = 0 To tbCobranza.Rows.Count - 1
				'Obtiene el guid de la tabla cobranza que es donde se tiene almacenado
				sGuid = cNull(tbCobranza.Rows(x)("guid").ToString.ToUpper())

				' The guid was uppercased above, so the cloud key is compared in one case whatever
				' case the local data uses.
				tbRecordExiste = sqlite.SQLSelectAsDataTable("SELECT guid FROM cobranzaacumulada WHERE rfc = '" & Replace(sRFC, "'", "''") & "' AND guid = '" & Replace(sGuid, "'", "''") & "'")
				sqlite.Reset()
				If tbRecordExiste.Rows.Count = 0 Then
					'Si no lo encuentra, lo agrega
					sqlite.CreateInsert("cobranzaacumulada")
					sqlite.AddField("rfc", sRFC)
					sqlite.AddField("guid", sGuid)
					sqlite.AddField("dispositivo", sDispositivo)
				Else
					'Si ya existe lo actualiza
					sqlite.CreateUpdate("cobranzaacumulada", "rfc = '" & Replace(sRFC, "'", "''") & "' AND guid = '" & Replace(sGuid, "'", "''") & "'")
				End If
				tbRecordExiste = Nothing
				' Val2 turns empty or unparsable text into 0 instead of failing.
				sqlite.AddField("cobranza", Val2(cNull(tbCobranza.Rows(x)("cobranza").ToString)))
				sqlite.AddField("cliente", cNull(tbCobranza.Rows(x)("cliente").ToString))
				' Dates go to the cloud as integers in yyyyMMdd form, which still sort and compare
				' in date order.
				sqlite.AddField("fecha", Convert.ToInt32(Convert.ToDateTime(cNull(tbCobranza.Rows(x)("fecha").ToString)).ToString("yyyyMMdd")))
				sqlite.AddField("seriedocumento", cNull(tbCobranza.Rows(x)("seriedocumento").ToString))
				sqlite.AddField("tipo_doc", cNull(tbCobranza.Rows(x)("tipo_doc").ToString))
				sqlite.AddField("no_referen", Val2(cNull(tbCobranza.Rows(x)("no_referen").ToString)))
				' An empty due date falls back to the document date.
				If cNull(tbCobranza.Rows(x)("fecha_venc").ToString) <> "" Then
					sqlite.AddField("fecha_venc", Convert.ToInt32(Convert.ToDateTime(cNull(tbCobranza.Rows(x)("fecha_venc").ToString)).ToString("yyyyMMdd")))
				Else
					sqlite.AddField("fecha_venc", Convert.ToInt32(Convert.ToDateTime(cNull(tbCobranza.Rows(x)("fecha").ToString)).ToString("yyyyMMdd")))
				End If
				sqlite.AddField("importe", Val2(cNull(tbCobranza.Rows(x)("importe").ToString)))
				sqlite.AddField("moneda", cNull(tbCobranza.Rows(x)("moneda").ToString))
				sqlite.AddField("saldo", Val2(cNull(tbCobranza.Rows(x)("saldo").ToString)))
				sqlite.AddField("tip_cam", Val2(cNull(tbCobranza.Rows(x)("tip_cam").ToString)))
				sqlite.AddField("venta", Val2(cNull(tbCobranza.Rows(x)("venta").ToString)))
				sqlite.AddField("cobrador", cNull(tbCobranza.Rows(x)("cobrador").ToString))
				sqlite.AddField("estado", cNull(tbCobranza.Rows(x)("estado").ToString))
				sqlite.AddField("observ", cNull(tbCobranza.Rows(x)("observ").ToString))
				sqlite.AddField("contab", Val2(cNull(tbCobranza.Rows(x)("contab").ToString)))
				sqlite.AddField("usuario", cNull(tbCobranza.Rows(x)("usuario").ToString))
				' usufecha is not passed through cNull, and a value that cannot be read as a date
				' throws and ends the whole call through the Catch.
				sqlite.AddField("usufecha", Convert.ToInt32(Convert.ToDateTime(tbCobranza.Rows(x)("usufecha").ToString).ToString("yyyyMMdd")))
				sqlite.AddField("usuhora", cNull(tbCobranza.Rows(x)("usuhora").ToString))
				sqlite.AddField("leyenda", cNull(tbCobranza.Rows(x)("leyenda").ToString))
				' Exec returns "Ok." on success and an error text otherwise.
				s = sqlite.Exec()

				' Stops the whole batch. Rows already processed stay marked, so this header and
				' the later ones remain pending for the next run.
				If s <> "Ok." Then
					tbCobranza = Nothing
					logErrorFile("Error al salvar el registro de la tabla cobranzaAcumulada: " & s)
					Return False
				End If

				'Mete los movimientos del cobdet con sus respectivos guid
				tbCobdet = gf.SQLTable("SELECT * FROM cobdet WHERE cobranza = " & tbCobranza.Rows(x)("cobranza").ToString, ConnectionString)

				' Every movement of the header is sent, not only pending ones, so a resend
				' refreshes all of them.
				For y = 0 To tbCobdet.Rows.Count - 1
					' Movements are keyed by RFC, header guid and their own uppercased puid,
					' matching the unique index created in ActualizaBasesDeDatos.
					tbRecordExiste = sqlite.SQLSelectAsDataTable("SELECT puid FROM cobdetAcumulada WHERE rfc = '" & Replace(sRFC, "'", "''") & "' AND guid = '" & Replace(sGuid, "'", "''") & "' AND puid = '" & Replace(cNull(tbCobdet.Rows(y)("puid").ToString.ToUpper()), "'", "''") & "'")
					sqlite.Reset()
					If tbRecordExiste.Rows.Count = 0 Then
						'Si no lo encuentra, lo agrega
						sqlite.CreateInsert("cobdetAcumulada")
						sqlite.AddField("rfc", sRFC)
						sqlite.AddField("guid", sGuid)
						sqlite.AddField("puid", cNull(tbCobdet.Rows(y)("puid").ToString.ToUpper()))
					Else
						'Si ya existe lo actualiza
						sqlite.CreateUpdate("cobdetAcumulada", "rfc = '" & Replace(sRFC, "'", "''") & "' AND guid = '" & Replace(sGuid, "'", "''") & "' AND puid = '" & Replace(cNull(tbCobdet.Rows(y)("puid").ToString.ToUpper()), "'", "''") & "'")
					End If

					tbRecordExiste = Nothing
					sqlite.AddField("cliente", cNull(tbCobdet.Rows(y)("cliente").ToString))
					sqlite.AddField("fecha", Convert.ToInt32(Convert.ToDateTime(tbCobdet.Rows(y)("fecha").ToString).ToString("yyyyMMdd")))
					sqlite.AddField("seriedocumento", cNull(tbCobdet.Rows(y)("seriedocumento").ToString))
					sqlite.AddField("tipo_doc", cNull(tbCobdet.Rows(y)("tipo_doc").ToString))
					sqlite.AddField("no_referen", cNull(tbCobdet.Rows(y)("no_referen").ToString))
					sqlite.AddField("cargo_ab", cNull(tbCobdet.Rows(y)("cargo_ab").ToString))
					sqlite.AddField("importe", Val2(cNull(tbCobdet.Rows(y)("importe").ToString)))
					sqlite.AddField("moneda", cNull(tbCobdet.Rows(y)("moneda").ToString))
					sqlite.AddField("tip_cam", Val2(cNull(tbCobdet.Rows(y)("tip_cam").ToString)))
					sqlite.AddField("venta", Val2(cNull(tbCobdet.Rows(y)("venta").ToString)))
					sqlite.AddField("cobrador", cNull(tbCobdet.Rows(y)("cobrador").ToString))
					sqlite.AddField("observ", cNull(tbCobdet.Rows(y)("observ").ToString))
					sqlite.AddField("contab", Val2(cNull(tbCobdet.Rows(y)("contab").ToString)))
					sqlite.AddField("abono", Val2(cNull(tbCobdet.Rows(y)("abono").ToString)))
					sqlite.AddField("usuario", cNull(tbCobdet.Rows(y)("usuario").ToString))

					' A missing capture date falls back to the movement date.
					If cNull(tbCobdet.Rows(y)("usufecha").ToString) = "" Then
						sqlite.AddField("usufecha", Convert.ToInt32(Convert.ToDateTime(tbCobdet.Rows(y)("fecha").ToString).ToString("yyyyMMdd")))
					Else
						sqlite.AddField("usufecha", Convert.ToInt32(Convert.ToDateTime(tbCobdet.Rows(y)("usufecha").ToString).ToString("yyyyMMdd")))
					End If

					sqlite.AddField("usuhora", cNull(tbCobdet.Rows(y)("usuhora").ToString))
					sqlite.AddField("concepto", cNull(tbCobdet.Rows(y)("concepto").ToString))

					s = sqlite.Exec()

					' The header is not marked here. The next run resends it with all its
					' movements, and the upsert keeps that from creating duplicates.
					If s <> "Ok." Then
						tbCobdet = Nothing
						tbCobranza = Nothing
						logErrorFile("Error al salvar el registro de la tabla cobdetAcumulada: " & s)
						Return False
					End If

					'Si todo salió bien, pone un ok en el status de la tabla cobdet
					ExecSQL("UPDATE cobdet SET statusazure = 'Ok.' WHERE puid = '" & Replace(cNull(tbCobdet.Rows(y)("puid").ToString.ToUpper()), "'", "''") & "'", ConnectionString)
				Next

				'Si todo salió bien, pone un ok en el status de la tabla cobranza
				ExecSQL("UPDATE cobranza SET statusazure = 'Ok.' WHERE guid = '" & Replace(sGuid, "'", "''") & "'", ConnectionString)

				tbCobdet = Nothing
			Next

			tbCobranza = Nothing


			' Reached only when every selected header and movement was stored, including when none
			' were pending.
			Return True
		Catch ex As Exception
			' Exceptions such as an unreadable date end up here and abort the rest of the batch.
			logErrorFile("Error en función ENVIACOBRANZA: " & ex.Message)
			Return False
		End Try

	End Function

	''' <summary>
	''' Finds movements not yet sent and resends each one's whole header through
	''' EnviaCobranzaALaNube.
	''' </summary>
	Public Function EnviaMovimientosNuevosDeCobdetALaNube(ByVal sRFC As String, ByVal sDispositivo As String) As Boolean

		Dim tbCobdet As System.Data.DataTable
		Dim x As Integer

		Try

			' The query returns one row per pending movement, not per header: a header with three
			' pending movements comes back three times and is resent three times.
			tbCobdet = gf.SQLTable("SELECT cobranza.guid FROM cobdet, cobranza WHERE cobdet.cobranza = cobranza.cobranza And cobdet.statusazure Is NULL", ConnectionString)

			For x = 0 To tbCobdet.Rows.Count - 1
				' The result of each resend is ignored, so this returns True unless the query
				' itself throws.
				EnviaCobranzaALaNube(sRFC, sDispositivo, cNull(tbCobdet.Rows(x)("guid").ToString.ToUpper()))
			Next

			tbCobdet = Nothing

			Return True

		Catch ex As Exception
			logErrorFile("Error en función ENVIACOBRANZA: " & ex.Message)
			Return False
		End Try

	End Function

	''' <summary>
	''' Prepares both sides before any upload. Locally it adds the guid, puid and status columns if
	''' missing. In the cloud it creates the two accumulation tables with unique indexes on their
	''' upsert keys. It returns False if a cloud table or index cannot be created.
	''' </summary>
	Public Function ActualizaBasesDeDatos()
		Dim tbNube As System.Data.DataTable

		Try
			' Each ALTER runs only when the column is missing, so repeated runs change nothing.
			' NOT NULL DEFAULT newid() gives every existing row its own guid. With logging off and
			' the result ignored, a failure here goes unnoticed.
			ExecSQL("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'cobranza' AND column_name = 'guid')" & _
					"ALTER TABLE cobranza ADD guid nvarchar(38) NOT NULL DEFAULT (newid())", ConnectionString, False)

			ExecSQL("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'cobranza' AND column_name = 'statusazure')" & _
					"ALTER TABLE cobranza ADD statusazure nvarchar(3)", ConnectionString, False)

			ExecSQL("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'cobranza' AND column_name = 'verificadoazure')" & _
					"ALTER TABLE cobranza ADD verificadoazure int", ConnectionString, False)

			ExecSQL("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'cobdet' AND column_name = 'puid')" & _
					"ALTER TABLE cobdet ADD puid nvarchar(38) NOT NULL DEFAULT (newid())", ConnectionString, False)

			ExecSQL("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'cobdet' AND column_name = 'statusazure')" & _
					"ALTER TABLE cobdet ADD statusazure nvarchar(3)", ConnectionString, False)

			ExecSQL("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'cobdet' AND column_name = 'verificadoazure')" & _
					"ALTER TABLE cobdet ADD verificadoazure int", ConnectionString, False)

			'cobranzaAcumulada
			tbNube = sqlite.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='cobranzaAcumulada'")
			' Only when the table is absent are it and its rfc+guid unique index created; the
			' index is what makes a second insert of the same key fail instead of duplicating.
			If tbNube.Rows.Count = 0 Then
				If sqlite.SQLExec("CREATE TABLE cobranzaAcumulada (rfc TEXT, guid TEXT, dispositivo TEXT, cobranza NUMERIC, cliente TEXT, fecha NUMERIC, seriedocumento TEXT, tipo_doc TEXT, no_referen NUMERIC, fecha_venc NUMERIC, importe NUMERIC, moneda TEXT, saldo NUMERIC, tip_cam NUMERIC, venta NUMERIC, cobrador TEXT, estado TEXT, observ TEXT, contab NUMERIC, usuario TEXT, usufecha NUMERIC, usuhora TEXT, leyenda TEXT)") <> "Ok." Then
					tbNube = Nothing
					Return False
				End If
				'Ok, creamos el indice
				If sqlite.SQLExec("CREATE UNIQUE INDEX [cobranzaacumulada_rfc_guid_unique] ON [cobranzaacumulada]([rfc]  ASC,[guid]  ASC)") <> "Ok." Then
					Return False
				End If
			End If

			tbNube = Nothing

			'cobdetAcumulada
			tbNube = sqlite.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='cobdetAcumulada'")
			' Same pattern for movements, with the unique index spanning rfc, guid and puid.
			If tbNube.Rows.Count = 0 Then
				If sqlite.SQLExec("CREATE TABLE cobdetAcumulada (rfc TEXT, guid TEXT, puid TEXT, cliente TEXT, fecha NUMERIC, seriedocumento TEXT, tipo_doc TEXT, no_referen TEXT, cargo_ab TEXT, importe NUMERIC, moneda TEXT, tip_cam NUMERIC, venta NUMERIC, cobrador TEXT, observ TEXT, contab NUMERIC, abono NUMERIC, usuario TEXT, usufecha NUMERIC, usuhora TEXT, concepto TEXT)") <> "Ok." Then
					tbNube = Nothing
					Return False
				End If
				'Ok, creamos el indice
				If sqlite.SQLExec("CREATE UNIQUE INDEX [cobdetacumulada_rfc_guid_puid_unique] ON [cobdetacumulada]([rfc]  ASC,[guid]  ASC,[puid]  ASC)") <> "Ok." Then
					Return False
				End If
			End If
			tbNube = Nothing

			Return True

		Catch ex As Exception
			logErrorFile("Error en función ActualizaBasesDeDatos: " & ex.Message)
			Return False
		End Try
	End Function

	''' <summary>
	''' Parses with the machine's current culture; any failure, including empty text, gives 0.
	''' </summary>
	Public Function Val2(ByVal s As Object) As Decimal
		Try
			Return Decimal.Parse(s)
		Catch
			Return 0
		End Try
	End Function

	''' <summary>
	''' Always uses en-US, so the decimal separator is a dot whatever the machine culture.
	''' </summary>
	Public Function FormatoDecimal(ByVal s As Decimal) As String
		Return String.Format(New System.Globalization.CultureInfo("en-US"), "{0}", s)
	End Function

	''' <summary>
	''' Opens a new connection for each statement. It returns "Ok." on success or the exception
	''' message, and logs the failure only when agregarAlLog is True.
	''' </summary>
	Public Function ExecSQL(ByVal SQL As String, ByVal ConnectionString As String, Optional ByVal agregarAlLog As Boolean = True) As String
		Dim Connection As System.Data.SqlClient.SqlConnection
		Dim Command As Object

		Try
			Connection = New System.Data.SqlClient.SqlConnection
			Connection.ConnectionString = ConnectionString
			Connection.Open()
			Command = Connection.CreateCommand
			Command.CommandText = SQL
			Command.ExecuteNonQuery()
			Command.Dispose()
			Connection.Close()
			Connection.Dispose()
			Return "Ok."
		Catch ex As Exception
			If agregarAlLog Then
				logErrorFile("Error en función ExecSQL: " & SQL & " ---- " & ex.Message)
			End If
			Return ex.Message
		End Try
	End Function

	Public Sub logErrorFile(ByVal sData As String)
		Dim f
		sData += vbCrLf
		' One file per day: AppPath plus "Log", the current date as yyyyMMdd and ".txt".
		f = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath, Now)
		Try
			' The file line gets a timestamp prefix, and failures writing it are swallowed so
			' logging never throws.
			File.AppendAllText(f, Now.ToString & " --- " & sData)
		Catch
		End Try
		Console.Write(sData)
	End Sub

	''' <summary>
	''' Reads a value from MyParameters laid out as ?name=value?name=value, comparing names without
	''' case. Tracing "?a=1?b=2" for b: "a" does not match, so the text is cut to "?b=2". "b" then
	''' matches, and the result is "2". A name that is not found returns "".
	''' </summary>
	Public Function ObtieneParametro(ByVal strParametro As String) As String

		Dim x As Integer
		Dim y As Integer
		Dim strMyPar As String
		Dim strMyPar2 As String
		Dim ok As Boolean

		strMyPar = MyParameters
		ok = True

		If MyParameters = "" Then
			Return ""
		End If

		Do While ok
			x = strMyPar.IndexOf("?")
			y = strMyPar.IndexOf("=")
			If x >= 0 And y >= 0 Then
				' The name runs from after the "?" up to the "="; the length y-1 assumes the text
				' starts with "?", which the cut in the Else branch keeps true.
				strMyPar2 = Mid(strMyPar, x + 2, y - 1)
				If UCase(strMyPar2) = UCase(strParametro) Then
					ok = False
					x = y + 2
					strMyPar = Mid(strMyPar, x)
					y = strMyPar.IndexOf("?")
					If y >= 0 Then
						' Cuts the value at the next "?" so only this parameter's value is
						' returned.
						strMyPar = Mid(strMyPar, 1, y)
					End If
				Else
					strMyPar = Mid(strMyPar, y + 2)
					x = strMyPar.IndexOf("?")
					y = strMyPar.IndexOf("=")
					If x >= 0 And y >= 0 Then
						strMyPar = Mid(strMyPar, x + 1)
					Else
						ok = False
						strMyPar = ""
					End If
				End If
			Else
				ok = False
				strMyPar = ""
			End If
		Loop
		Return strMyPar
	End Function

	''' <summary>
	''' Runs stored code named Procedimiento from formatosdelta through SQLCloudTools.RunAssembly.
	''' It returns the tool's return value, "" if the name is not found, or an "Error:" text if
	''' anything throws.
	''' </summary>
	Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
		Try
			Dim mySQLCloudTools As New SQLCloudV24.SQLCloudTools
			Dim tbFormatos As System.Data.DataTable

			tbFormatos = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

			If tbFormatos Is Nothing Or tbFormatos.Rows.Count = 0 Then
				Return ""
			End If
			'Si tiene una nueva asignación de referencias, entonces las utiliza, si no, agrega las referencias que vienen de la BD.
			If Referencias <> "" Then
				' References given by the caller come first, followed by the stored ones with
				' {app} replaced by AppPath.
				Referencias += ";" & Replace(tbFormatos.Rows(0)("referencias").ToString, "{app}", AppPath)
			Else
				Referencias = "" & Replace(tbFormatos.Rows(0)("referencias").ToString, "{app}", AppPath)
			End If

			' RunAssembly's own result is only printed; the caller receives getReturnValue.
			Console.WriteLine(mySQLCloudTools.RunAssembly(tbFormatos.Rows(0)("codigo").ToString, Procedimiento,
			CDate(tbFormatos.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters,
			Nothing, "", scriptsConnectionString))

			Return mySQLCloudTools.getReturnValue

		Catch ex As Exception
			Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
		End Try
	End Function

	''' <summary>
	''' Escapes the five XML special characters. "&amp;" must go first: otherwise the "&amp;lt;"
	''' made for "&lt;" would become "&amp;amp;lt;".
	''' </summary>
	Public Function xmlCodes(ByVal s As String) As String
		s = s.Replace("&", "&amp;")
		s = s.Replace("<", "&lt;")
		s = s.Replace(">", "&gt;")
		s = s.Replace("'", "&apos;")
		s = s.Replace("""", "&quot;")

		Return s

	End Function

	''' <summary>
	''' Turns &amp;lt; and &amp;gt; back into angle brackets and &amp;apos; into a double quote
	''' character. &amp;amp; and &amp;quot; are left as they are.
	''' </summary>
	Public Function QuitaCaracteres(ByVal strMensaje As String)

		Dim s As String

		s = strMensaje
		s = s.Replace("&apos;", """")
		s = s.Replace("&lt;", "<")
		s = s.Replace("&gt;", ">")

		Return s
	End Function

	''' <summary>
	''' Returns the next value of the counter stored in consec under sDato and saves that value
	''' back. A stored 41 gives 42, and an unknown key is created with 1 and returns 1. Any error
	''' returns 0.
	''' </summary>
	Public Function TraeSiguiente(ByVal sDato As String) As Integer
		Dim cn As SqlConnection
		Dim cmd As SqlCommand
		Dim dr As SqlDataReader
		Dim k As Integer

		k = 0

		Try
			cn = New SqlConnection(ConnectionString)
			cmd = New SqlCommand()
			cn.Open()
			cmd = cn.CreateCommand

			cmd.CommandText = "SELECT consec FROM consec WHERE dato = '" & Replace(sDato, "'", "''") & "'"
			dr = cmd.ExecuteReader
			If dr.Read Then
				k = dr.GetInt32(0) + 1
				dr.Close()
				cmd.CommandText = "UPDATE consec SET consec = " & k & " WHERE dato = '" & Replace(sDato, "'", "''") & "'"
				cmd.ExecuteNonQuery()
			Else
				dr.Close()
				cmd.CommandText = "INSERT INTO consec (consec, dato) VALUES (1, '" & Replace(sDato, "'", "''") & "')"
				cmd.ExecuteNonQuery()
				k = 1
			End If

			cn.Close()
			Return k

		Catch ex As Exception
			Return 0
		End Try

	End Function

	''' <summary>
	''' Turns Nothing into "" and trims anything else, so comparisons with "" cover both missing and
	''' blank values.
	''' </summary>
	Public Function cNull(ByVal cadena As String) As String
		If cadena Is Nothing Or cadena Is Nothing Then
			Return ""
		Else
			Return cadena.Trim
		End If
	End Function

End Class
