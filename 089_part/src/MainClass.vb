' Copies pending outbound documents (salidas) and their line items (salpart) from a SQL Server
' database into two accumulated tables in a remote SQLCloud store, keyed by RFC and document
' GUIDs. Main reads the configuration row, opens the remote connection and checks the device. It
' then makes sure the local columns and remote tables exist through ActualizaBasesDeDatos, and
' only after that calls EnviaSalidasALaNube. The sqlite object holds the insert or update
' statement being built, so each CreateInsert or CreateUpdate must be followed by its AddField
' calls and then Exec before the next one starts. The remaining helpers handle SQL quoting, daily
' log files, parameter parsing, stored script execution, XML escaping and named counters.
Imports System.Data.SqlClient
Imports SQLCloudV24.SQLCloudTools
Imports SQLCloudV24.GlobalFunctions
Imports System.IO.File
Imports System.xml
Imports System.Data.OleDb
Imports System.Xml.XPath

Public Class MainClass
    ''' <summary>
    ''' Connection string of the SQL Server database that holds cfd_datos, salidas, salpart and
    ''' consec; ExecSQL, gf.SQLTable and TraeSiguiente each open a fresh connection with it.
    ''' </summary>
    Public ConnectionString As String
    ''' <summary>
    ''' Separate connection string used only to look up scripts in formatosdelta and to hand to the
    ''' script runner.
    ''' </summary>
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Late-bound remote store client that keeps the pending insert or update between
    ''' CreateInsert/CreateUpdate, AddField and Exec, so those sequences must not be interleaved.
    ''' </summary>
    Public sqlite As Object = New SQLCloudV24.SQLCloud
    ''' <summary>
    ''' Query-style text such as ?a=1?b=2 that ObtieneParametro searches.
    ''' </summary>
    Public MyParameters As String = ""
    Public POS
    ''' <summary>
    ''' Folder for the daily log files and the value substituted for {app} in script references.
    ''' </summary>
    Public AppPath As String = ""
    Public gf As New SQLCloudV24.GlobalFunctions
    ''' <summary>
    ''' Text result of Main: Ok. once the upload step has run, otherwise an error message.
    ''' </summary>
    Public ReturnValue As String = ""
    Public idDispositivo As String = ""

    Public Sub Main()
        Try
            Dim dtCfdDatos As Object

            dtCfdDatos = gf.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

            ' Without a configuration row there are no remote credentials, so the run ends with
            ' ReturnValue still empty.
            If dtCfdDatos.Rows.Count = 0 Then
                Exit Sub
            End If

            idDispositivo = dtCfdDatos.Rows(0)("iddispositivo").ToString

            'Se hace conexión a SQLLite
            sqlite.StartSQLCloud(dtCfdDatos.Rows(0)("usuarioAzure").ToString.Trim, dtCfdDatos.Rows(0)("passwordazure").ToString)
            ' The client reports connection failures through errorMensaje instead of throwing, so
            ' this is checked before any remote call.
            If Not String.IsNullOrEmpty(sqlite.errorMensaje) Then
                logErrorFile("Error en ENVIASALIDAS: " & sqlite.errorMensaje)
                Exit Sub
            End If

            'Se obtiene el token
            Dim strJSON As Object = sqlite.obtenerDispostivo(dtCfdDatos.Rows(0)("rfcAzure").ToString, dtCfdDatos.Rows(0)("iddispositivo").ToString)

            ' The device lookup returns text, and a failure is recognised only by the Error:
            ' marker inside it.
            If strJSON.IndexOf("Error:") >= 0 Then
                logErrorFile(strJSON)
                Exit Sub
            End If

            ' Local columns and remote tables must exist before the upload reads guid or
            ' statusazure. ReturnValue becomes Ok. whatever EnviaSalidasALaNube returns, so upload
            ' failures show only in the log.
            If ActualizaBasesDeDatos() Then
                EnviaSalidasALaNube(cNull(dtCfdDatos.Rows(0)("rfcAzure").ToString), idDispositivo)
                ReturnValue = "Ok."
            Else
                ReturnValue = "Error, no se pudo actualizar la base de datos"
            End If

        Catch ex As Exception
            ' The exception text goes to the log, the console and ReturnValue.
            logErrorFile("Error en ENVIASALIDAS: " & ex.ToString)
            Console.WriteLine(ex.ToString)
            ReturnValue = ex.ToString
        End Try

    End Sub

    ''' <summary>
    ''' Uploads at most 100 pending documents per call and returns False at the first failed write.
    ''' A document stays pending while statusazure is NULL, and it is marked Ok. only after its
    ''' header and every line item were written. If a line fails, the document is selected again on
    ''' the next run, and the lookup-then-insert-or-update on rfc and guid (plus puid for lines)
    ''' overwrites the earlier copy instead of duplicating it.
    ''' </summary>
    Public Function EnviaSalidasALaNube(ByVal sRFC As String, ByVal sDispositivo As String) As Boolean
        Try
            Dim rs, rsc, rsp, rspc As DataTable
            Dim strLocalGuid As String = ""
            Dim strSalidasGuid As String = ""
            Dim res As String = ""

            rs = gf.SQLTable("SELECT TOP 100 * FROM salidas WHERE statusazure IS NULL AND GUID IS NOT NULL AND estado <> 'PE' AND traspasonube = 0", ConnectionString)

            For k As Integer = 0 To rs.Rows.Count - 1
                ' GUIDs are upper-cased so the remote key has a single spelling.
                strSalidasGuid = cNull(rs.Rows(k).Item("guid").ToString.ToUpper)

                rsc = sqlite.SQLSelectAsDataTable("SELECT guid FROM salidasacumuladas WHERE rfc = '" & EscapaTexto(sRFC) & "' AND guid = '" & EscapaTexto(strSalidasGuid) & "'")
                ' The builder is reset after the lookup query and before CreateInsert or
                ' CreateUpdate starts the next statement.
                sqlite.Reset()

                ' Key columns are written only on insert; an update finds the row through the same
                ' rfc and guid in its WHERE clause.
                If rsc.Rows.Count = 0 Then
                    sqlite.CreateInsert("salidasacumuladas")
                    sqlite.AddField("rfc", sRFC)
                    sqlite.AddField("guid", strSalidasGuid)
                    sqlite.AddField("dispositivo", sDispositivo)
                Else
                    sqlite.CreateUpdate("salidasacumuladas", "rfc = '" & EscapaTexto(sRFC) & "' AND guid = '" & EscapaTexto(strSalidasGuid) & "'")
                End If

                rsc = Nothing

                'Campos que se hacen Update o Insert dependiendo de la llave
                sqlite.AddField("salida", Val2(cNull(rs.Rows(k).Item("salida").ToString)))
                sqlite.AddField("ocupado", Val2(cNull(rs.Rows(k).Item("ocupado").ToString)))
                sqlite.AddField("tipo_doc", cNull(rs.Rows(k).Item("tipo_doc").ToString))
                ' Dates become integers of the form yyyyMMdd, that is year*10000 + month*100 +
                ' day. An empty or invalid date throws and ends the whole batch through the outer
                ' Catch.
                sqlite.AddField("f_emision", Convert.ToInt32(Convert.ToDateTime(rs.Rows(k).Item("f_emision").ToString).ToString("yyyyMMdd")))
                sqlite.AddField("importe", Val2(cNull(rs.Rows(k).Item("importe").ToString)))
                sqlite.AddField("costo", Val2(cNull(rs.Rows(k).Item("costo").ToString)))
                ' Unlike the Val2 columns, Convert.ToInt32 throws on an empty almacen, which also
                ' ends the batch.
                sqlite.AddField("almacen", Convert.ToInt32(cNull(rs.Rows(k).Item("almacen").ToString)))
                sqlite.AddField("estado", cNull(rs.Rows(k).Item("estado").ToString))
                sqlite.AddField("observ", cNull(rs.Rows(k).Item("observ").ToString))
                sqlite.AddField("datos", cNull(rs.Rows(k).Item("datos").ToString))
                sqlite.AddField("usuario", cNull(rs.Rows(k).Item("usuario").ToString))
                sqlite.AddField("usufecha", Convert.ToInt32(Convert.ToDateTime(rs.Rows(k).Item("usufecha").ToString).ToString("yyyyMMdd")))
                sqlite.AddField("usuhora", cNull(rs.Rows(k).Item("usuhora").ToString))
                sqlite.AddField("traspaso", Val2(cNull(rs.Rows(k).Item("traspaso").ToString)))
                sqlite.AddField("almt", Val2(cNull(rs.Rows(k).Item("almt").ToString)))
                sqlite.AddField("estraspaso", Val2(cNull(rs.Rows(k).Item("estraspaso").ToString)))
                sqlite.AddField("sucursal", cNull(rs.Rows(k).Item("sucursal").ToString))
                sqlite.AddField("esparasucursal", Val2(cNull(rs.Rows(k).Item("esparasucursal").ToString)))
                sqlite.AddField("entsuc", Val2(cNull(rs.Rows(k).Item("entsuc").ToString)))
                sqlite.AddField("folio", Val2(cNull(rs.Rows(k).Item("folio").ToString)))
                sqlite.AddField("estacion", cNull(rs.Rows(k).Item("estacion").ToString))
                sqlite.AddField("traspasoaestacion", Val2(cNull(rs.Rows(k).Item("traspasoaestacion").ToString)))
                sqlite.AddField("estaciontraspaso", cNull(rs.Rows(k).Item("estaciontraspaso").ToString))
                sqlite.AddField("cliente", cNull(rs.Rows(k).Item("cliente").ToString))

                ' A missing return date falls back to the issue date, so the column always holds a
                ' yyyyMMdd value.
                If cNull(rs.Rows(k).Item("fecharetorno").ToString) = "" Then
                    sqlite.AddField("fecharetorno", Convert.ToInt32(Convert.ToDateTime(rs.Rows(k).Item("f_emision").ToString).ToString("yyyyMMdd")))
                Else
                    sqlite.AddField("fecharetorno", Convert.ToInt32(Convert.ToDateTime(rs.Rows(k).Item("fecharetorno").ToString).ToString("yyyyMMdd")))
                End If

                sqlite.AddField("ensamble", Val2(cNull(rs.Rows(k).Item("ensamble").ToString)))
                sqlite.AddField("empleado", cNull(rs.Rows(k).Item("empleado").ToString))
                sqlite.AddField("paraempleado", Val2(cNull(rs.Rows(k).Item("paraempleado").ToString)))
                sqlite.AddField("direccionembarque", cNull(rs.Rows(k).Item("direccionembarque").ToString))
                sqlite.AddField("pedimentos", cNull(rs.Rows(k).Item("pedimentos").ToString))
                sqlite.AddField("numeroorden", cNull(rs.Rows(k).Item("numeroorden").ToString))

                ' Exec returns the text Ok. on success; any other text is the error that gets
                ' logged.
                res = sqlite.Exec

                ' Documents already marked earlier in this batch keep their mark; only the rest
                ' remain pending.
                If res <> "Ok." Then
                    rs = Nothing
                    logErrorFile("Error al salvar el registro de la tabla salidasAcumuladas: " & res)
                    Return False
                End If

                ' Line items belong to the header through its salida number.
                rsp = gf.SQLTable("SELECT * FROM salpart WHERE salida = " & rs.Rows(k).Item("salida").ToString, ConnectionString)

                For i As Integer = 0 To rsp.Rows.Count - 1
                    ' Same lookup as for the header, with the upper-cased puid added to the key so
                    ' each line is inserted once and updated afterwards.
                    rspc = sqlite.SQLSelectAsDataTable("SELECT puid FROM salPartAcumuladas WHERE rfc = '" & EscapaTexto(sRFC) & "' AND guid = '" & EscapaTexto(strSalidasGuid) & "' AND puid = '" & EscapaTexto(cNull(rsp.Rows(i).Item("puid").ToString.ToUpper)) & "'")
                    sqlite.Reset()

                    If rspc.Rows.Count = 0 Then
                        sqlite.CreateInsert("salPartAcumuladas")
                        sqlite.AddField("rfc", sRFC)
                        sqlite.AddField("guid", strSalidasGuid)
                        sqlite.AddField("puid", cNull(rsp.Rows(i).Item("puid").ToString.ToUpper))
                    Else
                        sqlite.CreateUpdate("salPartAcumuladas", "rfc = '" & EscapaTexto(sRFC) & "' AND guid = '" & EscapaTexto(strSalidasGuid) & "' AND puid = '" & EscapaTexto(cNull(rsp.Rows(i).Item("puid").ToString.ToUpper)) & "'")
                    End If

                    rspc = Nothing

                    sqlite.AddField("tipo_doc", cNull(rsp.Rows(i).Item("tipo_doc").ToString))
                    sqlite.AddField("no_referen", Val2(cNull(rsp.Rows(i).Item("no_referen").ToString)))
                    sqlite.AddField("articulo", cNull(rsp.Rows(i).Item("articulo").ToString))
                    sqlite.AddField("cantidad", Val2(cNull(rsp.Rows(i).Item("cantidad").ToString)))
                    sqlite.AddField("precio", Val2(cNull(rsp.Rows(i).Item("precio").ToString)))
                    sqlite.AddField("observ", cNull(rsp.Rows(i).Item("observ").ToString))
                    ' partida and id_salida go through Convert.ToInt32, so empty values throw and
                    ' end the batch.
                    sqlite.AddField("partida", Convert.ToInt32(cNull(rsp.Rows(i).Item("partida").ToString)))
                    sqlite.AddField("id_salida", Convert.ToInt32(cNull(rsp.Rows(i).Item("id_salida").ToString)))
                    sqlite.AddField("usuario", cNull(rsp.Rows(i).Item("usuario").ToString))
                    sqlite.AddField("usufecha", Convert.ToInt32(Convert.ToDateTime(rsp.Rows(i).Item("usufecha").ToString).ToString("yyyyMMdd")))
                    sqlite.AddField("usuhora", cNull(rsp.Rows(i).Item("usuhora").ToString))
                    sqlite.AddField("prCantidad", Val2(cNull(rsp.Rows(i).Item("prCantidad").ToString)))
                    sqlite.AddField("prDescrip", cNull(rsp.Rows(i).Item("prDescrip").ToString))
                    sqlite.AddField("claveAdd", cNull(rsp.Rows(i).Item("claveAdd").ToString))
                    sqlite.AddField("costo", Val2(cNull(rsp.Rows(i).Item("costo").ToString)))
                    sqlite.AddField("ensamble", Val2(cNull(rsp.Rows(i).Item("ensamble").ToString)))

                    res = sqlite.Exec

                    If res <> "Ok." Then
                        rsp = Nothing
                        rs = Nothing
                        logErrorFile("Error al salvar el registro de la tabla salPartAcumuladas: " & res)
                        Return False
                    End If
                Next

                ' Marking the header last keeps it in the pending query until all its lines are
                ' stored. The ExecSQL result is not checked, so a failed mark makes the next run
                ' resend the same document.
                ExecSQL("UPDATE salidas SET statusazure = 'Ok.' WHERE guid = '" & EscapaTexto(strSalidasGuid) & "'", ConnectionString)

                rsp = Nothing
            Next

            rs = Nothing

            Return True

        Catch ex As Exception
            logErrorFile("Error en función ENVIASALIDAS: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Brings both sides to the shape the upload needs. The ALTER TABLE statements run every time
    ''' with logging off; once a column exists the statement fails, and ExecSQL only returns the
    ''' message, which is ignored. Each remote table is created only when sqlite_master has no entry
    ''' of that name, followed by a unique index on the same columns the upload uses to choose
    ''' between insert and update. Returns False if any remote statement does not answer Ok.
    ''' </summary>
    Public Function ActualizaBasesDeDatos()
        Try
            ' The newid() default also gives existing rows a GUID when the column is added.
            ExecSQL("ALTER TABLE salidas ADD guid nvarchar(38) NOT NULL DEFAULT (newid())", ConnectionString, False)
            ExecSQL("ALTER TABLE salidas ADD statusazure nvarchar(3)", ConnectionString, False)
            ExecSQL("ALTER TABLE salidas ADD verificadoazure int", ConnectionString, False)

            ExecSQL("ALTER TABLE salpart ADD puid nvarchar(38) NOT NULL DEFAULT (newid())", ConnectionString, False)

            Dim rs As DataTable

            rs = sqlite.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='salidasAcumuladas'")
            If rs.Rows.Count = 0 Then
                If sqlite.SQLExec("CREATE TABLE salidasAcumuladas (rfc TEXT, guid TEXT, dispositivo TEXT, salida NUMERIC, ocupado NUMERIC, tipo_doc TEXT, f_emision NUMERIC, importe NUMERIC, costo NUMERIC, almacen NUMERIC, estado TEXT, observ TEXT, datos TEXT, usuario TEXT, usufecha NUMERIC, usuhora TEXT, traspaso NUMERIC, almt NUMERIC, estraspaso NUMERIC, sucursal TEXT, esparasucursal NUMERIC, entsuc NUMERIC, folio NUMERIC, estacion TEXT, traspasoaestacion NUMERIC, estaciontraspaso TEXT, cliente TEXT, fecharetorno NUMERIC, ensamble NUMERIC, empleado TEXT, paraempleado NUMERIC, direccionembarque TEXT, pedimentos TEXT, numeroorden TEXT)") <> "Ok." Then
                    rs = Nothing
                    Return False
                End If

                If sqlite.SQLExec("CREATE UNIQUE INDEX [salidasacumuladas_rfc_guid_unique] ON [salidasacumuladas]([rfc]  ASC,[guid]  ASC)") <> "Ok." Then
                    Return False
                End If
            End If

            rs = Nothing

            rs = sqlite.SQLSelectAsDataTable("SELECT name FROM sqlite_master WHERE TYPE='table' AND name='salPartAcumuladas'")
            If rs.Rows.Count = 0 Then
                If sqlite.SQLExec("CREATE TABLE salPartAcumuladas (rfc TEXT, guid TEXT, puid TEXT, tipo_doc TEXT, no_referen NUMERIC, articulo TEXT, cantidad NUMERIC, precio NUMERIC, observ TEXT, partida NUMERIC, id_salida NUMERIC, usuario TEXT, usufecha NUMERIC, usuhora TEXT, prCantidad NUMERIC, prDescrip TEXT, claveAdd TEXT, costo NUMERIC, ensamble NUMERIC)") <> "Ok." Then
                    rs = Nothing
                    Return False
                End If
                If sqlite.SQLExec("CREATE UNIQUE INDEX [salpartacumuladas_rfc_guid_puid_unique] ON [salpartacumuladas]([rfc]  ASC,[guid]  ASC,[puid]  ASC)") <> "Ok." Then
                    Return False
                End If
            End If
            rs = Nothing

            Return True
        Catch ex As Exception
            logErrorFile("Error en función ActualizaBasesDeDatos: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Doubles single quotes for SQL literals, so a'b becomes a''b; Nothing becomes an empty
    ''' string.
    ''' </summary>
    Private Function EscapaTexto(s As String) As String
        Return If(s, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Parses with the current culture; any failure, including empty text, yields 0.
    ''' </summary>
    Function Val2(s) As Decimal
        Try
            Return Decimal.Parse(s)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Formats with en-US so the decimal separator is a period whatever the machine culture.
    ''' </summary>
    Function FormatoDecimal(s As Decimal) As String
        Return String.Format(New System.Globalization.CultureInfo("en-US"), "{0}", s)
    End Function

    ''' <summary>
    ''' Opens a connection for a single statement and returns Ok. or the exception message instead
    ''' of throwing. agregarAlLog set to False suppresses the log entry for statements expected to
    ''' fail, and the Finally disposes the connection on the error path too.
    ''' </summary>
    Public Function ExecSQL(SQL As String, ConnectionString As String, Optional agregarAlLog As Boolean = True) As String
        Dim myConnection As System.Data.SqlClient.SqlConnection = Nothing
        Dim mySqlCommand As Object

        Try
            myConnection = New System.Data.SqlClient.SqlConnection
            myConnection.ConnectionString = ConnectionString
            myConnection.Open()

            mySqlCommand = myConnection.CreateCommand()
            mySqlCommand.CommandText = SQL
            mySqlCommand.ExecuteNonQuery()

            mySqlCommand.Dispose()
            myConnection.Close()
            myConnection.Dispose()

            Return "Ok."

        Catch ex As Exception
            If agregarAlLog Then
                logErrorFile("Error en función ExecSQL: " & SQL & " ---- " & ex.Message)
            End If
            Return ex.Message
        Finally
            If myConnection IsNot Nothing Then myConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Appends to one file per day, named Log plus yyyyMMdd, in AppPath and prefixes the current
    ''' time. A failed write is swallowed, and the text is echoed to the console either way.
    ''' </summary>
    Public Sub logErrorFile(sData As String)
        sData = sData & vbCrLf

        Dim strFileName As String = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath, Now)

        Try
            System.IO.File.AppendAllText(strFileName, Now.ToString & " --- " & sData)
        Catch ex As Exception
            'Do nothing
        End Try

        Console.Write(sData)
    End Sub

    ''' <summary>
    ''' Finds a value in MyParameters written as ?name=value pairs, comparing names
    ''' case-insensitively, and returns empty text when the name is absent. IndexOf is zero-based
    ''' while Mid is one-based, which explains the +1 and +2 offsets. Example with ?a=1?b=2 and name
    ''' b: a is read first and does not match, the text is cut to 1?b=2 and then to ?b=2, b matches,
    ''' the text after = is 2, and no further ? remains, so 2 is returned.
    ''' </summary>
    Public Function ObtieneParametro(strParametro As String) As String
        Dim sTemp As String
        Dim sMyParameters As String = MyParameters
        Dim bFound As Boolean
        Dim iCmd As Integer
        Dim iEquals As Integer

        bFound = True

        If MyParameters = "" Then
            Return ""
        End If

        While bFound

            iCmd = sMyParameters.IndexOf("?")
            iEquals = sMyParameters.IndexOf("=")

            If iCmd >= 0 And iEquals >= 0 Then
                ' The working string starts at its question mark, so iEquals - 1 is the length of
                ' the name.
                sTemp = Mid(sMyParameters, iCmd + 2, iEquals - 1)

                If UCase(sTemp) = UCase(strParametro) Then
                    bFound = False
                    iCmd = iEquals + 2
                    sMyParameters = Mid(sMyParameters, iCmd)
                    iEquals = sMyParameters.IndexOf("?")
                    ' For name a the remainder is 1?b=2, which is cut before the next ? to give 1.
                    If iEquals >= 0 Then
                        sMyParameters = Mid(sMyParameters, 1, iEquals)
                    End If
                Else
                    ' Skips past this pair's equals sign and then realigns the text on the next
                    ' question mark.
                    sMyParameters = Mid(sMyParameters, iEquals + 2)
                    iCmd = sMyParameters.IndexOf("?")
                    iEquals = sMyParameters.IndexOf("=")
                    If iCmd >= 0 And iEquals >= 0 Then
                        sMyParameters = Mid(sMyParameters, iCmd + 1)
                    Else
                        bFound = False
                        sMyParameters = ""
                    End If
                End If
            Else
                bFound = False
                sMyParameters = ""
            End If
        End While

        Return sMyParameters
    End Function

    'se aumento parametro de estacion
    Public Function EjecutaNetScript(Procedimiento As String, Referencias As String, Uid As String, Estacion As String, CompileOnMemory As Boolean, MyParameters As String, Optional NetObject As Object = Nothing) As String
        ' Looks up the stored script by formato name and appends its referencias to the ones
        ' passed in, with {app} replaced by AppPath and ; as separator. It then runs the script
        ' through SQLCloudTools.RunAssembly, writes the run output to the console and returns
        ' getReturnValue. An unknown name returns empty text, and any exception returns a message
        ' starting with Error:.
        Try
            Dim sqlcloud As New SQLCloudV24.SQLCloudTools
            Dim rs As DataTable = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Strings.Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

            If (rs Is Nothing) OrElse (rs.Rows.Count = 0) Then
                Return ""
            End If

            If Referencias <> "" Then
                Referencias = Referencias & ";" & Strings.Replace(rs.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Strings.Replace(rs.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If

            Console.WriteLine(sqlcloud.RunAssembly(rs.Rows(0).Item("codigo").ToString, Procedimiento, CDate(rs.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))

            Return sqlcloud.getReturnValue
        Catch ex As Exception
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    ''' <summary>
    ''' Escapes the five XML special characters. &amp; is replaced first so the ampersands of
    ''' entities added afterwards are not escaped again; for example, a&lt;b&amp;c becomes
    ''' a&amp;lt;b&amp;amp;c.
    ''' </summary>
    Public Function xmlCodes(s As String) As String
        s = s.Replace("&", "&amp;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        s = s.Replace("'", "&apos;")
        s = s.Replace("""", "&quot;")
        Return s
    End Function

    ''' <summary>
    ''' Reverses xmlCodes. &amp;amp; is decoded last so text such as &amp;amp;lt; becomes &amp;lt;
    ''' and not &lt;.
    ''' </summary>
    Public Function QuitaCaracteres(strMensaje As String) As Object
        Dim xstrMensaje As String = strMensaje
        xstrMensaje = xstrMensaje.Replace("&apos;", "'")
        xstrMensaje = xstrMensaje.Replace("&quot;", """")
        xstrMensaje = xstrMensaje.Replace("&lt;", "<")
        xstrMensaje = xstrMensaje.Replace("&gt;", ">")
        xstrMensaje = xstrMensaje.Replace("&amp;", "&")

        Return xstrMensaje
    End Function

    ''' <summary>
    ''' Returns the next number of a named counter in consec and stores it: a stored 41 yields and
    ''' saves 42, and an unknown name is inserted with 1. Any error returns 0, which a valid counter
    ''' never produces.
    ''' </summary>
    Public Function TraeSiguiente(sDato As String) As Integer
        Dim iConsec As Integer = 0

        Try
            Dim myConnection As New SqlClient.SqlConnection(ConnectionString)

            Dim mySqlCommand As New SqlClient.SqlCommand
            Dim myDataReader As SqlClient.SqlDataReader

            myConnection.Open()

            mySqlCommand = myConnection.CreateCommand
            mySqlCommand.CommandText = "SELECT consec FROM consec WHERE dato = @dato"
            mySqlCommand.Parameters.AddWithValue("@dato", If(sDato, ""))

            myDataReader = mySqlCommand.ExecuteReader()

            If myDataReader.Read Then
                iConsec = myDataReader.GetInt32(0) + 1
                ' The reader is closed before the same command runs the write because, by default,
                ' a connection cannot run another command while a reader is open.
                myDataReader.Close()

                mySqlCommand.CommandText = "UPDATE consec SET consec = " & iConsec & " WHERE dato = @dato"
                mySqlCommand.ExecuteNonQuery()
            Else
                myDataReader.Close()
                mySqlCommand.CommandText = "INSERT INTO consec (consec, dato) VALUES (1, @dato)"
                mySqlCommand.ExecuteNonQuery()
                iConsec = 1
            End If

            myConnection.Close()

            Return iConsec

        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Turns Nothing into an empty string and trims everything else, so callers can compare the
    ''' result with empty text directly.
    ''' </summary>
    Public Function cNull(cadena As String) As String
        If cadena Is Nothing Or cadena Is DBNull.Value Then
            Return ""
        Else
            Return cadena.Trim
        End If
    End Function

End Class
