' Writes order records to a "pedidos" table through a SQLServerTools builder that the constructor
' binds to one connection string. Each public method first copies its 28 arguments into the
' matching properties, so after any call the object mirrors the last values sent. It then resets
' the shared builder, adds one field per column, and executes the statement. insert builds an
' INSERT and reads the generated key back into pedido. update builds an UPDATE matched on guid.
' insertOrUpdate looks the guid up first and hands off to one of the two.
Imports SQLCloudV24

Public Class pedidos
    ''' <summary>
    ''' The properties hold the values of the most recent insert, update or insertOrUpdate call;
    ''' none of them is read back from the database except pedido.
    ''' </summary>
    Public Property ALMACEN As Integer
    Public Property CLIENTE As String
    Public Property COSTO As Decimal
    Public Property DATOS As String
    Public Property DESC1 As Decimal
    Public Property DESC2 As Decimal
    Public Property DESC3 As Decimal
    Public Property DESC4 As Decimal
    Public Property DESC5 As Decimal
    Public Property DESCUENTO As Decimal
    Public Property ESTADO As String
    Public Property F_EMISION As Date
    Public Property guid As String
    Public Property IMPORTE As Decimal
    Public Property IMPUESTO As Decimal
    Public Property MONEDA As String
    Public Property no_ped As Integer
    Public Property OBSERV As String
    Public Property PEDCLI As String
    ''' <summary>
    ''' Set from the caller's argument first, then overwritten by the key returned from a successful
    ''' insert, or by the stored value when insertOrUpdate finds an existing row.
    ''' </summary>
    Public Property pedido As Integer
    Public Property PRECIO As String
    Public Property RELACION As String
    Public Property Tipo As String
    Public Property TIPO_CAM As Decimal
    Public Property USUARIO As String
    Public Property USUFECHA As Date
    Public Property USUHORA As String
    Public Property VEND As String


    ''' <summary>
    ''' One builder per instance, shared by all three methods; each method calls Reset before
    ''' building, so state from an earlier statement does not leak into the next.
    ''' </summary>
    Public sql As New SQLServerTools
    ''' <summary>
    ''' The connection string is set once here and reused by every later statement, including the
    ''' lookup query in insertOrUpdate.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        sql.SetConnection(ConnectionString)
    End Sub
    ''' <summary>
    ''' Returns the status string from SQLExec_id unchanged, so callers can inspect it themselves.
    ''' </summary>
    Public Function insert(ALMACEN As Integer, CLIENTE As String, COSTO As Decimal, DATOS As String, DESC1 As Decimal, DESC2 As Decimal, DESC3 As Decimal, DESC4 As Decimal, DESC5 As Decimal, DESCUENTO As Decimal, ESTADO As String, F_EMISION As Date, guid As String, IMPORTE As Decimal, IMPUESTO As Decimal, MONEDA As String, no_ped As Integer, OBSERV As String, PEDCLI As String, pedido As Integer, PRECIO As String, RELACION As String, Tipo As String, TIPO_CAM As Decimal, USUARIO As String, USUFECHA As Date, USUHORA As String, VEND As String) As String
        Me.ALMACEN = ALMACEN
        Me.CLIENTE = CLIENTE
        Me.COSTO = COSTO
        Me.DATOS = DATOS
        Me.DESC1 = DESC1
        Me.DESC2 = DESC2
        Me.DESC3 = DESC3
        Me.DESC4 = DESC4
        Me.DESC5 = DESC5
        Me.DESCUENTO = DESCUENTO
        Me.ESTADO = ESTADO
        Me.F_EMISION = F_EMISION
        Me.guid = guid
        Me.IMPORTE = IMPORTE
        Me.IMPUESTO = IMPUESTO
        Me.MONEDA = MONEDA
        Me.no_ped = no_ped
        Me.OBSERV = OBSERV
        Me.PEDCLI = PEDCLI
        Me.pedido = pedido
        Me.PRECIO = PRECIO
        Me.RELACION = RELACION
        Me.Tipo = Tipo
        Me.TIPO_CAM = TIPO_CAM
        Me.USUARIO = USUARIO
        Me.USUFECHA = USUFECHA
        Me.USUHORA = USUHORA
        Me.VEND = VEND
        ' Clears any table, fields or SQL text left over from a previous call on this instance.
        sql.Reset()
        sql.CreateInsert("pedidos")
        sql.AddField("almacen", ALMACEN)
        sql.AddField("cliente", CLIENTE)
        sql.AddField("costo", COSTO)
        sql.AddField("datos", DATOS)
        sql.AddField("desc1", DESC1)
        sql.AddField("desc2", DESC2)
        sql.AddField("desc3", DESC3)
        sql.AddField("desc4", DESC4)
        sql.AddField("desc5", DESC5)
        sql.AddField("descuento", DESCUENTO)
        sql.AddField("estado", ESTADO)
        sql.AddField("f_emision", F_EMISION)
        sql.AddField("guid", guid)
        sql.AddField("importe", IMPORTE)
        sql.AddField("impuesto", IMPUESTO)
        sql.AddField("moneda", MONEDA)
        sql.AddField("no_ped", no_ped)
        sql.AddField("observ", OBSERV)
        sql.AddField("pedcli", PEDCLI)
        ' No "pedido" field is added, so the value for that column comes from the database rather
        ' than from the pedido argument.
        sql.AddField("precio", PRECIO)
        sql.AddField("relacion", RELACION)
        sql.AddField("tipo", Tipo)
        sql.AddField("tipo_cam", TIPO_CAM)
        sql.AddField("usuario", USUARIO)
        sql.AddField("usufecha", USUFECHA)
        sql.AddField("usuhora", USUHORA)
        sql.AddField("vend", VEND)
        ' Builds the SQL text from the table and fields added above; SQLExec_id then runs that
        ' text.
        sql.CreateQuery()
        Dim ret As String = sql.SQLExec_id(sql.SQL)
        ' A reply such as "Ok.152" starts with "Ok.", so the text after those three characters,
        ' "152", is converted and stored as pedido; any other reply leaves pedido as it was.
        If ret.Substring(0, 3) = "Ok." Then
            Me.pedido = Convert.ToInt32(ret.Substring(3))
        End If
        Return ret
    End Function
    Public Function update(ALMACEN As Integer, CLIENTE As String, COSTO As Decimal, DATOS As String, DESC1 As Decimal, DESC2 As Decimal, DESC3 As Decimal, DESC4 As Decimal, DESC5 As Decimal, DESCUENTO As Decimal, ESTADO As String, F_EMISION As Date, guid As String, IMPORTE As Decimal, IMPUESTO As Decimal, MONEDA As String, no_ped As Integer, OBSERV As String, PEDCLI As String, pedido As Integer, PRECIO As String, RELACION As String, Tipo As String, TIPO_CAM As Decimal, USUARIO As String, USUFECHA As Date, USUHORA As String, VEND As String) As String
        Me.ALMACEN = ALMACEN
        Me.CLIENTE = CLIENTE
        Me.COSTO = COSTO
        Me.DATOS = DATOS
        Me.DESC1 = DESC1
        Me.DESC2 = DESC2
        Me.DESC3 = DESC3
        Me.DESC4 = DESC4
        Me.DESC5 = DESC5
        Me.DESCUENTO = DESCUENTO
        Me.ESTADO = ESTADO
        Me.F_EMISION = F_EMISION
        Me.guid = guid
        Me.IMPORTE = IMPORTE
        Me.IMPUESTO = IMPUESTO
        Me.MONEDA = MONEDA
        Me.no_ped = no_ped
        Me.OBSERV = OBSERV
        Me.PEDCLI = PEDCLI
        Me.pedido = pedido
        Me.PRECIO = PRECIO
        Me.RELACION = RELACION
        Me.Tipo = Tipo
        Me.TIPO_CAM = TIPO_CAM
        Me.USUARIO = USUARIO
        Me.USUFECHA = USUFECHA
        Me.USUHORA = USUHORA
        Me.VEND = VEND
        sql.Reset()
        ' The guid is embedded in the WHERE text with each single quote doubled, so a guid of ab'c
        ' becomes guid = 'ab''c' and stays one string literal.
        sql.CreateUpdate("pedidos", "guid = '" + Replace(guid, "'", "''") + "'")
        sql.AddField("almacen", ALMACEN)
        sql.AddField("cliente", CLIENTE)
        sql.AddField("costo", COSTO)
        sql.AddField("datos", DATOS)
        sql.AddField("desc1", DESC1)
        sql.AddField("desc2", DESC2)
        sql.AddField("desc3", DESC3)
        sql.AddField("desc4", DESC4)
        sql.AddField("desc5", DESC5)
        sql.AddField("descuento", DESCUENTO)
        sql.AddField("estado", ESTADO)
        sql.AddField("f_emision", F_EMISION)
        ' guid is also written as a column, so the matched row keeps the same guid value that
        ' selected it.
        sql.AddField("guid", guid)
        sql.AddField("importe", IMPORTE)
        sql.AddField("impuesto", IMPUESTO)
        sql.AddField("moneda", MONEDA)
        sql.AddField("no_ped", no_ped)
        sql.AddField("observ", OBSERV)
        sql.AddField("pedcli", PEDCLI)
        sql.AddField("precio", PRECIO)
        sql.AddField("relacion", RELACION)
        sql.AddField("tipo", Tipo)
        sql.AddField("tipo_cam", TIPO_CAM)
        sql.AddField("usuario", USUARIO)
        sql.AddField("usufecha", USUFECHA)
        sql.AddField("usuhora", USUHORA)
        sql.AddField("vend", VEND)
        ' Here no pedido field is sent either; the pedido argument only updates the property, and
        ' the row is found by guid alone.
        Return sql.Exec()
    End Function
    Public Function insertOrUpdate(ALMACEN As Integer, CLIENTE As String, COSTO As Decimal, DATOS As String, DESC1 As Decimal, DESC2 As Decimal, DESC3 As Decimal, DESC4 As Decimal, DESC5 As Decimal, DESCUENTO As Decimal, ESTADO As String, F_EMISION As Date, guid As String, IMPORTE As Decimal, IMPUESTO As Decimal, MONEDA As String, no_ped As Integer, OBSERV As String, PEDCLI As String, pedido As Integer, PRECIO As String, RELACION As String, Tipo As String, TIPO_CAM As Decimal, USUARIO As String, USUFECHA As Date, USUHORA As String, VEND As String) As String
        Me.ALMACEN = ALMACEN
        Me.CLIENTE = CLIENTE
        Me.COSTO = COSTO
        Me.DATOS = DATOS
        Me.DESC1 = DESC1
        Me.DESC2 = DESC2
        Me.DESC3 = DESC3
        Me.DESC4 = DESC4
        Me.DESC5 = DESC5
        Me.DESCUENTO = DESCUENTO
        Me.ESTADO = ESTADO
        Me.F_EMISION = F_EMISION
        Me.guid = guid
        Me.IMPORTE = IMPORTE
        Me.IMPUESTO = IMPUESTO
        Me.MONEDA = MONEDA
        Me.no_ped = no_ped
        Me.OBSERV = OBSERV
        Me.PEDCLI = PEDCLI
        Me.pedido = pedido
        Me.PRECIO = PRECIO
        Me.RELACION = RELACION
        Me.Tipo = Tipo
        Me.TIPO_CAM = TIPO_CAM
        Me.USUARIO = USUARIO
        Me.USUFECHA = USUFECHA
        Me.USUHORA = USUHORA
        Me.VEND = VEND
        sql.Reset()
        ' Uses the same quote doubling as update, and selects only guid and pedido, which is
        ' enough to decide between insert and update.
        Dim t As DataTable = sql.SQLTable("SELECT guid,pedido FROM pedidos WHERE guid = '" + Replace(guid, "'", "''") + "'", sql.ConnectionString)
        ' With no matching row the caller's pedido is passed on to insert, but insert replaces it
        ' with the key the database returns.
        If t.Rows.Count = 0 Then
            Return Me.insert(ALMACEN, CLIENTE, COSTO, DATOS, DESC1, DESC2, DESC3, DESC4, DESC5, DESCUENTO, ESTADO, F_EMISION, guid, IMPORTE, IMPUESTO, MONEDA, no_ped, OBSERV, PEDCLI, pedido, PRECIO, RELACION, Tipo, TIPO_CAM, USUARIO, USUFECHA, USUHORA, VEND)
        Else
            ' The stored pedido from the first matching row replaces the caller's value, so after
            ' an update the property holds the database key, for example 152, whatever was passed
            ' in.
            Return Me.update(ALMACEN, CLIENTE, COSTO, DATOS, DESC1, DESC2, DESC3, DESC4, DESC5, DESCUENTO, ESTADO, F_EMISION, guid, IMPORTE, IMPUESTO, MONEDA, no_ped, OBSERV, PEDCLI, CInt(t.Rows(0)("pedido")), PRECIO, RELACION, Tipo, TIPO_CAM, USUARIO, USUFECHA, USUHORA, VEND)
        End If
    End Function
End Class
