' Copies purchase documents from a local SQL Server database to a cloud store reached through the
' sqlite object, and also holds helper routines for the rest of the program. Main reads the
' company row, opens the cloud session and confirms the device. It then makes sure the local and
' cloud schemas have the needed columns and tables, and uploads pending purchases. Each header in
' compras and its lines in partcomp are inserted or updated in the cloud, keyed by RFC plus guid
' and puid. The local header is then marked in statusazure so later runs skip it. Errors go to a
' daily log file and to the console.
Imports SQLCloudV24
Imports System.Globalization


Public Class MainClass

    ''' <summary>
    ''' Local SQL Server connection for cfd_datos, compras and partcomp; ExecSQL and TraeSiguiente
    ''' also run against it.
    ''' </summary>
    Public ConnectionString As String
    ''' <summary>
    ''' Connection for the formatosdelta table, from which EjecutaNetScript loads its scripts.
    ''' </summary>
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Declared as Object, so every member used on it (StartSQLCloud, CreateInsert, AddField, Exec
    ''' and the rest) is bound at run time, and a wrong member name only fails when that line runs.
    ''' </summary>
    Public sqlite As Object = New SQLCloud
    ''' <summary>
    ''' Parameter text read by ObtieneParametro, laid out as ?name=value?name=value.
    ''' </summary>
    Public MyParameters As String = ""
    Public POS As Object
    ''' <summary>
    ''' Folder that receives the daily log files, and the text put in place of {app} in script
    ''' references.
    ''' </summary>
    Public AppPath As String = ""

    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Outcome of Main. It stays empty when cfd_datos has no row or the session or device check
    ''' fails. It becomes "Ok." once the schema step succeeds, and holds the exception text if
    ''' anything throws.
    ''' </summary>
    Public ReturnValue As String = ""
    Public idDispositivo As String = ""

    ''' <summary>
    ''' Steps run strictly in order and each early Return ends the run. The first company row
    ''' supplies the cloud credentials, the RFC used as the cloud partition key and the device id.
    ''' </summary>
    Public Sub Main()
        
        Try
            Dim dtEmpresa As Object = gf.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
            If dtEmpresa.Rows.Count = 0
                Return
            End If
            
            idDispositivo = dtEmpresa.Rows(0)("iddispositivo").ToString
            ' The user name is trimmed before use; the password is passed exactly as stored.
            sqlite.StartSQLCloud(dtEmpresa.Rows(0)("usuarioAzure").ToString.Trim, dtEmpresa.Rows(0)("passwordazure").ToString)
            
            ' The cloud session reports a failed start through errorMensaje rather than by
            ' throwing.
            If Not String.IsNullOrEmpty(sqlite.errorMensaje)
                logErrorFile("Error en ENVIACOMPRAS: " & sqlite.errorMensaje)
                Return
            End If
            
            ' The device check answers with a string, and any answer containing "Error:" counts as
            ' a failure.
            Dim sPing As Object = sqlite.obtenerDispostivo(dtEmpresa.Rows(0)("rfcAzure").ToString, dtEmpresa.Rows(0)("iddispositivo").ToString)
            If sPing.IndexOf("Error:") >= 0
                logErrorFile(sPing)
                Return
            End If
            
            
            ' The schema step must succeed first, because the upload reads the guid and
            ' statusazure columns and writes to the cloud tables it creates.
            If ActualizaBasesDeDatos()
                ' The Boolean result is not read here; upload problems are recorded through
                ' logErrorFile inside the call.
                EnviaComprasALaNube(cNull(dtEmpresa.Rows(0)("rfcAzure").ToString), idDispositivo)
                ReturnValue = "Ok."
            Else
                ReturnValue = "Error, no se pudo actualizar la base de datos"
            End If
            

        Catch Exc As Exception

            logErrorFile("Error en ENVIACOMPRAS: " & Exc.ToString)
            Console.WriteLine(Exc.ToString)
            ReturnValue = Exc.tostring


        End Try

    End Sub
    
    ''' <summary>
    ''' Returns True when the whole batch went through, and False at the first rejected cloud write
    ''' or any exception. Purchases marked before a failure stay marked. The failing purchase keeps
    ''' statusazure NULL, so the next run picks it up again.
    ''' </summary>
    Public Function EnviaComprasALaNube(ByVal sRFC As String, ByVal sDispositivo As String) As Boolean

        Dim dtCompras As DataTable
        Dim dtPartCompras As DataTable
        Dim dtExistentes As DataTable
        Dim strGUID As String = "", strResultado As String = ""
        Dim i As Integer
        Dim j As Integer
        Try
            strResultado = ""
            strGUID = ""
            ' At most 100 headers per call, skipping estado 'PE' and rows without a guid. Sent
            ' rows get statusazure 'Ok.', so repeated calls work through a larger backlog 100 at a
            ' time.
            dtCompras = gf.SQLTable("SELECT TOP 100 * FROM compras WHERE statusazure IS NULL AND GUID IS NOT NULL AND estado <> 'PE'", connectionstring)

            For i = 0 To dtCompras.Rows.Count - 1

                ' The guid is trimmed and uppercased, and this same form is used in the lookup,
                ' the insert and the update, so each local purchase maps to a single cloud row.
                strGUID = cNull(dtCompras.Rows(i)("guid").ToString.ToUpper)

                '' Validar que el registro de encabezado existe en la nube
                dtExistentes = sqlite.SQLSelectAsDataTable({"SELECT guid FROM comprasacumuladas WHERE rfc = '" & EscapaTexto(sRFC) & "' AND guid = '" & EscapaTexto(strGUID) & "'"})
                ' The rfc+guid lookup just above decides between insert and update. Reset runs
                ' after that lookup and before CreateInsert or CreateUpdate, so the lookup comes
                ' before any field of the new statement is added.
                sqlite.Reset()


                ' Only the insert path writes the key columns; the update path uses them only in
                ' its WHERE text. Either way the AddField calls below fill the same data columns,
                ' and the unique index from ActualizaBasesDeDatos keeps one row per rfc and guid.
                If dtExistentes.Rows.Count = 0 Then

                    sqlite.CreateInsert("comprasacumuladas")
                    sqlite.AddField("rfc", sRFC)
                    sqlite.AddField("guid", strGUID)
                    sqlite.AddField("dispositivo", sDispositivo)

                Else

                    sqlite.CreateUpdate("comprasacumuladas", "rfc = '" & EscapaTexto(sRFC) & "' AND guid = '" & EscapaTexto(strGUID) & "'")

                End If

                dtExistentes = Nothing
                ' Numeric columns go through Val2, so unparsable text becomes 0 instead of
                ' stopping the batch. Text columns go through cNull, so they arrive trimmed and
                ' never as Nothing.
                sqlite.AddField("compra", Val2(cNull(dtCompras.Rows(i)("compra").ToString)))
                sqlite.AddField("ocupado", Val2(cNull(dtCompras.Rows(i)("ocupado").ToString)))
                sqlite.AddField("tipo_doc", cNull(dtCompras.Rows(i)("tipo_doc").ToString))
                sqlite.AddField("factura", cNull(dtCompras.Rows(i)("factura").ToString))
                ' Dates are sent as eight-digit yyyyMMdd integers to match the NUMERIC cloud
                ' columns. Convert.ToDateTime throws on empty or unparsable text, which lands in
                ' the Catch and makes the function return False.
                sqlite.AddField("f_emision", Convert.ToInt32(Convert.ToDateTime(dtCompras.Rows(i)("f_emision").ToString).ToString("yyyyMMdd")))
                sqlite.AddField("hora", cNull(dtCompras.Rows(i)("hora").ToString))
                
                ' An empty due date falls back to f_emision, so f_venc is always filled.
                If cNull(dtCompras.Rows(i)("f_venc").ToString) <> "" Then
                    sqlite.AddField("f_venc", Convert.ToInt32(Convert.ToDateTime(dtCompras.Rows(i)("f_venc").ToString).ToString("yyyyMMdd")))
                Else
                    sqlite.AddField("f_venc", Convert.ToInt32(Convert.ToDateTime(dtCompras.Rows(i)("f_emision").ToString).ToString("yyyyMMdd")))
                End If
                sqlite.AddField("proveedor", cNull(dtCompras.Rows(i)("proveedor").ToString))
                sqlite.AddField("importe", Val2(cNull(dtCompras.Rows(i)("importe").ToString)))
                sqlite.AddField("descuento", Val2(cNull(dtCompras.Rows(i)("descuento").ToString)))

                sqlite.AddField("impuesto", Val2(cNull(dtCompras.Rows(i)("impuesto").ToString)))
                sqlite.AddField("costo", Val2(cNull(dtCompras.Rows(i)("costo").ToString)))

                ' Unlike Val2, Convert.ToInt32 throws on empty or non-integer text, ending the
                ' batch through the Catch.
                sqlite.AddField("almacen", Convert.ToInt32(cNull(dtCompras.Rows(i)("almacen").ToString)))
                
                sqlite.AddField("estado", cNull(dtCompras.Rows(i)("estado").ToString))
                sqlite.AddField("observ", cNull(dtCompras.Rows(i)("observ").ToString))
                
                sqlite.AddField("tipo_cam", Val2(cNull(dtCompras.Rows(i)("tipo_cam").ToString)))
                sqlite.AddField("moneda", cNull(dtCompras.Rows(i)("moneda").ToString))
                sqlite.AddField("desc1", Val2(cNull(dtCompras.Rows(i)("desc1").ToString)))
                sqlite.AddField("desc2", Val2(cNull(dtCompras.Rows(i)("desc2").ToString)))
                sqlite.AddField("desc3", Val2(cNull(dtCompras.Rows(i)("desc3").ToString)))
                sqlite.AddField("desc4", Val2(cNull(dtCompras.Rows(i)("desc4").ToString)))
                sqlite.AddField("desc5", Val2(cNull(dtCompras.Rows(i)("desc5").ToString)))
                sqlite.AddField("datos", cNull(dtCompras.Rows(i)("datos").ToString))
                
                sqlite.AddField("desglose", Val2(cNull(dtCompras.Rows(i)("desglose").ToString)))
                sqlite.AddField("cuenxpag", Val2(cNull(dtCompras.Rows(i)("cuenxpag").ToString)))
                sqlite.AddField("usuario", cNull(dtCompras.Rows(i)("usuario").ToString))
                sqlite.AddField("usufecha", Convert.ToInt32(Convert.ToDateTime(dtCompras.Rows(i)("usufecha").ToString).ToString("yyyyMMdd")))
                sqlite.AddField("usuhora", cNull(dtCompras.Rows(i)("usuhora").ToString))
                sqlite.AddField("exportado", Val2(cNull(dtCompras.Rows(i)("exportado").ToString)))
                sqlite.AddField("no_referen", Val2(cNull(dtCompras.Rows(i)("no_referen").ToString)))

                ' Same fallback to f_emision as for f_venc.
                If cNull(dtCompras.Rows(i)("vencimiento").ToString) <> "" Then
                    sqlite.AddField("vencimiento", Convert.ToInt32(Convert.ToDateTime(dtCompras.Rows(i)("vencimiento").ToString).ToString("yyyyMMdd")))
                Else
                    sqlite.AddField("vencimiento", Convert.ToInt32(Convert.ToDateTime(dtCompras.Rows(i)("f_emision").ToString).ToString("yyyyMMdd")))
                End If
                sqlite.AddField("decompra", Val2(cNull(dtCompras.Rows(i)("decompra").ToString)))
                sqlite.AddField("donativo", Val2(cNull(dtCompras.Rows(i)("donativo").ToString)))
                sqlite.AddField("porcentajederetencion", Val2(cNull(dtCompras.Rows(i)("porcentajederetencion").ToString)))
                sqlite.AddField("retencion", Val2(cNull(dtCompras.Rows(i)("retencion").ToString)))
                sqlite.AddField("pedimentos", cNull(dtCompras.Rows(i)("pedimentos").ToString))
                sqlite.AddField("compraconfirmada", Val2(cNull(dtCompras.Rows(i)("compraconfirmada").ToString)))
                sqlite.AddField("uuid", cNull(dtCompras.Rows(i)("uuid").ToString))


                ' Exec must return the literal "Ok."; any other text is treated as an error
                ' message. It is logged, and the batch stops before this purchase's lines are
                ' sent.
                strResultado = sqlite.Exec
                If strResultado <> "Ok." Then
                    dtCompras = Nothing
                    logErrorFile("Error al salvar el registro de la tabla comprasAcumuladas: " & strResultado)
                    Return False
                End If
                

                ' Lines are matched to the header by its compra number. Each line's cloud key
                ' combines the header's rfc and guid with the line's own uppercased puid.
                dtPartCompras = gf.SQLTable("SELECT * FROM partcomp WHERE compra = " & dtCompras.Rows(i)("compra").ToString, connectionstring)
                For j = 0 To dtPartCompras.Rows.Count - 1
                    
                    

                    '' Validar que el registro existe en la nube
                    dtExistentes = sqlite.SQLSelectAsDataTable({"SELECT puid FROM partcompAcumuladas WHERE rfc = '" & EscapaTexto(sRFC) & "' AND guid = '" & EscapaTexto(strGUID) & "' AND puid = '" & EscapaTexto(cNull(dtPartCompras.Rows(j)("puid").ToString.toupper)) & "'"})
                    sqlite.Reset()

                    ' Same insert-or-update pattern as the header, with uniqueness on rfc, guid
                    ' and puid.
                    If dtExistentes.Rows.Count = 0 Then

                        sqlite.CreateInsert("partcompAcumuladas")
                        sqlite.AddField("rfc", sRFC)
                        sqlite.AddField("guid", strGUID)
                        sqlite.AddField("puid", cNull(dtPartCompras.Rows(j)("puid").ToString.toupper))

                    Else

                        sqlite.CreateUpdate("partcompAcumuladas", "rfc = '" & EscapaTexto(sRFC) & "' AND guid = '" & EscapaTexto(strGUID) & "' AND puid = '" & EscapaTexto(cNull(dtPartCompras.Rows(j)("puid").ToString.toupper)) & "'")

                    End If

                    dtExistentes = Nothing


                    sqlite.AddField("tipo_doc", cNull(dtPartCompras.Rows(j)("tipo_doc").ToString))
                    ' Integer columns use Convert.ToInt32 and so throw on empty text, like almacen
                    ' above.
                    sqlite.AddField("no_referen", Convert.ToInt32(cNull(dtPartCompras.Rows(j)("no_referen").ToString)))
                    sqlite.AddField("articulo", cNull(dtPartCompras.Rows(j)("articulo").ToString))
                    sqlite.AddField("cantidad", Val2(cNull(dtPartCompras.Rows(j)("cantidad").ToString)))
                    sqlite.AddField("precio", Val2(cNull(dtPartCompras.Rows(j)("precio").ToString)))
                    sqlite.AddField("descuento", Val2(cNull(dtPartCompras.Rows(j)("descuento").ToString)))
                    sqlite.AddField("impuesto", Val2(cNull(dtPartCompras.Rows(j)("impuesto").ToString)))
                    sqlite.AddField("observ", cNull(dtPartCompras.Rows(j)("observ").ToString))

                    sqlite.AddField("partida", Convert.ToInt32(cNull(dtPartCompras.Rows(j)("partida").ToString)))
                    sqlite.AddField("id_entrada", Convert.ToInt32(cNull(dtPartCompras.Rows(j)("id_entrada").ToString)))
                    sqlite.AddField("usuario", cNull(dtPartCompras.Rows(j)("usuario").ToString))
                    sqlite.AddField("usufecha", Convert.ToInt32(Convert.ToDateTime(dtPartCompras.Rows(j)("usufecha").ToString).ToString("yyyyMMdd")))
                    sqlite.AddField("usuhora", cNull(dtPartCompras.Rows(j)("usuhora").ToString))
                    sqlite.AddField("prCantidad", Val2(cNull(dtPartCompras.Rows(j)("prCantidad").ToString)))
                    sqlite.AddField("prDescrip", cNull(dtPartCompras.Rows(j)("prDescrip").ToString))

                    sqlite.AddField("claveAdd", cNull(dtPartCompras.Rows(j)("claveAdd").ToString))
                    sqlite.AddField("descuentoadicional", Val2(cNull(dtPartCompras.Rows(j)("descuentoadicional").ToString)))
                    sqlite.AddField("donativo", Val2(cNull(dtPartCompras.Rows(j)("donativo").ToString)))
                    sqlite.AddField("costoadic", Val2(cNull(dtPartCompras.Rows(j)("costoadic").ToString)))

                    sqlite.AddField("descuento1", Val2(cNull(dtPartCompras.Rows(j)("descuento1").ToString)))
                    sqlite.AddField("descuento2", Val2(cNull(dtPartCompras.Rows(j)("descuento2").ToString)))
                    sqlite.AddField("descuento3", Val2(cNull(dtPartCompras.Rows(j)("descuento3").ToString)))
                    sqlite.AddField("descuento4", Val2(cNull(dtPartCompras.Rows(j)("descuento4").ToString)))
                    sqlite.AddField("descuento5", Val2(cNull(dtPartCompras.Rows(j)("descuento5").ToString)))
                    sqlite.AddField("descuento6", Val2(cNull(dtPartCompras.Rows(j)("descuento6").ToString)))
                    sqlite.AddField("descuento7", Val2(cNull(dtPartCompras.Rows(j)("descuento7").ToString)))
                    sqlite.AddField("descuento8", Val2(cNull(dtPartCompras.Rows(j)("descuento8").ToString)))
                    sqlite.AddField("descuento9", Val2(cNull(dtPartCompras.Rows(j)("descuento9").ToString)))
                    sqlite.AddField("descuento10", Val2(cNull(dtPartCompras.Rows(j)("descuento10").ToString)))

                    sqlite.AddField("piezas", Val2(cNull(dtPartCompras.Rows(j)("piezas").ToString)))

                    ' A rejected line stops everything. The header is already in the cloud but not
                    ' marked locally, so the next run resends the whole purchase and the existing
                    ' rows take the update path.
                    strResultado = sqlite.Exec
                    If strResultado <> "Ok." Then
                        dtPartCompras = Nothing
                        dtCompras = Nothing
                        logErrorFile("Error al salvar el registro de la tabla partcompAcumuladas: " & strResultado)
                        Return False
                    End If

                Next
                
                ' Marking happens only after every line succeeded, and this mark is what removes
                ' the purchase from the next selection.
                ExecSQL("UPDATE compras SET statusazure = 'Ok.' WHERE guid = '" & EscapaTexto(strGUID) & "'", ConnectionString)

                dtPartCompras = Nothing
            Next
            dtCompras = Nothing
            Return True

        Catch Exc As Exception

            logErrorFile("Error en función ENVIACOMPRAS: " & exc.Message)
            Return False


        End Try
        
    End Function
    
    ''' <summary>
    ''' Every step checks before it changes anything, so repeated calls leave an existing schema
    ''' alone. No return type is declared, so the result is an Object, but only True or False is
    ''' ever assigned.
    ''' </summary>
    Public Function ActualizaBasesDeDatos()

        Dim dt As DataTable
        Try
            ' Each ALTER runs only when information_schema lacks the column. With agregarAlLog
            ' False these four steps write no log line, and their results are not checked.
            ' Existing rows receive the newid() default, so older purchases and lines also get a
            ' guid and puid.
            ExecSQL("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'compras' AND column_name = 'guid')" & _
                    "ALTER TABLE compras ADD guid nvarchar(38) NOT NULL DEFAULT (newid())", ConnectionString, False)

            ExecSQL("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'compras' AND column_name = 'statusazure')" & _
                    "ALTER TABLE compras ADD statusazure nvarchar(3)", ConnectionString, False)

            ExecSQL("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'compras' AND column_name = 'verificadoazure')" & _
                    "ALTER TABLE compras ADD verificadoazure int", ConnectionString, False)

            ExecSQL("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'partcomp' AND column_name = 'puid')" & _
                    "ALTER TABLE partcomp ADD puid nvarchar(38) NOT NULL DEFAULT (newid())", ConnectionString, False)


            ' Looks up the SQLite catalog. The table is created below with this exact spelling, so
            ' the same lookup finds it on later runs.
            dt = sqlite.SQLSelectAsDataTable({"SELECT name FROM sqlite_master WHERE TYPE='table' AND name='comprasAcumuladas'"})
            If dt.Rows.Count = 0
                
                If sqlite.SQLExec("CREATE TABLE comprasAcumuladas (rfc TEXT, guid TEXT, dispositivo TEXT, compra NUMERIC, ocupado NUMERIC, " & _
                                    "tipo_doc TEXT, factura TEXT, f_emision NUMERIC, hora TEXT, f_venc NUMERIC, " & _
                                    "proveedor TEXT, importe NUMERIC, descuento NUMERIC, impuesto NUMERIC, costo NUMERIC, almacen NUMERIC, " & _
                                    "estado TEXT, observ TEXT, tipo_cam NUMERIC, moneda TEXT, desc1 NUMERIC, desc2 NUMERIC, desc3 NUMERIC, " & _
                                    "desc4 NUMERIC, desc5 NUMERIC, datos TEXT, desglose NUMERIC, cuenxpag NUMERIC, usuario TEXT, " & _
                                    "usufecha NUMERIC, usuhora TEXT, exportado NUMERIC, no_referen NUMERIC, vencimiento NUMERIC, decompra NUMERIC, " & _
                                    "donativo NUMERIC, porcentajederetencion NUMERIC, retencion NUMERIC, pedimentos TEXT, compraconfirmada NUMERIC, uuid TEXT)") <> "Ok."
                    dt = Nothing
                    Return False
                End If
                
                ' This unique index backs the rfc+guid lookup in EnviaComprasALaNube, so one RFC
                ' cannot hold the same purchase twice.
                If sqlite.SQLExec("CREATE UNIQUE INDEX [comprasacumuladas_rfc_guid_unique] ON [comprasacumuladas]([rfc]  ASC,[guid]  ASC)") <> "Ok."
                    Return False
                End If
                
            End If
            dt = Nothing

            ' Tabla de partidas
            dt = sqlite.SQLSelectAsDataTable({"SELECT name FROM sqlite_master WHERE TYPE='table' AND name='partCompAcumuladas'"})
            If dt.Rows.Count = 0
                
                ' The line table carries the partcomp columns sent by EnviaComprasALaNube, plus
                ' rfc, guid and puid as the key.
                If sqlite.SQLExec("CREATE TABLE partCompAcumuladas (rfc TEXT, guid TEXT, puid TEXT, tipo_doc TEXT, no_referen NUMERIC, articulo TEXT, cantidad NUMERIC, " & _
                                    "precio NUMERIC, descuento NUMERIC, impuesto NUMERIC, observ TEXT, partida NUMERIC, " & _
                                    "id_entrada NUMERIC, usuario TEXT, usufecha NUMERIC, usuhora TEXT, prCantidad NUMERIC, prDescrip TEXT, " & _
                                    "claveAdd TEXT, descuentoadicional NUMERIC, donativo NUMERIC, costoadic NUMERIC, " & _
                                    "descuento1 NUMERIC, descuento2 NUMERIC, descuento3 NUMERIC, descuento4 NUMERIC, descuento5 NUMERIC, " & _
                                    "descuento6 NUMERIC, descuento7 NUMERIC, descuento8 NUMERIC, descuento9 NUMERIC, descuento10 NUMERIC, piezas NUMERIC)") <> "Ok."
                    dt = Nothing
                    Return False
                End If

                If sqlite.SQLExec("CREATE UNIQUE INDEX [partcompacumuladas_rfc_guid_puid_unique] ON [partcompacumuladas]([rfc]  ASC,[guid]  ASC,[puid]  ASC)") <> "Ok."
                    Return False
                End If

            End If
            dt = Nothing
            Return True

        Catch Exc As Exception

            logErrorFile("Error en función ActualizaBasesDeDatos: " & exc.Message)
            Return False


        End Try
        
    End Function

    ''' <summary>
    ''' The untyped parameter accepts any Object, and Decimal.Parse reads it with the current
    ''' culture. Any failure gives 0: "12.50" yields 12.50 where the period is the decimal
    ''' separator, while "" or "abc" yields 0.
    ''' </summary>
    Public Function Val2(ByVal s) As Decimal

        Try

            Val2 = Decimal.Parse(s)

        Catch

            Val2 = 0.0

        End Try

    End Function
    
    ''' <summary>
    ''' Uses the en-US culture so the separator is a period whatever the machine's settings. 1234.5
    ''' becomes "1234.5", without thousands grouping.
    ''' </summary>
    Public Function FormatoDecimal(ByVal s As Decimal) As String

        Return String.Format(New CultureInfo("en-US"), "{0}", s)

    End Function
    
    ''' <summary>
    ''' Opens a new connection for every call. It returns "Ok." or the exception message, so callers
    ''' test for "Ok.". Passing False for agregarAlLog, as the schema step does, suppresses the log
    ''' line that would include the SQL text.
    ''' </summary>
    Public Function ExecSQL(ByVal SQL As String, ByVal ConnectionString As String, Optional agregarAlLog As Boolean = True) As String

        Dim cn As SqlClient.SqlConnection, cm As Object

        Try

            cn = New SqlClient.SqlConnection()
            cn.ConnectionString = ConnectionString
            cn.Open()

            cm = cn.CreateCommand
            cm.CommandText = SQL
            cm.ExecuteNonQuery()
            cm.Dispose()

            cn.Close()
            cn.Dispose()

            ExecSQL = "Ok."

        Catch exc As Exception

            If agregarAlLog Then logErrorFile("Error en función ExecSQL: " & SQL & " ---- " & exc.Message)
            ExecSQL = exc.Message

        End Try

    End Function

    ''' <summary>
    ''' Writes one file per day, named Log followed by yyyyMMdd, in AppPath, with the current time
    ''' before each entry. File errors are swallowed so logging never throws, and the message is
    ''' echoed to the console either way.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)

        sData = sData & vbCrLf
        Dim sFileName As String = $"{AppPath}\Log{Now:yyyyMMdd}.txt"

        Try

            IO.File.AppendAllText(sFileName, $"{Now.ToString} --- {sData}")
            
        Catch

        End Try
        
        Console.Write(sData)

    End Sub
    
    ''' <summary>
    ''' Finds a value in MyParameters by name, ignoring case. For "?a=1?b=2", asking for "a" returns
    ''' "1" and asking for "b" returns "2". An unknown name or an empty MyParameters returns "".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String

        Dim bRet As Boolean = True
        Dim n As Integer, m As Integer
        Dim strDato As String
        Dim strRet As String
        strRet = MyParameters
        If MyParameters = "" Then
            Return ""
        End If
        ' Each pass compares the name between the leading ? and the first =. On a mismatch it cuts
        ' past that = and restarts at the next ?. It stops with "" once no ? and = pair is left.
        While bRet
            m = strRet.IndexOf("?")
            n = strRet.IndexOf("=")
            If m >= 0 And n >= 0 Then
                strDato = Mid(strRet, m + 2, n - 1)
                If UCase(strDato) = UCase(strParametro) Then
                    bRet = False
                    ' In 1-based Mid terms the value starts right after the =, and it ends just
                    ' before the next ? if there is one. For "?a=1?b=2" this cuts to "1?b=2" and
                    ' then to "1".
                    m = n + 2
                    strRet = Mid(strRet, m)
                    n = strRet.IndexOf("?")
                    If n >= 0 Then
                        strRet = Mid(strRet, 1, n)
                    End If
                Else
                    strRet = Mid(strRet, n + 2)
                    m = strRet.IndexOf("?")
                    n = strRet.IndexOf("=")
                    If m >= 0 And n >= 0 Then
                        strRet = Mid(strRet, m + 1)
                    Else
                        bRet = False
                        strRet = ""
                    End If
                End If
            Else
                bRet = False
                strRet = ""
            End If
        End While
        Return strRet

    End Function
    
    ''' <summary>
    ''' Loads a stored script by name from formatosdelta and runs it through
    ''' SQLCloudTools.RunAssembly. It returns the script's return value, "" when no script matches,
    ''' or an "Error:" text when anything throws. The MyParameters parameter hides the field of the
    ''' same name.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String

        Try

            Dim dt As DataTable
            Dim sqlCloudTools As New SQLCloudTools

            '' Obtener la información del sript
            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            ' A missing script is not an error; the caller just gets "".
            If dt Is Nothing Or dt.Rows.Count = 0 Then
                ' El script requerido no fue encontrado, terminar este procesos
                Return ""
            End If

            '' Buscar y reemplazar las constantes del path en referencias
            If Referencias <> "" Then
                ' Caller references and stored references are joined with ";", and {app} in the
                ' stored list becomes AppPath.
                Referencias &= ";" & Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If

            '' Ejecutar el script obtenido
            Console.WriteLine(sqlCloudTools.RunAssembly(dt.Rows(0)("codigo").ToString, Procedimiento, dt.Rows(0)("usufecha").ToString, Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsconnectionstring))

            ' What RunAssembly returns is only printed; the caller receives getReturnValue
            ' instead.
            Return sqlCloudTools.getReturnValue

        Catch Exc As Exception

            ' A failure returns text starting with "Error:", the same marker Main checks for on
            ' the device answer.
            Return "Error: " & Exc.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"

        End Try

    End Function
    
    ''' <summary>
    ''' The ampersand is replaced first so the ampersands of entities added by later replacements
    ''' are not escaped again. "a&lt;b" becomes "a&amp;lt;b", and an input "&amp;lt;" becomes
    ''' "&amp;amp;lt;".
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
    ''' Reverses only three entities, so "&amp;amp;" and "&amp;quot;" stay encoded. No return type
    ''' is declared, so the String comes back as an Object.
    ''' </summary>
    Public Function QuitaCaracteres(ByVal strMensaje As String)

        Dim strRet As String
        strRet = strMensaje

        strRet = strRet.Replace("&apos;", "'")
        strRet = strRet.Replace("&lt;", "<")
        strRet = strRet.Replace("&gt;", ">")

        Return strRet

    End Function
    
    ''' <summary>
    ''' Keeps one counter per dato value in the consec table and returns the next number. A stored 7
    ''' becomes 8 and 8 is returned; an unknown dato is inserted with 1. Any exception returns 0,
    ''' which no successful call returns, and Nothing is looked up as "".
    ''' </summary>
    Public Function TraeSiguiente(ByVal sDato As String) As Integer

        Dim Consec As Integer = 0

        Try

            Dim cn As New SqlClient.SqlConnection(connectionstring)
            Dim cmd As New SqlClient.SqlCommand
            Dim dr As SqlClient.SqlDataReader
            cn.Open()

            cmd = cn.CreateCommand
            cmd.Parameters.AddWithValue("@dato", If(sDato, ""))

            cmd.CommandText = "SELECT consec FROM consec WHERE dato = @dato"
            dr = cmd.ExecuteReader

            If dr.Read() Then

                ' GetInt32 expects the consec column to hold an int.
                Consec = dr.GetInt32(0) + 1
                dr.Close()
                cmd.CommandText = "UPDATE consec SET consec = " & Consec & " WHERE dato = @dato"
                cmd.ExecuteNonQuery()

            Else

                dr.Close()
                cmd.CommandText = "INSERT INTO consec (consec, dato) VALUES (1, @dato)"
                cmd.ExecuteNonQuery()
                Consec = 1

            End If

            cn.Close()

            Return Consec

        Catch exc As Exception

            Return 0

        End Try

    End Function
    
    ''' <summary>
    ''' Doubles single quotes so the value fits inside a quoted SQL literal, and treats Nothing as
    ''' "". For example, it's becomes it''s.
    ''' </summary>
    Private Function EscapaTexto(ByVal s As String) As String

        Return Replace(If(s, ""), "'", "''")

    End Function

    ''' <summary>
    ''' Turns Nothing into "" and trims anything else, so callers can compare the result with ""
    ''' without a null check.
    ''' </summary>
    Public Function cNull(ByVal cadena As String) As String

        If cadena Is Nothing Or cadena Is Nothing Then
            Return ""
        Else
            Return cadena.Trim
        End If

    End Function

End Class
