' Pushes product changes queued in a local SQL Server table to a cloud store, and then removes
' products queued for deletion. Main opens the connection, creates the auxiliary tables, logs in
' with the credentials in the first cfd_datos row and goes on only when that device is flagged as
' product master. It then runs salvaProductosEnLaNube, which uploads each product queued as 'SKU'
' together with its lookups, extra keys, branch prices and image, and then
' eliminaProductoEnLaNube, which handles 'skuDelete' entries. Queue rows are deleted only after an
' "Ok." result, so failed items stay queued for the next run. ConnectionString and AppPath must be
' set before Main is called.
Imports System.IO
Imports Newtonsoft.Json
Imports Microsoft.WindowsAzure.Storage

Imports SQLCloudV24

Public Class MainClass
    ''' <summary>
    ''' Passed to sql.SetConnection at the start of Main; it must be assigned before Main runs.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Created in Main only after the device checks pass. salvaProductosEnLaNube writes every
    ''' product onto this one shared instance, so calling it before Main reaches that point fails on
    ''' Nothing.
    ''' </summary>
    Public prodcloud As SQLCloudV24.prodscloud
    Public sq As New SQLCloudV24.SQLCloud
    ''' <summary>
    ''' Base folder for the log; files go to AppPath\Temp.
    ''' </summary>
    Public AppPath As String = ""


    Public Sub Main()

        Try

            ' createTables runs on every start and ignores the outcome of its statements, so Main
            ' goes on whether or not the tables already existed.
            sql.SetConnection(ConnectionString)
            createTables()


            ' Only the first row is read, for the cloud user, password and device id; an empty
            ' table ends the run before any cloud call.
            Dim cfd As Object = sql.SQLTable("SELECT * FROM cfd_datos")

            If cfd.Rows.Count = 0 Then
                logErrorFile("No se ha iniciado los datos de la nube")
                Exit Sub
            End If

            ' StartSQLCloud reports failure through MensajeError, not an exception, so a non-empty
            ' message is checked and stops the run.
            sq.StartSQLCloud(cfd.Rows(0)("usuarioAzure"), cfd.Rows(0)("passwordazure"))
            If Not String.IsNullOrEmpty(sq.MensajeError) Then
                logErrorFile(sq.MensajeError)
                Exit Sub
            End If
            Dim dispositivo As New dispositivo(sq, cfd.Rows(0)("iddispositivo").ToString.Trim)
            dispositivo.obtenerdispositivo()
            ' The device lookup counts as successful only when its message is exactly "Ok.".
            If Not dispositivo.mensaje = "Ok." Then
                logErrorFile(dispositivo.mensaje)
                Exit Sub
            End If
            Console.WriteLine(dispositivo.masterproductos)
            ' Only a device whose masterproductos trims to "1" publishes products; any other value
            ' ends the run after printing the flag.
            If Not dispositivo.masterproductos.Trim = "1" Then
                Exit Sub
            End If

            prodcloud = New prodscloud(sq)

            ' Uploads are processed before deletions, so a product queued both ways in one run is
            ' uploaded first and then deleted.
            salvaProductosEnLaNube()


            Me.eliminaProductoEnLaNube()

        Catch ex As Exception
            ' Any unhandled error aborts the rest of the run. The "0-->" prefix tells these apart
            ' from the per-product "1-->" errors.
            logErrorFile("0-->" & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can be placed inside a quoted SQL literal; for example
    ''' O'Neil becomes O''Neil. A DBNull value becomes an empty string.
    ''' </summary>
    Private Function textoSql(valor As Object) As String
        Return valor.ToString.Replace("'", "''")
    End Function

    Public Sub eliminaProductoEnLaNube()
        ' GROUP BY collapses repeated queue entries, so each guid is sent once, and the later
        ' DELETE clears all of its duplicates together.
        Dim dt As Data.DataTable = sql.SQLTable("SELECT guid FROM mensajesparalanube WHERE tipo = 'skuDelete' GROUP BY guid")
        For Each r As Data.DataRow In dt.Rows
            ' A new prodscloud is built for each row, so deletions do not touch the shared
            ' prodcloud.
            Dim p = New prodscloud(sq)
            Dim msgLog = p.eliminaSku(r("guid"))
            ' Only an "Ok." result clears the queue rows for this guid, so a failed deletion stays
            ' queued for the next run.
            If msgLog = "Ok." Then
                sql.SQLExec("DELETE FROM mensajesparalanube WHERE guid = '" & textoSql(r("guid")) & "'")
            End If
            Console.WriteLine("Elimina sku: " & r("guid") & "-->" & msgLog)
        Next
    End Sub
    ''' <summary>
    ''' The queued guid is matched against prods.articulo. If no product has that article, nothing
    ''' is sent and the queue row is kept.
    ''' </summary>
    Public Sub salvaProductosEnLaNube()

        Dim dtp As Data.DataTable = sql.SQLTable("SELECT guid FROM mensajesparalanube WHERE tipo = 'SKU' GROUP BY guid")
        Dim gf As New GlobalFunctions
        Dim dta As Data.DataTable
        Dim rows As Root
        Dim fh As Date
        Dim objstr As String
        Dim skus As System.Collections.Generic.List(Of clavesadd)

        For Each row As Data.DataRow In dtp.Rows

            dta = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & textoSql(row("guid")) & "'")
            If dta.Rows.Count > 0 Then

                ' The optional prodsweb row decides which of the two insertProduct calls below is
                ' used.
                Dim dtprodweb As Data.DataTable = sql.SQLTable("SELECT * FROM prodsweb WHERE articulo = '" & textoSql(dta.Rows(0)("articulo")) & "'")
                Dim result As String = ""

                ' The "" & prefix turns a DBNull column into an empty string; columns read without
                ' it are passed on as stored.
                prodcloud.autor = "" & dta.Rows(0)("autor")
                prodcloud.bajocosto = dta.Rows(0)("bajocosto")
                prodcloud.bloqueado = dta.Rows(0)("bloqueado")
                ' The c2 to c10 values go through gf.Val2 and then gf.FormatoDecimal, while
                ' precio1 to precio10 below are passed raw.
                prodcloud.c2 = gf.FormatoDecimal(gf.Val2(dta.Rows(0)("c2")))
                prodcloud.c3 = gf.FormatoDecimal(gf.Val2(dta.Rows(0)("c3")))
                prodcloud.c4 = gf.FormatoDecimal(gf.Val2(dta.Rows(0)("c4")))
                prodcloud.c5 = gf.FormatoDecimal(gf.Val2(dta.Rows(0)("c5")))
                prodcloud.c6 = gf.FormatoDecimal(gf.Val2(dta.Rows(0)("c6")))
                prodcloud.c7 = gf.FormatoDecimal(gf.Val2(dta.Rows(0)("c7")))
                prodcloud.c8 = gf.FormatoDecimal(gf.Val2(dta.Rows(0)("c8")))
                prodcloud.c9 = gf.FormatoDecimal(gf.Val2(dta.Rows(0)("c9")))
                prodcloud.c10 = gf.FormatoDecimal(gf.Val2(dta.Rows(0)("c10")))
                prodcloud.claveprodser = "" & dta.Rows(0)("claveprodserv")
                prodcloud.claveunidad = dta.Rows(0)("claveunidad")
                prodcloud.color = "" & dta.Rows(0)("color")
                prodcloud.costo = gf.FormatoDecimal(gf.Val2(dta.Rows(0)("costo")))
                prodcloud.costo_u = gf.FormatoDecimal(gf.Val2(dta.Rows(0)("costo_u")))
                prodcloud.descripcion = dta.Rows(0)("descrip")
                prodcloud.editorial = "" & dta.Rows(0)("editorial")
                prodcloud.fabricante = "" & dta.Rows(0)("fabricante")
                ' The maker's display name comes from fabricantes; an unknown maker leaves
                ' fabricanteNombre empty.
                Dim dtf As Data.DataTable = sql.SQLTable("SELECT * FROM fabricantes WHERE fabricante = '" & textoSql(dta.Rows(0)("fabricante")) & "'")
                If dtf.Rows.Count > 0 Then
                    prodcloud.fabricanteNombre = "" & dtf.Rows(0)("nombre")
                Else
                    prodcloud.fabricanteNombre = ""
                End If

                prodcloud.familia = "" & dta.Rows(0)("familia")
                prodcloud.fraccionario = dta.Rows(0)("fraccionario")
                prodcloud.granel = dta.Rows(0)("granel")
                prodcloud.guid = dta.Rows(0)("guid")
                prodcloud.imagen = "" & dta.Rows(0)("imagen")
                Dim dtimp As Object = sql.SQLTable("SELECT * FROM impuestosDetalle WHERE impuesto = '" & textoSql(dta.Rows(0)("impuesto")) & "'")
                ' With no detail rows the single rate comes from impuestos.valor. If neither table
                ' has the code, impuestos is left empty.
                If dtimp.Rows.Count = 0 Then
                    Dim dtimpx As Object = sql.SQLTable("SELECT * FROM impuestos WHERE impuesto = '" & textoSql(dta.Rows(0)("impuesto")) & "'")
                    If dtimpx.Rows.Count > 0 Then
                        prodcloud.impuestos = dta.Rows(0)("impuesto") & ":" & gf.FormatoDecimal(gf.Val2(dtimpx.Rows(0)("valor")))
                    Else
                        prodcloud.impuestos = ""
                    End If
                Else
                    ' The detail rows are joined as code:rate pairs separated by commas. For code
                    ' T1 with two rows of rates a and b this builds "T1:a,T1:b," and the next line
                    ' drops the trailing comma. The Else branch only runs when there is at least
                    ' one row, so the Substring always has a comma to remove.
                    Dim ximp As String = ""
                    For Each d1 As Data.DataRow In dtimp.Rows
                        ximp = ximp & d1("impuesto") & ":" & gf.FormatoDecimal(gf.Val2(d1("porcentaje"))) & ","
                    Next
                    ximp = ximp.Substring(0, ximp.Length - 1)
                    prodcloud.impuestos = ximp
                End If
                prodcloud.invent = dta.Rows(0)("invent")
                prodcloud.kit = dta.Rows(0)("kit")
                ' Line and brand descriptions are looked up the same way and fall back to an empty
                ' string when the code is not found.
                Dim dtlin As Object = sql.SQLTable("SELECT * FROM lineas WHERE linea = '" & textoSql(dta.Rows(0)("linea")) & "'")
                prodcloud.linea = dta.Rows(0)("linea")
                If dtlin.Rows.Count = 0 Then
                    prodcloud.lineaDescripcion = ""
                Else
                    prodcloud.lineaDescripcion = dtlin.Rows(0)("descrip")
                End If
                prodcloud.lote = dta.Rows(0)("lote")
                prodcloud.marca = dta.Rows(0)("marca")
                Dim dtmar As Object = sql.SQLTable("SELECT * FROM marcas WHERE marca = '" & textoSql(dta.Rows(0)("marca")) & "'")
                If dtmar.Rows.Count = 0 Then
                    prodcloud.marcaDescripcion = ""
                Else
                    prodcloud.marcaDescripcion = dtmar.Rows(0)("descrip")
                End If
                prodcloud.maximo = dta.Rows(0)("maximo")
                prodcloud.minimo = dta.Rows(0)("minimo")
                prodcloud.modelo = "" & dta.Rows(0)("modelo")
                prodcloud.modificaprecio = gf.Val2(dta.Rows(0)("modificaprecio"))
                prodcloud.paraventa = dta.Rows(0)("paraventa")
                prodcloud.precio1 = dta.Rows(0)("precio1")
                prodcloud.precio2 = dta.Rows(0)("precio2")
                prodcloud.precio3 = dta.Rows(0)("precio3")
                prodcloud.precio4 = dta.Rows(0)("precio4")
                prodcloud.precio5 = dta.Rows(0)("precio5")
                prodcloud.precio6 = dta.Rows(0)("precio6")
                prodcloud.precio7 = dta.Rows(0)("precio7")
                prodcloud.precio8 = dta.Rows(0)("precio8")
                prodcloud.precio9 = dta.Rows(0)("precio9")
                prodcloud.precio10 = dta.Rows(0)("precio10")
                prodcloud.serie = dta.Rows(0)("serie")
                prodcloud.subfam1 = "" & dta.Rows(0)("subfam1")
                prodcloud.subfam2 = "" & dta.Rows(0)("subfam2")
                prodcloud.subfamilia = "" & dta.Rows(0)("subfamilia")
                prodcloud.talla = "" & dta.Rows(0)("talla")
                prodcloud.tema = "" & dta.Rows(0)("tema")
                prodcloud.u1 = dta.Rows(0)("u1")
                prodcloud.u2 = dta.Rows(0)("u2")
                prodcloud.u3 = dta.Rows(0)("u3")
                prodcloud.u4 = dta.Rows(0)("u4")
                prodcloud.u5 = dta.Rows(0)("u5")
                prodcloud.u6 = dta.Rows(0)("u6")
                prodcloud.u7 = dta.Rows(0)("u7")
                prodcloud.u8 = dta.Rows(0)("u8")
                prodcloud.u9 = dta.Rows(0)("u9")
                prodcloud.u10 = dta.Rows(0)("u10")
                prodcloud.ubicacion = "" & dta.Rows(0)("ubicacion")
                prodcloud.unidad = "" & dta.Rows(0)("unidad")
                prodcloud.url = "" & dta.Rows(0)("url")
                prodcloud.usuario = "" & dta.Rows(0)("usuario")
                prodcloud.usufecha = "" & dta.Rows(0)("usufecha")
                prodcloud.usuhora = "" & dta.Rows(0)("usuhora")

                ' The article's clavesadd rows are packed into a Root with the product's observ
                ' text and serialized to JSON. That JSON, not the raw observ, is what
                ' prodcloud.observ receives.
                Dim dtc As Object = sql.SQLTable("SELECT * FROM clavesadd WHERE articulo = '" & textoSql(dta.Rows(0)("articulo")) & "'")
                rows = New Root
                rows.observ = "" & dta.Rows(0)("observ")
                skus = New System.Collections.Generic.List(Of clavesadd)
                skus.Clear()
                For Each r As Data.DataRow In dtc.Rows
                    ' Date.TryParse follows the current culture. An unreadable usufecha is passed
                    ' on as stored.
                    Dim fechaValida As Boolean = Date.TryParse(r("usufecha").ToString, fh)
                    Dim sk As New clavesadd
                    sk.Clave = r("clave")
                    sk.Dato1 = r("Dato1")
                    sk.Dato2 = r("Dato2")
                    sk.Usuario = r("usuario")
                    If fechaValida Then
                        ' A date that parses is normalized to yyyy-MM-dd.
                        sk.UsuFecha = fh.ToString("yyyy-MM-dd")
                    Else
                        sk.UsuFecha = r("usufecha").ToString
                    End If
                    sk.UsuHora = r("usuhora")
                    ' Articulo is taken from the product row, not from the key row.
                    sk.Articulo = dta.Rows(0)("articulo")
                    sk.Cantidad = r("cantidad")
                    sk.Unidad = r("unidad")
                    sk.Libre = r("libre")
                    sk.Exportado = r("exportado")
                    sk.Precio = r("precio")
                    sk.Imagen = r("imagen")
                    skus.Add(sk)
                Next
                dtc.Dispose()
                rows.cClavesAdd = skus
                objstr = JsonConvert.SerializeObject(rows)
                prodcloud.observ = objstr
                ' Without a prodsweb row the product is sent with web price 0, an empty sku
                ' string, web disabled, and empty html and currency. This branch logs
                ' prodcloud.message, while the other logs the returned result.
                If dtprodweb.Rows.Count = 0 Then
                    prodcloud.WebPrice = 0
                    result = prodcloud.insertProduct(dta.Rows(0)("articulo"), dta.Rows(0)("descrip"), "", dta.Rows(0)("precio1"), 0, False, "", "")
                    Me.logErrorFile("WebProd 1-->" & prodcloud.message)
                Else
                    ' Only a webenabled value that Val2 reads as 1 gives "1"; any other value
                    ' gives "0".
                    If gf.Val2(dtprodweb.Rows(0)("webenabled")) = 1 Then
                        prodcloud.forwebmi = "1"
                    Else
                        prodcloud.forwebmi = "0"
                    End If
                    Dim dtcfd As Data.DataTable = sql.SQLTable("SELECT * FROM cfd_datos")
                    Dim sku As String
                    ' The account is prefixed to the stored sku info; for account abc and skuinfo
                    ' X1 this gives "cuenta:abc X1".
                    sku = "cuenta:" & sq.getAccount() & " " & dtprodweb.Rows(0)("skuinfo")
                    prodcloud.WebPrice = gf.Val2(dtprodweb.Rows(0)("precioweb"))
                    result = prodcloud.insertProduct(dta.Rows(0)("articulo"), dta.Rows(0)("descrip"), sku,
                                                     dta.Rows(0)("precio1"), gf.Val2(dtprodweb.Rows(0)("precioweb")),
                                                     dtprodweb.Rows(0)("webenabled"), "" & dtprodweb.Rows(0)("htmlweb"),
                                                     "" & dtprodweb.Rows(0)("monedaweb"))
                    Me.logErrorFile("WebProd 2-->" & result)
                End If
                ' Branch prices and the image are sent inside their own Try. A failure there is
                ' logged with "1-->" but does not stop the queue row from being deleted when
                ' insertProduct returned "Ok.".
                Dim dtp2 As Data.DataTable = sql.SQLTable("SELECT * FROM sucprod WHERE articulo = '" & textoSql(dta.Rows(0)("articulo")) & "'")
                Try
                    ' One zonasprecio object is reused; every field is overwritten before each
                    ' insertOrUpdate.
                    Dim zona As New zonasprecio(sq, "", "")
                    For Each rp As Data.DataRow In dtp2.Rows
                        zona.PartitionKey = sq.getAccount
                        ' The key is the trimmed, upper-cased article and branch; article " ab12 "
                        ' at branch s1 gives "AB12-S1".
                        zona.RowKey = rp("articulo").ToString.Trim.ToUpper & "-" & rp("sucursal").ToString.Trim.ToUpper
                        ' A fechaoperacion that cannot convert to Date throws and ends the branch
                        ' loop through the Catch below.
                        Dim fechae As Date = rp("fechaoperacion")
                        zona.fechaoperacion = fechae.ToString("yyyy-MM-dd")
                        zona.price1 = rp("precio1")
                        zona.price2 = rp("precio2")
                        zona.price3 = rp("precio3")
                        zona.price4 = rp("precio4")
                        zona.price5 = rp("precio5")
                        zona.price6 = rp("precio6")
                        zona.price7 = rp("precio7")
                        zona.price8 = rp("precio8")
                        zona.price9 = rp("precio9")
                        zona.price10 = rp("precio10")
                        zona.qty2 = rp("cantidad2")
                        zona.qty3 = rp("cantidad3")
                        zona.qty4 = rp("cantidad4")
                        zona.qty5 = rp("cantidad5")
                        zona.qty6 = rp("cantidad6")
                        zona.qty7 = rp("cantidad7")
                        zona.qty8 = rp("cantidad8")
                        zona.qty9 = rp("cantidad9")
                        zona.qty10 = rp("cantidad10")
                        zona.u1 = rp("util1")
                        zona.u2 = rp("util2")
                        zona.u3 = rp("util3")
                        zona.u4 = rp("util4")
                        zona.u5 = rp("util5")
                        zona.u6 = rp("util6")
                        zona.u7 = rp("util7")
                        zona.u8 = rp("util8")
                        zona.u9 = rp("util9")
                        zona.u10 = rp("util10")
                        zona.insertOrUpdate()
                    Next
                    dtp2.Dispose()
                    ' The imagen column holds a local file path. The file is uploaded only when it
                    ' exists, to container "images-" plus the lower-cased account, under the
                    ' lower-cased article with ".jpg" whatever the source format; article AB12 on
                    ' account Demo gives images-demo/ab12.jpg.
                    If Not String.IsNullOrEmpty("" & dta.Rows(0)("imagen")) Then
                        If File.Exists(dta.Rows(0)("imagen")) Then
                            Console.WriteLine("Salvando imagen: " & dta.Rows(0)("articulo").ToString.Trim.ToLower & ".jpg")
                            Console.WriteLine(sq.insertarBytes("images-" & sq.getAccount.Trim.ToLower, dta.Rows(0)("articulo").ToString.Trim.ToLower & ".jpg", File.ReadAllBytes(dta.Rows(0)("imagen"))))
                        End If
                    End If
                Catch ex As Exception
                    logErrorFile("1-->" & ex.ToString)
                End Try

                Console.WriteLine("Resultado: " & result)
                ' Only an exact "Ok." from insertProduct clears this guid's queue rows; anything
                ' else leaves them for retry.
                If result = "Ok." Then
                    sql.SQLExec("DELETE FROM mensajesparalanube WHERE guid = '" & textoSql(row("guid")) & "'")
                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Creates prodsweb, prodswebimages and impuestosDetalle plus two indexes, with no existence
    ''' check.
    ''' </summary>
    Public Sub createTables()
        sql.SQLExec("CREATE TABLE prodsweb (articulo NVARCHAR(30), skuinfo NVARCHAR(250), webenabled INT, htmlweb NVARCHAR(MAX), precioweb DECIMAL, monedaweb NVARCHAR(3), youtubevideo NVARCHAR(250), paraweb INT )")
        sql.SQLExec("CREATE TABLE prodswebimages (articulo NVARCHAR(30), imageOnDisk NVARCHAR(250), imageOnCloud NVARCHAR(250), minituare NVARCHAR(250) )")
        sql.SQLExec("CREATE INDEX prodsweb_articulo ON prodsweb (articulo)")
        sql.SQLExec("CREATE TABLE impuestosDetalle (impuesto NVARCHAR(5), ambito NVARCHAR(30), porcentaje DECIMAL)")
        sql.SQLExec("CREATE INDEX impuestosDetalle_impuesto ON impuestosDetalle (impuesto)")
    End Sub

    ''' <summary>
    ''' Appends a timestamped line to a daily file and always echoes it to the console. Write
    ''' failures, such as a missing Temp folder, are swallowed, so logging never throws.
    ''' </summary>
    Public Sub logErrorFile(sData As String)

        sData = sData & vbCrLf
        ' Each day gets its own file, named AppPath\Temp\salvaProductosCloud followed by the
        ' yyyyMMdd date and .txt.
        Dim logname As String = String.Format("{0}\Temp\salvaProductosCloud{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            File.AppendAllText(logname, Now.ToString & " --- " & sData)
        Catch

        End Try
        Console.Write(Now.ToString & " --- " & sData)
    End Sub

End Class
