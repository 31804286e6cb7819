' Copies branch records from a cloud source into the local sucursal table. Main reads credentials
' from the first cfd_datos row, checks access, adds the needed table, index and columns, then
' calls iniciaImportacionSucursales. That method pages through remote records newer than the
' latest stored timestampAzure and passes each one to procesaSucursal, which inserts or updates
' it. logFile and logErrorFile write daily text files under AppPath\Temp and echo to the console.
Imports SQLCloudV24

Public Class MainClass
    ''' <summary>
    ''' Must be set before Main runs, because every SQLServerTools instance here connects with it.
    ''' </summary>
    Public ConnectionString As String = ""

    Public sql As New SQLServerTools
    Public AppPath As String
    Public nMovsinv As Long = 0
    Public nVentas As Long = 0
    Public nFlujo As Long = 0

    Public tr As System.Threading.Thread

    Public sc As New SQLCloud
    Public Sub Main()
        sql.SetConnection(ConnectionString)
        Try

            Dim dte As DataTable = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
            Dim usuarioAzure As String
            Dim passwordAzure As String
            ' Without a configuration row there are no credentials, so the import ends without
            ' logging anything.
            If dte.Rows.Count = 0 Then
                Exit Sub
            End If

            usuarioAzure = dte.Rows(0).Item("usuarioAzure")
            passwordAzure = dte.Rows(0).Item("passwordazure")
            sc.StartSQLCloud(usuarioAzure, passwordAzure)
            If sc.authorizedAccess() = False Then
                Exit Sub
            End If

            ' The results of these schema statements are not checked, so the run goes on whether
            ' each object is created or already exists.
            sql.Execute("CREATE TABLE azuretable (tablename NVARCHAR(50), fecha NVARCHAR(50) )")
            sql.Execute("CREATE INDEX azuretable_tablename_fecha ON azuretable (tablename, fecha)")

            sql.Execute("ALTER TABLE sucursal ADD latitud FLOAT")
            sql.Execute("ALTER TABLE sucursal ADD longitud FLOAT")
            sql.Execute("ALTER TABLE sucursal ADD marca NVARCHAR(50)")
            sql.Execute("ALTER TABLE sucursal ADD region NVARCHAR(50)")
            sql.Execute("ALTER TABLE sucursal ADD formato NVARCHAR(50)")

            sql.SQLExec("ALTER TABLE sucursal ADD timestampAzure nvarchar(50)")
            sql.SQLExec("ALTER TABLE sucursal ADD cerrado INT")

            iniciaImportacionSucursales()

        Catch ex As Exception
            logErrorFile("Error general: " & ex.ToString)
        End Try
    End Sub


    Public Sub iniciaImportacionSucursales()
        logFile("Inicia proceso de importación...")
        Dim nPagina As Integer
        Dim sql As New SQLServerTools
        sql.SetConnection(ConnectionString)

        Dim rssucursal As DataTable
        Dim sucursal As New sucursales(sc, sc.getAccount, "")
        nPagina = 0
        ' MAX works on this text column because procesaSucursal writes fixed-width UTC values
        ' whose text order matches time order. With no rows it yields DBNull, and the first branch
        ' requests every record with an empty filter.
        rssucursal = sql.SQLTable("SELECT MAX(timestampAzure) As timestamp FROM sucursal", sql.ConnectionString)
        Do
            Dim res As List(Of sucursales)
            If IsDBNull(rssucursal.Rows(0).Item("timestamp")) Then
                res = sucursal.obtenersucursales(sc, "")
            Else
                res = sucursal.obtenersucursales(sc, rssucursal.Rows(0).Item("timestamp").ToString)
            End If
            ' nPagina only numbers pages for the log, so the first batch logs "1--" followed by
            ' its record count.
            nPagina = nPagina + 1

            logFile("Registros encontrados SUCURSAL: " & CStr(nPagina) & "--" & res.Count.ToString)
            For Each r As sucursales In res
                Dim sResultado As String = procesaSucursal(r)
                ' The first failed save ends the whole import, and later records and pages wait
                ' for the next run.
                If sResultado <> "Ok." Then
                    logErrorFile("Error al salvar SUCURSAL: " & sResultado)
                    Exit Sub
                End If
            Next

            System.Windows.Forms.Application.DoEvents()
            ' Paging stops once the ContinuationTocken left on sucursal is Nothing.
            If sucursal.ContinuationTocken Is Nothing Then Exit Do
        Loop

    End Sub

    Public Function procesaSucursal(ByVal r As sucursales) As String
        ' A record without an ip counts as success, so it is skipped without stopping the import.
        If String.IsNullOrEmpty(r.ip) Then Return "Ok."
        System.Windows.Forms.Application.DoEvents()

        Dim n As Integer = 0
        Dim gl As New GlobalFunctions

        Dim sql As New SQLServerTools
        Dim rs As Object
        Dim res As String
        sql.SetConnection(ConnectionString)
        ' Doubling single quotes keeps the key literal inside the hand-built WHERE clauses, so a
        ' key A'1 becomes A''1. A null RowKey is treated as empty.
        Dim claveSucursal As String = If(r.RowKey, "").Replace("'", "''")
        'Query VERIFICA SI EXISTE LA sucursal
        rs = sql.SQLTable("SELECT sucursal FROM sucursal WHERE sucursal = '" & claveSucursal & "'", sql.ConnectionString)
        sql.Reset()
        ' An existing key leads to an update filtered on that key, otherwise to an insert. The
        ' AddField calls below fill whichever statement was started.
        If rs.Rows.Count = 0 Then
            sql.CreateInsert("sucursal")
        Else
            sql.CreateUpdate("sucursal", "sucursal = '" & claveSucursal & "'")
        End If

        sql.AddField("sucursal", r.RowKey)
        ' Every part of this format has a fixed width, which the MAX query in
        ' iniciaImportacionSucursales relies on.
        sql.AddField("timestampAzure", r.Timestamp.ToUniversalTime.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ"))

        sql.AddField("descrip", r.descripcion)
        sql.AddField("usuario", "USR")
        sql.AddField("usufecha", Now())
        sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
        sql.AddField("direccion", "")
        sql.AddField("ip", r.ip)
        Console.WriteLine("------------------->" & r.ip)
        sql.AddField("basedatos", r.basedatos)
        sql.AddField("passworddb", r.passworddb)
        sql.AddField("usuariodb", r.usuariodb)
        sql.AddField("driver", r.driver)
        sql.AddField("puerto", r.puerto)
        sql.AddField("precios", "")
        sql.AddField("ventas", "")
        sql.AddField("proveedor", "")
        sql.AddField("email", "")
        sql.AddField("cliente", "")
        sql.AddField("pais", "")
        sql.AddField("calle", "")
        sql.AddField("numeroexterior", "")
        sql.AddField("numerointerior", "")
        sql.AddField("colonia", "")
        sql.AddField("localidad", "")
        sql.AddField("municipio", "")
        sql.AddField("cp", "")
        sql.AddField("serie", "")
        sql.AddField("almacen", "1")
        sql.AddField("estado", "")
        sql.AddField("version", 0)
        sql.AddField("dispositivo", r.dispositivo)
        sql.AddField("latitud", r.latitud)
        sql.AddField("longitud", r.longitud)
        sql.AddField("marca", r.marca)
        sql.AddField("region", r.region)
        sql.AddField("formato", r.formato)
        sql.AddField("cerrado", r.cerrado)
        res = sql.SQLExec(sql.CreateQuery)
        ' Only the first three characters are compared. On failure the message carries the
        ' generated SQL text.
        If res.Substring(0, 3) <> "Ok." Then
            Return "Error: " & res & "-->" & sql.SQL
        Else

            Return "Ok."
        End If

    End Function

    ''' <summary>
    ''' File write errors are swallowed so logging never throws, and the message still reaches the
    ''' console.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)
        sData = sData & vbNewLine
        Dim title As String = String.Format("{0}\Temp\LogError{1:yyyyMMdd}.txt", AppPath, Now)

        Try
            System.IO.File.AppendAllText(title, Now.ToString() & " --- " & sData)
        Catch
        End Try
        System.Console.Write(Now.ToString() & " --- " & sData)
    End Sub

    Public Sub logFile(ByVal sData As String)
        sData = sData & vbNewLine
        Dim title As String = String.Format("{0}\Temp\Log{1:yyyyMMdd}.txt", AppPath, Now)

        Try
            System.IO.File.AppendAllText(title, Now.ToString() & " --- " & sData)
        Catch
        End Try
        System.Console.Write(Now.ToString() & " --- " & sData)

    End Sub

End Class
