' Compares daily sales totals from a cloud SQLite store with those in a local SQL Server database,
' storing both side by side in a comparativoventas table in the cloud store. Main calls
' iniciaComparacion, which reads cloud credentials from cfd_datos and opens the cloud connection.
' It then runs two passes keyed by device and date: the first writes cloud totals to totalnube,
' and the second writes local totals to totaltienda. ConnectionString has to be set before Main
' runs.
Imports SQLCloudV24
Public Class MainClass

    Public ConnectionString = ""
    Public sql As New SQLCloudV24.SQLServerTools
    Public sqlite As New SQLCloudV24.SQLCloud
    ''' <summary>
    ''' Folder where logErrorFile creates its daily log files.
    ''' </summary>
    Public AppPath As String = ""

    Sub Main()
        Try
            iniciaComparacion()

        Catch e As Exception
            Console.WriteLine(e.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Each optional date narrows the comparison to one day. strFecha filters the cloud
    ''' fechaEmision and strFechaSQL filters the local F_EMISION. Single quotes are doubled so the
    ''' value stays inside the SQL literal, and an empty string keeps every date.
    ''' </summary>
    Sub iniciaComparacion(Optional strFecha As String = "", Optional strFechaSQL As String = "")
        Dim fechaNube As String = ""
        Dim fechaLocal As String = ""

        If strFecha <> "" Then
            fechaNube = "AND fechaEmision = '" & Replace(strFecha, "'", "''") & "'"
        End If

        If strFechaSQL <> "" Then
            fechaLocal = "AND f_emision = '" & Replace(strFechaSQL, "'", "''") & "'"
        End If
        Dim tablaNube = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

        ' With no cfd_datos row there are no credentials, so nothing is compared.
        If tablaNube.Rows.Count = 0 Then
            Exit Sub
        End If

        ' Only the first row's credentials are used.
        sqlite.StartSQLCloud(tablaNube.Rows(0)("usuarioazure"), tablaNube.Rows(0)("passwordazure"))

        If Not sqlite.authorizedAccess Then
            Console.WriteLine("No se pudo iniciar la nube")
            Exit Sub
        End If

        sqlite.SQLExec("CREATE TABLE comparativoventas (dispositivo TEXT, fecha TEXT, totalnube NUMERIC, totaltienda NUMERIC)")
        sqlite.SQLExec("CREATE INDEX comparativoventas_dispositivo_fecha ON comparativoventas (dispositivo, fecha)")

        ' Totals are summed per device and day for one fixed device, so the loop below handles one
        ' row per date.
        Dim dtVentasCloud = sqlite.SQLSelectAsDataTable("SELECT dispositivo, fechaEmision, SUM( CAST( total AS float) ) As 'total' FROM ventasacumuladas WHERE dispositivo = '10e59189-6bd9-462d-919f-fb21abdeb9b1' " & fechaNube & " GROUP BY dispositivo, fechaEmision ORDER BY fechaEmision")

        For Each rwVentasCloud As DataRow In dtVentasCloud.Rows
            Dim dtComparaDatos = sqlite.SQLSelectAsDataTable("SELECT * FROM comparativoventas WHERE dispositivo = '" & rwVentasCloud("dispositivo") & "' AND fecha = '" & rwVentasCloud("fechaEmision") & "'")

            ' A lookup error ends the whole run, and rows already written stay in place.
            If sqlite.errorMensaje <> "" Then
                Console.WriteLine(sqlite.errorMensaje)
                Exit Sub
            End If
            sqlite.Reset()
            ' A new device/date pair is inserted and an existing one is updated. Only totalnube is
            ' set, so any totaltienda already stored is kept.
            If dtComparaDatos.Rows.Count = 0 Then
                sqlite.CreateInsert("comparativoventas")
            Else
                sqlite.CreateUpdate("comparativoventas", "dispositivo = '" & rwVentasCloud("dispositivo") & "' AND fecha = '" & rwVentasCloud("fechaEmision") & "'")
            End If
            sqlite.AddField("dispositivo", rwVentasCloud("dispositivo"))
            sqlite.AddField("fecha", rwVentasCloud("fechaEmision"))
            sqlite.AddField("totalnube", rwVentasCloud("total"))
            Dim resultadoSQLite As String = sqlite.Exec()
            ' Exec reports success as the exact text "Ok.". Any other result is printed together
            ' with the statement, and the run stops.
            If resultadoSQLite <> "Ok." Then
                Console.WriteLine(resultadoSQLite & " " & sqlite.SQL)
                Exit Sub
            End If
            Console.WriteLine("Procesando fecha nube: " & rwVentasCloud("fechaEmision") & " " & resultadoSQLite)
        Next

        ' Local totals add IMPORTE and IMPUESTO per day, counting only rows with estado CO and
        ' statusazure Ok.
        Dim tablaVentas = sql.SQLTable("SELECT F_EMISION, SUM(IMPORTE+IMPUESTO) As 'total' FROM ventas WHERE estado = 'CO' AND statusazure = 'Ok.' " & fechaLocal & " GROUP BY F_EMISION ORDER BY F_EMISION", ConnectionString)

        For Each rwTableVentas As DataRow In tablaVentas.Rows
            Dim fechaDia As Date = rwTableVentas("F_EMISION")

            ' The date is formatted as yyyy-MM-dd to build the text fecha key under the same fixed
            ' device used by the cloud pass.
            Dim dtVerificaFechaExistente = sqlite.SQLSelectAsDataTable("SELECT * FROM comparativoventas WHERE dispositivo = '10e59189-6bd9-462d-919f-fb21abdeb9b1' AND fecha = '" & fechaDia.ToString("yyyy-MM-dd") & "'")

            If sqlite.errorMensaje <> "" Then
                Console.WriteLine(sqlite.errorMensaje)
                Exit Sub
            End If

            sqlite.Reset()

            ' A new day gets the device and date fields. An existing day only has totaltienda
            ' changed, which keeps its totalnube.
            If dtVerificaFechaExistente.Rows.Count = 0 Then
                sqlite.CreateInsert("comparativoventas")
                sqlite.AddField("dispositivo", "10e59189-6bd9-462d-919f-fb21abdeb9b1")
                sqlite.AddField("fecha", fechaDia.ToString("yyyy-MM-dd"))
            Else
                sqlite.CreateUpdate("comparativoventas", "dispositivo = '10e59189-6bd9-462d-919f-fb21abdeb9b1' AND fecha = '" & fechaDia.ToString("yyyy-MM-dd") & "'")
            End If
            sqlite.AddField("totaltienda", rwTableVentas("total"))

            ' Unlike the cloud pass, the Exec result is only printed, so a failed write does not
            ' stop the loop.
            Console.WriteLine("Procesando fecha local: " & rwTableVentas("F_EMISION") & " " & sqlite.Exec())
        Next
        Console.WriteLine("Procedimiento terminado")
    End Sub

    Sub logErrorFile(ByVal sData As String)
        sData = sData & vbNewLine

        Dim strFileName As Object
        Dim strDatosLog As New SQLCloudV24.SQLCloudTools

        ' The file name is Log followed by the current date as yyyyMMdd, so each day's messages go
        ' to their own file under AppPath.
        strFileName = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath, Now)

        ' A failed write is ignored, so the message still reaches the console.
        Try
            System.IO.File.AppendAllText(strFileName, Now.ToString & " --- " & sData)

        Catch ex As Exception

        End Try
        Console.Write(sData)
    End Sub

End Class
