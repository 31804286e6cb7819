' Writes one order line item into the ordpar table through a SQLServerTools builder that the
' constructor connects. Each write method copies every argument into the matching property, then
' resets the builder, starts an insert or an update, adds the same 23 columns in the same order,
' and returns the string from Exec. insertOrUpdate first checks whether the guid already exists
' and then hands off to insert or update. One builder instance serves every call on the object, so
' its statements run one after another.
Imports SQLCloudV24
Imports System.Data

''' <summary>
''' The properties keep the values of the last insert, update or insertOrUpdate call, so callers can
''' read back what was sent after the write.
''' </summary>
Public Class ordpar
	''' <summary>
	''' This builder is created once per instance and reused by every method, and each method resets
	''' it before building a new statement.
	''' </summary>
	Public sql As SQLServerTools
	''' <summary>
	''' The connection string is set on the builder here, and insertOrUpdate later reads it back
	''' from sql.ConnectionString for its lookup query.
	''' </summary>
	Public Sub New(ConnectionString As String)
		sql = New SQLServerTools
		sql.SetConnection(ConnectionString)
	End Sub
	''' <summary>
	''' Returns whatever Exec gives back, and the code here adds no validation of its own, so empty
	''' strings and zero amounts go in exactly as passed.
	''' </summary>
	Public Function insert(ByVal ARTICULO As String, ByVal backorder As Integer, ByVal CANTIDAD As Decimal, ByVal ClaveAdd As String, ByVal DESCUENTO As Decimal, ByVal DescuentoAdicional As Decimal, ByVal fechaentrega As Date, ByVal GASTO As Decimal, ByVal guid As String, ByVal guidOrden As String, ByVal ID_ENTRADA As Integer, ByVal IEspecial As Decimal, ByVal IMPUESTO As Decimal, ByVal OBSERV As String, ByVal ORDEN As Integer, ByVal PARTIDA As Integer, ByVal POR_SURT As Decimal, ByVal PrCantidad As Decimal, ByVal PRECIO As Decimal, ByVal SURTIDO As Decimal, ByVal Usuario As String, ByVal UsuFecha As Date, ByVal UsuHora As String) As String
		Me.ARTICULO = ARTICULO
		Me.backorder = backorder
		Me.CANTIDAD = CANTIDAD
		Me.ClaveAdd = ClaveAdd
		Me.DESCUENTO = DESCUENTO
		Me.DescuentoAdicional = DescuentoAdicional
		Me.fechaentrega = fechaentrega
		Me.GASTO = GASTO
		Me.guid = guid
		Me.guidOrden = guidOrden
		Me.ID_ENTRADA = ID_ENTRADA
		Me.IEspecial = IEspecial
		Me.IMPUESTO = IMPUESTO
		Me.OBSERV = OBSERV
		Me.ORDEN = ORDEN
		Me.PARTIDA = PARTIDA
		Me.POR_SURT = POR_SURT
		Me.PrCantidad = PrCantidad
		Me.PRECIO = PRECIO
		Me.SURTIDO = SURTIDO
		Me.Usuario = Usuario
		Me.UsuFecha = UsuFecha
		Me.UsuHora = UsuHora
		' Reset comes before CreateInsert so that every statement starts from the builder's reset
		' state.
		sql.Reset()
		sql.CreateInsert("ordpar")
		' The column names are the lowercase forms of the parameter names, and each argument goes
		' in unchanged.
		sql.AddField("articulo", ARTICULO)
		sql.AddField("backorder", backorder)
		sql.AddField("cantidad", CANTIDAD)
		sql.AddField("claveadd", ClaveAdd)
		sql.AddField("descuento", DESCUENTO)
		sql.AddField("descuentoadicional", DescuentoAdicional)
		sql.AddField("fechaentrega", fechaentrega)
		sql.AddField("gasto", GASTO)
		sql.AddField("guid", guid)
		sql.AddField("guidorden", guidOrden)
		sql.AddField("id_entrada", ID_ENTRADA)
		sql.AddField("iespecial", IEspecial)
		sql.AddField("impuesto", IMPUESTO)
		sql.AddField("observ", OBSERV)
		sql.AddField("orden", ORDEN)
		sql.AddField("partida", PARTIDA)
		sql.AddField("por_surt", POR_SURT)
		sql.AddField("prcantidad", PrCantidad)
		sql.AddField("precio", PRECIO)
		sql.AddField("surtido", SURTIDO)
		sql.AddField("usuario", Usuario)
		sql.AddField("usufecha", UsuFecha)
		sql.AddField("usuhora", UsuHora)
		Return sql.Exec
	End Function
	''' <summary>
	''' Rewrites every column of the rows whose guid matches, and all 23 values must be supplied
	''' even if only one changes.
	''' </summary>
	Public Function update(ByVal ARTICULO As String, ByVal backorder As Integer, ByVal CANTIDAD As Decimal, ByVal ClaveAdd As String, ByVal DESCUENTO As Decimal, ByVal DescuentoAdicional As Decimal, ByVal fechaentrega As Date, ByVal GASTO As Decimal, ByVal guid As String, ByVal guidOrden As String, ByVal ID_ENTRADA As Integer, ByVal IEspecial As Decimal, ByVal IMPUESTO As Decimal, ByVal OBSERV As String, ByVal ORDEN As Integer, ByVal PARTIDA As Integer, ByVal POR_SURT As Decimal, ByVal PrCantidad As Decimal, ByVal PRECIO As Decimal, ByVal SURTIDO As Decimal, ByVal Usuario As String, ByVal UsuFecha As Date, ByVal UsuHora As String) As String
		Me.ARTICULO = ARTICULO
		Me.backorder = backorder
		Me.CANTIDAD = CANTIDAD
		Me.ClaveAdd = ClaveAdd
		Me.DESCUENTO = DESCUENTO
		Me.DescuentoAdicional = DescuentoAdicional
		Me.fechaentrega = fechaentrega
		Me.GASTO = GASTO
		Me.guid = guid
		Me.guidOrden = guidOrden
		Me.ID_ENTRADA = ID_ENTRADA
		Me.IEspecial = IEspecial
		Me.IMPUESTO = IMPUESTO
		Me.OBSERV = OBSERV
		Me.ORDEN = ORDEN
		Me.PARTIDA = PARTIDA
		Me.POR_SURT = POR_SURT
		Me.PrCantidad = PrCantidad
		Me.PRECIO = PRECIO
		Me.SURTIDO = SURTIDO
		Me.Usuario = Usuario
		Me.UsuFecha = UsuFecha
		Me.UsuHora = UsuHora
		sql.Reset()
		' Single quotes in the guid are doubled so it stays inside the quoted literal, and a guid
		' of a'b becomes the condition guid = 'a''b'.
		sql.CreateUpdate("ordpar", "guid = '" & Replace(guid, "'", "''") & "'")
		sql.AddField("articulo", ARTICULO)
		sql.AddField("backorder", backorder)
		sql.AddField("cantidad", CANTIDAD)
		sql.AddField("claveadd", ClaveAdd)
		sql.AddField("descuento", DESCUENTO)
		sql.AddField("descuentoadicional", DescuentoAdicional)
		sql.AddField("fechaentrega", fechaentrega)
		sql.AddField("gasto", GASTO)
		' The guid column is also set to the guid in the WHERE condition, so the matched rows keep
		' the same key.
		sql.AddField("guid", guid)
		sql.AddField("guidorden", guidOrden)
		sql.AddField("id_entrada", ID_ENTRADA)
		sql.AddField("iespecial", IEspecial)
		sql.AddField("impuesto", IMPUESTO)
		sql.AddField("observ", OBSERV)
		sql.AddField("orden", ORDEN)
		sql.AddField("partida", PARTIDA)
		sql.AddField("por_surt", POR_SURT)
		sql.AddField("prcantidad", PrCantidad)
		sql.AddField("precio", PRECIO)
		sql.AddField("surtido", SURTIDO)
		sql.AddField("usuario", Usuario)
		sql.AddField("usufecha", UsuFecha)
		sql.AddField("usuhora", UsuHora)
		Return sql.Exec
	End Function
	''' <summary>
	''' The guid is the only thing that decides whether a row is inserted or updated, and all other
	''' arguments are passed through unchanged.
	''' </summary>
	Public Function insertOrUpdate(ByVal ARTICULO As String, ByVal backorder As Integer, ByVal CANTIDAD As Decimal, ByVal ClaveAdd As String, ByVal DESCUENTO As Decimal, ByVal DescuentoAdicional As Decimal, ByVal fechaentrega As Date, ByVal GASTO As Decimal, ByVal guid As String, ByVal guidOrden As String, ByVal ID_ENTRADA As Integer, ByVal IEspecial As Decimal, ByVal IMPUESTO As Decimal, ByVal OBSERV As String, ByVal ORDEN As Integer, ByVal PARTIDA As Integer, ByVal POR_SURT As Decimal, ByVal PrCantidad As Decimal, ByVal PRECIO As Decimal, ByVal SURTIDO As Decimal, ByVal Usuario As String, ByVal UsuFecha As Date, ByVal UsuHora As String) As String
		Me.ARTICULO = ARTICULO
		Me.backorder = backorder
		Me.CANTIDAD = CANTIDAD
		Me.ClaveAdd = ClaveAdd
		Me.DESCUENTO = DESCUENTO
		Me.DescuentoAdicional = DescuentoAdicional
		Me.fechaentrega = fechaentrega
		Me.GASTO = GASTO
		Me.guid = guid
		Me.guidOrden = guidOrden
		Me.ID_ENTRADA = ID_ENTRADA
		Me.IEspecial = IEspecial
		Me.IMPUESTO = IMPUESTO
		Me.OBSERV = OBSERV
		Me.ORDEN = ORDEN
		Me.PARTIDA = PARTIDA
		Me.POR_SURT = POR_SURT
		Me.PrCantidad = PrCantidad
		Me.PRECIO = PRECIO
		Me.SURTIDO = SURTIDO
		Me.Usuario = Usuario
		Me.UsuFecha = UsuFecha
		Me.UsuHora = UsuHora
		sql.Reset()
		' The lookup fetches only the guid column, because just the count of matching rows is
		' needed.
		Dim dtord As DataTable = sql.SQLTable("SELECT guid FROM ordpar WHERE guid = '" & Replace(guid, "'", "''") & "'", sql.ConnectionString)
		' With zero rows the guid is new and a row is inserted. With one or more rows every
		' matching row is updated, so duplicate guids are all overwritten.
		If dtord.Rows.Count = 0 Then
			Return insert(ARTICULO, backorder, CANTIDAD, ClaveAdd, DESCUENTO, DescuentoAdicional, fechaentrega, GASTO, guid, guidOrden, ID_ENTRADA, IEspecial, IMPUESTO, OBSERV, ORDEN, PARTIDA, POR_SURT, PrCantidad, PRECIO, SURTIDO, Usuario, UsuFecha, UsuHora)
		Else
			Return update(ARTICULO, backorder, CANTIDAD, ClaveAdd, DESCUENTO, DescuentoAdicional, fechaentrega, GASTO, guid, guidOrden, ID_ENTRADA, IEspecial, IMPUESTO, OBSERV, ORDEN, PARTIDA, POR_SURT, PrCantidad, PRECIO, SURTIDO, Usuario, UsuFecha, UsuHora)
		End If
	End Function
	Public Property ARTICULO As String
	Public Property backorder As Integer
	Public Property CANTIDAD As Decimal
	Public Property ClaveAdd As String
	Public Property DESCUENTO As Decimal
	Public Property DescuentoAdicional As Decimal
	Public Property fechaentrega As Date
	Public Property GASTO As Decimal
	Public Property guid As String
	Public Property guidOrden As String
	Public Property ID_ENTRADA As Integer
	Public Property IEspecial As Decimal
	''' <summary>
	''' With no As clause this property is typed Object, so the Decimal argument is stored boxed,
	''' unlike its Decimal neighbours.
	''' </summary>
	Public Property IMPUESTO
	Public Property OBSERV As String
	Public Property ORDEN As Integer
	Public Property PARTIDA As Integer
	Public Property POR_SURT As Decimal
	Public Property PrCantidad As Decimal
	Public Property PRECIO As Decimal
	Public Property SURTIDO As Decimal
	Public Property Usuario As String
	Public Property UsuFecha As Date
	Public Property UsuHora As String
End Class
