' Sends each customer with an open balance a PDF account statement by email, at most once per
' address per day, on the weekday set for that customer. Main prepares the schema through
' ActualizaDB, starts the mail service with credentials from cfd_datos, selects today's customers
' and calls EnviaCliente for each address not yet logged in EdoCuentaEnviado for today.
' EnviaCliente refills the shared EdoCuentaDatos table with one customer's open documents, renders
' and exports the report, mails the PDF, logs the send and deletes the file. ConnectionString,
' AppPath and MyParameters are read throughout and need values before Main runs. Failures go to a
' daily log file instead of being thrown.
Imports SQLCloudV24
Imports System.IO
Imports System.Data.SqlClient


Public Class MainClass
    '-----------------------------------------------------------------------------------------------
    '   GENERALES
    '-----------------------------------------------------------------------------------------------
    Public MyParameters As String = "" 'los parametros separados por ?
    ''' <summary>
    ''' SQL Server connection string used by every query, insert and report load in this class.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Mail service object; Main starts it with the stored credentials and EnviaCliente sends
    ''' through it.
    ''' </summary>
    Public sqlCloudNew As New SQLCloud
    ''' <summary>
    ''' The schema statements in ActualizaDB run through this helper's ExecSQL, not through this
    ''' class's own ExecSQL.
    ''' </summary>
    Public sql As New GlobalFunctions
    Public Parent 'no es utilizado en el addin
    ''' <summary>
    ''' Base folder for the report template, the EstadoCuenta PDF folder and the Temp log folder.
    ''' </summary>
    Public AppPath As String = ""
    ''' <summary>
    ''' Company name read from econfig in Main and passed to the report as the Empresa variable.
    ''' </summary>
    Public sEmpresa As String = ""
    ''' <summary>
    ''' Value of the UID parameter, stored as the sender in each EdoCuentaEnviado row.
    ''' </summary>
    Public sUsuario As String = ""


    Sub Main()

        'Aquí iniciará el servicio y deberá hacer 
        Try

            ' ObtieneParametro only looks at MyParameters; a missing UID leaves the user empty.
            sUsuario = ObtieneParametro("UID")
            ' Dropping the work table before ActualizaDB makes it be recreated with the current
            ' columns. On a first run the drop fails; ExecSQL logs it and returns, and Main goes
            ' on.
            ExecSQL("drop table  EdoCuentaDatos", ConnectionString)
            ActualizaDB()
            Dim rsCliente = SQLTable("SELECT * FROM cfd_datos", ConnectionString)
            Dim rsSucursal = SQLTable("select empresa from econfig", ConnectionString)
            ' Only the first econfig row is used. An empty econfig throws here and lands in the
            ' outer Catch.
            sEmpresa = rsSucursal.Rows(0).Item("Empresa")

            ' Without a cfd_datos row there are no mail credentials, so nothing is sent.
            If rsCliente.Rows.Count = 0 Then Exit Sub

            Console.WriteLine(rsCliente.Rows(0).Item("usuarioAzure").ToString())
            sqlCloudNew.StartSQLCloud(rsCliente.Rows(0).Item("usuarioAzure").ToString(), rsCliente.Rows(0).Item("passwordAzure").ToString())
            ' A non-empty error message after StartSQLCloud means the service did not start, and
            ' the run stops before any customer is read.
            If Not String.IsNullOrEmpty(sqlCloudNew.errorMensaje()) Then
                logErrorFile("Error en SERVICIO: " & sqlCloudNew.errorMensaje())
                Exit Sub
            End If

            ' Picks customers with an email, at least one cobranza row with saldo above 1, and
            ' DiaEnviar equal to today's weekday name. The "dddd" format uses the current culture,
            ' so DiaEnviar must hold names in that language. GROUP BY turns a customer with
            ' several open rows into one row.
            Dim dt = SQLTable("SELECT clients.cliente, clients.nombre, clients.correo, clients.emailcobranza FROM clients INNER JOIN cobranza ON clients.cliente = cobranza.cliente WHERE clients.correo <> '' AND cobranza.saldo > 1 and Clients.DiaEnviar = '" & Now.Date.ToString("dddd") & "' GROUP BY clients.cliente, clients.nombre, clients.correo,  clients.emailcobranza ORDER BY clients.cliente", ConnectionString)

            If dt.Rows.Count = 0 Then Exit Sub
            Dim correos As String()
            Dim correosCobranza As String()
            Dim i As Integer
            'aquí ya tengo que sacar el último correo enviado por cliente
            For i = 0 To dt.Rows.Count - 1
                ' Each field may hold several addresses separated by ";". Blank entries, such as
                ' the one after a trailing ";", are skipped below.
                correos = dt.Rows(i).Item("correo").ToString().Split(";")
                correosCobranza = dt.Rows(i).Item("emailcobranza").ToString().Split(";")

                Dim x As String
                Dim z As String
                Console.WriteLine(dt.Rows(i).Item("correo").ToString())
                Console.WriteLine(dt.Rows(i).Item("emailcobranza").ToString())
                For Each x In correos
                    Console.WriteLine(x)
                    If x.Trim <> "" Then
                        ' Skips an address already logged today for this customer, so a second run
                        ' on the same day does not resend. Doubling quotes keeps the values inside
                        ' the SQL literals.
                        Dim dtEnviado = SQLTable("select * from EdoCuentaEnviado where usufecha = '" & Now.ToString("yyyyMMdd") & "' and cliente='" & Replace(dt.Rows(i).Item("cliente").ToString(), "'", "''") & "' and correo='" & Replace(x.Trim, "'", "''") & "'", ConnectionString)
                        If dtEnviado.Rows.Count = 0 Then
                            EnviaCliente(dt.Rows(i).Item("cliente"), dt.Rows(i).Item("nombre"), x.Trim)
                        End If
                    End If

                Next

                ' Collection addresses get the same check. An address also listed in correo is
                ' skipped here if the first loop logged a successful send for it.
                For Each z In correosCobranza
                    Console.WriteLine(z)
                    If z.Trim <> "" Then
                        Dim dtEnviado = SQLTable("select * from EdoCuentaEnviado where usufecha = '" & Now.ToString("yyyyMMdd") & "' and cliente='" & Replace(dt.Rows(i).Item("cliente").ToString(), "'", "''") & "' and correo='" & Replace(z.Trim, "'", "''") & "'", ConnectionString)
                        If dtEnviado.Rows.Count = 0 Then
                            EnviaCliente(dt.Rows(i).Item("cliente"), dt.Rows(i).Item("nombre"), z.Trim)
                        End If
                    End If
                Next

            Next

        Catch ex As Exception
            ' Only exceptions from Main's own steps arrive here, and they end the run.
            ' EnviaCliente catches its own errors.
            logErrorFile("Error en main :" & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Builds and mails one customer's statement. EdoCuentaDatos is emptied and refilled with this
    ''' customer only, because the report reads the whole table. Errors are logged and the
    ''' connection is closed in Finally, so the caller carries on with the next address.
    ''' </summary>
    Public Sub EnviaCliente(ByVal Cliente As String, ByVal Nombre As String, ByVal Correo As String)
        'aquí tengo que poner la informacióm del estado de cuenta
        Dim connection As New SqlConnection()
        Try
            Dim sWhereSQL = " AND cobranza.cliente = '" + Replace(Cliente, "'", "''") + "'"
            Dim command As SqlCommand
            Dim rp As New ReportesCLOUD
            Dim sConsulta As String
            Dim pathPDF As String = ""
            Dim TituloEdocta As String = ""

            ' Open documents of this customer (saldo above 1), oldest first. Each row becomes one
            ' statement line.
            Dim rs = SQLTable("Select cobranza.Venta, Concat(cobranza.tipo_doc, ' ', cobranza.No_referen) As Documento, cobranza.Importe As Total, cobranza.fecha as f_emision, Cobranza.Saldo, Cobranza.Cobranza " &
                              "From Cobranza Where Cobranza.Saldo > 1 " + sWhereSQL + " Order By Cobranza.Fecha, Cobranza.cobranza", ConnectionString)
            connection.ConnectionString = ConnectionString
            connection.Open()
            command = connection.CreateCommand()
            ' Removes the previous customer's lines before this customer's are inserted.
            command.CommandText = "DELETE FROM EdoCuentaDatos"
            command.ExecuteNonQuery()

            Dim FechaFac As Date
            Dim dias As Integer
            Dim diferencia
            Dim totalcobrado As Double
            Dim fechapago As String


            For i As Integer = 0 To rs.Rows.Count - 1

                FechaFac = DateTime.Parse(rs.Rows(i).Item("F_Emision"))
                ' Same-day documents get 0 directly. A zero TimeSpan prints as "00:00:00", only 8
                ' characters, so the trimming below would fail on it.
                If FechaFac = Now.Date Then
                    dias = 0
                Else
                    diferencia = (Now.Date - DateTime.Parse(rs.Rows(i).Item("F_Emision")))
                    ' A whole-day TimeSpan prints as "d.hh:mm:ss". Cutting the last 9 characters
                    ' (".00:00:00") leaves the day count: 12 days gives "12.00:00:00", then "12",
                    ' which goes into the Integer.
                    dias = diferencia.ToString().Substring(0, (diferencia.ToString().Length - 9))
                End If

                Console.WriteLine(dias)

                fechapago = ""
                totalcobrado = 0


                ' Payments ("A" rows) are summed per date. fechapago keeps the date of the last
                ' row read, which is the latest date because the query orders by it.
                Dim dtAbonos = SQLTable("Select Sum(Importe) as importe , fecha From Cobdet Where Cobranza = " & rs.Rows(i).Item("Cobranza") & " And Cargo_ab = 'A' Group By FECHA Order By FECHA ", ConnectionString)
                ' totalcobrado adds up the per-date sums. A document with no payments keeps 0 and
                ' an empty f_abono.
                For j As Integer = 0 To dtAbonos.Rows.Count - 1


                    totalcobrado = (Val2(totalcobrado) + Val2(dtAbonos.Rows(j).Item("importe")))
                    fechapago = DateTime.Parse(dtAbonos.Rows(j).Item("Fecha")).ToString("dd-MM-yyyy")

                Next


                ' Parameters carry the values, so names and documents need no quoting. Amounts
                ' pass through Val2, which turns values it cannot parse into 0.
                command.CommandText = "INSERT INTO EdoCuentaDatos(cliente, nombre, venta, documento, total, saldo, dias, abonos, f_emision, f_abono) VALUES (@cliente, @nombre, @venta, @documento, @total, @saldo, @dias, @abonos, @f_emision, @f_abono)"

                command.Parameters.Clear()
                command.Parameters.AddWithValue("cliente", Cliente)
                command.Parameters.AddWithValue("nombre", Nombre)
                command.Parameters.AddWithValue("venta", Val2(rs.Rows(i).Item("venta")))
                command.Parameters.AddWithValue("documento", rs.Rows(i).Item("documento"))
                command.Parameters.AddWithValue("total", Val2(rs.Rows(i).Item("total")))
                command.Parameters.AddWithValue("saldo", Val2(rs.Rows(i).Item("saldo")))
                command.Parameters.AddWithValue("dias", Val2(dias))
                command.Parameters.AddWithValue("abonos", Val2(totalcobrado))
                ' Dates are stored as "dd-MM-yyyy" text, exactly the 10 characters the
                ' EdoCuentaDatos columns allow.
                command.Parameters.AddWithValue("f_emision", DateTime.Parse(rs.Rows(i).Item("F_Emision")).ToString("dd-MM-yyyy"))
                command.Parameters.AddWithValue("f_abono", fechapago)

                command.ExecuteNonQuery()
                command.Parameters.Clear()
                command.Dispose()

            Next


            TituloEdocta = "Estado de cuenta al día " & Now.Date.ToString("dd/MM/yyyy")
            sConsulta = "SELECT * FROM EdoCuentaDatos "
            ' The template comes from AppPath\mrt. ReportQuery then gets the name cobranza and the
            ' query over EdoCuentaDatos.
            rp.LoadReport(AppPath + "\mrt\Cobranza.mrt")
            rp.limpiaDatos()
            rp.descativaSalvar()

            Dim Msg = rp.ReportQuery("cobranza", sConsulta, ConnectionString)
            rp.SincronizaDatos()


            ' The report calls return the text "Ok." on success. Any other text skips the export
            ' and the send.
            If Msg = "Ok." Then


                rp.AddVariable("Titulo1", TituloEdocta)
                rp.AddVariable("Empresa", sEmpresa)

                ' The file name is the customer key followed by today's date as ddMMyyyy, so each
                ' customer has one file name per day.
                pathPDF = AppPath + "\EstadoCuenta\" + Cliente + Now.Date.ToString("ddMMyyyy") + ".pdf"
                If Not System.IO.Directory.Exists(AppPath + "\EstadoCuenta") Then
                    System.IO.Directory.CreateDirectory(AppPath + "\EstadoCuenta")
                End If

                Msg = rp.ExportToPDF(pathPDF)

                If Msg = "Ok." Then
                    ' Only an "Ok." result is logged as sent. A failed send leaves no row, so a
                    ' later run on the same day tries that address again.
                    Dim enviado = sqlCloudNew.enviaCorreo("FenriBex POS - Cobranza ", "" & Correo, Nombre, "Estado de cuenta", "<h4>Estimado cliente, Adjunto encontrará su estado de cuenta actual<br>Agradecemos su preferencia.</h4>", True, "" & pathPDF, "")

                    If enviado = "Ok." Then
                        command.CommandText = "INSERT INTO EdoCuentaEnviado (Cliente, usuario, usuhora, usufecha,correo) VALUES (@cliente, @Usuario, @usuhora, @usufecha, @correo)"
                        command.Parameters.Clear()
                        command.Parameters.AddWithValue("cliente", Cliente)
                        command.Parameters.AddWithValue("Usuario", sUsuario)
                        command.Parameters.AddWithValue("usuhora", Now.ToString("HH:mm:ss"))
                        ' usufecha is written in the same yyyyMMdd form that Main compares
                        ' against, so the same-day check finds this row.
                        command.Parameters.AddWithValue("usufecha", Now.Date.ToString("yyyyMMdd"))
                        command.Parameters.AddWithValue("correo", Correo)
                        command.ExecuteNonQuery()
                        command.Parameters.Clear()
                        command.Dispose()

                    End If
                End If

            End If

            ' The PDF is deleted whether or not the mail went out. If the report step failed,
            ' pathPDF is still empty and this check is false.
            If System.IO.File.Exists("" & pathPDF) = True Then
                System.IO.File.Delete("" & pathPDF)
            End If

            connection.Close()
        Catch ex As Exception
            logErrorFile("Error al cargar reporte: " & ex.ToString)
        Finally
            ' Runs on both paths. Closing a connection that is already closed is allowed.
            connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Creates or upgrades the two tables and their indexes. Each statement checks first whether
    ''' its object exists, so running this on every start changes nothing once the schema is in
    ''' place. An exception that reaches this method is logged and the remaining steps are skipped.
    ''' </summary>
    Public Sub ActualizaDB()
        Dim sql1 As String
        Dim sql2 As String

        Try

            'se configura en la base de datos  
            'copiar la tabala del estado de cuenta del PoS y acondicionarla
            sql1 = ""
            sql2 = ""

            sql1 = "If not exists(select * from sys.tables "
            sql1 += "WHERE name = N'EdoCuentaEnviado' AND type = 'U') "
            sql1 += "CREATE TABLE [EdoCuentaEnviado]("
            sql1 += "[Consec] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY, "
            sql1 += "[Cliente] [nvarchar](20) NULL, "
            sql1 += "[Usuario] [nvarchar](50) NULL, "
            sql1 += "[usufecha] [datetime] NULL, "
            sql1 += "[usuhora] [nvarchar](10) NULL "
            sql1 += ")"
            sql.ExecSQL(sql1, ConnectionString)

            'Manejando el INDEX
            sql.ExecSQL("IF NOT EXISTS (SELECT * FROM sys.indexes  WHERE name = 'sys_EdoCuentaEnviado_Consec' AND object_id = OBJECT_ID('EdoCuentaEnviado')) " +
                        "CREATE INDEX [sys_EdoCuentaEnviado_Consec] ON [dbo].[EdoCuentaEnviado] (Consec)", ConnectionString)
            sql.ExecSQL("IF NOT EXISTS (SELECT * FROM sys.indexes  WHERE name = 'sys_EdoCuentaEnviado_Cliente' AND object_id = OBJECT_ID('EdoCuentaEnviado')) " +
                        "CREATE INDEX [sys_EdoCuentaEnviado_Cliente] ON [dbo].[EdoCuentaEnviado] (Cliente)", ConnectionString)
            sql.ExecSQL("IF NOT EXISTS (SELECT * FROM sys.indexes  WHERE name = 'sys_EdoCuentaEnviado_Usuario' AND object_id = OBJECT_ID('EdoCuentaEnviado')) " +
                        "CREATE INDEX [sys_EdoCuentaEnviado_Usuario] ON [dbo].[EdoCuentaEnviado] (Usuario)", ConnectionString)
            sql.ExecSQL("IF NOT EXISTS (SELECT * FROM sys.indexes  WHERE name = 'sys_EdoCuentaEnviado_usufecha' AND object_id = OBJECT_ID('EdoCuentaEnviado')) " +
                        "CREATE INDEX [sys_EdoCuentaEnviado_usufecha] ON [dbo].[EdoCuentaEnviado] (usufecha)", ConnectionString)
            sql.ExecSQL("IF NOT EXISTS (SELECT * FROM sys.indexes  WHERE name = 'sys_EdoCuentaEnviado_usuhora' AND object_id = OBJECT_ID('EdoCuentaEnviado')) " +
                        "CREATE INDEX [sys_EdoCuentaEnviado_usuhora] ON [dbo].[EdoCuentaEnviado] (usuhora)", ConnectionString)

            ' Adds Correo to tables created without it. The column has to exist before the index
            ' on the next statement can be built.
            sql.ExecSQL("If NOT exists (select * from INFORMATION_SCHEMA.COLUMNS where TABLE_NAME='EdoCuentaEnviado' and COLUMN_NAME='Correo')ALTER TABLE EdoCuentaEnviado ADD Correo nvarchar(50)", ConnectionString)

            sql.ExecSQL("IF NOT EXISTS (SELECT * FROM sys.indexes  WHERE name = 'sys_EdoCuentaEnviado_Correo' AND object_id = OBJECT_ID('EdoCuentaEnviado')) " +
                        "CREATE INDEX [sys_EdoCuentaEnviado_Correo] ON [dbo].[EdoCuentaEnviado] (Correo)", ConnectionString)

            ' These columns match the INSERT in EnviaCliente. Main drops this table just before,
            ' so a column change here takes effect in the same run.
            sql2 = "If not exists(select * from sys.tables "
            sql2 += "WHERE name = N'EdoCuentaDatos' AND type = 'U') "
            sql2 += "CREATE TABLE [dbo].[EdoCuentaDatos]("
            sql2 += "[cliente] [nvarchar](20), "
            sql2 += "[nombre] [nvarchar](100), "
            sql2 += "[venta] [integer],"
            sql2 += "[documento] [nvarchar](20),"
            sql2 += "[total] [FLOAT], "
            sql2 += "[saldo] [float], "
            sql2 += "[dias] [integer], "
            sql2 += "[abonos] [float], "
            sql2 += "[f_emision] [NVARCHAR](10), "
            sql2 += "[f_abono] [NVARCHAR](10) "
            sql2 += ")"
            sql.ExecSQL(sql2, ConnectionString)


        Catch ex As Exception
            logErrorFile("Error al actualizar la base de datos: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Parses with Decimal.Parse in the current culture. Any value that cannot be converted or
    ''' parsed, such as DBNull or empty text, gives 0 instead of an error.
    ''' </summary>
    Public Function Val2(ByVal s As Object) As Decimal
        Try
            Val2 = Decimal.Parse(s)
        Catch
            Val2 = 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the first result table of a query. The adapter opens and closes the connection
    ''' itself. CommandTimeout is in seconds, so 120000 allows about 33 hours. A statement with no
    ''' result set leaves no table, and index 0 throws to the caller.
    ''' </summary>
    Public Function SQLTable(sSQL As String, strConn As String) As DataTable
        Using da As New SqlDataAdapter(sSQL, strConn)
            Dim ds As New DataSet
            da.SelectCommand.CommandTimeout() = 120000
            da.Fill(ds)
            Return ds.Tables(0)
        End Using
    End Function

    ''' <summary>
    ''' Runs one statement and reports the outcome as text: "Ok." on success, otherwise the
    ''' exception text after logging it. Callers are never interrupted by a failure here.
    ''' </summary>
    Public Function ExecSQL(ByVal SQL As String, ByVal ConnectionString As String) As String
        Dim connection As SqlConnection
        Dim command

        Try
            connection = New SqlConnection()
            connection.ConnectionString = ConnectionString
            connection.Open()
            command = connection.CreateCommand()
            command.CommandText = SQL
            command.ExecuteNonQuery()
            command.Dispose()
            connection.Close()
            connection.Dispose()
            Return "Ok."
        Catch ex As Exception
            logErrorFile("Error en función ExecSQL: " & SQL & " ---- " & ex.ToString)
            Return ex.ToString
        Finally
            If connection IsNot Nothing Then connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads a value from MyParameters laid out as "?name=value?name=value". Names are compared
    ''' without regard to case, and a missing name returns "". For "?UID=ana?EMP=1" and UID: x is 0
    ''' and z is 4, Mid(s,2,3) gives "UID", and s becomes "ana?EMP=1", which is cut at the next "?"
    ''' to "ana".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim s As String = MyParameters
        Dim z As Integer
        Dim x As Integer
        Dim lEsParametro As Boolean = True
        Dim strValor As String
        If MyParameters = "" Then
            Return ""
        End If
        Do While lEsParametro
            x = s.IndexOf("?")
            z = s.IndexOf("=")
            If (x >= 0 And z >= 0) Then
                ' Taking z-1 characters from position x+2 yields the name only when "?" is at
                ' index 0. The skip below keeps it there by cutting s to start at the next "?".
                strValor = Mid(s, x + 2, z - 1)

                If UCase(strValor) = UCase(strParametro) Then
                    lEsParametro = False
                    x = z + 2
                    s = Mid(s, x)
                    z = s.IndexOf("?")
                    If z >= 0 Then
                        s = Mid(s, 1, z)
                    End If
                Else

                    ' On a mismatch, s moves past this "=" and is then cut to start at the next
                    ' "?" if another pair follows. For EMP in the example, s goes from "ana?EMP=1"
                    ' to "?EMP=1".
                    s = Mid(s, z + 2)
                    x = s.IndexOf("?")
                    z = s.IndexOf("=")


                    If (x >= 0 And z >= 0) Then
                        s = Mid(s, x + 1)
                    Else

                        lEsParametro = False
                        s = ""
                    End If
                End If
            Else
                lEsParametro = False
                s = ""
            End If
        Loop

        Return s

    End Function

    ''' <summary>
    ''' Appends to a log file named with today's date under AppPath\Temp, one file per day. Write
    ''' failures are ignored, and the line is still echoed to the console.
    ''' </summary>
    Public Sub logErrorFile(sData As String)

        sData = sData + vbCrLf
        Dim ErrorFile As String = String.Format("{0}\Temp\LogEnviaEstadoCuenta{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            File.AppendAllText(ErrorFile, Now.ToString + " --- " + sData)
        Catch
        End Try
        Console.Write(Now.ToString + " --- " + sData)
    End Sub

End Class
