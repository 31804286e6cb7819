' Copies a fixed list of tables from one SQL Server database to another, inserting rows the
' destination lacks and updating rows it already has. For each table, iniciaImportacion first sets
' up change tracking in the source: a sincronizado1 column, an index on it and an update trigger.
' It then has creaTablaDestino create the destination table, or has comparaEstructura add missing
' columns, and both build column types with TipoDeCampo. Rows are read in pages, written one at a
' time through sqlDestino, and marked in the source, so later runs pick up only unmarked rows;
' failures arrive as status strings other than "Ok." and go to log.
Imports System.IO
Imports System.Text
Imports SQLCloudV24

Public Class MainClass
    Public ConnectionString As String = ""
    Public scriptsConnectionString As String = ""

    ''' <summary>
    ''' Reads the source: catalog queries, pages of rows, the tracking setup, and the marking of
    ''' copied rows.
    ''' </summary>
    Public sqlFuente As New SQLServerTools
    Public ConnectionStringFuente As String = "Data Source=TCP:localhost,53100; Initial Catalog = FenriBex20; Persist Security Info=True; User ID=sa; Password=YOUR_PASSWORD"
    Public ConnectionStringDestino As String = "Data Source=TCP:localhost,53100; Initial Catalog = FenriBex20_2; Persist Security Info=True; User ID=sa; Password=YOUR_PASSWORD"

    ''' <summary>
    ''' Also serves as a per-row statement builder, always called in this order: Reset, CreateInsert
    ''' or CreateUpdate, AddField for each column, CreateQuery, then reading SQL.
    ''' </summary>
    Public sqlDestino As New SQLServerTools

    ''' <summary>
    ''' Base folder for the log file; when empty, the path starts with "\Temp", which Windows
    ''' resolves from the root of the current drive.
    ''' </summary>
    Public AppPath As String = ""


    Public Sub Main()
        Try
            ' The settings ConnectionStringFuente and ConnectionStringDestino of the program's .config point
            ' the copy at other servers.
            If Not String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings("ConnectionStringFuente")) Then ConnectionStringFuente = System.Configuration.ConfigurationManager.AppSettings("ConnectionStringFuente")
            If Not String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings("ConnectionStringDestino")) Then ConnectionStringDestino = System.Configuration.ConfigurationManager.AppSettings("ConnectionStringDestino")
            ' Both connections are set before any import, and every later step reuses these two
            ' objects.
            sqlFuente.SetConnection(ConnectionStringFuente)
            sqlDestino.SetConnection(ConnectionStringDestino)

            'checar tabla origen
            iniciaImportacion("lineas", "linea", "", "STRING", False, True)
            iniciaImportacion("marcas", "marca", "", "STRING", False, True)
            iniciaImportacion("ubicacion", "ubicacion", "", "STRING", False, True)
            iniciaImportacion("fabricantes", "fabricante", "", "STRING", False, True)
            iniciaImportacion("impuestos", "impuesto", "", "STRING", False, True)
            iniciaImportacion("prods", "articulo", "", "STRING", True, True)
            iniciaImportacion("clavesadd", "clave", "", "STRING", False, True)
            iniciaImportacion("componen", "articulo", "", "STRING", False, True)
            iniciaImportacion("compopt", "id", "", "INTEGER", False, True)
            iniciaImportacion("comppart", "articulo", "componente", "String", False, True)
            iniciaImportacion("ventas", "venta", "", "INTEGER", True, True)
            iniciaImportacion("partvta", "id_salida", "", "INTEGER", True, True)
            iniciaImportacion("compras", "compra", "", "INTEGER", False, True)
            iniciaImportacion("partcomp", "id_entrada", "", "INTEGER", False, True)
            iniciaImportacion("salidas", "salida", "", "INTEGER", False, True)
            iniciaImportacion("salpart", "id_salida", "", "INTEGER", False, True)
            iniciaImportacion("entradas", "entrada", "", "INTEGER", False, True)
            iniciaImportacion("entpart", "id_entrada", "", "INTEGER", False, True)
            iniciaImportacion("series", "id", "", "INTEGER", False, True)
            iniciaImportacion("lotes", "id", "", "INTEGER", False, True)
            iniciaImportacion("movsinv", "consec", "", "INTEGER", True, True)
            iniciaImportacion("consec", "dato", "", "STRING", False, True)
            iniciaImportacion("estaciones", "estacion", "", "STRING", False, True)

        Catch ex As Exception
            log("Error: " + ex.ToString)
        End Try
    End Sub

    Sub iniciaImportacion(tablaOrigen As String, llavePrimaria As String, llavePrimaria2 As String, llavePrimariaTipo As String, autoIncremental As Boolean, importacionAcumulativa As Boolean)
        log("====================================================")
        log("Inicia de importación de tabla [" & tablaOrigen & "]")
        Dim sSQL As String

        ' Every call in Main passes True, so each source table is prepared for tracking on every
        ' run.
        If importacionAcumulativa Then
            'preparar la tabla para el control o filtro de datos
            sqlFuente.SQLExec("ALTER TABLE " & tablaOrigen & " ADD sincronizado1 INTEGER")
            ' Supports the "sincronizado1 IS NULL" filter used by every page query.
            sqlFuente.SQLExec("CREATE INDEX " & tablaOrigen & "_sincronizado1 ON " & tablaOrigen & " ( sincronizado1 )")

            'crea trigger para evitar que cuando se actualize un record; el campo de control de cambios tambien se actualice y quede como modificado
            sqlFuente.SQLExec("DROP TRIGGER Tr_" & tablaOrigen)

            Dim triggerSQL As New StringBuilder
            triggerSQL.AppendLine("CREATE TRIGGER Tr_" & tablaOrigen & " ON " & tablaOrigen)
            triggerSQL.AppendLine("AFTER UPDATE AS ")
            triggerSQL.AppendLine("BEGIN ")
            ' The mark written after a successful copy changes sincronizado1, so
            ' UPDATE(sincronizado1) is true and the trigger leaves that row marked. Any other
            ' change to the row sets it back to NULL so it is copied again.
            triggerSQL.AppendLine(" IF NOT UPDATE( sincronizado1 ) ")
            triggerSQL.AppendLine("    BEGIN ")
            ' Only an update that touches exactly one row is re-flagged, because the subquery on
            ' inserted must return a single value.
            triggerSQL.AppendLine("  " & vbTab & "    IF (SELECT COUNT(*) FROM inserted) = 1 ")
            triggerSQL.AppendLine("  " & vbTab & "       BEGIN")

            If String.IsNullOrEmpty(llavePrimaria2) Then
                triggerSQL.AppendLine("             UPDATE " & tablaOrigen & " SET sincronizado1 = NULL WHERE " & llavePrimaria & " = (SELECT " & llavePrimaria & " FROM inserted); ")
            Else
                ' With a composite key, both key columns must match the changed row.
                triggerSQL.AppendLine("             UPDATE " & tablaOrigen & " SET sincronizado1 = NULL WHERE " & llavePrimaria & " = (SELECT " & llavePrimaria & " FROM inserted) AND " & llavePrimaria2 & " = (SELECT " & llavePrimaria2 & " FROM inserted); ")
            End If

            triggerSQL.AppendLine("  " & vbTab & "       END;")
            triggerSQL.AppendLine("    END;")
            triggerSQL.AppendLine("END;")

            sqlFuente.SQLExec(triggerSQL.ToString)

        End If


        ' max_length is in bytes, so it is halved only for nchar and nvarchar: nvarchar(50) has 100
        ' bytes and gives 50. For (MAX) it is -1, which the CASE turns into 0, which TipoDeCampo
        ' reads as MAX.
        sSQL = "select c.name, t.name As 'type', (CASE WHEN c.max_length = -1 THEN 0 WHEN t.name IN ('nchar', 'nvarchar') THEN c.max_length / 2 ELSE c.max_length END) As length from sys.columns c INNER JOIN sys.types t ON t.user_type_id = c.user_type_id" & vbTab & "WHERE object_NAME(c.object_id) = '" & tablaOrigen & "'"
        Dim tablaDestino As DataTable
        Dim tabla As DataTable = sqlFuente.SQLTable(sSQL)
        ' The same catalog query runs against the destination; zero rows there means the table
        ' does not exist yet.
        tablaDestino = sqlDestino.SQLTable(sSQL)

        ' Normalizes the type for the comparisons below; for example, the "String" passed for
        ' comppart becomes "STRING".
        llavePrimariaTipo = llavePrimariaTipo.Trim.ToUpper
        ' If creating the table or aligning its columns does not return "Ok.", the table's data is
        ' skipped entirely.
        If tablaDestino.Rows.Count = 0 Then
            'crear tabla
            If creaTablaDestino(tablaOrigen, tabla, llavePrimaria, llavePrimaria2, llavePrimariaTipo, autoIncremental) <> "Ok." Then
                Exit Sub
            End If
        Else
            'comparar estructuras de tabla
            If comparaEstructura(tablaOrigen, tabla) <> "Ok." Then
                Exit Sub
            End If
        End If

        Dim cursor As DataTable
        ' In accumulative mode this offset counts only rows that stayed unmarked, whether their
        ' copy or their marking failed. In the other mode it advances by a full page after each
        ' query.
        Dim limit As Integer = 0
        Dim dataToSelect As Integer = 1000
        ' Counts every row processed, failed or not, and keeps adding up across pages, so each log
        ' line shows a running total.
        Dim contadorInsertados As Integer = 0

        While True
            If importacionAcumulativa Then
                If String.IsNullOrEmpty(llavePrimaria2) Then
                    ' Pages of 1000 rows are ordered by the key so OFFSET and FETCH need a fixed
                    ' order. Marked rows leave the filtered set, so the offset grows only by the
                    ' rows left unmarked, until a page comes back empty.
                    cursor = sqlFuente.SQLTable("SELECT * FROM [" & tablaOrigen & "] WHERE sincronizado1 IS NULL ORDER BY [" & llavePrimaria & "] OFFSET " & CStr(limit) & " ROWS FETCH NEXT " & CStr(dataToSelect) & " ROWS ONLY")
                Else
                    cursor = sqlFuente.SQLTable("SELECT * FROM [" & tablaOrigen & "] WHERE sincronizado1 IS NULL ORDER BY [" & llavePrimaria & "], " & llavePrimaria2 & " OFFSET " & CStr(limit) & " ROWS FETCH NEXT " & CStr(dataToSelect) & " ROWS ONLY")
                End If
            Else
                If String.IsNullOrEmpty(llavePrimaria2) Then
                    cursor = sqlFuente.SQLTable("SELECT * FROM [" & tablaOrigen & "] ORDER BY [" & llavePrimaria & "] OFFSET " & CStr(limit) & " ROWS FETCH NEXT " & CStr(dataToSelect) & " ROWS ONLY")
                Else
                    cursor = sqlFuente.SQLTable("SELECT * FROM [" & tablaOrigen & "] ORDER BY [" & llavePrimaria & "], " & llavePrimaria2 & " OFFSET " & CStr(limit) & " ROWS FETCH NEXT " & CStr(dataToSelect) & " ROWS ONLY")
                End If
            End If
            ' Plain paging: OFFSET 0, then 1000, then 2000, and so on.
            If Not importacionAcumulativa Then limit += dataToSelect
            ' In accumulative mode, this ends once the page after the offset is empty, which
            ' happens when every remaining unmarked row is one that failed.
            If cursor.Rows.Count = 0 Then Exit While


            For Each registroFuente As DataRow In cursor.Rows

                Dim llave1 As String
                Dim llave2 As String
                llave1 = ""
                llave2 = ""

                ' Builds SQL literals for the key values. A string key such as O'Neil becomes
                ' 'O''Neil'. A numeric key 42 is also quoted, as '42'. A numeric second key is
                ' used as the raw value, without quotes.
                If llavePrimariaTipo = "STRING" Or llavePrimariaTipo = "DATE" Then
                    llave1 = "'" & Replace(registroFuente(llavePrimaria) & "", "'", "''") & "'"
                    If Not String.IsNullOrEmpty(llavePrimaria2) Then
                        llave2 = "'" & Replace(registroFuente(llavePrimaria2) & "", "'", "''") & "'"
                    End If
                Else
                    llave1 = "'" & registroFuente(llavePrimaria).ToString.Trim.ToUpper.Replace("'", "''") & "'"
                    If Not String.IsNullOrEmpty(llavePrimaria2) Then
                        llave2 = registroFuente(llavePrimaria2)
                    End If
                End If

                Dim whereCLause As String = ""
                If String.IsNullOrEmpty(llavePrimaria2) Then
                    whereCLause = "[" & llavePrimaria & "] = " + llave1
                Else
                    whereCLause = "[" & llavePrimaria & "] = " + llave1 & " AND [" & llavePrimaria2 & "] = " + llave2
                End If

                ' The same WHERE clause picks INSERT or UPDATE here and later marks the source
                ' row, so both refer to the same record.
                Dim yaExisteEnDestino As DataTable = sqlDestino.SQLTable("SELECT * FROM [" & tablaOrigen & "] WHERE " + whereCLause)
                ' Clears the fields of the previous row before this row's statement is built.
                sqlDestino.Reset()
                If yaExisteEnDestino.Rows.Count = 0 Then
                    sqlDestino.CreateInsert(tablaOrigen)
                Else
                    sqlDestino.CreateUpdate(tablaOrigen, whereCLause)
                End If

                For Each columnaFuente As DataColumn In cursor.Columns

                    ' When the key is an identity, its column is left out of the field list of an UPDATE.
                    If autoIncremental And llavePrimariaTipo = "INTEGER" And yaExisteEnDestino.Rows.Count > 0 Then
                        If columnaFuente.ColumnName.Trim.ToLower = llavePrimaria.Trim.ToLower Then
                            'Ignorar si es un campo autoincremental
                            Continue For
                        End If
                    End If

                    ' Null values are never passed to AddField.
                    If VarType(registroFuente(columnaFuente.ColumnName)) <> VariantType.Null Then
                        ' 8209 is VariantType.Array plus VariantType.Byte, that is a Byte(), so
                        ' every byte-array value is left out, not only rowversion.
                        If VarType(registroFuente(columnaFuente.ColumnName)) = 8209 Then
                            'es un campo rowversión
                        Else
                            sqlDestino.AddField(columnaFuente.ColumnName, registroFuente(columnaFuente.ColumnName))
                        End If
                    End If
                Next

                Dim buildResponse As String
                ' This status is not checked; it is replaced by the status of the execution below,
                ' and the built text is read back through sqlDestino.SQL.
                buildResponse = sqlDestino.CreateQuery

                Dim sqlStr As New StringBuilder
                ' An INSERT carries the source's key value, so IDENTITY_INSERT must be on for the
                ' destination to keep the same ids. It is switched off again in the same batch.
                If autoIncremental Then
                    sqlStr.AppendLine("SET IDENTITY_INSERT [" & tablaOrigen & "] ON")
                End If
                sqlStr.AppendLine(sqlDestino.SQL)
                If autoIncremental Then
                    sqlStr.AppendLine("SET IDENTITY_INSERT [" & tablaOrigen & "] OFF")
                End If

                buildResponse = sqlDestino.SQLExec(sqlStr.ToString)

                If buildResponse <> "Ok." Then
                    log("Error insertando registro en tabla [" & tablaOrigen & "] llave primaria: [" & llave1 & "] --> " & buildResponse & vbCrLf & sqlStr.ToString)
                    ' The failed row stays unmarked and stays inside the filtered set, so the next
                    ' page must step past it. For example, 2 failures in a page of 1000 give
                    ' OFFSET 2 on the next query.
                    If importacionAcumulativa Then limit += 1
                Else
                    ' Runs in both modes and marks the row as copied; the trigger does not undo
                    ' this mark.
                    buildResponse = sqlFuente.SQLExec("UPDATE [" & tablaOrigen & "] SET sincronizado1 = 1 WHERE " & whereCLause)

                    If buildResponse <> "Ok." Then
                        log("Error actualizando registro en tabla origen [" & tablaOrigen & "] llave primaria: [" & llave1 & "] --> " & buildResponse)
                        If importacionAcumulativa Then limit += 1
                    End If
                End If

                contadorInsertados += 1
            Next
            log("Se insertarón en tabla [" & tablaOrigen & "] " & contadorInsertados & " Registros")
        End While

        log("Fin de importación de tabla [" & tablaOrigen & "]")
        log("====================================================")
    End Sub

    Function comparaEstructura(tablaOrigen As String, tEstructuraOrigen As DataTable) As String
        Dim dataFound As DataTable

        Dim sSQL As String
        Dim tipoCampo As String

        For Each campo As DataRow In tEstructuraOrigen.Rows
            ' Looks up each source column by name in the destination table.
            sSQL = "select c.name, t.name As 'type', (CASE WHEN c.max_length = -1 THEN 0 WHEN t.name IN ('nchar', 'nvarchar') THEN c.max_length / 2 ELSE c.max_length END) As length from sys.columns c INNER JOIN sys.types t ON t.user_type_id = c.user_type_id" & vbTab & "WHERE object_NAME(c.object_id) = '" & tablaOrigen & "' and c.name = '" & campo("name") & "'"
            dataFound = sqlDestino.SQLTable(sSQL)

            ' A missing column is added with the source's type, and a failure aborts the table's
            ' import.
            If dataFound.Rows.Count = 0 Then
                tipoCampo = TipoDeCampo(tablaOrigen, campo)

                Dim alterSQL As String = sqlDestino.SQLExec("ALTER TABLE [" & tablaOrigen & "] ADD [" & campo("name") & "] " & tipoCampo)
                If alterSQL = "Ok." Then
                    log("Columna creada: [" & tablaOrigen & "][" & campo("name") & "]")
                Else
                    Dim mensajeError As String = "Error al alterar la tabla [" & tablaOrigen & "][" & campo("name") & "] -->" & alterSQL
                    log(mensajeError)
                    Return mensajeError
                End If
            Else
                ' A different type or length is only logged as a warning and never blocks the
                ' copy.
                If campo("type") <> dataFound.Rows(0)("type") Then
                    log("Warning los campos existen; pero son de tipos diferentes [" & tablaOrigen & "][" & campo("name") & "] destino [" & dataFound.Rows(0)("type") & "]")
                End If
                If campo("length") <> dataFound.Rows(0)("length") Then
                    log("Warning los campos tienen un tamaño distinto [" & tablaOrigen & "][" & campo("name") & "] destino [" & dataFound.Rows(0)("type") & "] Original -> " & campo("length") & " Destino -> " & dataFound.Rows(0)("length"))
                End If
            End If
        Next
        Return "Ok."
    End Function

    ''' <summary>
    ''' The column's type as a declaration: the "char" match covers char, varchar, nchar and
    ''' nvarchar and takes the length ((MAX) for 0); decimal and numeric take their precision and
    ''' scale from the source. Other types are used by name alone.
    ''' </summary>
    Function TipoDeCampo(tablaOrigen As String, campo As DataRow) As String
        Dim tipoCampo As String = campo("type")
        ' For example, varchar with length 50 gives "varchar (50)", and nvarchar with length 0
        ' gives "nvarchar (MAX)".
        If tipoCampo.ToLower.Trim.IndexOf("char") >= 0 Then
            If campo("length") = 0 Then
                tipoCampo &= " (MAX)"
            Else
                tipoCampo &= " (" & campo("length") & ")"
            End If
        End If
        If tipoCampo.ToLower.Trim = "decimal" Or tipoCampo.ToLower.Trim = "numeric" Then
            ' The length query has no precision or scale, so they are read from the source, using
            ' the first matching column. For example, precision 18 and scale 2 give "decimal (18,
            ' 2)".
            Dim escala As DataTable = sqlFuente.SQLTable("select c.precision, c.scale from sys.columns c WHERE object_NAME(c.object_id) = '" & tablaOrigen & "' and c.name = '" & campo("name") & "'")
            tipoCampo &= " (" & escala.Rows(0)("precision") & ", " & escala.Rows(0)("scale") & ")"
        End If
        Return tipoCampo
    End Function

    ''' <summary>
    ''' Returns "Ok." on success and an error text otherwise; iniciaImportacion skips the table on
    ''' anything else.
    ''' </summary>
    Public Function creaTablaDestino(tablaOrigen As String, tEstructuraOrigen As DataTable, llavePrimaria As String, llavePrimaria2 As String, llavePrimariaTipo As String, autoIncremental As Boolean)
        Dim sSQL As New StringBuilder
        sSQL.AppendLine("CREATE TABLE " + tablaOrigen + " (")
        'agregar campos normales
        Dim contador As Integer = 0
        Dim total_rows As Integer = tEstructuraOrigen.Rows.Count
        Dim iErr As String = ""
        For Each campo As DataRow In tEstructuraOrigen.Rows
            ' The last column gets no comma so the column list closes cleanly at the " )" below.
            Dim coma As Object = ","

            contador += 1
            If contador = total_rows Then
                coma = ""
            End If

            Dim tipoCampo As String = TipoDeCampo(tablaOrigen, campo)

            ' Key columns are matched by name, ignoring case and surrounding spaces.
            If campo("name").ToString.Trim.ToLower = llavePrimaria.Trim.ToLower Then
                ' IDENTITY (1, 1) is used only for an INTEGER key marked autoIncremental; a STRING
                ' key gets a plain PRIMARY KEY.
                If autoIncremental And llavePrimariaTipo = "INTEGER" Then
                    sSQL.AppendLine("[" & campo("name") & "] " & tipoCampo & " PRIMARY KEY IDENTITY (1, 1)" & coma)
                Else
                    If String.IsNullOrEmpty(llavePrimaria2) Then
                        sSQL.AppendLine("[" & campo("name") & "] " & tipoCampo & " PRIMARY KEY" & coma)
                    Else
                        ' With a composite key, both columns are only made NOT NULL here. The key
                        ' itself is added by the ALTER TABLE below, after the table exists.
                        sSQL.AppendLine("[" & campo("name") & "] " & tipoCampo & " NOT NULL" & coma)
                    End If
                End If
            Else
                ' The second key column is made NOT NULL because a primary key cannot include
                ' nullable columns.
                If campo("name").ToString.Trim.ToLower = llavePrimaria2.Trim.ToLower Then
                    sSQL.AppendLine("[" & campo("name") & "] " & tipoCampo & " NOT NULL" & coma)
                Else
                    sSQL.AppendLine("[" & campo("name") & "] " & tipoCampo & coma)
                End If
            End If
        Next
        sSQL.AppendLine(" )")
        Try
            ' The full CREATE TABLE text is logged before it runs, so a failure can be traced to
            ' the statement.
            log(sSQL.ToString)
            Dim resp As Object = sqlDestino.SQLExec(sSQL.ToString)
            If resp <> "Ok." Then
                log("Error al crear tabla destino: [" + tablaOrigen + "]: " & sSQL.ToString & "----->" + resp)
                Return "Error al crear tabla destino: [" + tablaOrigen + "]: " & resp
            Else
                If Not String.IsNullOrEmpty(llavePrimaria2) Then
                    ' The composite key is added only after the table has been created; if this
                    ' fails, the table still exists without a key, and the import of its data is
                    ' skipped.
                    resp = sqlDestino.SQLExec("ALTER TABLE " & tablaOrigen & " ADD CONSTRAINT Pk_" & tablaOrigen & " PRIMARY KEY CLUSTERED (" & llavePrimaria & ", " & llavePrimaria2 & " );")
                    If resp <> "Ok." Then
                        iErr = "Error al crear llave secundaria: [" + tablaOrigen + "]: " & llavePrimaria & "," & llavePrimaria2 & "----->" + resp
                        log(iErr)
                        Return iErr
                    End If
                End If

                log("Tabla destino creada: [" + tablaOrigen + "]")
                Return "Ok."
            End If
        Catch ex As Exception
            ' Exceptions raised while running the DDL are turned into the same kind of error
            ' string.
            iErr = "Error al crear tabla destino: [" + tablaOrigen + "]: " & ex.ToString
            log(iErr)
            Return iErr
        End Try
    End Function

    Public Sub log(sData As String)
        sData += vbCrLf

        ' Writes one file per day, named with the current date as yyyyMMdd under AppPath\Temp.
        Dim baseFile As Object = String.Format("{0}\Temp\importaFrom2020{1:yyyyMMdd}.txt", AppPath, Now)
        ' Errors writing the file are swallowed, so a missing Temp folder never stops the import;
        ' the console still gets the line.
        Try
            File.AppendAllText(baseFile, Now.ToString + " --- " + sData)
        Catch ex As Exception

        End Try


        Console.Write(Now.ToString + " --- " + sData)
    End Sub
End Class
