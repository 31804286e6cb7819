' Writes rows of the orden table through an SQLServerTools helper, using the guid column as the
' row key. The constructor binds one helper to a connection string, and insert, update and
' insertOrUpdate each copy all thirty arguments onto the matching public properties before
' building a statement on that shared helper. insertOrUpdate first looks the guid up and then
' hands the call to insert or update, so one call passes through two of these methods. Each write
' method returns whatever string the helper's Exec produces.
Imports SQLCloudV24

Public Class orden
''' <summary>
''' All three write methods build their statements on this single instance, and each one calls Reset
''' on it before adding anything new.
''' </summary>
Public sql As SQLServerTools

	''' <summary>
	''' The connection is set once here and nothing in this class changes it later; insertOrUpdate
	''' reads it back through ConnectionString() for its lookup.
	''' </summary>
	Sub New(ConnectionString As String)
		sql = New SQLServerTools()
		sql.SetConnection(ConnectionString)
	End Sub

''' <summary>
''' Parameters map one-to-one, in the same order, onto the AddField calls below, each under its
''' lowercase column name. Adding a column means extending the signature, the property assignments
''' and the field list in all three methods, plus the two forwarding calls in insertOrUpdate.
''' </summary>
Public Function insert(ALMACEN as Integer, COSTO as Decimal, DATOS as String, DESC1 as Decimal, DESC2 as Decimal, DESC3 as Decimal, DESC4 as Decimal, DESC5 as Decimal, DESCUENTO as Decimal, DESGLOSE as Integer, Entrega as Date, ESTADO as String, exportado as Integer, F_EMISION as Date, guid as String, IMPORTE as Decimal, IMPUESTO as Decimal, MONEDA as String, OBSERV as String, ORDEN as Integer, ORDPROV as String, pedido as Integer, PRECIO as String, PROVEEDOR as String, SUCURSAL as String, tipo as String, TIPO_CAM as Decimal, USUARIO as String, USUFECHA as Date, USUHORA as String) as String 
	' These properties only record the values being written; the statement below is built from the
	' parameters, not from the properties.
	Me.ALMACEN = ALMACEN
	Me.COSTO = COSTO
	Me.DATOS = DATOS
	Me.DESC1 = DESC1
	Me.DESC2 = DESC2
	Me.DESC3 = DESC3
	Me.DESC4 = DESC4
	Me.DESC5 = DESC5
	Me.DESCUENTO = DESCUENTO
	Me.DESGLOSE = DESGLOSE
	Me.Entrega = Entrega
	Me.ESTADO = ESTADO
	Me.exportado = exportado
	Me.F_EMISION = F_EMISION
	Me.guid = guid
	Me.IMPORTE = IMPORTE
	Me.IMPUESTO = IMPUESTO
	Me.MONEDA = MONEDA
	Me.OBSERV = OBSERV
	Me.ORDEN = ORDEN
	Me.ORDPROV = ORDPROV
	Me.pedido = pedido
	Me.PRECIO = PRECIO
	Me.PROVEEDOR = PROVEEDOR
	Me.SUCURSAL = SUCURSAL
	Me.tipo = tipo
	Me.TIPO_CAM = TIPO_CAM
	Me.USUARIO = USUARIO
	Me.USUFECHA = USUFECHA
	Me.USUHORA = USUHORA

		sql.Reset()
		sql.CreateInsert("orden")
		sql.AddField("almacen", ALMACEN)
		sql.AddField("costo", COSTO)
		sql.AddField("datos", DATOS)
		sql.AddField("desc1", DESC1)
		sql.AddField("desc2", DESC2)
		sql.AddField("desc3", DESC3)
		sql.AddField("desc4", DESC4)
		sql.AddField("desc5", DESC5)
		sql.AddField("descuento", DESCUENTO)
		sql.AddField("desglose", DESGLOSE)
		sql.AddField("entrega", Entrega)
		sql.AddField("estado", ESTADO)
		sql.AddField("exportado", exportado)
		sql.AddField("f_emision", F_EMISION)
		sql.AddField("guid", guid)
		sql.AddField("importe", IMPORTE)
		sql.AddField("impuesto", IMPUESTO)
		sql.AddField("moneda", MONEDA)
		sql.AddField("observ", OBSERV)
		sql.AddField("orden", ORDEN)
		sql.AddField("ordprov", ORDPROV)
		sql.AddField("pedido", pedido)
		sql.AddField("precio", PRECIO)
		sql.AddField("proveedor", PROVEEDOR)
		sql.AddField("sucursal", SUCURSAL)
		sql.AddField("tipo", tipo)
		sql.AddField("tipo_cam", TIPO_CAM)
		sql.AddField("usuario", USUARIO)
		sql.AddField("usufecha", USUFECHA)
		sql.AddField("usuhora", USUHORA)
	' The string from Exec is passed back unchanged, so callers must interpret it themselves.
	Return sql.Exec()
End Function

Public Function update(ALMACEN as Integer, COSTO as Decimal, DATOS as String, DESC1 as Decimal, DESC2 as Decimal, DESC3 as Decimal, DESC4 as Decimal, DESC5 as Decimal, DESCUENTO as Decimal, DESGLOSE as Integer, Entrega as Date, ESTADO as String, exportado as Integer, F_EMISION as Date, guid as String, IMPORTE as Decimal, IMPUESTO as Decimal, MONEDA as String, OBSERV as String, ORDEN as Integer, ORDPROV as String, pedido as Integer, PRECIO as String, PROVEEDOR as String, SUCURSAL as String, tipo as String, TIPO_CAM as Decimal, USUARIO as String, USUFECHA as Date, USUHORA as String) as String 
	Me.ALMACEN = ALMACEN
	Me.COSTO = COSTO
	Me.DATOS = DATOS
	Me.DESC1 = DESC1
	Me.DESC2 = DESC2
	Me.DESC3 = DESC3
	Me.DESC4 = DESC4
	Me.DESC5 = DESC5
	Me.DESCUENTO = DESCUENTO
	Me.DESGLOSE = DESGLOSE
	Me.Entrega = Entrega
	Me.ESTADO = ESTADO
	Me.exportado = exportado
	Me.F_EMISION = F_EMISION
	Me.guid = guid
	Me.IMPORTE = IMPORTE
	Me.IMPUESTO = IMPUESTO
	Me.MONEDA = MONEDA
	Me.OBSERV = OBSERV
	Me.ORDEN = ORDEN
	Me.ORDPROV = ORDPROV
	Me.pedido = pedido
	Me.PRECIO = PRECIO
	Me.PROVEEDOR = PROVEEDOR
	Me.SUCURSAL = SUCURSAL
	Me.tipo = tipo
	Me.TIPO_CAM = TIPO_CAM
	Me.USUARIO = USUARIO
	Me.USUFECHA = USUFECHA
	Me.USUHORA = USUHORA

		sql.Reset()
		' The row is chosen by guid, with single quotes doubled so the value stays inside the
		' string literal: a guid of a'b gives the condition guid = 'a''b'. Every row with that
		' guid receives the same thirty values.
		sql.CreateUpdate("orden", "guid = '" & Replace(guid, "'", "''") & "'")
		sql.AddField("almacen", ALMACEN)
		sql.AddField("costo", COSTO)
		sql.AddField("datos", DATOS)
		sql.AddField("desc1", DESC1)
		sql.AddField("desc2", DESC2)
		sql.AddField("desc3", DESC3)
		sql.AddField("desc4", DESC4)
		sql.AddField("desc5", DESC5)
		sql.AddField("descuento", DESCUENTO)
		sql.AddField("desglose", DESGLOSE)
		sql.AddField("entrega", Entrega)
		sql.AddField("estado", ESTADO)
		sql.AddField("exportado", exportado)
		sql.AddField("f_emision", F_EMISION)
		' guid is also written as a field, so the key column is set to the same value it was
		' matched on.
		sql.AddField("guid", guid)
		sql.AddField("importe", IMPORTE)
		sql.AddField("impuesto", IMPUESTO)
		sql.AddField("moneda", MONEDA)
		sql.AddField("observ", OBSERV)
		sql.AddField("orden", ORDEN)
		sql.AddField("ordprov", ORDPROV)
		sql.AddField("pedido", pedido)
		sql.AddField("precio", PRECIO)
		sql.AddField("proveedor", PROVEEDOR)
		sql.AddField("sucursal", SUCURSAL)
		sql.AddField("tipo", tipo)
		sql.AddField("tipo_cam", TIPO_CAM)
		sql.AddField("usuario", USUARIO)
		sql.AddField("usufecha", USUFECHA)
		sql.AddField("usuhora", USUHORA)
	Return sql.Exec()
End Function

Public Function insertOrUpdate(ALMACEN as Integer, COSTO as Decimal, DATOS as String, DESC1 as Decimal, DESC2 as Decimal, DESC3 as Decimal, DESC4 as Decimal, DESC5 as Decimal, DESCUENTO as Decimal, DESGLOSE as Integer, Entrega as Date, ESTADO as String, exportado as Integer, F_EMISION as Date, guid as String, IMPORTE as Decimal, IMPUESTO as Decimal, MONEDA as String, OBSERV as String, ORDEN as Integer, ORDPROV as String, pedido as Integer, PRECIO as String, PROVEEDOR as String, SUCURSAL as String, tipo as String, TIPO_CAM as Decimal, USUARIO as String, USUFECHA as Date, USUHORA as String) as String
	' insert or update repeats these assignments when called below, so the properties end with the
	' same values on either path.
	Me.ALMACEN = ALMACEN
	Me.COSTO = COSTO
	Me.DATOS = DATOS
	Me.DESC1 = DESC1
	Me.DESC2 = DESC2
	Me.DESC3 = DESC3
	Me.DESC4 = DESC4
	Me.DESC5 = DESC5
	Me.DESCUENTO = DESCUENTO
	Me.DESGLOSE = DESGLOSE
	Me.Entrega = Entrega
	Me.ESTADO = ESTADO
	Me.exportado = exportado
	Me.F_EMISION = F_EMISION
	Me.guid = guid
	Me.IMPORTE = IMPORTE
	Me.IMPUESTO = IMPUESTO
	Me.MONEDA = MONEDA
	Me.OBSERV = OBSERV
	Me.ORDEN = ORDEN
	Me.ORDPROV = ORDPROV
	Me.pedido = pedido
	Me.PRECIO = PRECIO
	Me.PROVEEDOR = PROVEEDOR
	Me.SUCURSAL = SUCURSAL
	Me.tipo = tipo
	Me.TIPO_CAM = TIPO_CAM
	Me.USUARIO = USUARIO
	Me.USUFECHA = USUFECHA
	Me.USUHORA = USUHORA

	sql.Reset()
	' The lookup uses the same quote doubling as update and passes the helper's own connection
	' string. Only the guid column is fetched, because only the row count matters.
	Dim dt As DataTable = sql.SQLTable("SELECT guid FROM orden WHERE guid = '" + Replace(guid, "'", "''") + "'", sql.ConnectionString())
	' Zero rows means no order with this guid exists yet, so the call goes to insert. One or more
	' rows sends it to update, which then overwrites every match.
	If dt.Rows.Count() = 0 Then
		'insert 
		Return insert(ALMACEN, COSTO, DATOS, DESC1, DESC2, DESC3, DESC4, DESC5, DESCUENTO, DESGLOSE, Entrega, ESTADO, exportado, F_EMISION, guid, IMPORTE, IMPUESTO, MONEDA, OBSERV, ORDEN, ORDPROV, pedido, PRECIO, PROVEEDOR, SUCURSAL, tipo, TIPO_CAM, USUARIO, USUFECHA, USUHORA)
	Else
		'update 
		Return update(ALMACEN, COSTO, DATOS, DESC1, DESC2, DESC3, DESC4, DESC5, DESCUENTO, DESGLOSE, Entrega, ESTADO, exportado, F_EMISION, guid, IMPORTE, IMPUESTO, MONEDA, OBSERV, ORDEN, ORDPROV, pedido, PRECIO, PROVEEDOR, SUCURSAL, tipo, TIPO_CAM, USUARIO, USUFECHA, USUHORA)
	End If
End Function

    ''' <summary>
    ''' These properties mirror the columns of orden. No method in this class reads them; they hold
    ''' the values from the most recent write call.
    ''' </summary>
    Public Property ALMACEN As Integer

    Public Property COSTO As Decimal

    Public Property DATOS As String

    Public Property DESC1 As Decimal

    Public Property DESC2 As Decimal

    Public Property DESC3 As Decimal

    Public Property DESC4 As Decimal

    Public Property DESC5 As Decimal

    Public Property DESCUENTO As Decimal

    Public Property DESGLOSE As Integer

    Public Property Entrega As Date

    Public Property ESTADO As String

    Public Property exportado As Integer

    Public Property F_EMISION As Date

    Public Property guid As String

    Public Property IMPORTE As Decimal

    Public Property IMPUESTO As Decimal

    Public Property MONEDA As String

    Public Property OBSERV As String

    Public Property ORDEN As Integer

    Public Property ORDPROV As String

    Public Property pedido As Integer

    Public Property PRECIO As String

    Public Property PROVEEDOR As String

    Public Property SUCURSAL As String

    Public Property tipo As String

    Public Property TIPO_CAM As Decimal

    Public Property USUARIO As String

    Public Property USUFECHA As Date

    Public Property USUHORA As String


End Class
