' Applies pending product list rows to the catalog tables by reading every row of listasporaplicar
' whose aplicado is NULL and whose fechaAplicacion is on or before today. For each row it inserts
' or updates the product in prods, then its alternate code in clavesadd, then three branch price
' rows in sucprod. It then queues a message in mensajesparalanube and finally marks the row as
' applied. All statements go through the single shared sql builder, so each step calls Reset
' before building its own statement. Failures are written to a dated log file and to the console.
Imports SQLCloudV24

Public Class MainClass
    ''' <summary>
    ''' Used only to build the log file path, so an empty value leads to a path that begins at
    ''' "\Temp".
    ''' </summary>
    Public AppPath As String = ""
    ''' <summary>
    ''' startProcess passes this to SetConnection before running any query, so it must be set before
    ''' that call.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools

#Region "System"
    ''' <summary>
    ''' Any exception from startProcess is printed to the console instead of ending the process with
    ''' an unhandled error.
    ''' </summary>
    Public Sub Main()
        Try
            Call startProcess()
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub
#End Region

#Region "ProgramFunctions"
    Public Sub startProcess()

        sql.SetConnection(ConnectionString)

        ' The date is formatted as eight digits, year then month then day, so the string
        ' comparison with fechaAplicacion only orders correctly if that column uses the same
        ' format.
        Dim data As Object = sql.SQLTable("SELECT * FROM listasporaplicar WHERE aplicado IS NULL AND fechaAplicacion <= '" & Now.ToString("yyyyMMdd") & "'")

        For Each rw As DataRow In data.Rows
            ' The existence check runs before Reset, and its result decides between the insert and
            ' update branches below.
            Dim resultSkuVerify = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & SqlLiteral(rw.Item("sku")) & "'")
            sql.Reset()
            If resultSkuVerify.Rows.Count = 0 Then
                ' These defaults are only set when the product is new, so an update leaves the
                ' existing values of those columns untouched.
                sql.CreateInsert("prods")
                sql.AddField("paraventa", 1)
                sql.AddField("invent", 1)
                sql.AddField("ubicacion", "SYS")
                sql.AddField("fabricante", "SYS")
                sql.AddField("modificaprecio", 0)
                sql.AddField("familia", "")
                sql.AddField("subfamilia", "")
                sql.AddField("observ", "")
            Else
                sql.CreateUpdate("prods", "articulo = '" & SqlLiteral(rw.Item("sku")) & "'")
            End If
            ' Both the insert and update branches share these fields; costo feeds both costo_u and
            ' costo.
            sql.AddField("articulo", rw.Item("sku"))
            sql.AddField("descrip", rw.Item("descripcion"))
            sql.AddField("unidad", rw.Item("unidad"))
            sql.AddField("linea", rw.Item("linea"))
            sql.AddField("marca", rw.Item("marca"))
            sql.AddField("impuesto", rw.Item("impuesto"))
            sql.AddField("precio1", rw.Item("precioDeVenta"))
            sql.AddField("precio2", rw.Item("precioEspecial"))
            sql.AddField("costo_u", rw.Item("costo"))
            sql.AddField("costo", rw.Item("costo"))
            Dim result = sql.Exec

            ' Any result other than "Ok." ends the whole run, so this row and every later row stay
            ' with aplicado NULL and are selected again on the next run.
            If result <> "Ok." Then
                logErrorFile(result)
                Exit Sub
            End If

            ' A DBNull value gives an empty string from ToString, so rows without an internal code
            ' skip the clavesadd step.
            If Not String.IsNullOrEmpty(rw.Item("claveinterna").ToString) Then
                Dim resultCodeVerify = sql.SQLTable("SELECT * FROM clavesadd WHERE clave = '" & SqlLiteral(rw.Item("claveinterna")) & "'")
                sql.Reset()
                If resultCodeVerify.Rows.Count = 0 Then
                    sql.CreateInsert("clavesadd")
                Else
                    sql.CreateUpdate("clavesadd", "clave = '" & SqlLiteral(rw.Item("claveinterna")) & "'")
                End If
                sql.AddField("clave", rw.Item("claveinterna"))
                sql.AddField("articulo", rw.Item("sku"))
                sql.AddField("dato1", "")
                sql.AddField("dato2", "")
                sql.AddField("usuario", "USR")
                sql.AddField("usufecha", Now)
                sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
                sql.AddField("cantidad", 1)
                sql.AddField("unidad", "")
                sql.AddField("precio", 0)
                sql.AddField("imagen", "")

                result = sql.Exec

                If result <> "Ok." Then
                    logErrorFile(result)
                    Exit Sub
                End If

            End If

            ' Each branch is keyed by sku plus sucursal, e.g. i = 2 gives 'zona2' in both the
            ' lookup and the stored value. Only the first two prices come from the row, and all
            ' the other price, util and Cantidad columns are set to zero.
            For i = 1 To 3
                sql.Reset()
                Dim resultPricesVerify = sql.SQLTable("SELECT * FROM sucprod WHERE articulo = '" & SqlLiteral(rw.Item("sku")) & "' AND sucursal = 'zona" & i & "'")
                If resultPricesVerify.Rows.Count = 0 Then
                    sql.CreateInsert("sucprod")
                Else
                    sql.CreateUpdate("sucprod", "articulo = '" & SqlLiteral(rw.Item("sku")) & "' AND sucursal = 'zona" & i & "'")
                End If
                sql.AddField("articulo", rw.Item("sku"))
                sql.AddField("sucursal", "zona" & i)
                sql.AddField("activo", 1)
                sql.AddField("fechaOperacion", rw.Item("fechaAplicacion"))
                sql.AddField("precio1", rw.Item("precioDeVenta"))
                sql.AddField("precio2", rw.Item("precioEspecial"))
                sql.AddField("precio3", 0)
                sql.AddField("precio4", 0)
                sql.AddField("precio5", 0)
                sql.AddField("precio6", 0)
                sql.AddField("precio7", 0)
                sql.AddField("precio8", 0)
                sql.AddField("precio9", 0)
                sql.AddField("precio10", 0)
                sql.AddField("util1", 0)
                sql.AddField("util2", 0)
                sql.AddField("util3", 0)
                sql.AddField("util4", 0)
                sql.AddField("util5", 0)
                sql.AddField("util6", 0)
                sql.AddField("util7", 0)
                sql.AddField("util8", 0)
                sql.AddField("util9", 0)
                sql.AddField("util10", 0)
                sql.AddField("Cantidad1", 0)
                sql.AddField("Cantidad2", 0)
                sql.AddField("Cantidad3", 0)
                sql.AddField("Cantidad4", 0)
                sql.AddField("Cantidad5", 0)
                sql.AddField("Cantidad6", 0)
                sql.AddField("Cantidad7", 0)
                sql.AddField("Cantidad8", 0)
                sql.AddField("Cantidad9", 0)
                sql.AddField("Cantidad10", 0)
                result = sql.Exec

                If result <> "Ok." Then
                    logErrorFile(result)
                    Exit Sub
                End If
            Next

            sql.Reset()
            ' This is always an insert, so a message is queued every time a row is applied, with
            ' the sku carried in guid.
            sql.CreateInsert("mensajesparalanube")
            sql.AddField("mensaje", "sku")
            sql.AddField("tipo", "sku")
            sql.AddField("emisor", "")
            sql.AddField("guid", rw.Item("sku"))

            result = sql.Exec

            If result <> "Ok." Then
                logErrorFile(result)
                Exit Sub
            End If
            ' This line is reached only when every Exec for the row returned "Ok.", which makes it
            ' the only place a row leaves the pending set.
            sql.SQLExec("UPDATE listasporaplicar SET aplicado = 1 WHERE id = " & rw.Item("id"))
        Next
    End Sub

    Private Function SqlLiteral(value As Object) As String
        ' Doubles single quotes so that a value can sit inside a quoted SQL literal, e.g. O'Brien
        ' becomes O''Brien. A null value becomes an empty string.
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    Public Sub logErrorFile(sData As String)
        sData &= vbCrLf
        ' Each day gets its own file, e.g. AppPath "C:\App" gives C:\App\Temp\LogAplicaCambiosCSV
        ' followed by the eight-digit date and .txt.
        Dim sFile As Object = String.Format("{0}\Temp\LogAplicaCambiosCSV{1:yyyyMMdd}.txt", AppPath, Now)
        ' A failed write, such as a missing Temp folder, is ignored, and the message still reaches
        ' the console below.
        Try
            System.IO.File.AppendAllText(sFile, Now.ToString() & " --- " & sData)
        Catch ex As Exception

        End Try
        Console.Write(Now.ToString() & " --- " & sData)
    End Sub
#End Region

End Class
