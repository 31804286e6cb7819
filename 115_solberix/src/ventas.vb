''' <summary>
''' Writes one row of the ventas table through a SQLServerTools builder, keyed by the GUID column,
''' and keeps the last values written in its public properties. The constructor binds the builder to
''' a connection string. insert, update and insertOrUpdate each copy every argument into the
''' matching property. They then rebuild a statement on that same builder field, adding one column
''' per argument except VENTA. insert returns the builder's result text and stores the new id in
''' VENTA when it succeeds, and update matches the row by GUID. insertOrUpdate looks the GUID up and
''' hands off to one of the other two, so callers need not know whether the row exists.
''' </summary>
Public Class ventas
    ''' <summary>
    ''' Every method on this object reuses this one builder instance, and because it is public,
    ''' other code holding the object can read or change it between calls.
    ''' </summary>
    Public sql As SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' The properties mirror the ventas columns and hold whatever the most recent insert, update or
    ''' insertOrUpdate call received. Nothing here reads them back from the database, except VENTA,
    ''' which insert and insertOrUpdate may replace with a database value.
    ''' </summary>
    Public Property ALMACEN As Integer
    Public Property CLIENTE As String
    Public Property COBRANZA As Integer
    Public Property COSTO As Decimal
    Public Property Caja As String
    Public Property Concepto1 As String
    Public Property Concepto2 As String
    Public Property Concepto3 As String
    Public Property DATOS As String
    Public Property DESC1 As Decimal
    Public Property DESCUENTO As Decimal
    Public Property [ESTADO] As String
    Public Property F_EMISION As Date
    Public Property F_VENC As Date
    Public Property [GUID] As String
    Public Property IMPORTE As Decimal
    Public Property IMPUESTO As Decimal
    Public Property MONEDA As String
    Public Property NO_REFEREN As Integer
    Public Property OBSERV As String
    Public Property OCUPADO As Integer
    Public Property PRECIO As Integer
    Public Property Pago1 As Decimal
    Public Property Pago2 As Decimal
    Public Property Pago3 As Decimal
    Public Property PartitionKey As String
    Public Property RowKey As String
    Public Property SUCURSAL As String
    Public Property TIPO_CAM As Decimal
    Public Property TIPO_DOC As String
    Public Property Ticket As Integer
    Public Property USUARIO As String
    Public Property USUFECHA As Date
    Public Property USUHORA As String
    Public Property VEND As String
    Public Property VENTA As Integer
    Public Property cuenta As String
    Public Property estacion As String
    Public Property iddispositivo As String
    Public Property iddispositivoname As String
    Public Property serieDocumento As String
    Public Property donativo As Decimal
    Public Property propina As Decimal
    ''' <summary>
    ''' Must run before any other method, because it is the only place the builder is created and
    ''' given its connection. Every later statement and lookup runs against this connection string.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        Me.sql = New SQLCloudV24.SQLServerTools
        Me.sql.SetConnection(ConnectionString)
    End Sub
    ''' <summary>
    ''' Copies the arguments into the properties, builds an INSERT for ventas, runs it through
    ''' SQLExec_id and returns that method's raw result text. The VENTA argument is stored but not
    ''' sent as a column, and a successful result replaces it with the id parsed from that text.
    ''' </summary>
    Public Function insert(ByVal ALMACEN As Integer, ByVal CLIENTE As String, ByVal COBRANZA As Integer, ByVal COSTO As Decimal, ByVal Caja As String, ByVal Concepto1 As String, ByVal Concepto2 As String, ByVal Concepto3 As String, ByVal DATOS As String, ByVal DESC1 As Decimal, ByVal DESCUENTO As Decimal, ByVal [ESTADO] As String, ByVal F_EMISION As Date, ByVal F_VENC As Date, ByVal [GUID] As String, ByVal IMPORTE As Decimal, ByVal IMPUESTO As Decimal, ByVal MONEDA As String, ByVal NO_REFEREN As Integer, ByVal OBSERV As String, ByVal OCUPADO As Integer, ByVal PRECIO As Integer, ByVal Pago1 As Decimal, ByVal Pago2 As Decimal, ByVal Pago3 As Decimal, ByVal PartitionKey As String, ByVal RowKey As String, ByVal SUCURSAL As String, ByVal TIPO_CAM As Decimal, ByVal TIPO_DOC As String, ByVal Ticket As Integer, ByVal USUARIO As String, ByVal USUFECHA As Date, ByVal USUHORA As String, ByVal VEND As String, ByVal VENTA As Integer, ByVal cuenta As String, ByVal estacion As String, ByVal iddispositivo As String, ByVal iddispositivoname As String, ByVal serieDocumento As String, ByVal donativo As Decimal, ByVal propina As Decimal) As String
        ' The properties are set before the statement runs, so they hold the new values even when
        ' the insert does not succeed.
        Me.ALMACEN = ALMACEN
        Me.CLIENTE = CLIENTE
        Me.COBRANZA = COBRANZA
        Me.COSTO = COSTO
        Me.Caja = Caja
        Me.Concepto1 = Concepto1
        Me.Concepto2 = Concepto2
        Me.Concepto3 = Concepto3
        Me.DATOS = DATOS
        Me.DESC1 = DESC1
        Me.DESCUENTO = DESCUENTO
        Me.ESTADO = [ESTADO]
        Me.F_EMISION = F_EMISION
        Me.F_VENC = F_VENC
        Me.GUID = [GUID]
        Me.IMPORTE = IMPORTE
        Me.IMPUESTO = IMPUESTO
        Me.MONEDA = MONEDA
        Me.NO_REFEREN = NO_REFEREN
        Me.OBSERV = OBSERV
        Me.OCUPADO = OCUPADO
        Me.PRECIO = PRECIO
        Me.Pago1 = Pago1
        Me.Pago2 = Pago2
        Me.Pago3 = Pago3
        Me.PartitionKey = PartitionKey
        Me.RowKey = RowKey
        Me.SUCURSAL = SUCURSAL
        Me.TIPO_CAM = TIPO_CAM
        Me.TIPO_DOC = TIPO_DOC
        Me.Ticket = Ticket
        Me.USUARIO = USUARIO
        Me.USUFECHA = USUFECHA
        Me.USUHORA = USUHORA
        Me.VEND = VEND
        Me.VENTA = VENTA
        Me.cuenta = cuenta
        Me.estacion = estacion
        Me.iddispositivo = iddispositivo
        Me.iddispositivoname = iddispositivoname
        Me.serieDocumento = serieDocumento
        Me.donativo = donativo
        Me.propina = propina


        ' Reset comes before CreateInsert, so the statement is built from a cleared state on the
        ' builder that all methods share.
        Me.sql.Reset()
        Me.sql.CreateInsert("ventas")
        ' Column names are lowercase forms of the parameter names, and this list matches update's
        ' list field for field. A column added here should also be added in update, otherwise an
        ' insertOrUpdate that finds the row would leave that column unchanged.
        Me.sql.AddField("almacen", ALMACEN)
        Me.sql.AddField("cliente", CLIENTE)
        Me.sql.AddField("cobranza", COBRANZA)
        ' Decimal amounts are passed as Double through CDbl, so digits beyond Double's precision
        ' are rounded before they reach the builder. The same holds for every CDbl field below and
        ' in update.
        Me.sql.AddField("costo", CDbl(COSTO))
        Me.sql.AddField("caja", Caja)
        Me.sql.AddField("concepto1", Concepto1)
        Me.sql.AddField("concepto2", Concepto2)
        Me.sql.AddField("concepto3", Concepto3)
        Me.sql.AddField("datos", DATOS)
        Me.sql.AddField("desc1", CDbl(DESC1))
        Me.sql.AddField("descuento", CDbl(DESCUENTO))
        Me.sql.AddField("estado", [ESTADO])
        Me.sql.AddField("f_emision", F_EMISION)
        Me.sql.AddField("f_venc", F_VENC)
        Me.sql.AddField("guid", [GUID])
        Me.sql.AddField("importe", CDbl(IMPORTE))
        Me.sql.AddField("impuesto", CDbl(IMPUESTO))
        Me.sql.AddField("moneda", MONEDA)
        Me.sql.AddField("no_referen", NO_REFEREN)
        Me.sql.AddField("observ", OBSERV)
        Me.sql.AddField("ocupado", OCUPADO)
        Me.sql.AddField("precio", PRECIO)
        Me.sql.AddField("pago1", CDbl(Pago1))
        Me.sql.AddField("pago2", CDbl(Pago2))
        Me.sql.AddField("pago3", CDbl(Pago3))
        Me.sql.AddField("partitionkey", PartitionKey)
        Me.sql.AddField("rowkey", RowKey)
        Me.sql.AddField("sucursal", SUCURSAL)
        Me.sql.AddField("tipo_cam", CDbl(TIPO_CAM))
        Me.sql.AddField("tipo_doc", TIPO_DOC)
        Me.sql.AddField("ticket", Ticket)
        Me.sql.AddField("usuario", USUARIO)
        Me.sql.AddField("usufecha", USUFECHA)
        Me.sql.AddField("usuhora", USUHORA)
        Me.sql.AddField("vend", VEND)
        Me.sql.AddField("cuenta", cuenta)
        Me.sql.AddField("estacion", estacion)
        Me.sql.AddField("iddispositivo", iddispositivo)
        Me.sql.AddField("iddispositivoname", iddispositivoname)
        Me.sql.AddField("seriedocumento", serieDocumento)
        Me.sql.AddField("donativo", CDbl(donativo))
        Me.sql.AddField("propina", CDbl(propina))

        ' CreateQuery is called after the last AddField, so the SQL text read on the next line
        ' reflects every field added above.
        Me.sql.CreateQuery()
        Dim ret As String
        ' SQLExec_id receives the builder's own SQL text and returns a string whose first three
        ' characters signal success.
        ret = Me.sql.SQLExec_id(Me.sql.SQL)
        ' The result is read as a prefix plus a number. For "Ok.57", Substring(0, 3) is "Ok." and
        ' Substring(3) is "57", so VENTA becomes 57. Any other prefix leaves VENTA at the
        ' argument's value, and a result shorter than three characters makes Substring throw.
        If ret.Substring(0, 3) = "Ok." Then
            ' Convert.ToInt32 throws FormatException if the text after "Ok." is not a whole
            ' number, and OverflowException if it lies outside Int32's range.
            Me.VENTA = Convert.ToInt32(ret.Substring(3))
        End If
        ' The raw text is returned unchanged, so callers test the "Ok." prefix themselves to learn
        ' whether the row was written.
        Return ret
    End Function

    ''' <summary>
    ''' Takes the same arguments and sends the same fields as insert, but rewrites the existing
    ''' ventas rows whose GUID equals the argument, and returns whatever Exec reports. VENTA is kept
    ''' only in the property and is never written.
    ''' </summary>
    Public Function update(ByVal ALMACEN As Integer, ByVal CLIENTE As String, ByVal COBRANZA As Integer, ByVal COSTO As Decimal, ByVal Caja As String, ByVal Concepto1 As String, ByVal Concepto2 As String, ByVal Concepto3 As String, ByVal DATOS As String, ByVal DESC1 As Decimal, ByVal DESCUENTO As Decimal, ByVal [ESTADO] As String, ByVal F_EMISION As Date, ByVal F_VENC As Date, ByVal [GUID] As String, ByVal IMPORTE As Decimal, ByVal IMPUESTO As Decimal, ByVal MONEDA As String, ByVal NO_REFEREN As Integer, ByVal OBSERV As String, ByVal OCUPADO As Integer, ByVal PRECIO As Integer, ByVal Pago1 As Decimal, ByVal Pago2 As Decimal, ByVal Pago3 As Decimal, ByVal PartitionKey As String, ByVal RowKey As String, ByVal SUCURSAL As String, ByVal TIPO_CAM As Decimal, ByVal TIPO_DOC As String, ByVal Ticket As Integer, ByVal USUARIO As String, ByVal USUFECHA As Date, ByVal USUHORA As String, ByVal VEND As String, ByVal VENTA As Integer, ByVal cuenta As String, ByVal estacion As String, ByVal iddispositivo As String, ByVal iddispositivoname As String, ByVal serieDocumento As String, ByVal donativo As Decimal, ByVal propina As Decimal) As String

        Me.ALMACEN = ALMACEN
        Me.CLIENTE = CLIENTE
        Me.COBRANZA = COBRANZA
        Me.COSTO = COSTO
        Me.Caja = Caja
        Me.Concepto1 = Concepto1
        Me.Concepto2 = Concepto2
        Me.Concepto3 = Concepto3
        Me.DATOS = DATOS
        Me.DESC1 = DESC1
        Me.DESCUENTO = DESCUENTO
        Me.ESTADO = [ESTADO]
        Me.F_EMISION = F_EMISION
        Me.F_VENC = F_VENC
        Me.GUID = [GUID]
        Me.IMPORTE = IMPORTE
        Me.IMPUESTO = IMPUESTO
        Me.MONEDA = MONEDA
        Me.NO_REFEREN = NO_REFEREN
        Me.OBSERV = OBSERV
        Me.OCUPADO = OCUPADO
        Me.PRECIO = PRECIO
        Me.Pago1 = Pago1
        Me.Pago2 = Pago2
        Me.Pago3 = Pago3
        Me.PartitionKey = PartitionKey
        Me.RowKey = RowKey
        Me.SUCURSAL = SUCURSAL
        Me.TIPO_CAM = TIPO_CAM
        Me.TIPO_DOC = TIPO_DOC
        Me.Ticket = Ticket
        Me.USUARIO = USUARIO
        Me.USUFECHA = USUFECHA
        Me.USUHORA = USUHORA
        Me.VEND = VEND
        Me.VENTA = VENTA
        Me.cuenta = cuenta
        Me.estacion = estacion
        Me.iddispositivo = iddispositivo
        Me.iddispositivoname = iddispositivoname
        Me.serieDocumento = serieDocumento
        Me.donativo = donativo
        Me.propina = propina

        Me.sql.Reset()
        ' Single quotes in the GUID are doubled so the value stays inside the quoted literal of
        ' the WHERE text; for example ab'c becomes GUID = 'ab''c'. The guid column is also set
        ' below to the same value, so the match key does not change.
        Me.sql.CreateUpdate("ventas", "GUID = '" & Replace([GUID], "'", "''") & "'")
        Me.sql.AddField("almacen", ALMACEN)
        Me.sql.AddField("cliente", CLIENTE)
        Me.sql.AddField("cobranza", COBRANZA)
        Me.sql.AddField("costo", CDbl(COSTO))
        Me.sql.AddField("caja", Caja)
        Me.sql.AddField("concepto1", Concepto1)
        Me.sql.AddField("concepto2", Concepto2)
        Me.sql.AddField("concepto3", Concepto3)
        Me.sql.AddField("datos", DATOS)
        Me.sql.AddField("desc1", CDbl(DESC1))
        Me.sql.AddField("descuento", CDbl(DESCUENTO))
        Me.sql.AddField("estado", [ESTADO])
        Me.sql.AddField("f_emision", F_EMISION)
        Me.sql.AddField("f_venc", F_VENC)
        Me.sql.AddField("guid", [GUID])
        Me.sql.AddField("importe", CDbl(IMPORTE))
        Me.sql.AddField("impuesto", CDbl(IMPUESTO))
        Me.sql.AddField("moneda", MONEDA)
        Me.sql.AddField("no_referen", NO_REFEREN)
        Me.sql.AddField("observ", OBSERV)
        Me.sql.AddField("ocupado", OCUPADO)
        Me.sql.AddField("precio", PRECIO)
        Me.sql.AddField("pago1", CDbl(Pago1))
        Me.sql.AddField("pago2", CDbl(Pago2))
        Me.sql.AddField("pago3", CDbl(Pago3))
        Me.sql.AddField("partitionkey", PartitionKey)
        Me.sql.AddField("rowkey", RowKey)
        Me.sql.AddField("sucursal", SUCURSAL)
        Me.sql.AddField("tipo_cam", CDbl(TIPO_CAM))
        Me.sql.AddField("tipo_doc", TIPO_DOC)
        Me.sql.AddField("ticket", Ticket)
        Me.sql.AddField("usuario", USUARIO)
        Me.sql.AddField("usufecha", USUFECHA)
        Me.sql.AddField("usuhora", USUHORA)
        Me.sql.AddField("vend", VEND)
        Me.sql.AddField("cuenta", cuenta)
        Me.sql.AddField("estacion", estacion)
        Me.sql.AddField("iddispositivo", iddispositivo)
        Me.sql.AddField("iddispositivoname", iddispositivoname)
        Me.sql.AddField("seriedocumento", serieDocumento)
        Me.sql.AddField("donativo", CDbl(donativo))
        Me.sql.AddField("propina", CDbl(propina))
        ' Unlike insert, the result comes from Exec and no id is parsed from it, so VENTA keeps
        ' the value passed in.
        Return Me.sql.Exec
    End Function

    ''' <summary>
    ''' Chooses between insert and update by looking the GUID up first, so a second call with the
    ''' same GUID rewrites the row instead of adding another.
    ''' </summary>
    Public Function insertOrUpdate(ByVal ALMACEN As Integer, ByVal CLIENTE As String, ByVal COBRANZA As Integer, ByVal COSTO As Decimal, ByVal Caja As String, ByVal Concepto1 As String, ByVal Concepto2 As String, ByVal Concepto3 As String, ByVal DATOS As String, ByVal DESC1 As Decimal, ByVal DESCUENTO As Decimal, ByVal [ESTADO] As String, ByVal F_EMISION As Date, ByVal F_VENC As Date, ByVal [GUID] As String, ByVal IMPORTE As Decimal, ByVal IMPUESTO As Decimal, ByVal MONEDA As String, ByVal NO_REFEREN As Integer, ByVal OBSERV As String, ByVal OCUPADO As Integer, ByVal PRECIO As Integer, ByVal Pago1 As Decimal, ByVal Pago2 As Decimal, ByVal Pago3 As Decimal, ByVal PartitionKey As String, ByVal RowKey As String, ByVal SUCURSAL As String, ByVal TIPO_CAM As Decimal, ByVal TIPO_DOC As String, ByVal Ticket As Integer, ByVal USUARIO As String, ByVal USUFECHA As Date, ByVal USUHORA As String, ByVal VEND As String, ByVal VENTA As Integer, ByVal cuenta As String, ByVal estacion As String, ByVal iddispositivo As String, ByVal iddispositivoname As String, ByVal serieDocumento As String, ByVal donativo As Decimal, ByVal propina As Decimal) As String
        ' insert or update sets these same properties again, so these assignments only matter if
        ' the lookup below throws.
        Me.ALMACEN = ALMACEN
        Me.CLIENTE = CLIENTE
        Me.COBRANZA = COBRANZA
        Me.COSTO = COSTO
        Me.Caja = Caja
        Me.Concepto1 = Concepto1
        Me.Concepto2 = Concepto2
        Me.Concepto3 = Concepto3
        Me.DATOS = DATOS
        Me.DESC1 = DESC1
        Me.DESCUENTO = DESCUENTO
        Me.ESTADO = [ESTADO]
        Me.F_EMISION = F_EMISION
        Me.F_VENC = F_VENC
        Me.GUID = [GUID]
        Me.IMPORTE = IMPORTE
        Me.IMPUESTO = IMPUESTO
        Me.MONEDA = MONEDA
        Me.NO_REFEREN = NO_REFEREN
        Me.OBSERV = OBSERV
        Me.OCUPADO = OCUPADO
        Me.PRECIO = PRECIO
        Me.Pago1 = Pago1
        Me.Pago2 = Pago2
        Me.Pago3 = Pago3
        Me.PartitionKey = PartitionKey
        Me.RowKey = RowKey
        Me.SUCURSAL = SUCURSAL
        Me.TIPO_CAM = TIPO_CAM
        Me.TIPO_DOC = TIPO_DOC
        Me.Ticket = Ticket
        Me.USUARIO = USUARIO
        Me.USUFECHA = USUFECHA
        Me.USUHORA = USUHORA
        Me.VEND = VEND
        Me.VENTA = VENTA
        Me.cuenta = cuenta
        Me.estacion = estacion
        Me.iddispositivo = iddispositivo
        Me.iddispositivoname = iddispositivoname
        Me.serieDocumento = serieDocumento
        Me.donativo = donativo
        Me.propina = propina

        Me.sql.Reset()
        Dim ldt_Datos As DataTable
        ' The lookup runs through SQLTable with the builder's own connection string and the same
        ' quote doubling as update. It selects only GUID and VENTA because VENTA is all the update
        ' branch needs from the existing row.
        ldt_Datos = Me.sql.SQLTable("SELECT GUID,VENTA FROM ventas WHERE GUID = '" & Replace([GUID], "'", "''") & "'", Me.sql.ConnectionString)
        ' No matching row means a new sale, so the caller's VENTA goes to insert, which then
        ' replaces the property with the id from the result text.
        If ldt_Datos.Rows.Count = 0 Then
            Return insert(ALMACEN, CLIENTE, COBRANZA, COSTO, Caja, Concepto1, Concepto2, Concepto3, DATOS, DESC1, DESCUENTO, [ESTADO], F_EMISION, F_VENC, [GUID], IMPORTE, IMPUESTO, MONEDA, NO_REFEREN, OBSERV, OCUPADO, PRECIO, Pago1, Pago2, Pago3, PartitionKey, RowKey, SUCURSAL, TIPO_CAM, TIPO_DOC, Ticket, USUARIO, USUFECHA, USUHORA, VEND, VENTA, cuenta, estacion, iddispositivo, iddispositivoname, serieDocumento, donativo, propina)
        Else
            ' When a row exists, the caller's VENTA is dropped and the stored VENTA of the first
            ' matching row is passed instead, so the property ends up holding the database value.
            ' CInt throws if that column is DBNull or not numeric. If several rows share the GUID,
            ' update rewrites all of them.
            Return update(ALMACEN, CLIENTE, COBRANZA, COSTO, Caja, Concepto1, Concepto2, Concepto3, DATOS, DESC1, DESCUENTO, [ESTADO], F_EMISION, F_VENC, [GUID], IMPORTE, IMPUESTO, MONEDA, NO_REFEREN, OBSERV, OCUPADO, PRECIO, Pago1, Pago2, Pago3, PartitionKey, RowKey, SUCURSAL, TIPO_CAM, TIPO_DOC, Ticket, USUARIO, USUFECHA, USUHORA, VEND, CInt(ldt_Datos.Rows(0)("VENTA")), cuenta, estacion, iddispositivo, iddispositivoname, serieDocumento, donativo, propina)
        End If

    End Function


End Class
