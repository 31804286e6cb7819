' Prepares a database schema through an SQLCloud session. Main points the SQLServerTools helper at
' ConnectionString and calls creaTablas. creaTablas reads an account name and password from the
' first row of cfd_datos through that helper, starts the SQLCloud session in sc with them, and
' stops if access is not authorized. It then sends a long fixed list of CREATE TABLE and CREATE
' INDEX statements, one at a time, through SQLDoit. Each statement uses IF NOT EXISTS, so a rerun
' only creates what is still missing, and a statement that does not return "Ok." is printed while
' the run continues.
Imports System.Data.SqlClient
Imports SQLCloudV24

''' <summary>
''' All state lives in instance fields and Main is not Shared, so the setup runs on an instance of
''' this class.
''' </summary>
Public Class MainClass

    ''' <summary>
    ''' Used only for the first step: opening the connection in Main and reading cfd_datos in
    ''' creaTablas. No CREATE statement goes through this object.
    ''' </summary>
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Public, so the caller can assign it before Main. It is passed both to SetConnection and
    ''' again to SQLTable.
    ''' </summary>
    Public ConnectionString As String = ""

    ''' <summary>
    ''' Receives every CREATE statement, but only after StartSQLCloud has run and authorizedAccess
    ''' has been checked in creaTablas.
    ''' </summary>
    Public sc As New SQLCloud

    ''' <summary>
    ''' Wraps the whole run in one Try, so an exception from any step becomes a single console line
    ''' instead of escaping to the caller.
    ''' </summary>
    Sub Main()
        Try

            ' Done before creaTablas, which reads its credentials through this same sql object.
            sql.SetConnection(ConnectionString)
            creaTablas()
        Catch ex As Exception
            ' Exceptions from setting the connection, reading cfd_datos or starting the session
            ' end here, printed with their full ToString and not rethrown. Statement results that
            ' are not "Ok." are handled inside SQLDoit and do not reach this handler.
            Console.WriteLine("Error al crear tablas: " + ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reads credentials, opens and checks the cloud session, then issues the DDL in a fixed order
    ''' in which every index follows the table it covers. Because each CREATE TABLE has IF NOT
    ''' EXISTS, a table that already exists is left as it is. Adding a column to one of these texts
    ''' therefore does not change a table created on an earlier run.
    ''' </summary>
    Sub creaTablas()
        Dim dt As DataTable
        ' SELECT * fetches every column, but only usuarioAzure and passwordazure of the first row
        ' are used. If SQLTable returns Nothing, dt.Rows throws and Main's handler reports it.
        dt = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        ' An empty cfd_datos leaves no account to log in with. The method returns silently, with
        ' nothing created and nothing printed.
        If dt.Rows.Count = 0 Then
            Exit Sub

        End If
        ' Only row 0 is read, even when cfd_datos holds several rows.
        sc.StartSQLCloud(dt.Rows(0).Item("usuarioAzure"), dt.Rows(0).Item("passwordazure"))
        ' Checked right after StartSQLCloud. When it is False, the message pairs the account name
        ' with sc.MensajeError and the method returns before any DDL is sent, so a rejected
        ' account leaves the schema untouched.
        If Not sc.authorizedAccess Then
            Console.WriteLine("Error en cuenta: " & dt.Rows(0).Item("usuarioAzure") & "-->" & Me.sc.MensajeError)
            Exit Sub
        End If

        ' Invoice table. The statements use SQLite syntax, which accepts single-quoted names such
        ' as 'facturas' as identifiers. ID INTEGER PRIMARY KEY ASC makes ID the automatically
        ' assigned integer row key.
        SQLDoit("CREATE TABLE IF NOT EXISTS 'facturas' (" & _
"ID INTEGER PRIMARY KEY ASC," & _
"'uuid' TEXT," & _
"'rfc' TEXT," & _
"'nombreEmisor' TEXT," & _
"'folio' TEXT," & _
"'serie' TEXT," & _
"'XML' TEXT," & _
"'fechaDocumento' TEXT," & _
"'hora' TEXT," & _
"'receptor' TEXT," & _
"'nombreReceptor' TEXT," & _
"'retenciones' TEXT," & _
"'impuesto' NUMERIC," & _
"'importe' NUMERIC," & _
"'tipoDeCambio' NUMERIC," & _
"'importeEnMonedaOriginal' NUMERIC," & _
"'moneda' TEXT," & _
"'tipoDocumento' TEXT," & _
"'estado' TEXT," & _
"'addenda' TEXT," & _
"'datosadicionales' TEXT," & _
"'tipo' TEXT," & _
"'origen' TEXT," & _
"'Observaciones' TEXT," & _
"'sincronizado' NUMERIC," & _
"'idRemoto' NUMERIC," & _
"'vencimiento' TEXT," & _
"'saldo' NUMERIC);")
        ' The indexes come after their table. If the CREATE TABLE above failed, each of these
        ' fails as well and prints its own message.
        SQLDoit("CREATE INDEX IF NOT EXISTS facturas_uuid ON facturas (uuid);")
        SQLDoit("CREATE INDEX IF NOT EXISTS facturas_rfc ON facturas (rfc);")
        ' Column order matters here: the index serves lookups on serie alone or on serie with
        ' folio, but not on folio alone.
        SQLDoit("CREATE INDEX IF NOT EXISTS  facturas_serie_folio ON facturas (serie, folio); ")
        SQLDoit("CREATE INDEX IF NOT EXISTS  facturas_fechaDocumento ON facturas (fechaDocumento); ")
        SQLDoit("CREATE INDEX IF NOT EXISTS  facturas_sincronizado ON facturas (sincronizado); ")


        ' Sales header table. Its columns are declared in upper and mixed case, and the indexes
        ' below refer to some of them in lower case.
        SQLDoit("CREATE TABLE IF NOT EXISTS 'ventas' (" & _
"ID INTEGER PRIMARY KEY ASC," & _
"VENTA NUMERIC," & _
"SUCURSAL TEXT," & _
"OCUPADO NUMERIC," & _
"TIPO_DOC TEXT," & _
"serieDocumento TEXT," & _
"NO_REFEREN NUMERIC," & _
"F_EMISION TEXT," & _
"F_VENC TEXT," & _
"CLIENTE TEXT," & _
"VEND TEXT," & _
"IMPORTE NUMERIC," & _
"DESCUENTO NUMERIC," & _
"IMPUESTO NUMERIC," & _
"PRECIO NUMERIC," & _
"COSTO NUMERIC," & _
"ALMACEN NUMERIC," & _
"ESTADO TEXT," & _
"OBSERV TEXT," & _
"TIPO_CAM NUMERIC," & _
"MONEDA TEXT," & _
"DESC1 NUMERIC," & _
"DESC2 NUMERIC," & _
"DESC3 NUMERIC," & _
"DESC4 NUMERIC," & _
"DESC5 NUMERIC," & _
"DATOS TEXT," & _
"ENFAC NUMERIC," & _
"VENTAREF NUMERIC," & _
"CIERRE NUMERIC," & _
"cierretienda NUMERIC," & _
"DESGLOSE NUMERIC," & _
"COBRANZA NUMERIC," & _
"USUARIO TEXT," & _
"USUFECHA TEXT," & _
"USUHORA TEXT," & _
"AUTO NUMERIC," & _
"Relacion NUMERIC," & _
"PEDCLI TEXT," & _
"PEMB TEXT," & _
"DATEMB TEXT," & _
"AplicarDes TEXT," & _
"TipoVenta TEXT," & _
"Exportado NUMERIC," & _
"VentaSuc NUMERIC," & _
"Pago1 NUMERIC," & _
"Pago2 NUMERIC," & _
"Pago3 NUMERIC," & _
"Concepto1 TEXT," & _
"Concepto2 TEXT," & _
"Concepto3 TEXT," & _
"Comision NUMERIC," & _
"VentaOrigen NUMERIC," & _
"Diario NUMERIC," & _
"Caja TEXT," & _
"OrigenDev NUMERIC," & _
"Corte TEXT," & _
"Impreso TEXT," & _
"BANCO TEXT," & _
"NumeroCheque TEXT," & _
"estacion TEXT," & _
"interes NUMERIC," & _
"redondeo NUMERIC," & _
"Ticket NUMERIC," & _
"importar NUMERIC," & _
"sucremota TEXT," & _
"ventaremota NUMERIC," & _
"comodin TEXT," & _
"iespecial NUMERIC," & _
"nodesglosedetalle NUMERIC," & _
"verificado NUMERIC," & _
"donativo NUMERIC," & _
"pagado NUMERIC," & _
"comisionvendedor NUMERIC," & _
"comodin1 TEXT," & _
"comodin2 TEXT," & _
"comodin3 TEXT," & _
"comodin4 TEXT," & _
"pago4 NUMERIC," & _
"concepto4 TEXT," & _
"fechacierre TEXT," & _
"businessintelligence NUMERIC," & _
"pedido NUMERIC," & _
"cambioDeEstado NUMERIC," & _
"paraconcentrador NUMERIC," & _
"tocken TEXT," & _
"uuid TEXT," & _
"importeletra TEXT," & _
"facturado NUMERIC ); ")
        ' venta and f_emision are written in lower case, while the columns were declared as VENTA
        ' and F_EMISION. SQLite matches column names without regard to case, so the index still
        ' finds them.
        SQLDoit("CREATE INDEX IF NOT EXISTS ventas_venta ON ventas (venta); ")
        SQLDoit("CREATE INDEX IF NOT EXISTS ventas_f_emision ON ventas (f_emision); ")
        ' Four-column index ordered sucursal, serieDocumento, tipo_doc, no_referen. A query that
        ' does not constrain sucursal cannot use it for the later columns.
        SQLDoit("CREATE INDEX IF NOT EXISTS ventas_documento ON ventas (sucursal, serieDocumento, tipo_doc, no_referen); ")
        SQLDoit("CREATE INDEX IF NOT EXISTS ventas_cliente ON ventas (cliente);")
        SQLDoit("CREATE INDEX IF NOT EXISTS ventas_vendedor ON ventas (vend);")
        SQLDoit("CREATE INDEX IF NOT EXISTS ventas_sucursal ON ventas (sucursal);")
        SQLDoit("CREATE INDEX IF NOT EXISTS ventas_uuid ON ventas (uuid);")
        SQLDoit("CREATE INDEX IF NOT EXISTS ventas_tocken ON ventas (tocken);")
        ' Date first, then time, so a query can filter on usufecha and range or sort on usuhora
        ' within it.
        SQLDoit("CREATE INDEX IF NOT EXISTS ventas_fechahora ON ventas (usufecha, usuhora);")

        ' Sale line table. It shares the SUCURSAL and VENTA columns with ventas, and partvta_venta
        ' below indexes that pair in that order.
        SQLDoit("CREATE TABLE IF NOT EXISTS 'partvta' (" & _
"ID INTEGER PRIMARY KEY ASC," & _
"SUCURSAL TEXT," & _
"VENTA NUMERIC," & _
"ID_SALIDA NUMERIC," & _
"F_EMISION TEXT," & _
"TIPO_DOC TEXT," & _
"serieDocumento TEXT," & _
"NO_REFEREN NUMERIC," & _
"ARTICULO TEXT," & _
"CANTIDAD NUMERIC," & _
"PRECIO NUMERIC," & _
"COSTO NUMERIC," & _
"DESCUENTO NUMERIC," & _
"IMPUESTO NUMERIC," & _
"OBSERV TEXT," & _
"PARTIDA NUMERIC," & _
"Usuario TEXT," & _
"UsuFecha TEXT," & _
"UsuHora TEXT," & _
"ALMACEN NUMERIC," & _
"LISTA NUMERIC," & _
"Clave TEXT," & _
"PRCANTIDAD NUMERIC," & _
"PRDESCRIP TEXT," & _
"estado TEXT," & _
"PrecioBase NUMERIC," & _
"Autorizado TEXT," & _
"Caja TEXT," & _
"Devolucion NUMERIC," & _
"DevConf NUMERIC," & _
"ID_entrada NUMERIC," & _
"Invent NUMERIC," & _
"importe NUMERIC," & _
"kit NUMERIC," & _
"costo_u NUMERIC," & _
"iespecial NUMERIC," & _
"puntadas NUMERIC," & _
"colores NUMERIC," & _
"verificado NUMERIC," & _
"donativo NUMERIC," & _
"A01 NUMERIC," & _
"peso NUMERIC," & _
"lote NUMERIC," & _
"iepslitro NUMERIC );")
        SQLDoit("CREATE INDEX IF NOT EXISTS partvta_venta ON partvta (sucursal, venta);")
        SQLDoit("CREATE INDEX IF NOT EXISTS partvta_articulo ON partvta (articulo);")
        SQLDoit("CREATE INDEX IF NOT EXISTS partvta_f_emision ON partvta (f_emision);")
        SQLDoit("CREATE INDEX IF NOT EXISTS partvta_fechahora ON partvta (usufecha, usuhora); ")

        ' Product catalogue. impuesto is declared as money NULL, a type name SQLite accepts and
        ' gives numeric affinity. html is bracket-quoted as an identifier.
        SQLDoit("CREATE TABLE IF NOT EXISTS 'productos' (" & _
"ID INTEGER PRIMARY KEY ASC," & _
"clave TEXT," & _
"descripcion TEXT," & _
"precio NUMERIC, " & _
"impuesto money NULL, " & _
"unidad TEXT," & _
"tipoDeImpuesto TEXT," & _
"paraVentaEnPortal TEXT, " & _
"[html] TEXT, " & _
"bloqueado NUMERIC, " & _
"ultimaModificacion TEXT NULL, " & _
"accesos NUMERIC , " & _
"iepslitro NUMERIC, " & _
"retencioniva NUMERIC, " & _
"retencionisr NUMERIC, " & _
"retencionesLocales NUMERIC, " & _
"nombreretencionesLocales TEXT, " & _
"trasladosLocales NUMERIC, " & _
"nombretrasladosLocales TEXT, " & _
"ieps NUMERIC, " & _
"iepscalculo TEXT, " & _
"cuentapredial TEXT, " & _
"linea TEXT, " & _
"marca TEXT, " & _
"fabricante TEXT, " & _
"ubicacion TEXT, " & _
"existencia NUMERIC, " & _
"precio2 NUMERIC, " & _
"precio3 NUMERIC, " & _
"precio4 NUMERIC, " & _
"precio5 NUMERIC, " & _
"precio6 NUMERIC, " & _
"precio7 NUMERIC, " & _
"precio8 NUMERIC, " & _
"precio9 NUMERIC, " & _
"precio10 NUMERIC, " & _
"u1 NUMERIC, " & _
"u2 NUMERIC, " & _
"u3 NUMERIC, " & _
"u4 NUMERIC, " & _
"u5 NUMERIC, " & _
"u6 NUMERIC, " & _
"u7 NUMERIC, " & _
"u8 NUMERIC, " & _
"u9 NUMERIC, " & _
"u10 NUMERIC, " & _
"costoultimo NUMERIC, " & _
"claveprodserv TEXT, " & _
"claveunidad TEXT, " & _
"tipofactor TEXT" & _
");")
        ' Neither index is unique, so repeated clave values are accepted in productos.
        SQLDoit("CREATE INDEX IF NOT EXISTS productos_clave ON productos (clave);")
        SQLDoit("CREATE INDEX IF NOT EXISTS productos_descripcion ON productos (descripcion);")

        ' Customer table. It is indexed below on rfc and on nombre, neither unique, so repeated
        ' RFCs are accepted.
        SQLDoit("CREATE TABLE IF NOT EXISTS 'clientes' (" & _
"ID INTEGER PRIMARY KEY ASC," & _
"rfc TEXT," & _
"nombre TEXT," & _
"calle TEXT," & _
"colonia TEXT," & _
"localidad TEXT," & _
"municipio TEXT," & _
"estado TEXT," & _
"pais TEXT," & _
"telefono TEXT," & _
"codigopostal TEXT," & _
"mail TEXT," & _
"mailcobranza TEXT," & _
"numeroExterior TEXT," & _
"numeroInterior TEXT," & _
"accesos TEXT," & _
"ultimoAcceso TEXT," & _
"bloqueado NUMERIC," & _
"diasDeCredito NUMERIC , diascredito NUMERIC);")
        SQLDoit("CREATE INDEX IF NOT EXISTS clientes_rfc ON clientes (rfc);")
        SQLDoit("CREATE INDEX IF NOT EXISTS clientes_nombre ON clientes (nombre);")

        ' Each row holds only emitter, receiver and date. The index below leads with rfcEmisor,
        ' then rfcReceptor, then fecha.
        SQLDoit("CREATE TABLE IF NOT EXISTS 'facturasmobil' (" & _
"ID INTEGER PRIMARY KEY ASC," & _
"rfcEmisor TEXT, " & _
"rfcReceptor TEXT, " & _
"fecha TEXT " & _
");")
        SQLDoit("CREATE INDEX IF NOT EXISTS facturasmobil_rfc ON facturasmobil (rfcEmisor, rfcReceptor, fecha);")
        ' Each row carries an ID_facturasMobil value, and the index at the end of this block lets
        ' all lines with one value be fetched together.
        SQLDoit("CREATE TABLE IF NOT EXISTS 'partidasmobil' (" & _
"ID INTEGER PRIMARY KEY ASC," & _
"ID_facturasMobil NUMERIC, " & _
"clave TEXT, " & _
"descripcion TEXT, " & _
"precio NUMERIC, " & _
"cantidad NUMERIC, " & _
"unidad TEXT," & _
"impuesto NUMERIC, " & _
"descuento NUMERIC, " & _
"tipoDeImpuesto TEXT, " & _
"iepslitro NUMERIC, " & _
"retencionIVA NUMERIC, " & _
"retencionISR NUMERIC, " & _
"retencionesLocales NUMERIC, " & _
"nombreretencionesLocales TEXT, " & _
"trasladosLocales NUMERIC, " & _
"nombretrasladosLocales TEXT, " & _
"ieps NUMERIC, " & _
"iepscalculo TEXT, " & _
"cuentapredial TEXT" & _
");")
        SQLDoit("CREATE INDEX IF NOT EXISTS partidasmobil_ID_facturasMobil ON partidasmobil (ID_facturasMobil);")

        ' The columns from rfc through longitud have no declared type. SQLite gives such columns
        ' no affinity, so values are kept as inserted. The columns after them are typed.
        SQLDoit("CREATE TABLE IF NOT EXISTS ventasacumuladas ( rfc, azureguid, guid, dispositivo, venta, cliente, email, vendedor, fechaEmision, vencimiento, horaEmision, tipoDeCambio, serieDocumento,  folio, estacion, usuario, usufecha, usuhora, total, formaDePago, latitud, longitud , nombreDispositivo TEXT, sucursal TEXT, estado TEXT, areadenegocio TEXT, tipo_doc TEXT, importe NUMERIC, impuesto NUMERIC, formaPago1 TEXT, formaPago2 TEXT, formaPago3 TEXT, Pago1 TEXT, Pago2 TEXT, Pago3 TEXT, enazure NUMERIC, corte TEXT, usuarionombre TEXT, moneda TEXT);")
        SQLDoit("CREATE TABLE IF NOT EXISTS partidasacumuladas ( rfc, guid, id, sku, idpartida, descripcion, precio, cantidad, fecha, hora, unidad, descuento, costoPromedio, costoUltimo, sku2, descripcion2, cantidad2, cuentaPredial , iva NUMERIC, impuesto NUMERIC, nombreImpuesto TEXT, preciobase NUMERIC, iepslitro NUMERIC, enazure NUMERIC);")
        ' No column here has a declared type, and there is no explicit key column.
        SQLDoit("CREATE TABLE IF NOT EXISTS impuestosacumulados (  rfc, guid, idpartida, nombreImpuesto, porcentajeImpuesto, tipoImpuesto, ambito );")
        ' This index is on rfc and azureguid. Uniqueness for this table is enforced separately,
        ' further down, on rfc and guid.
        SQLDoit("CREATE INDEX IF NOT EXISTS ventasacumuladas_rfc_azureguid ON ventasacumuladas ( rfc, azureguid );")
        SQLDoit("CREATE INDEX IF NOT EXISTS partidasacumuladas_azureguid ON partidasacumuladas ( rfc, guid, idpartida );")
        SQLDoit("CREATE INDEX IF NOT EXISTS impuestosacumulados_guid_idpartida ON impuestosacumulados ( guid, idpartida );")
        ' idpartida is TEXT here, while partidasacumuladas leaves it untyped. kardex gets indexes
        ' on idpartida, on fecha with sku, and a few lines down on rfc, guid and idpartida.
        SQLDoit("CREATE TABLE IF NOT EXISTS kardex ( ID INTEGER PRIMARY KEY ASC, tabla TEXT, sku TEXT, almacen NUMERIC, idpartida TEXT, cantidad NUMERIC, existencia NUMERIC, fecha TEXT, costopromedio NUMERIC, costoultimo NUMERIC, sku2 TEXT, cantidad2 TEXT , rfc TEXT, guid TEXT, existenciaalmacen NUMERIC, movimiento TEXT, descripcion TEXT);")
        SQLDoit("CREATE INDEX IF NOT EXISTS kardex_idpartida ON kardex ( idpartida );")
        SQLDoit("CREATE INDEX IF NOT EXISTS kardex_fecha ON kardex ( fecha, sku );")
        ' The index below leads with sku, so a lookup on almacen alone cannot use it.
        SQLDoit("CREATE TABLE IF NOT EXISTS existenciaalmacen ( ID INTEGER PRIMARY KEY ASC, sku TEXT, almacen NUMERIC, existencia NUMERIC , descripcion TEXT);")
        SQLDoit("CREATE INDEX IF NOT EXISTS existenciaalmacen_almacen_sku ON existenciaalmacen ( sku, almacen );")
        ' Placed after the existenciaalmacen statements. That position is fine, because kardex was
        ' already created above.
        SQLDoit("CREATE INDEX IF NOT EXISTS kardex_rfc_guid_idpartida ON kardex ( rfc, guid, idpartida );")

        ' Subscription table. The index after it is on suscripcion and is not unique.
        SQLDoit("CREATE TABLE IF NOT EXISTS 'suscripciones' (" & _
"ID INTEGER PRIMARY KEY ASC," & _
"suscripcion TEXT, " & _
"nombre TEXT, " & _
"usuario TEXT, " & _
"fecha TEXT" & _
");")

        SQLDoit("CREATE INDEX IF NOT EXISTS suscripciones_suscripcion ON suscripciones (suscripcion);")

        ' Same five columns as suscripciones, with the same kind of index on suscripcion.
        SQLDoit("CREATE TABLE IF NOT EXISTS 'suscritos' (" & _
"ID INTEGER PRIMARY KEY ASC," & _
"suscripcion TEXT, " & _
"nombre TEXT, " & _
"usuario TEXT, " & _
"fecha TEXT" & _
");")

        SQLDoit("CREATE INDEX IF NOT EXISTS suscritos_suscripcion ON suscritos (suscripcion);")

        ' Product table keyed by sku. Further down, a unique index on sku is added next to the
        ' plain indexes created here. Once it exists, inserting a second row with an existing sku
        ' fails.
        SQLDoit("CREATE TABLE IF NOT EXISTS skus (ID INTEGER PRIMARY KEY ASC, rfc TEXT, guid TEXT, sku TEXT, descripcion TEXT, precio1 NUMERIC, precio2 NUMERIC, precio3 NUMERIC, precio4 NUMERIC, precio5 NUMERIC, precio6 NUMERIC, precio7 NUMERIC, precio8 NUMERIC, precio9 NUMERIC, precio10 NUMERIC, c2 NUMERIC, c3 NUMERIC, c4 NUMERIC, c5 NUMERIC, c6 NUMERIC, c7 NUMERIC, c8 NUMERIC, c9 NUMERIC, c10 NUMERIC, unidad TEXT, costopromedio NUMERIC, costoultimo NUMERIC, linea TEXT, marca TEXT, fabricante TEXT, bloqueado NUMERIC, paraventa NUMERIC, serie NUMERIC, lote NUMERIC, inventario NUMERIC, compuesto NUMERIC, familia TEXT, subfamilia TEXT, subfam1 TEXT, subfam2 TEXT, automatico NUMERIC, suscripcion TEXT, iva NUMERIC, ieps NUMERIC, Timestamp TEXT, prods TEXT, clavesadd TEXT, componen TEXT, version NUMERIC, proveedor TEXT);")
        SQLDoit("CREATE INDEX IF NOT EXISTS skus_rfc_guid ON skus (rfc, guid);")
        SQLDoit("CREATE INDEX IF NOT EXISTS skus_sku ON skus (sku);")
        SQLDoit("CREATE INDEX IF NOT EXISTS skus_descripcion ON skus (descripcion);")
        SQLDoit("CREATE TABLE IF NOT EXISTS impuestos (ID INTEGER PRIMARY KEY ASC, rfc TEXT, sku TEXT, nombreImpuesto TEXT, porcentajeImpuesto NUMERIC, tipoImpuesto NUMERIC, ambito TEXT);")
        SQLDoit("CREATE INDEX IF NOT EXISTS impuestos_sku ON impuestos (sku);")
        SQLDoit("CREATE TABLE IF NOT EXISTS presentaciones (ID INTEGER PRIMARY KEY ASC, rfc TEXT, guid TEXT, sku2 TEXT, descripcion2 TEXT, cantidad2 NUMERIC);")
        SQLDoit("CREATE INDEX IF NOT EXISTS presentaciones_rfc_guid_sku2 ON presentaciones (rfc, guid, sku2);")
        SQLDoit("CREATE TABLE IF NOT EXISTS flujo (ID INTEGER PRIMARY KEY ASC, rfc TEXT, guid TEXT, fecha TEXT, usuario TEXT, hora TEXT, concepto TEXT, observaciones TEXT, importe NUMERIC, dispositivo TEXT, latitud TEXT, longitud TEXT );")
        SQLDoit("CREATE INDEX IF NOT EXISTS flujo_rfc_guid ON flujo (rfc, guid);")
        SQLDoit("CREATE INDEX IF NOT EXISTS flujo_fecha_hora ON flujo (fecha, hora);")
        SQLDoit("CREATE TABLE IF NOT EXISTS kits (ID INTEGER PRIMARY KEY ASC, rfc TEXT, guid TEXT, sku TEXT, descripcion TEXT, cantidad NUMERIC, skuorigen TEXT);")
        SQLDoit("CREATE INDEX IF NOT EXISTS kits_rfc_guid_sku ON kits (rfc, guid, sku);")
        SQLDoit("CREATE INDEX IF NOT EXISTS kits_skuorigen ON kits (skuorigen);")
        ' Generic table of numbered TEXT columns and nothing else.
        SQLDoit("CREATE TABLE IF NOT EXISTS udata (ID INTEGER PRIMARY KEY ASC, text1 TEXT, text2 TEXT, text3 TEXT, text4 TEXT, text5 TEXT, text6 TEXT, text7 TEXT, text8 TEXT, text9 TEXT, text10 TEXT, text11 TEXT, text12 TEXT, text13 TEXT, text14 TEXT, text15 TEXT, text16 TEXT, text18 TEXT, text19 TEXT, text20 TEXT);")
        ' enviado is indexed alone and together with rfc, so rows can be selected by enviado
        ' either overall or for one rfc.
        SQLDoit("CREATE TABLE IF NOT EXISTS correos (ID INTEGER PRIMARY KEY ASC, rfc TEXT, correo TEXT, emisor TEXT, fecha TEXT, enviado NUMERIC, mensaje TEXT, asunto TEXT);")
        SQLDoit("CREATE INDEX IF NOT EXISTS correos_enviado ON correos (enviado);")
        SQLDoit("CREATE INDEX IF NOT EXISTS correos_rfc_enviado ON correos (rfc, enviado);")

        ' Created later than the other skus indexes. Position does not matter as long as it
        ' follows the CREATE TABLE for skus.
        SQLDoit("CREATE INDEX IF NOT EXISTS skus_timestamp ON skus (Timestamp);")
        ' No ID column, and the almacen index below is not unique, so repeated almacen values are
        ' accepted.
        SQLDoit("CREATE TABLE IF NOT EXISTS almacenes  (almacen NUMERIC, descripcion TEXT);")
        SQLDoit("CREATE INDEX IF NOT EXISTS almacenes_almacen ON almacenes (almacen);")
        ' entrada_salida has no declared type.
        SQLDoit("CREATE TABLE IF NOT EXISTS conceptosinventario (concepto TEXT, descripcion TEXT, entrada_salida);")
        SQLDoit("CREATE INDEX IF NOT EXISTS conceptosinventario_concepto ON conceptosinventario (concepto);")
        SQLDoit("CREATE TABLE IF NOT EXISTS temas (nombre TEXT, tema TEXT);")
        ' No index is created for dispositivos.
        SQLDoit("CREATE TABLE IF NOT EXISTS dispositivos (dispositivo TEXT, nombre TEXT, almacen NUMERIC, macaddress TEXT, tipo TEXT, tipoconcentrador TEXT, zona TEXT, ventas NUMERIC, facturas NUMERIC, pedidos NUMERIC, productos NUMERIC, masterproductos NUMERIC);")
        ' A unique index cannot be built over existing duplicates. If skus already holds repeated
        ' sku values, this statement fails and the message is printed. The plain skus_sku index
        ' stays alongside it either way.
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS [skus_sku_unico] ON [skus]([sku]  ASC);")
        ' After this index exists, an insert that repeats an rfc and guid pair in ventasacumuladas
        ' is rejected.
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS [ventasacumuladas_rfc_guid_unique] ON [ventasacumuladas]([rfc]  ASC,[guid]  ASC);")
        ' Same column list as the non-unique partidasacumuladas_azureguid index above, now
        ' enforced as unique.
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS [partidasacumuladas_azureguid_unique] ON [partidasacumuladas]([rfc]  ASC,[guid]  ASC,[idpartida]  ASC);")
        SQLDoit("CREATE INDEX IF NOT EXISTS [partidasacumuladas_fecha] ON [partidasacumuladas]([fecha]  ASC);")
        SQLDoit("CREATE INDEX IF NOT EXISTS [partidasacumuladas_enazure] ON [partidasacumuladas]([enazure]  ASC);")
        SQLDoit("CREATE INDEX IF NOT EXISTS ventasacumuladas_sucursal ON ventasacumuladas (sucursal);")
        ' Some separators in this statement are tab characters, which SQL treats as ordinary
        ' whitespace.
        SQLDoit("CREATE TABLE IF NOT EXISTS movsinvconcentrado (ID INTEGER PRIMARY KEY ASC, RFC TEXT, DISPOSITIVO TEXT, SUCURSAL TEXT, CONSEC NUMERIC, OPERACION TEXT, MOVIMIENTO NUMERIC, ENT_SAL TEXT,	TIPO_MOVIM TEXT, NO_REFEREN NUMERIC, ARTICULO TEXT, DESCRIPCION TEXT, F_MOVIM TEXT, hora TEXT, CANTIDAD NUMERIC, COSTO NUMERIC, COSTOPROMEDIO NUMERIC, EXISTENCIA NUMERIC, VALOR NUMERIC,	ALMACEN NUMERIC, EXIST_ALM NUMERIC,	PRECIO_VTA NUMERIC,	POR_COSTEA NUMERIC, PARTIDA NUMERIC, Cerrado NUMERIC, USUARIO TEXT,	UsuFecha TEXT, UsuHora TEXT, CLAVEADD TEXT, PRCANTIDAD NUMERIC,ID_SALIDA NUMERIC, ID_ENTRADA NUMERIC,	REORDENA NUMERIC, inicial NUMERIC, exportado NUMERIC, verificado NUMERIC, inventariofisico NUMERIC,	donativo NUMERIC, precio_vta_original NUMERIC, afectacosto NUMERIC,	PUID TEXT,GUID TEXT, statusazure NUMERIC, areadenegocio TEXT, usuarionombre TEXT, tipodescripcion TEXT);")
        ' One row per rfc and guid pair. A repeated pair is rejected once this index exists.
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS movsinvconcentrado_rfc_guid ON movsinvconcentrado ([rfc]  ASC,[guid]  ASC);")
        SQLDoit("CREATE INDEX IF NOT EXISTS [movsinvconcentrado_articulo] ON [movsinvconcentrado]([ARTICULO]  ASC);")
        ' Lets a query take movements for one areadenegocio in consec order.
        SQLDoit("CREATE INDEX IF NOT EXISTS [movsinvconcentrado_areadenegocio_consec] ON [movsinvconcentrado]([areadenegocio] ASC, consec ASC);")
        ' The unique index below allows only one row per rfc, dispositivo and sku.
        SQLDoit("CREATE TABLE IF NOT EXISTS existenciadispositivo (ID INTEGER PRIMARY KEY ASC, RFC TEXT, dispositivo TEXT, sucursal TEXT, sku TEXT, descripcion TEXT, existencia NUMERIC, ultimaactualizacion TEXT, areadenegocio TEXT, costo NUMERIC);")
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS existenciadispositivo_rfc_dispositivo_sku ON existenciadispositivo ([rfc]  ASC,[dispositivo]  ASC, [sku]  ASC);")
        ' No ID column. Unlike ventas, where F_EMISION is TEXT, f_emision and usufecha are NUMERIC
        ' here. The index name is written in lower case, which SQLite resolves to this table
        ' because table names ignore case.
        SQLDoit("CREATE TABLE IF NOT EXISTS entradasAcumuladas (rfc TEXT, guid TEXT, dispositivo TEXT, entrada NUMERIC, ocupado NUMERIC, tipo_doc TEXT, factura TEXT, f_emision NUMERIC, f_venc NUMERIC, proveedor TEXT, importe NUMERIC, costo NUMERIC, almacen NUMERIC, estado TEXT, observ TEXT, tipo_cam NUMERIC, moneda TEXT, datos TEXT, usuario TEXT, usufecha NUMERIC, usuhora TEXT, sucursal TEXT, ensamble NUMERIC, pedimentos TEXT);")
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS [entradasacumuladas_rfc_guid_unique] ON [entradasacumuladas]([rfc]  ASC,[guid]  ASC);")
        ' Line tables in this group pair with a header table. Headers are unique on rfc and guid,
        ' and lines on rfc, guid and puid.
        SQLDoit("CREATE TABLE IF NOT EXISTS entPartAcumuladas (rfc TEXT, guid TEXT, puid TEXT, tipo_doc TEXT, no_referen NUMERIC, articulo TEXT, cantidad NUMERIC, precio NUMERIC, observ TEXT, partida NUMERIC, id_entrada NUMERIC, usuario TEXT, usufecha NUMERIC, usuhora TEXT, prCantidad NUMERIC, prDescrip TEXT, claveAdd TEXT, ensamble NUMERIC);")
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS [entpartacumuladas_rfc_guid_puid_unique] ON [entpartacumuladas]([rfc]  ASC,[guid]  ASC,[puid]  ASC);")
        ' Header table for outgoing stock movements, with the same rfc and guid uniqueness as
        ' entradasAcumuladas.
        SQLDoit("CREATE TABLE IF NOT EXISTS salidasAcumuladas (rfc TEXT, guid TEXT, dispositivo TEXT, salida NUMERIC, ocupado NUMERIC, tipo_doc TEXT, f_emision NUMERIC, importe NUMERIC, costo NUMERIC, almacen NUMERIC, estado TEXT, observ TEXT, datos TEXT, usuario TEXT, usufecha NUMERIC, usuhora TEXT, traspaso NUMERIC, almt NUMERIC, estraspaso NUMERIC, sucursal TEXT, esparasucursal NUMERIC, entsuc NUMERIC, folio NUMERIC, estacion TEXT, traspasoaestacion NUMERIC, estaciontraspaso TEXT, cliente TEXT, fecharetorno NUMERIC, ensamble NUMERIC, empleado TEXT, paraempleado NUMERIC, direccionembarque TEXT, pedimentos TEXT, numeroorden TEXT);")
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS [salidasacumuladas_rfc_guid_unique] ON [salidasacumuladas]([rfc]  ASC,[guid]  ASC);")
        ' Lines for salidasAcumuladas. Unlike entPartAcumuladas, it also carries a costo column.
        SQLDoit("CREATE TABLE IF NOT EXISTS salPartAcumuladas (rfc TEXT, guid TEXT, puid TEXT, tipo_doc TEXT, no_referen NUMERIC, articulo TEXT, cantidad NUMERIC, precio NUMERIC, observ TEXT, partida NUMERIC, id_salida NUMERIC, usuario TEXT, usufecha NUMERIC, usuhora TEXT, prCantidad NUMERIC, prDescrip TEXT, claveAdd TEXT, costo NUMERIC, ensamble NUMERIC);")
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS [salpartacumuladas_rfc_guid_puid_unique] ON [salpartacumuladas]([rfc]  ASC,[guid]  ASC,[puid]  ASC);")
        ' Purchase header table. Besides the rfc and guid uniqueness, it has a uuid column that is
        ' not indexed.
        SQLDoit("CREATE TABLE IF NOT EXISTS comprasAcumuladas (rfc TEXT, guid TEXT, dispositivo TEXT, compra NUMERIC, ocupado NUMERIC, tipo_doc TEXT, factura TEXT, f_emision NUMERIC, hora TEXT, f_venc NUMERIC, proveedor TEXT, importe NUMERIC, descuento NUMERIC, impuesto NUMERIC, costo NUMERIC, almacen NUMERIC, estado TEXT, observ TEXT, tipo_cam NUMERIC, moneda TEXT, desc1 NUMERIC, desc2 NUMERIC, desc3 NUMERIC, desc4 NUMERIC, desc5 NUMERIC, datos TEXT, desglose NUMERIC, cuenxpag NUMERIC, usuario TEXT, usufecha NUMERIC, usuhora TEXT, exportado NUMERIC, no_referen NUMERIC, vencimiento NUMERIC, decompra NUMERIC, donativo NUMERIC, porcentajederetencion NUMERIC, retencion NUMERIC, pedimentos TEXT, compraconfirmada NUMERIC, uuid TEXT);")
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS [comprasacumuladas_rfc_guid_unique] ON [comprasacumuladas]([rfc]  ASC,[guid]  ASC);")
        ' Purchase lines, unique on rfc, guid and puid like the other line tables.
        SQLDoit("CREATE TABLE IF NOT EXISTS partCompAcumuladas (rfc TEXT, guid TEXT, puid TEXT, tipo_doc TEXT, no_referen NUMERIC, articulo TEXT, cantidad NUMERIC, precio NUMERIC, descuento NUMERIC, impuesto NUMERIC, observ TEXT, partida NUMERIC, id_entrada NUMERIC, usuario TEXT, usufecha NUMERIC, usuhora TEXT, prCantidad NUMERIC, prDescrip TEXT, claveAdd TEXT, descuentoadicional NUMERIC, donativo NUMERIC, costoadic NUMERIC, descuento1 NUMERIC, descuento2 NUMERIC, descuento3 NUMERIC, descuento4 NUMERIC, descuento5 NUMERIC, descuento6 NUMERIC, descuento7 NUMERIC, descuento8 NUMERIC, descuento9 NUMERIC, descuento10 NUMERIC, piezas NUMERIC);")
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS [partcompacumuladas_rfc_guid_puid_unique] ON [partcompacumuladas]([rfc]  ASC,[guid]  ASC,[puid]  ASC);")
        ' Collection header table. no_referen is NUMERIC here.
        SQLDoit("CREATE TABLE IF NOT EXISTS cobranzaAcumulada (rfc TEXT, guid TEXT, dispositivo TEXT, cobranza NUMERIC, cliente TEXT, fecha NUMERIC, seriedocumento TEXT, tipo_doc TEXT, no_referen NUMERIC, fecha_venc NUMERIC, importe NUMERIC, moneda TEXT, saldo NUMERIC, tip_cam NUMERIC, venta NUMERIC, cobrador TEXT, estado TEXT, observ TEXT, contab NUMERIC, usuario TEXT, usufecha NUMERIC, usuhora TEXT, leyenda TEXT);")
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS [cobranzaacumulada_rfc_guid_unique] ON [cobranzaacumulada]([rfc]  ASC,[guid]  ASC);")
        ' Collection detail lines. no_referen is declared TEXT here, not NUMERIC as in
        ' cobranzaAcumulada.
        SQLDoit("CREATE TABLE IF NOT EXISTS cobdetAcumulada (rfc TEXT, guid TEXT, puid TEXT, cliente TEXT, fecha NUMERIC, seriedocumento TEXT, tipo_doc TEXT, no_referen TEXT, cargo_ab TEXT, importe NUMERIC, moneda TEXT, tip_cam NUMERIC, venta NUMERIC, cobrador TEXT, observ TEXT, contab NUMERIC, abono NUMERIC, usuario TEXT, usufecha NUMERIC, usuhora TEXT, concepto TEXT);")
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS [cobdetacumulada_rfc_guid_puid_unique] ON [cobdetacumulada]([rfc]  ASC,[guid]  ASC,[puid]  ASC);")
        ' Lets rows of skus be selected or ordered by version.
        SQLDoit("CREATE INDEX IF NOT EXISTS skus_version ON skus (version);")
        SQLDoit("CREATE TABLE IF NOT EXISTS zonasprecios (zona TEXT, nombre TEXT);")
        SQLDoit("CREATE INDEX IF NOT EXISTS zonasprecios_zona ON zonasprecios (zona);")
        SQLDoit("CREATE INDEX IF NOT EXISTS zonasprecios_nombre ON zonasprecios (nombre);")
        ' Ten price columns per zona and sku, matching the precio1 to precio10 layout of skus. The
        ' index on zona and sku is not unique.
        SQLDoit("CREATE TABLE IF NOT EXISTS skuzonas (zona TEXT, sku TEXT, precio1 NUMERIC, precio2 NUMERIC, precio3 NUMERIC, precio4 NUMERIC, precio5 NUMERIC, precio6 NUMERIC, precio7 NUMERIC, precio8 NUMERIC, precio9 NUMERIC, precio10 NUMERIC);")
        SQLDoit("CREATE INDEX IF NOT EXISTS skuzonas_zona_sku ON skuzonas (zona, sku);")

        ' id INTEGER PRIMARY KEY without ASC still makes id the automatic integer row key.
        SQLDoit("CREATE TABLE IF NOT EXISTS traspasos (id INTEGER PRIMARY KEY, sucursalOrigen TEXT, salida NUMERIC, descargado NUMERIC, tipo_doc TEXT, f_emision NUMERIC, importe NUMERIC, costo NUMERIC, almacen NUMERIC, observ TEXT, datos TEXT, usuario TEXT, usufecha NUMERIC, usuhora TEXT, sucursal TEXT, entSucursal NUMERIC, folio NUMERIC, estacion TEXT, sucursalOriginenNombre TEXT, sucursalDestinoNombre TEXT, sucursalOrigenNombre TEXT, GUIDSalida TEXT, completo NUMERIC);")
        ' Integer is matched without regard to case, so [id] is also the automatic row key here.
        ' Each line carries both idTraspaso and GUIDSalida.
        SQLDoit("CREATE TABLE IF NOT EXISTS [partidasTraspasos] ([id] Integer  PRIMARY KEY NULL,[idTraspaso] NUMERIC  NULL, [articulo] TEXT  NULL, [cantidad] NUMERIC  NULL, [precio] NUMERIC  NULL, [observ] TEXT  NULL, [id_salida] NUMERIC  NULL, [prCantidad] NUMERIC  NULL, [prDescrip] TEXT  NULL, [claveAdd] TEXT  NULL, [costo] NUMERIC  NULL, [GUIDPartidaSalida] TEXT NULL, GUIDSalida TEXT);")
        SQLDoit("CREATE INDEX IF NOT EXISTS traspasos_completo ON traspasos (completo);")
        ' At most one transfer row per GUIDsalida value. Rows with NULL GUIDsalida are not
        ' blocked, since unique indexes treat NULLs as distinct.
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS traspasos_GUIDsalida ON traspasos (GUIDsalida);")
        SQLDoit("CREATE INDEX IF NOT EXISTS [partidasTraspasos_GUIDPartidaSalida] ON [partidasTraspasos]([GUIDPartidaSalida]  ASC);")

        SQLDoit("CREATE INDEX IF NOT EXISTS [traspasos_f_emision] ON [traspasos]([f_emision]  ASC);")
        ' Leads with f_emision, so it serves date-first queries that may also filter on sucursal,
        ' descargado and completo.
        SQLDoit("CREATE INDEX IF NOT EXISTS traspasos_fecha ON traspasos (f_emision, sucursal, descargado, completo);")
        SQLDoit("CREATE INDEX IF NOT EXISTS [traspasos_id] ON [traspasos]([id]  ASC);")
        SQLDoit("CREATE INDEX IF NOT EXISTS traspasos_sucorigen ON traspasos (sucursalOrigen, descargado, entSucursal);")
        SQLDoit("CREATE INDEX IF NOT EXISTS traspasos_sucursalOrigenNombre ON traspasos ( sucursalOrigenNombre );")
        SQLDoit("CREATE INDEX IF NOT EXISTS [traspasos_sucursalorigen] ON [traspasos]([sucursalOrigenNombre]  ASC);")

        ' Written as partidastraspasos, while the table was created as partidasTraspasos. Table
        ' names ignore case, so this targets the same table, next to the plain index on the same
        ' column.
        SQLDoit("CREATE UNIQUE INDEX IF NOT EXISTS partidastraspasos_GUIDPsalida ON partidastraspasos (GUIDPartidaSalida);")
        ' Last table in the list. No index is created for it.
        SQLDoit("CREATE TABLE IF NOT EXISTS 'direcciones' (" & _
"ID INTEGER PRIMARY KEY ASC," & _
"'calle' TEXT," & _
"'colonia' TEXT , " & _
"'poblacion' TEXT, " & _
"municipio TEXT, " & _
"'estado' TEXT, " & _
"'pais' TEXT, " & _
"'codigopostal' TEXT" & _
");")

    End Sub

    ''' <summary>
    ''' Sends one statement through the SQLCloud session and returns nothing. Inside this method the
    ''' parameter sql hides the SQLServerTools field of the same name, so sql here is the statement
    ''' text.
    ''' </summary>
    Sub SQLDoit(ByVal sql As String)
        Dim error2 As String = ""
        ' Whatever SQLExec returns is kept as text. Only its comparison with "Ok." decides
        ' success.
        error2 = sc.SQLExec(sql)
        ' Only the exact string "Ok." counts as success. Any other text, even a differently cased
        ' "ok.", is treated as an error.
        If error2 <> "Ok." Then

            ' The full statement text is printed with the returned message. No Throw follows, so
            ' creaTablas carries on with its next statement.
            Console.WriteLine("Error on query " & sql & " " & error2)
        End If
    End Sub

End Class
