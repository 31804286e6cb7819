' Keeps one row of the pedpar table in step with this object's properties, keyed by PUID. Each
' write method first copies its arguments into the matching properties, then builds a statement on
' the shared sql helper. Insert reads a new ID_SALIDA back from the helper's reply. Update matches
' the row by PUID. InsertOrUpdate looks the PUID up first and then sends the call to one of the
' other two.
Imports SQLCloudV24

Public Class pedpar
					
   ''' <summary>
   ''' One helper instance is shared by every method, and each method calls Reset before it builds
   ''' its statement.
   ''' </summary>
   Public sql As New SQLServerTools
  
  ''' <summary>
  ''' The connection string is set once here, and every later query on this instance uses it,
  ''' including the lookup in insertOrUpdate.
  ''' </summary>
  Public Sub New(ConnectionString as String) 
     sql.SetConnection(ConnectionString)
 End Sub

''' <summary>
''' ID_SALIDA is taken as an argument and stored, but it is never added as a column, so the stored
''' value is replaced whenever the reply begins with "Ok.".
''' </summary>
Public function insert(Almacen as Integer ,ARTICULO as String ,CANTIDAD as Decimal ,Clave as String ,DESCUENTO as Decimal ,ID_SALIDA as Integer ,IMPUESTO as Object ,Lista as Integer ,OBSERV as String ,pedido as Integer ,POR_SURT as Decimal ,PRCANTIDAD as Integer ,PRDESCRIP as String ,PRECIO as Decimal ,PUID as String ,SURTIDO as Decimal ,Usuario as String ,UsuFecha as Date ,UsuHora as String ) as String

    Me.Almacen = Almacen
    Me.ARTICULO = ARTICULO
    Me.CANTIDAD = CANTIDAD
    Me.Clave = Clave
    Me.DESCUENTO = DESCUENTO
    Me.ID_SALIDA = ID_SALIDA
    Me.IMPUESTO = IMPUESTO
    Me.Lista = Lista
    Me.OBSERV = OBSERV
    Me.pedido = pedido
    Me.POR_SURT = POR_SURT
    Me.PRCANTIDAD = PRCANTIDAD
    Me.PRDESCRIP = PRDESCRIP
    Me.PRECIO = PRECIO
    Me.PUID = PUID
    Me.SURTIDO = SURTIDO
    Me.Usuario = Usuario
    Me.UsuFecha = UsuFecha
    Me.UsuHora = UsuHora
    sql.Reset
    sql.CreateInsert("pedpar")
     sql.addfield("almacen",Almacen)
     sql.addfield("articulo",ARTICULO)
     sql.addfield("cantidad",cantidad)
     sql.addfield("clave",Clave)
     sql.addfield("descuento",DESCUENTO)
     sql.addfield("impuesto",IMPUESTO)
     sql.addfield("lista",Lista)
     sql.addfield("observ",OBSERV)
     sql.addfield("pedido",pedido)
     sql.addfield("por_surt",POR_SURT)
     sql.addfield("prcantidad",PRCANTIDAD)
     sql.addfield("prdescrip",PRDESCRIP)
     sql.addfield("precio",PRECIO)
     sql.addfield("puid",PUID)
     sql.addfield("surtido",SURTIDO)
     sql.addfield("usuario",Usuario)
     sql.addfield("usufecha",UsuFecha)
     sql.addfield("usuhora",UsuHora)
    sql.CreateQuery()
    Dim Result As String = sql.SQLExec_id(sql.SQL())
    ' The reply is split after its first three characters, so "Ok.57" makes ID_SALIDA 57, while
    ' any other reply leaves the argument's value in place and is returned as is.
    If Result.Substring(0, 3) = "Ok." Then
        Me.ID_SALIDA = Result.Substring(3)
    End If
    Return Result
end function

''' <summary>
''' The row is matched by PUID alone, and PUID is also written back as a column, so updating can't
''' move a row to another key.
''' </summary>
Public function update(Almacen as Integer ,ARTICULO as String ,CANTIDAD as Decimal ,Clave as String ,DESCUENTO as Decimal ,ID_SALIDA as Integer ,IMPUESTO as Object ,Lista as Integer ,OBSERV as String ,pedido as Integer ,POR_SURT as Decimal ,PRCANTIDAD as Integer ,PRDESCRIP as String ,PRECIO as Decimal ,PUID as String ,SURTIDO as Decimal ,Usuario as String ,UsuFecha as Date ,UsuHora as String ) as String
    Me.Almacen = Almacen
    Me.ARTICULO = ARTICULO
    Me.CANTIDAD = CANTIDAD
    Me.Clave = Clave
    Me.DESCUENTO = DESCUENTO
    Me.ID_SALIDA = ID_SALIDA
    Me.IMPUESTO = IMPUESTO
    Me.Lista = Lista
    Me.OBSERV = OBSERV
    Me.pedido = pedido
    Me.POR_SURT = POR_SURT
    Me.PRCANTIDAD = PRCANTIDAD
    Me.PRDESCRIP = PRDESCRIP
    Me.PRECIO = PRECIO
    Me.PUID = PUID
    Me.SURTIDO = SURTIDO
    Me.Usuario = Usuario
    Me.UsuFecha = UsuFecha
    Me.UsuHora = UsuHora
    sql.Reset
    ' Single quotes are doubled before they go into the WHERE text, so a PUID of O'Neil becomes
    ' 'O''Neil'.
    sql.CreateUpdate("pedpar","PUID = '" + Replace(PUID, "'", "''") + "'")
     sql.addfield("almacen",Almacen)
     sql.addfield("articulo",ARTICULO)
     sql.addfield("cantidad",cantidad)
     sql.addfield("clave",Clave)
     sql.addfield("descuento",DESCUENTO)
     sql.addfield("impuesto",IMPUESTO)
     sql.addfield("lista",Lista)
     sql.addfield("observ",OBSERV)
     sql.addfield("pedido",pedido)
     sql.addfield("por_surt",POR_SURT)
     sql.addfield("prcantidad",PRCANTIDAD)
     sql.addfield("prdescrip",PRDESCRIP)
     sql.addfield("precio",PRECIO)
     sql.addfield("puid",PUID)
     sql.addfield("surtido",SURTIDO)
     sql.addfield("usuario",Usuario)
     sql.addfield("usufecha",UsuFecha)
     sql.addfield("usuhora",UsuHora)
    ' Unlike insert, this returns the helper's reply unchanged and reads no ID back from it.
    return sql.Exec()
