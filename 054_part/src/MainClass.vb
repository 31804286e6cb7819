Imports System.IO
Public Class MainClass
    ''' <summary>
    ''' Runs statements against the main database; Main calls SetConnection with ConnectionString
    ''' before anything else, and procesaForma and procesaProceso build their insert and update
    ''' statements on this same shared object.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' Cloud client that Main starts with the credentials from cfd_datos; it lists upgrades,
    ''' downloads each package and is passed to the device record.
    ''' </summary>
    Public sq As New SQLCloudV24.SQLCloud
    Public AppPath As String = "", sqlite As New SQLCloudV24.SQLiteTools
    Public ConnectionString As String = ""
    Public scriptsConnectionString As String = ""
    Public Uid As String = ""
    ''' <summary>
    ''' Filled by Main. startUpgrade reads iddispositivo from its first row, so Main must load it
    ''' before any upgrade runs.
    ''' </summary>
    Public tCfd_datos As DataTable

    ''' <summary>
    ''' Stops early if cfd_datos has no rows or the cloud client reports an error message, because
    ''' both the credentials and the device id come from that first row.
    ''' </summary>
    Sub Main()
        sql.SetConnection(ConnectionString)
        tCfd_datos = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If tCfd_datos.Rows.Count = 0 Then Exit Sub

        sq.StartSQLCloud(tCfd_datos.Rows(0).Item("usuarioazure"), tCfd_datos.Rows(0).Item("passwordazure"))
        If sq.MensajeError <> "" Then
            logErrorFile("Error al iniciar SQLCloud: " & sq.MensajeError)
            Exit Sub
        End If

        'preparando la base. Temporal hasta que se actualicen los servidores
        Try
            ' Once the column exists this ALTER throws; the exception is ignored so later runs go
            ' on to the download.
            sql.SQLExec("ALTER TABLE dbo.azuretables ADD upgrades nvarchar(MAX) NULL")
        Catch ex As Exception

        End Try
        descargaUpgrades()

    End Sub

    ''' <summary>
    ''' Reads the last applied key from azuretables.upgrades, asks the cloud for upgrades with it,
    ''' then applies each one in document order and stores its key after it succeeds, so the next
    ''' run starts from the last success.
    ''' </summary>
    Sub descargaUpgrades()
        Dim xmd As New System.Xml.XmlDocument()

        Dim t = sql.SQLTable("SELECT * FROM azuretables", ConnectionString)
        Dim rKey As String = ""
        ' An empty table or a null or empty column falls back to a fixed starting key;
        ' concatenating with "" turns DBNull into an empty string first.
        If t.Rows.Count = 0 Then
            rKey = "2016-01-01"
        Else
            If String.IsNullOrEmpty("" & t.Rows(0).Item("upgrades")) Then
                rKey = "2016-01-01"
            Else
                rKey = t.Rows(0).Item("upgrades")
            End If
        End If

        Console.WriteLine(rKey)

        Dim p = sq.getUpgrades(rKey)

        ' Any occurrence of "Error" in the response is taken as failure, and the XML is not
        ' parsed.
        If p.IndexOf("Error") >= 0 Then
            Console.WriteLine("ERROR: " & p)
            Exit Sub
        End If
        Console.WriteLine(p)
        xmd.LoadXml(p)

        ' Only child nodes named "upgrades" are processed; every other node is skipped.
        For Each xc As Xml.XmlNode In xmd.DocumentElement.ChildNodes
            If xc.Name.Trim = "upgrades" Then
                Dim rk As String = xc.Attributes("RowKey").InnerText
                Dim res As String = ""
                Try
                    ' A successful download returns "Ok." followed by the package file name, e.g.
                    ' "Ok.pkg.db" gives startUpgrade "pkg.db".
                    res = sq.getUpgrade(rk, AppPath & "\SourceScript")  'SOURCESCRIPT NOMBRE DEL FOLDER EN DONDE SE ALMACENAN LOS ARCHIVOS TEMPORALMENTE.  Debe de existir, o marca error.
                    If res.StartsWith("Ok.") Then
                        Dim up As String = startUpgrade(res.Substring(3))
                        ' startUpgrade returns "" when no action ran; like "Ok.", that keeps the
                        ' download result. Any other text replaces res so the check below fails.
                        If up <> "" AndAlso up <> "Ok." Then res = up
                    End If
                Catch ex As Exception
                    res = "Error al hacer upgrade: " & ex.ToString()
                    logErrorFile(res)
                End Try
                ' Stops at the first failure without saving its key, so that upgrade is tried
                ' again next time.
                If Not res.StartsWith("Ok.") Then
                    Console.WriteLine(res)
                    Exit For
                End If


                ' The table is queried again because the first read may have been empty; it
                ' updates every row if any exist, and otherwise inserts one.
                t = sql.SQLTable("SELECT * FROM azuretables", ConnectionString)
                If t.Rows.Count > 0 Then
                    Console.WriteLine(sql.SQLExec("UPDATE azuretables SET upgrades = '" & rk.Replace("'", "''") & "'"))
                Else
                    Console.WriteLine(sql.SQLExec("INSERT azuretables (upgrades) VALUES ('" & rk.Replace("'", "''") & "')"))
                End If
                Console.WriteLine(res)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the package as a SQLite file and runs its act rows in id order, choosing a handler by
    ''' type. Unknown types are skipped and leave err unchanged. The first result other than "Ok."
    ''' stops the loop and is returned. On success the device record is stamped with the file name
    ''' and time.
    ''' </summary>
    Function startUpgrade(ByVal sFile As String) As String
        Dim err As String = ""
        Dim sNext As String = AppPath & "\SourceScript\" & sFile

        Dim conectString = "Data Source=" & sNext & ";Version=3;BinaryGUID=False;"
        sqlite.SetConnection(conectString)

        Dim t = sqlite.SQLTable("SELECT * FROM act ORDER BY id", conectString)


        For Each r As DataRow In t.Rows
            Select Case r.Item("type")
                Case "SQLServer"
                    err = sql.SQLExec(r.Item("code"))
                    If err <> "Ok." Then logErrorFile(err) : Exit For
                Case "forma"
                    err = procesaForma(r)
                    Console.WriteLine(err)
                    If err = "Ok." Then

                    Else
                        logErrorFile(err)
                        Exit For
                    End If
                Case "Programa", "Reporte MRT", "Graficos", "Programa .NET", "Reporte", "Formato"
                    err = procesaProceso(r)
                    Console.WriteLine(err)
                    If err = "Ok." Then

                    Else
                        logErrorFile(err)
                        Exit For
                    End If

                Case "file"
                    err = procesaArchivo(r)
                    Console.WriteLine(err)
                    If err = "Ok." Then

                    Else
                        logErrorFile(err)
                        Exit For
                    End If
            End Select
        Next

        If err <> "" AndAlso err <> "Ok." Then Return err
        Dim dd As New SQLCloudV24.dispositivo(sq, tCfd_datos.Rows(0).Item("iddispositivo").ToString.Trim)
        dd.obtenerdispositivo()
        ' If the device lookup fails, the failure is only logged and err ("" or "Ok.") is
        ' returned, so the upgrade still counts as applied.
        If dd.mensaje <> "Ok." Then
            logErrorFile(dd.mensaje)
            Return err
        End If
        dd.fechaActualizacion = sFile & "-->" & Now.ToString("yyyy-MM-dd HH:mm:ss")
        dd.insertOrUpdate()
        logErrorFile("Upgrade procesado: " & sFile & " " & err)
        Return err
    End Function

    ''' <summary>
    ''' Inserts or updates the formasdelta row named by the action. Existence is checked through
    ''' scriptsConnectionString. Exceptions come back as "Error:" text, so startUpgrade stops.
    ''' </summary>
    Function procesaForma(r As DataRow) As String
        Try
            Dim nDelta = sql.SQLTable("SELECT * FROM formasdelta WHERE forma = '" & r.Item("name").ToString.Replace("'", "''") & "'", scriptsConnectionString)
            sql.Reset()
            If nDelta.Rows.Count = 0 Then
                sql.CreateInsert("formasdelta")
            Else
                sql.CreateUpdate("formasdelta", "forma = '" & r.Item("name").ToString.Replace("'", "''") & "'")
            End If
            sql.AddField("codigo", r.Item("code"))
            sql.AddField("descrip", r.Item("description"))
            sql.AddField("forma", r.Item("name"))
            sql.AddField("frm", r.Item("frm"))
            sql.AddField("usuario", Uid)
            sql.AddField("usufecha", Now)
            sql.AddField("usuhora", Now.ToString("HH:mm:ss"))

            Return sql.Exec()
        Catch c As Exception
            Return "Error:" & c.ToString
        End Try

    End Function

    ''' <summary>
    ''' Does the same upsert on formatosdelta for program and report types. It stores the action
    ''' type as tipo, leaves grupo blank, calls CreateQuery before Exec and logs the name with its
    ''' result.
    ''' </summary>
    Function procesaProceso(r As DataRow) As String
        Try
            Dim nDelta = sql.SQLTable("SELECT * FROM formatosdelta WHERE formato = '" & r.Item("name").ToString.Replace("'", "''") & "'", scriptsConnectionString)
            sql.Reset()
            If nDelta.Rows.Count = 0 Then
                sql.CreateInsert("formatosdelta")
            Else
                sql.CreateUpdate("formatosdelta", "formato = '" & r.Item("name").ToString.Replace("'", "''") & "'")
            End If
            sql.AddField("codigo", "" & r.Item("code").ToString)
            sql.AddField("descrip", "" & r.Item("description").ToString)
            sql.AddField("formato", "" & r.Item("name").ToString)

            sql.AddField("grupo", "")

            sql.AddField("catalogo", "" & r.Item("catalogo").ToString)
            sql.AddField("referencias", "" & r.Item("referen").ToString)
            sql.AddField("tipo", "" & r.Item("type").ToString)
            sql.AddField("usuario", Uid)
            sql.AddField("usufecha", Now)
            sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
            sql.CreateQuery()
            Dim res = sql.Exec()
            logErrorFile("Guardando: " & r.Item("name") & " -->" & res)
            Return res
        Catch c As Exception
            Return "Error:" & c.ToString
        End Try
    End Function


    ''' <summary>
    ''' The description is the target path with {app} replaced, e.g. "{app}\x.dll" becomes
    ''' AppPath\x.dll; code is Base64 that is decoded and written over any existing file. Bad Base64
    ''' or a missing folder returns "Error:".
    ''' </summary>
    Function procesaArchivo(r As DataRow) As String
        Try
            Dim nPath = r.Item("description").ToString.Replace("{app}", AppPath)
            System.IO.File.WriteAllBytes(nPath, Convert.FromBase64String(r.Item("code")))
            Return "Ok."
        Catch ex As Exception
            Return "Error:" & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Appends to one log file per day, named Log plus yyyyMMdd, in AppPath. Write failures are
    ''' ignored, and the text is always echoed to the console.
    ''' </summary>
    Sub logErrorFile(sData As String)
        Dim pFilename As String

        sData &= vbCrLf
        pFilename = String.Format("{0}\Log{1:yyyyMMdd}.txt",
                                  AppPath,
                                  Now)
        Try
            File.AppendAllText(pFilename, Now.ToString & " --- " & sData)
        Catch
        End Try

        Console.Write(sData)
    End Sub
End Class
