' Downloads pending orders from a cloud account, saves each as an XML file under
' AppPath\xmlpedidos, and then loads every XML file in that folder into the local pedidos and
' pedpar tables. Missing customers and products are created along the way. Main runs the two
' stages in order: descargaPedidos writes the files and records each downloaded key in
' pedidosdescargados, then procesaArchivosXML reads the files back through ProcessXML. All
' database work goes through the single shared sql builder, which each insert or update must
' Reset, configure with AddField, and then execute. The fechaArchivo field carries a value from
' ProcessXML to the file-moving step that follows it.
Imports SQLCloudV24
Imports System.Xml
Imports System.IO
Imports Microsoft.WindowsAzure.Storage.Queue
Imports Microsoft.WindowsAzure.Storage.Table
Imports System.Windows.Forms

Public Class MainClass
    ''' <summary>
    ''' Must be assigned by the caller before Main runs, because Main passes it to SetConnection
    ''' before any query.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' One builder is shared by every method, so each insert or update starts with Reset to drop
    ''' the fields left over from the previous statement.
    ''' </summary>
    Public sql As New SQLServerTools
    Public sqlcloud1 As New SQLCloud
    ''' <summary>
    ''' Root folder for the xmlpedidos tree and the Temp log folder. Paths are built by appending
    ''' text that begins with a backslash, so this value should have no trailing separator.
    ''' </summary>
    Public AppPath As String = ""
    ''' <summary>
    ''' Set by ProcessXML from the order's fechaEmision text and read right afterwards by
    ''' procesaArchivosXML to choose the processed subfolder.
    ''' </summary>
    Public fechaArchivo As String = ""


    ''' <summary>
    ''' Prepares the schema and folders, then downloads and imports orders. Any exception that
    ''' escapes is logged, and the rest of the run is skipped.
    ''' </summary>
    Public Sub Main()
        Try
            Dim sRes As String = ""

            sql.SetConnection(ConnectionString)

            ' Each result is overwritten without being checked, so these setup statements are
            ' issued on every run and their returned text never stops it.
            sRes = sql.SQLExec("CREATE TABLE pedidosdescargados (PartitionKey NVARCHAR(30), RowKey NVARCHAR(100), timeStamp NVARCHAR(50), descargado INT )")
            sRes = sql.SQLExec("CREATE UNIQUE INDEX pedidosdescargados_x1 ON pedidosdescargados (PartitionKey, RowKey)")
            sRes = sql.SQLExec("CREATE INDEX pedidosdescargados_x2 ON pedidosdescargados (descargado)")

            sRes = sql.SQLExec("ALTER TABLE pedidos ADD account NVARCHAR(50), guid NVARCHAR(38)")
            sRes = sql.SQLExec("CREATE INDEX pedidos_x1 ON pedidos(account, guid)")

            sRes = sql.SQLExec("CREATE INDEX pedpar_x1 ON pedpar(guid)")
            sRes = sql.SQLExec("CREATE INDEX pedpar_x2 ON pedpar(puid)")
            sRes = sql.SQLExec("CREATE INDEX pedpar_x3 ON pedpar(pedido)")

            ' The procesados and conerror subfolders are created only together with the main
            ' folder. procesaArchivosXML creates them again on demand if they are missing later.
            If Not Directory.Exists(AppPath + "\xmlpedidos") Then
                Directory.CreateDirectory(AppPath + "\xmlpedidos")
                Directory.CreateDirectory(AppPath + "\xmlpedidos\procesados")
                Directory.CreateDirectory(AppPath + "\xmlpedidos\conerror")
            End If


            descargaPedidos()
            procesaArchivosXML()

        Catch ex As Exception
            log("Error: " + ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Imports each .xml file found directly in xmlpedidos and then moves it out of the folder, so
    ''' a file is attempted only once unless it is placed back.
    ''' </summary>
    Public Sub procesaArchivosXML()
        Dim di As DirectoryInfo
        Dim aryFi As FileInfo()
        Dim fi As FileInfo
        Dim sToSave As String = ""

        di = New DirectoryInfo(AppPath + "\xmlpedidos\")
        aryFi = di.GetFiles("*.xml")

        For Each fi In aryFi
            Dim sRes As String = ProcessXML(fi.FullName)

            Application.DoEvents()
            Console.WriteLine(fi.FullName + "  -- " + sRes)

            ' Only the exact text "Ok." counts as success. ProcessXML also returns "Ok." for an
            ' existing order that can no longer be updated, so that file goes to procesados as
            ' well.
            If sRes <> "Ok." Then
                Dim sError As String = "Error al insertar pedido: " + fi.FullName + "  -- " + sRes
                log(sError)

                'Mover el archivo a la subcarpeta de errores
                Dim sErrorFile As String = Path.Combine(fi.DirectoryName, "conerror", fi.Name)

                If Not Directory.Exists(Path.GetDirectoryName(sErrorFile)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(sErrorFile))
                End If

                ' If a copy with the same name already exists in the target folder, it is kept and
                ' the new file is discarded by the delete below.
                If Not File.Exists(sErrorFile) Then
                    File.Copy(fi.FullName, sErrorFile)
                End If

                File.Delete(fi.FullName)
            Else
                'Mover el archivo a la subcarpeta de procesados
                Dim sFechafl As String = fechaArchivo.Replace("-", "")
                ' Every "Ok." from ProcessXML is returned after fechaArchivo is assigned, so the
                ' value belongs to this file. A yyyy-MM-dd date becomes a yyyyMMdd subfolder under
                ' procesados.
                Dim sCorrecto As String = Path.Combine(fi.DirectoryName, "procesados", sFechafl, fi.Name)

                If Not Directory.Exists(Path.GetDirectoryName(sCorrecto)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(sCorrecto))
                End If

                If Not File.Exists(sCorrecto) Then
                    File.Copy(fi.FullName, sCorrecto)
                End If

                File.Delete(fi.FullName)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Inserts or updates one order from an XML file and replaces its lines. It returns "Ok." on
    ''' success, or an error text otherwise. The order is identified by the root attributes RFC
    ''' (stored as account) and GUID.
    ''' </summary>
    Public Function ProcessXML(ByVal fileName As String) As String
        Try

            Dim xml As XmlDocument = New XmlDocument()

            xml.Load(fileName)

            Dim xmlAttributes As XmlAttributeCollection = xml.DocumentElement.Attributes

            Dim pedido As Integer = 0
            ' The existing-order lookup decides the whole path. No row leads to an insert with a
            ' new no_ped, and a row leads to an update of that order.
            Dim dtInserted As DataTable = sql.SQLTable("SELECT * FROM pedidos WHERE account = '" + sqlTexto(xmlAttributes("RFC").Value) + "' AND guid = '" + sqlTexto(xmlAttributes("GUID").Value) + "'")
            ' Order totals are computed from the line elements before anything is written. A bad
            ' number in any line throws, and the catch block below turns it into an error result.
            Dim importes As importes = calculaImportes(xml)
            Dim fecha As DateTime


            Dim culture = System.Globalization.CultureInfo.InvariantCulture

            ' Only an exact yyyy-MM-dd value parses. Any other format throws, and the file is
            ' reported as an error.
            fecha = DateTime.ParseExact(xmlAttributes("fechaEmision").Value, "yyyy-MM-dd", culture)
            fechaArchivo = xmlAttributes("fechaEmision").Value

            'Ahora que tengo el nombre del cliente lo creo si no existe
            If xmlAttributes("nombreCliente") Is Nothing Then
                creaCliente(xmlAttributes("cliente").Value, xmlAttributes("cliente").Value)
            Else
                creaCliente(xmlAttributes("cliente").Value, xmlAttributes("nombreCliente").Value)
            End If

            Dim noPed As Integer = 0
            If dtInserted.Rows.Count = 0 Then
                ' A result of 0 can only come from TraeSiguiente's exception path, so it is
                ' treated as failure and nothing is written.
                noPed = TraeSiguiente("no_ped")
                If noPed = 0 Then
                    Dim sError As String = "Error al obtener el consecutivo del pedido: " + xmlAttributes("GUID").Value
                    log(sError)
                    Return sError
                End If
            End If

            sql.Reset()

            If dtInserted.Rows.Count = 0 Then
                sql.CreateInsert("pedidos")
                sql.AddField("no_ped", noPed)
            Else
                ' Only orders still in state "PE" are overwritten. Other states are logged but
                ' reported as "Ok.", so the file is not sent to conerror.
                If dtInserted.Rows(0)("estado") <> "PE" Then
                    log("Error Pedido " & xmlAttributes("GUID").Value & " ha comenzado a surtirse o ya se encuentra cerrado, el pedido no se puede actualizar")
                    Return "Ok."
                End If

                sql.CreateUpdate("pedidos", "account = '" + sqlTexto(xmlAttributes("RFC").Value) + "' AND guid = '" + sqlTexto(xmlAttributes("GUID").Value) + "'")
            End If

            ' The same field list serves both insert and update. Besides the listed fields, estado
            ' is reset to "PE" on every write.
            sql.AddField("account", xmlAttributes("RFC").Value)
            sql.AddField("f_emision", fecha)
            sql.AddField("cliente", xmlAttributes("cliente").Value)
            sql.AddField("vend", xmlAttributes("vendedor").Value)
            sql.AddField("importe", importes.importe)

            ' Optional root attributes default to 0. Required ones are read directly, and a
            ' missing one raises an exception that is caught below.
            If xmlAttributes("descuento") Is Nothing Then
                sql.AddField("descuento", 0)
            Else
                sql.AddField("descuento", xmlAttributes("descuento").Value)
            End If

            sql.AddField("impuesto", importes.impuesto)
            sql.AddField("precio", 1)

            If xmlAttributes("costo") Is Nothing Then
                sql.AddField("costo", 0)
            Else
                sql.AddField("costo", xmlAttributes("costo").Value)
            End If

            sql.AddField("almacen", 1)
            sql.AddField("estado", "PE")
            sql.AddField("observ", xmlAttributes("observaciones").Value)
            sql.AddField("tipo_cam", xmlAttributes("tipodecambio").Value)
            sql.AddField("moneda", xmlAttributes("moneda").Value)

            sql.AddField("desc1", 0)
            sql.AddField("desc2", 0)
            sql.AddField("desc3", 0)
            sql.AddField("desc4", 0)
            sql.AddField("desc5", 0)
            sql.AddField("desglose", 1)
            sql.AddField("cobranza", 0)

            Dim usufecha As DateTime = DateTime.ParseExact(xmlAttributes("usufecha").Value, "yyyy-MM-dd", culture)

            sql.AddField("usuario", xmlAttributes("usuario").Value)
            sql.AddField("usufecha", usufecha)
            sql.AddField("usuhora", xmlAttributes("usuhora").Value)

            sql.AddField("relacion", 0)
            sql.AddField("pedcli", "")
            sql.AddField("aplicardes", 1)
            sql.AddField("autorizado", 1)
            sql.AddField("entrega", fecha)
            sql.AddField("tipo", "PE")
            sql.AddField("sucremota", "")
            sql.AddField("cotizaremota", 0)
            sql.AddField("auto", 0)
            sql.AddField("donativo", 0)
            sql.AddField("ocupado", 0)
            sql.AddField("guid", xmlAttributes("GUID").Value)

            sql.CreateQuery()

            Dim sRespuesta As String = ""
            If dtInserted.Rows.Count = 0 Then
                ' SQLExec_id is expected to return "Ok." followed by the new row's id. For
                ' example, "Ok.57" gives pedido = 57.
                sRespuesta = sql.SQLExec_id(sql.SQL)

                If sRespuesta.Substring(0, 3) = "Ok." Then
                    pedido = Convert.ToInt32(sRespuesta.Substring(3))
                Else
                    Dim sError As String = "Error al insertar el pedido: " + xmlAttributes("GUID").Value + vbCrLf + sRespuesta

                    log(sError)
                    Return sError
                End If
            Else
                sRespuesta = sql.Exec()

                If sRespuesta <> "Ok." Then
                    Dim sError As String = "Error al insertar el pedido: " + xmlAttributes("GUID").Value + vbCrLf + sRespuesta

                    log(sError)
                    Return sError
                Else
                    pedido = dtInserted.Rows(0)("pedido")
                End If
            End If


            ' Existing lines are deleted by GUID before the new ones are inserted, so reprocessing
            ' a file replaces its lines instead of duplicating them.
            sql.SQLExec("DELETE FROM pedpar WHERE guid = '" & sqlTexto(xmlAttributes("GUID").Value) & "'")

            Dim partidas As XmlNodeList = xml.SelectNodes("/pedido/partidas/partida")

            For Each nodopartida As XmlNode In partidas

                creaProducto(nodopartida.Attributes("sku").Value, nodopartida.Attributes("descripcion").Value)

                Dim childrenList As XmlNodeList = nodopartida.ChildNodes
                ' A line's tax rate is the sum of the porcentajeImpuesto values of all impuesto
                ' children under impuestos. Element names are matched after trimming and
                ' lowercasing, so rates of 16 and 3 give 19.
                Dim porcImpuesto As Decimal = 0

                For Each node As XmlNode In childrenList
                    If node.Name.Trim.ToLower = "impuestos" Then
                        For Each imp As XmlNode In node.ChildNodes
                            If imp.Name.Trim.ToLower = "impuesto" Then
                                Dim porc As Decimal = Decimal.Parse(imp.Attributes("porcentajeImpuesto").Value)

                                porcImpuesto = porcImpuesto + porc
                            End If
                        Next

                    End If
                Next

                sql.Reset()
                sql.CreateInsert("pedpar")
                sql.AddField("pedido", pedido)

                sql.AddField("articulo", nodopartida.Attributes("sku").Value)
                sql.AddField("cantidad", nodopartida.Attributes("cantidad").Value)
                sql.AddField("surtido", 0)
                sql.AddField("por_surt", nodopartida.Attributes("cantidad").Value)
                sql.AddField("precio", nodopartida.Attributes("precio").Value)
                sql.AddField("descuento", nodopartida.Attributes("descuento").Value)
                sql.AddField("impuesto", porcImpuesto)
                sql.AddField("observ", nodopartida.Attributes("descripcion").Value)
                sql.AddField("usuario", xmlAttributes("usuario").Value)
                sql.AddField("usufecha", usufecha)
                sql.AddField("usuhora", xmlAttributes("usuhora").Value)
                sql.AddField("almacen", 1)
                sql.AddField("lista", 1)
                sql.AddField("clave", nodopartida.Attributes("sku2").Value)
                sql.AddField("prcantidad", nodopartida.Attributes("cantidad2").Value)
                sql.AddField("prdescrip", nodopartida.Attributes("descripcion2").Value)
                sql.AddField("backorder", 0)
                sql.AddField("donativo", 0)
                sql.AddField("GUID", xmlAttributes("GUID").Value)

                ' When the line has no PUID, a fresh GUID is generated, so such lines get a
                ' different puid each time the file is processed.
                If nodopartida.Attributes("PUID") Is Nothing Then
                    sql.AddField("puid", System.Guid.NewGuid().ToString())
                Else
                    sql.AddField("puid", nodopartida.Attributes("PUID").Value)
                End If

                Dim sResPartidas As String = sql.Exec()

                ' The first failing line stops the loop. The order row and any lines already
                ' inserted remain, and the next processing of the file clears them through the
                ' GUID delete.
                If sResPartidas <> "Ok." Then
                    Dim sError As String = "Error al insertar partida de pedido: " & nodopartida.Attributes("sku").Value & " de pedido: " & xmlAttributes("GUID").Value & vbCrLf & sResPartidas
                    log(sError)
                    Return sError
                End If


            Next

            Return "Ok."
        Catch ex As Exception
            log("Error: al deserializar XML, " + fileName + "-->" + ex.ToString())
            Return "Error: al deserializar XML, " + fileName + "-->" + ex.ToString()
        End Try
    End Function

    ''' <summary>
    ''' Creates a product with placeholder values when its article code is not in prods. An insert
    ''' failure is only logged, and the caller is not told.
    ''' </summary>
    Public Sub creaProducto(ByVal sku As String, ByVal descripcion As String)
        Dim dt As DataTable = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" + sqlTexto(sku) + "'")

        'El producto ya existe, no es necesario crearlo
        If dt.Rows.Count > 0 Then
            Return
        End If

        'El producto no existe -> crearlo
        sql.Reset()
        sql.CreateInsert("prods")
        sql.AddField("articulo", sku)
        sql.AddField("descrip", descripcion)
        sql.AddField("claveprodserv", "")
        sql.AddField("claveunidad", "")
        sql.AddField("precio1", 0)
        sql.AddField("impuesto", "SYS")
        sql.AddField("linea", "SYS")
        sql.AddField("costo_u", 0)
        sql.AddField("marca", "SYS")
        sql.AddField("paraventa", 1)
        sql.AddField("invent", 1)

        Dim sRes = sql.Exec()

        If Not sRes.StartsWith("Ok.") Then
            log("Error al crear al prodcuto: " + sRes)
        End If

    End Sub

    ''' <summary>
    ''' Creates a customer with "SYS" placeholders when the code is not in clients. A failed insert
    ''' is only logged.
    ''' </summary>
    Public Sub creaCliente(ByVal cliente As String, ByVal nombre As String)
        Dim dt As Object = sql.SQLTable("SELECT * FROM clients WHERE cliente = '" + sqlTexto(cliente) + "'")

        'El cliente ya existe, no es necesario crearlo
        If dt.Rows.Count > 0 Then
            Return
        End If

        'El cliente no existe -> crearlo
        If cliente.Length >= 30 Then
            cliente = cliente.Substring(0, 29)
        End If

        sql.Reset()
        sql.CreateInsert("clients")
        sql.AddField("cliente", cliente)
        sql.AddField("nombre", nombre)
        sql.AddField("precio", 1)
        sql.AddField("tipo", "SYS")
        sql.AddField("zona", "SYS")
        sql.AddField("vend", "SYS")
        sql.AddField("cobrador", "SYS")
        sql.AddField("calle", "")
        sql.AddField("colonia", "")
        sql.AddField("ciudad", "")

        Dim sRes = sql.Exec()

        If Not sRes.StartsWith("Ok.") Then
            log("Error al crear al cliente: " + sRes)
        End If
    End Sub

    ''' <summary>
    ''' Returns the next value of the counter named by sDato and stores it back in consec. A counter
    ''' at 41 returns 42. When there is no row, it inserts 1 and returns 1.
    ''' </summary>
    Public Function TraeSiguiente(ByVal sDato As String) As Integer
        Try

            Dim iSiguiente As Integer = 0

            Dim dt As DataTable = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" + sqlTexto(sDato) + "'")

            If dt.Rows.Count > 0 Then
                iSiguiente = dt.Rows(0)("consec") + 1
                ' The result of this update is not checked, so the new number is returned even if
                ' it was not saved.
                sql.SQLExec("UPDATE consec SET consec = " & iSiguiente & " WHERE dato = '" & sqlTexto(sDato) & "'")

                Return iSiguiente
            Else
                sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & sqlTexto(sDato) & "')")
                Return 1
            End If

        Catch ex As Exception
            ' Any exception yields 0, which callers treat as "no number available".
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Sums the order's net amount and tax from its line elements. Only the line's own descuento
    ''' percentage is applied. Decimal.Parse here follows the current culture's number format.
    ''' </summary>
    Private Function calculaImportes(ByVal doc As XmlDocument) As importes
        Dim partidas As XmlNodeList = doc.SelectNodes("/pedido/partidas/partida")
        Dim precio As Decimal = 0.0
        Dim cantidad As Decimal = 0.0
        Dim descuento As Decimal = 0.0
        Dim importePartida As Decimal = 0.0
        Dim impuestoPartida As Decimal = 0.0


        Dim porcImpuesto As Decimal = 0.0
        Dim importeTotal As Decimal = 0.0
        Dim impuestoTotal As Decimal = 0.0

        For Each nodopartida As XmlNode In partidas

            Dim childrenList As XmlNodeList = nodopartida.ChildNodes
            porcImpuesto = 0

            For Each node As XmlNode In childrenList
                If node.Name.Trim.ToLower = "impuestos" Then
                    For Each imp As XmlNode In node.ChildNodes
                        If imp.Name.Trim.ToLower = "impuesto" Then
                            Dim porc As Decimal = Decimal.Parse(imp.Attributes("porcentajeImpuesto").Value)

                            porcImpuesto = porcImpuesto + porc
                        End If
                    Next

                End If
            Next

            precio = Decimal.Parse(nodopartida.Attributes("precio").Value)
            cantidad = Decimal.Parse(nodopartida.Attributes("cantidad").Value)
            descuento = Decimal.Parse(nodopartida.Attributes("descuento").Value)

            ' Net line amount is price times quantity, less the discount percent, and tax is that
            ' net times the summed rate. For price 100, quantity 2, discount 10 and tax 16: 200 ×
            ' 0.9 = 180, tax 28.8, total 208.8.
            importePartida = (precio * cantidad) * (1 - (descuento / 100))
            impuestoPartida = importePartida * (porcImpuesto / 100)

            importeTotal = importeTotal + importePartida
            impuestoTotal = impuestoTotal + impuestoPartida
        Next

        Dim imps As New importes()
        imps.importe = importeTotal
        imps.impuesto = impuestoTotal
        imps.total = importeTotal + impuestoTotal

        Return imps
    End Function

    'Descargar los pedidos de la nube
    Public Sub descargaPedidos()

        ' Only the first row of cfd_datos supplies the cloud credentials. Without a row, nothing
        ' is downloaded.
        Dim dt As DataTable

        dt = sql.SQLTable("SELECT * FROM cfd_datos")

        If dt.Rows.Count = 0 Then
            log("No se ha agregado cuenta de la nube")
            Return
        End If

        sqlcloud1.StartSQLCloud(dt.Rows(0)("usuarioAzure"), dt.Rows(0)("passwordazure"))

        If Not sqlcloud1.authorizedAccess() Then
            log("No se autorizo el acceso a la nube")
            Return
        End If

        'Buscar el ultimo identificador registrado
        Dim dtSQLCloullog As DataTable = sql.SQLTable("SELECT TOP 1 PartitionKey, RowKey FROM pedidosdescargados WHERE PartitionKey = '" + sqlTexto(sqlcloud1.getAccount) + "' ORDER BY RowKey DESC")
        Dim ultimaMarca As String = ""

        If dtSQLCloullog.Rows.Count = 0 Then
            ultimaMarca = "2017-01-01T00:00:00"
        Else
            ultimaMarca = dtSQLCloullog.Rows(0)("RowKey")
        End If

        Dim pedidos As List(Of downloadPedidos) = sqlcloud1.obtienePedidos(ultimaMarca)

        ' The cloud object's error message is printed unconditionally, whether or not the list
        ' request failed.
        Console.WriteLine(sqlcloud1.MensajeError)

        For Each ped As downloadPedidos In pedidos
            ' Everything after the first 28 characters of the RowKey identifies the order. It is
            ' used to fetch the XML and to name the file and log entries.
            Dim xml As String = sqlcloud1.obtienePedidoXML(ped.RowKey.Substring(28))
            If xml.StartsWith("Error: ") Then
                log("Error al descargar pedido: " & ped.RowKey.Substring(28) & xml)
                Continue For
            End If

            Dim xmlDoc As New XmlDocument()
            Try
                ' The text is parsed only to validate it. Content that does not parse is logged
                ' and never written to disk.
                xmlDoc.LoadXml(xml)
            Catch ex As Exception
                log("Error al deserealizar pedido: " & ped.RowKey.Substring(28) & vbCrLf & ex.ToString)
                Continue For
            End Try

            Try
                ' The file name is the trimmed, lowercased account, a dash, and the order key. An
                ' earlier file with that name is replaced.
                Dim sFileName As String = AppPath + "\xmlpedidos\" + sqlcloud1.getAccount.Trim.ToLower + "-" + ped.RowKey.Substring(28) + ".xml"

                If File.Exists(sFileName) Then
                    File.Delete(sFileName)
                End If

                File.WriteAllText(sFileName, xml)

                'Agregar el registro como descargados
                Dim dtDescargado As DataTable = sql.SQLTable("SELECT * FROM pedidosdescargados WHERE PartitionKey = '" & sqlTexto(ped.PartitionKey) & "' AND RowKey = '" + sqlTexto(ped.RowKey) + "'")

                sql.Reset()

                ' Insert or update keeps one row per PartitionKey and RowKey, which the unique
                ' index created in Main also requires.
                If dtDescargado.Rows.Count = 0 Then
                    sql.CreateInsert("pedidosdescargados")
                Else
                    sql.CreateUpdate("pedidosdescargados", "PartitionKey = '" & sqlTexto(ped.PartitionKey) & "' AND RowKey = '" + sqlTexto(ped.RowKey) + "'")
                End If

                sql.AddField("PartitionKey", ped.PartitionKey)
                sql.AddField("RowKey", ped.RowKey)
                ' The timestamp is stored as UTC text with seven fractional digits and a trailing
                ' Z.
                sql.AddField("timeStamp", ped.Timestamp.ToUniversalTime.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ"))
                sql.AddField("descargado", 1)

                Dim sRes As String = sql.Exec()

                If sRes <> "Ok." Then
                    log("Error al salvar el dato en la db: " & ped.RowKey.Substring(28) & sRes)
                    Continue For
                End If

            Catch ex As Exception
                log("Error general: " & ped.RowKey.Substring(28) & vbCrLf & ex.ToString)
                Continue For
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Appends a timestamped line to a daily file named importaPedidos plus yyyyMMdd under
    ''' AppPath\Temp, and echoes it to the console.
    ''' </summary>
    Public Sub log(ByVal sData As String)
        sData += vbCrLf
        Dim sFileName As Object = String.Format("{0}\Temp\importaPedidos{1:yyyyMMdd}.txt", AppPath, Now)

        Try
            File.AppendAllText(sFileName, Now.ToString() + " --- " + sData)
        Catch

        End Try

        Console.Write(Now.ToString() + " --- " + sData)
    End Sub

    'Escapa las comillas simples de un valor de texto para SQL
    Private Function sqlTexto(ByVal sValor As String) As String
        If sValor Is Nothing Then
            Return sValor
        End If

        Return sValor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Holds the totals produced by calculaImportes. total is always set to importe plus impuesto
    ''' there, and ProcessXML stores only importe and impuesto.
    ''' </summary>
    Private Class importes

        Public Sub New()
            importe = 0
            impuesto = 0
            total = 0
        End Sub

        Public Property importe As Decimal
        Public Property impuesto As Decimal
        Public Property total As Decimal
    End Class

End Class