end function

Public function insertOrUpdate(Almacen as Integer ,ARTICULO as String ,CANTIDAD as Decimal ,Clave as String ,DESCUENTO as Decimal ,ID_SALIDA as Integer ,IMPUESTO as Object ,Lista as Integer ,OBSERV as String ,pedido as Integer ,POR_SURT as Decimal ,PRCANTIDAD as Integer ,PRDESCRIP as String ,PRECIO as Decimal ,PUID as String ,SURTIDO as Decimal ,Usuario as String ,UsuFecha as Date ,UsuHora as String ) as String
    Me.Almacen = Almacen
    Me.ARTICULO = ARTICULO
    Me.CANTIDAD = CANTIDAD
    Me.Clave = Clave
    Me.DESCUENTO = DESCUENTO
    Me.ID_SALIDA = ID_SALIDA
    Me.IMPUESTO = IMPUESTO
    Me.Lista = Lista
    Me.OBSERV = OBSERV
    Me.pedido = pedido
    Me.POR_SURT = POR_SURT
    Me.PRCANTIDAD = PRCANTIDAD
    Me.PRDESCRIP = PRDESCRIP
    Me.PRECIO = PRECIO
    Me.PUID = PUID
    Me.SURTIDO = SURTIDO
    Me.Usuario = Usuario
    Me.UsuFecha = UsuFecha
    Me.UsuHora = UsuHora
    sql.Reset
    ' Only PUID and ID_SALIDA are read, which is all that is needed to pick a branch and carry the
    ' existing ID forward.
    dim Table as DataTable = sql.SQLTable("SELECT PUID,ID_SALIDA FROM pedpar WHERE PUID = '" + Replace(PUID, "'", "''") + "'",sql.ConnectionString())
    if Table.Rows.Count = 0 then
        ' No row matched, so a new row is inserted, and ID_SALIDA comes from the reply when it
        ' begins with "Ok.".
        return insert(Almacen,ARTICULO,CANTIDAD,Clave,DESCUENTO,ID_SALIDA,IMPUESTO,Lista,OBSERV,pedido,POR_SURT,PRCANTIDAD,PRDESCRIP,PRECIO,PUID,SURTIDO,Usuario,UsuFecha,UsuHora)
    else
        ' The ID_SALIDA of the row that was found replaces the caller's value. If two rows share a
        ' PUID, only the first is read here, but update still writes to every row matching the
        ' key.
        return update(Almacen,ARTICULO,CANTIDAD,Clave,DESCUENTO,Table.Rows(0)("ID_SALIDA"),IMPUESTO,Lista,OBSERV,pedido,POR_SURT,PRCANTIDAD,PRDESCRIP,PRECIO,PUID,SURTIDO,Usuario,UsuFecha,UsuHora)
    end if
end function



	Public Property Almacen As Integer

	Public Property ARTICULO As String

	Public Property CANTIDAD As Decimal

	Public Property Clave As String

	Public Property DESCUENTO As Decimal

	''' <summary>
	''' Set by insert from the server reply, or by insertOrUpdate from the matched row. It is never
	''' sent as a column.
	''' </summary>
	Public Property ID_SALIDA As Integer

	''' <summary>
	''' Typed Object, and handed to addfield as received in both insert and update.
	''' </summary>
	Public Property IMPUESTO As Object

	Public Property Lista As Integer

	Public Property OBSERV As String

	Public Property pedido As Integer

	Public Property POR_SURT As Decimal

	Public Property PRCANTIDAD As Integer

	Public Property PRDESCRIP As String

	Public Property PRECIO As Decimal

	''' <summary>
	''' The key that matches a row in update and in the insertOrUpdate lookup.
	''' </summary>
	Public Property PUID As String

	Public Property SURTIDO As Decimal

	Public Property Usuario As String

	Public Property UsuFecha As Date

	Public Property UsuHora As String


End Class
