' Writes one client record to a table named clients, either as a new row, as an overwrite of the
' rows whose CLIENTE matches, or by choosing between the two. The constructor hands the connection
' string to a single SQLServerTools builder, and every later statement and lookup reuses that
' builder. Each write method first copies its sixty arguments into the matching public properties.
' It then resets the builder, names the statement, adds one field per argument and returns the
' string from Exec. insertOrUpdate only picks the branch with a key lookup and then delegates, so
' the column lists are built in insert and update alone.
Imports SQLCloudV24

''' <summary>
''' Instances hold the last values passed to insert, update or insertOrUpdate. Nothing here loads
''' the properties from the database, so after construction they keep their type defaults until one
''' of those methods runs.
''' </summary>
Public Class clients 
     ''' <summary>
     ''' Created with the object and reused by every method below, so the connection set in the
     ''' constructor carries over to each insert, update and lookup made through this instance.
     ''' </summary>
     Public sql As New SQLServerTools 
     ''' <summary>
     ''' The sixty properties follow the same order as the parameters of the three write methods.
     ''' Callers passing arguments by position must keep that order, because many neighbouring
     ''' parameters share the String type and a swap would not be caught at compile time.
     ''' </summary>
     Public Property CALLE As String
    Public Property CIUDAD As String
    Public Property CLIENTE As String
    Public Property COBRADOR As String
    Public Property COBRO As String
    Public Property COLONIA As String
    Public Property CONCEPTO As String
    Public Property CONTACTO As String
    Public Property CORREO As String
    Public Property CORTE As Integer
    Public Property CP As String
    Public Property CREDITO As Decimal
    Public Property CURB As String
    Public Property DESC1 As Decimal
    Public Property DIAS As Decimal
    Public Property DiaEnviar As String
    Public Property ESTADO As String
    Public Property GUID As String
    Public Property INGRESO As DateTime
    Public Property NOMBRE As String
    Public Property NUMERO As String
    Public Property OBSERV As String
    Public Property PAIS As String
    Public Property POBLA As String
    Public Property PRECIO As Decimal
    Public Property PROVEEDOR As String
    Public Property RFC As String
    Public Property SALDO As Decimal
    Public Property TELEFONO As String
    Public Property TIPO As String
    Public Property URL As String
    Public Property USUARIO As String
    Public Property USUFECHA As DateTime
    Public Property USUHORA As String
    Public Property VEND As String
    Public Property ZONA As String
    Public Property bloqueado As Integer
    Public Property claveweb As String
    Public Property comision As Decimal
    Public Property diasServicio As String
    Public Property emailcobranza As String
    Public Property embarcar As String
    Public Property estatus As String
    ''' <summary>
    ''' fechaVencimiento, limitedia, limitemensual and vigenciaInicial are typed Object. A caller
    ''' can therefore pass any value, including Nothing, and it reaches AddField unchanged with no
    ''' conversion in this class.
    ''' </summary>
    Public Property fechaVencimiento As Object
    Public Property folio As String
    Public Property foto As String
    Public Property genero As String
    Public Property horario As String
    Public Property limitedia As Object
    Public Property limitemensual As Object
    Public Property localidad As String
    Public Property nuevo As String
    Public Property numeroexterior As String
    Public Property numerointerior As String
    Public Property puntos As Integer
    Public Property recomendado As String
    Public Property tiendaAsignada As String
    Public Property unidaddenegocio As String
    Public Property uso As String
    Public Property vigenciaInicial As Object
    ''' <summary>
    ''' The connection string is given to the builder once, here. Every later call relies on it,
    ''' including the explicit sql.ConnectionString() read in insertOrUpdate.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        sql.SetConnection(ConnectionString) 
    End Sub
    ''' <summary>
    ''' Always builds an INSERT and never checks whether a row with this CLIENTE already exists.
    ''' Callers that may hit an existing key should go through insertOrUpdate. The result is
    ''' whatever string sql.Exec returns.
    ''' </summary>
    Public Function insert(CALLE As String, CIUDAD As String, CLIENTE As String, COBRADOR As String, COBRO As String, COLONIA As String, CONCEPTO As String, CONTACTO As String, CORREO As String, CORTE As Integer, CP As String, CREDITO As Decimal, CURB As String, DESC1 As Decimal, DIAS As Decimal, DiaEnviar As String, ESTADO As String, GUID As String, INGRESO As DateTime, NOMBRE As String, NUMERO As String, OBSERV As String, PAIS As String, POBLA As String, PRECIO As Decimal, PROVEEDOR As String, RFC As String, SALDO As Decimal, TELEFONO As String, TIPO As String, URL As String, USUARIO As String, USUFECHA As DateTime, USUHORA As String, VEND As String, ZONA As String, bloqueado As Integer, claveweb As String, comision As Decimal, diasServicio As String, emailcobranza As String, embarcar As String, estatus As String, fechaVencimiento As Object, folio As String, foto As String, genero As String, horario As String, limitedia As Object, limitemensual As Object, localidad As String, nuevo As String, numeroexterior As String, numerointerior As String, puntos As Integer, recomendado As String, tiendaAsignada As String, unidaddenegocio As String, uso As String, vigenciaInicial As Object) As String
 ' The properties are assigned before any statement is built. The object therefore shows the
 ' attempted values even if building or executing the statement later fails.
 Me.CALLE = CALLE
Me.CIUDAD = CIUDAD
Me.CLIENTE = CLIENTE
Me.COBRADOR = COBRADOR
Me.COBRO = COBRO
Me.COLONIA = COLONIA
Me.CONCEPTO = CONCEPTO
Me.CONTACTO = CONTACTO
Me.CORREO = CORREO
Me.CORTE = CORTE
Me.CP = CP
Me.CREDITO = CREDITO
Me.CURB = CURB
Me.DESC1 = DESC1
Me.DIAS = DIAS
Me.DiaEnviar = DiaEnviar
Me.ESTADO = ESTADO
Me.GUID = GUID
Me.INGRESO = INGRESO
Me.NOMBRE = NOMBRE
Me.NUMERO = NUMERO
Me.OBSERV = OBSERV
Me.PAIS = PAIS
Me.POBLA = POBLA
Me.PRECIO = PRECIO
Me.PROVEEDOR = PROVEEDOR
Me.RFC = RFC
Me.SALDO = SALDO
Me.TELEFONO = TELEFONO
Me.TIPO = TIPO
Me.URL = URL
Me.USUARIO = USUARIO
Me.USUFECHA = USUFECHA
Me.USUHORA = USUHORA
Me.VEND = VEND
Me.ZONA = ZONA
Me.bloqueado = bloqueado
Me.claveweb = claveweb
Me.comision = comision
Me.diasServicio = diasServicio
Me.emailcobranza = emailcobranza
Me.embarcar = embarcar
Me.estatus = estatus
Me.fechaVencimiento = fechaVencimiento
Me.folio = folio
Me.foto = foto
Me.genero = genero
Me.horario = horario
Me.limitedia = limitedia
Me.limitemensual = limitemensual
Me.localidad = localidad
Me.nuevo = nuevo
Me.numeroexterior = numeroexterior
Me.numerointerior = numerointerior
Me.puntos = puntos
Me.recomendado = recomendado
Me.tiendaAsignada = tiendaAsignada
Me.unidaddenegocio = unidaddenegocio
Me.uso = uso
Me.vigenciaInicial = vigenciaInicial

        
' Reset comes before CreateInsert on the shared builder, the same order update and insertOrUpdate
' use. Any new method on this class should start the same way, since the builder is kept between
' calls.
sql.Reset()
' The statement targets clients. Each AddField below pairs a lower-case column name with the
' argument, not the property, although both hold the same value after the assignments above.
sql.CreateInsert("clients")
' Sixty AddField calls, one per parameter. Adding a column means changing the property list, all
' three signatures, both AddField lists and both delegating calls in insertOrUpdate together.
sql.AddField("calle", CALLE)
sql.AddField("ciudad", CIUDAD)
sql.AddField("cliente", CLIENTE)
sql.AddField("cobrador", COBRADOR)
sql.AddField("cobro", COBRO)
sql.AddField("colonia", COLONIA)
sql.AddField("concepto", CONCEPTO)
sql.AddField("contacto", CONTACTO)
sql.AddField("correo", CORREO)
sql.AddField("corte", CORTE)
sql.AddField("cp", CP)
sql.AddField("credito", CREDITO)
sql.AddField("curb", CURB)
sql.AddField("desc1", DESC1)
sql.AddField("dias", DIAS)
sql.AddField("diaenviar", DiaEnviar)
sql.AddField("estado", ESTADO)
sql.AddField("guid", GUID)
sql.AddField("ingreso", INGRESO)
sql.AddField("nombre", NOMBRE)
sql.AddField("numero", NUMERO)
sql.AddField("observ", OBSERV)
sql.AddField("pais", PAIS)
sql.AddField("pobla", POBLA)
sql.AddField("precio", PRECIO)
sql.AddField("proveedor", PROVEEDOR)
sql.AddField("rfc", RFC)
sql.AddField("saldo", SALDO)
sql.AddField("telefono", TELEFONO)
sql.AddField("tipo", TIPO)
sql.AddField("url", URL)
sql.AddField("usuario", USUARIO)
sql.AddField("usufecha", USUFECHA)
sql.AddField("usuhora", USUHORA)
sql.AddField("vend", VEND)
sql.AddField("zona", ZONA)
sql.AddField("bloqueado", bloqueado)
sql.AddField("claveweb", claveweb)
sql.AddField("comision", comision)
sql.AddField("diasservicio", diasServicio)
sql.AddField("emailcobranza", emailcobranza)
sql.AddField("embarcar", embarcar)
sql.AddField("estatus", estatus)
' The Object-typed values go through as passed. How Nothing or other types are written is left to
' AddField.
sql.AddField("fechavencimiento", fechaVencimiento)
sql.AddField("folio", folio)
sql.AddField("foto", foto)
sql.AddField("genero", genero)
sql.AddField("horario", horario)
sql.AddField("limitedia", limitedia)
sql.AddField("limitemensual", limitemensual)
sql.AddField("localidad", localidad)
sql.AddField("nuevo", nuevo)
sql.AddField("numeroexterior", numeroexterior)
sql.AddField("numerointerior", numerointerior)
sql.AddField("puntos", puntos)
sql.AddField("recomendado", recomendado)
sql.AddField("tiendaasignada", tiendaAsignada)
sql.AddField("unidaddenegocio", unidaddenegocio)
sql.AddField("uso", uso)
sql.AddField("vigenciainicial", vigenciaInicial)


' Returns the builder's result directly, with no inspection or wrapping in this method.
Return sql.Exec()

    End Function
 ''' <summary>
 ''' Overwrites every listed column of the rows whose CLIENTE equals the CLIENTE argument. Because
 ''' the same value is used as the match key, this method cannot change a client's CLIENTE.
 ''' </summary>
 Public Function update(CALLE As String, CIUDAD As String, CLIENTE As String, COBRADOR As String, COBRO As String, COLONIA As String, CONCEPTO As String, CONTACTO As String, CORREO As String, CORTE As Integer, CP As String, CREDITO As Decimal, CURB As String, DESC1 As Decimal, DIAS As Decimal, DiaEnviar As String, ESTADO As String, GUID As String, INGRESO As DateTime, NOMBRE As String, NUMERO As String, OBSERV As String, PAIS As String, POBLA As String, PRECIO As Decimal, PROVEEDOR As String, RFC As String, SALDO As Decimal, TELEFONO As String, TIPO As String, URL As String, USUARIO As String, USUFECHA As DateTime, USUHORA As String, VEND As String, ZONA As String, bloqueado As Integer, claveweb As String, comision As Decimal, diasServicio As String, emailcobranza As String, embarcar As String, estatus As String, fechaVencimiento As Object, folio As String, foto As String, genero As String, horario As String, limitedia As Object, limitemensual As Object, localidad As String, nuevo As String, numeroexterior As String, numerointerior As String, puntos As Integer, recomendado As String, tiendaAsignada As String, unidaddenegocio As String, uso As String, vigenciaInicial As Object) As String
 Me.CALLE = CALLE
Me.CIUDAD = CIUDAD
Me.CLIENTE = CLIENTE
Me.COBRADOR = COBRADOR
Me.COBRO = COBRO
Me.COLONIA = COLONIA
Me.CONCEPTO = CONCEPTO
Me.CONTACTO = CONTACTO
Me.CORREO = CORREO
Me.CORTE = CORTE
Me.CP = CP
Me.CREDITO = CREDITO
Me.CURB = CURB
Me.DESC1 = DESC1
Me.DIAS = DIAS
Me.DiaEnviar = DiaEnviar
Me.ESTADO = ESTADO
Me.GUID = GUID
Me.INGRESO = INGRESO
Me.NOMBRE = NOMBRE
Me.NUMERO = NUMERO
Me.OBSERV = OBSERV
Me.PAIS = PAIS
Me.POBLA = POBLA
Me.PRECIO = PRECIO
Me.PROVEEDOR = PROVEEDOR
Me.RFC = RFC
Me.SALDO = SALDO
Me.TELEFONO = TELEFONO
Me.TIPO = TIPO
Me.URL = URL
Me.USUARIO = USUARIO
Me.USUFECHA = USUFECHA
Me.USUHORA = USUHORA
Me.VEND = VEND
Me.ZONA = ZONA
Me.bloqueado = bloqueado
Me.claveweb = claveweb
Me.comision = comision
Me.diasServicio = diasServicio
Me.emailcobranza = emailcobranza
Me.embarcar = embarcar
Me.estatus = estatus
Me.fechaVencimiento = fechaVencimiento
Me.folio = folio
Me.foto = foto
Me.genero = genero
Me.horario = horario
Me.limitedia = limitedia
Me.limitemensual = limitemensual
Me.localidad = localidad
Me.nuevo = nuevo
Me.numeroexterior = numeroexterior
Me.numerointerior = numerointerior
Me.puntos = puntos
Me.recomendado = recomendado
Me.tiendaAsignada = tiendaAsignada
Me.unidaddenegocio = unidaddenegocio
Me.uso = uso
Me.vigenciaInicial = vigenciaInicial

        
sql.Reset()
' The key is placed inside a quoted literal after each single quote is doubled. For example,
' CLIENTE O'Neil becomes the condition CLIENTE = 'O''Neil', so the apostrophe stays part of the
' value instead of ending the literal.
sql.CreateUpdate("clients", "CLIENTE = '" & Replace(CLIENTE, "'", "''") & "'")
sql.AddField("calle", CALLE)
sql.AddField("ciudad", CIUDAD)
' cliente is set to the same value used in the WHERE condition. For a key C001, the matched row
' keeps C001, so this field never changes through update.
sql.AddField("cliente", CLIENTE)
sql.AddField("cobrador", COBRADOR)
sql.AddField("cobro", COBRO)
sql.AddField("colonia", COLONIA)
sql.AddField("concepto", CONCEPTO)
sql.AddField("contacto", CONTACTO)
sql.AddField("correo", CORREO)
sql.AddField("corte", CORTE)
sql.AddField("cp", CP)
sql.AddField("credito", CREDITO)
sql.AddField("curb", CURB)
sql.AddField("desc1", DESC1)
sql.AddField("dias", DIAS)
sql.AddField("diaenviar", DiaEnviar)
sql.AddField("estado", ESTADO)
sql.AddField("guid", GUID)
sql.AddField("ingreso", INGRESO)
sql.AddField("nombre", NOMBRE)
sql.AddField("numero", NUMERO)
sql.AddField("observ", OBSERV)
sql.AddField("pais", PAIS)
sql.AddField("pobla", POBLA)
sql.AddField("precio", PRECIO)
sql.AddField("proveedor", PROVEEDOR)
sql.AddField("rfc", RFC)
sql.AddField("saldo", SALDO)
sql.AddField("telefono", TELEFONO)
sql.AddField("tipo", TIPO)
sql.AddField("url", URL)
sql.AddField("usuario", USUARIO)
sql.AddField("usufecha", USUFECHA)
sql.AddField("usuhora", USUHORA)
sql.AddField("vend", VEND)
sql.AddField("zona", ZONA)
sql.AddField("bloqueado", bloqueado)
sql.AddField("claveweb", claveweb)
sql.AddField("comision", comision)
sql.AddField("diasservicio", diasServicio)
sql.AddField("emailcobranza", emailcobranza)
sql.AddField("embarcar", embarcar)
sql.AddField("estatus", estatus)
sql.AddField("fechavencimiento", fechaVencimiento)
sql.AddField("folio", folio)
sql.AddField("foto", foto)
sql.AddField("genero", genero)
sql.AddField("horario", horario)
sql.AddField("limitedia", limitedia)
sql.AddField("limitemensual", limitemensual)
sql.AddField("localidad", localidad)
sql.AddField("nuevo", nuevo)
sql.AddField("numeroexterior", numeroexterior)
sql.AddField("numerointerior", numerointerior)
sql.AddField("puntos", puntos)
sql.AddField("recomendado", recomendado)
sql.AddField("tiendaasignada", tiendaAsignada)
sql.AddField("unidaddenegocio", unidaddenegocio)
sql.AddField("uso", uso)
sql.AddField("vigenciainicial", vigenciaInicial)


' Returns the builder's Exec string. If no row matches the condition, nothing is updated, and the
' returned string comes from Exec alone.
Return sql.Exec()

    End Function
 ''' <summary>
 ''' Looks up CLIENTE first and delegates to insert when no row matches, otherwise to update. The
 ''' returned string is whichever of those two methods ran.
 ''' </summary>
 Public Function insertOrUpdate(CALLE As String, CIUDAD As String, CLIENTE As String, COBRADOR As String, COBRO As String, COLONIA As String, CONCEPTO As String, CONTACTO As String, CORREO As String, CORTE As Integer, CP As String, CREDITO As Decimal, CURB As String, DESC1 As Decimal, DIAS As Decimal, DiaEnviar As String, ESTADO As String, GUID As String, INGRESO As DateTime, NOMBRE As String, NUMERO As String, OBSERV As String, PAIS As String, POBLA As String, PRECIO As Decimal, PROVEEDOR As String, RFC As String, SALDO As Decimal, TELEFONO As String, TIPO As String, URL As String, USUARIO As String, USUFECHA As DateTime, USUHORA As String, VEND As String, ZONA As String, bloqueado As Integer, claveweb As String, comision As Decimal, diasServicio As String, emailcobranza As String, embarcar As String, estatus As String, fechaVencimiento As Object, folio As String, foto As String, genero As String, horario As String, limitedia As Object, limitemensual As Object, localidad As String, nuevo As String, numeroexterior As String, numerointerior As String, puntos As Integer, recomendado As String, tiendaAsignada As String, unidaddenegocio As String, uso As String, vigenciaInicial As Object) As String
 ' These assignments are repeated inside insert or update. The duplication leaves the properties
 ' with the same final values whichever branch is taken.
 Me.CALLE = CALLE
Me.CIUDAD = CIUDAD
Me.CLIENTE = CLIENTE
Me.COBRADOR = COBRADOR
Me.COBRO = COBRO
Me.COLONIA = COLONIA
Me.CONCEPTO = CONCEPTO
Me.CONTACTO = CONTACTO
Me.CORREO = CORREO
Me.CORTE = CORTE
Me.CP = CP
Me.CREDITO = CREDITO
Me.CURB = CURB
Me.DESC1 = DESC1
Me.DIAS = DIAS
Me.DiaEnviar = DiaEnviar
Me.ESTADO = ESTADO
Me.GUID = GUID
Me.INGRESO = INGRESO
Me.NOMBRE = NOMBRE
Me.NUMERO = NUMERO
Me.OBSERV = OBSERV
Me.PAIS = PAIS
Me.POBLA = POBLA
Me.PRECIO = PRECIO
Me.PROVEEDOR = PROVEEDOR
Me.RFC = RFC
Me.SALDO = SALDO
Me.TELEFONO = TELEFONO
Me.TIPO = TIPO
Me.URL = URL
Me.USUARIO = USUARIO
Me.USUFECHA = USUFECHA
Me.USUHORA = USUHORA
Me.VEND = VEND
Me.ZONA = ZONA
Me.bloqueado = bloqueado
Me.claveweb = claveweb
Me.comision = comision
Me.diasServicio = diasServicio
Me.emailcobranza = emailcobranza
Me.embarcar = embarcar
Me.estatus = estatus
Me.fechaVencimiento = fechaVencimiento
Me.folio = folio
Me.foto = foto
Me.genero = genero
Me.horario = horario
Me.limitedia = limitedia
Me.limitemensual = limitemensual
Me.localidad = localidad
Me.nuevo = nuevo
Me.numeroexterior = numeroexterior
Me.numerointerior = numerointerior
Me.puntos = puntos
Me.recomendado = recomendado
Me.tiendaAsignada = tiendaAsignada
Me.unidaddenegocio = unidaddenegocio
Me.uso = uso
Me.vigenciaInicial = vigenciaInicial

        
' Reset is called before the lookup. insert and update each call Reset again before building their
' own statements, so the lookup does not have to leave the builder in any particular state.
sql.Reset()
' The lookup uses the same quote-doubling as update, so both compare the key identically. A
' CLIENTE such as O'Neil is found here and then matched again by update's condition.
Dim dt As DataTable = sql.SQLTable("SELECT CLIENTE FROM clients WHERE CLIENTE = '" & Replace(CLIENTE, "'", "''") & "'", sql.ConnectionString())
' Zero rows leads to insert. Any count of one or more, for example two rows sharing the key, goes
' to update, whose condition then matches all of those rows.
If dt.Rows.Count = 0 Then
Return insert(CALLE, CIUDAD, CLIENTE, COBRADOR, COBRO, COLONIA, CONCEPTO, CONTACTO, CORREO, CORTE, CP, CREDITO, CURB, DESC1, DIAS, DiaEnviar, ESTADO, GUID, INGRESO, NOMBRE, NUMERO, OBSERV, PAIS, POBLA, PRECIO, PROVEEDOR, RFC, SALDO, TELEFONO, TIPO, URL, USUARIO, USUFECHA, USUHORA, VEND, ZONA, bloqueado, claveweb, comision, diasServicio, emailcobranza, embarcar, estatus, fechaVencimiento, folio, foto, genero, horario, limitedia, limitemensual, localidad, nuevo, numeroexterior, numerointerior, puntos, recomendado, tiendaAsignada, unidaddenegocio, uso, vigenciaInicial)
Else
' The existing-row branch passes every argument in the same order as the insert call above. Both
' calls must change together whenever the parameter list changes.
Return update(CALLE, CIUDAD, CLIENTE, COBRADOR, COBRO, COLONIA, CONCEPTO, CONTACTO, CORREO, CORTE, CP, CREDITO, CURB, DESC1, DIAS, DiaEnviar, ESTADO, GUID, INGRESO, NOMBRE, NUMERO, OBSERV, PAIS, POBLA, PRECIO, PROVEEDOR, RFC, SALDO, TELEFONO, TIPO, URL, USUARIO, USUFECHA, USUHORA, VEND, ZONA, bloqueado, claveweb, comision, diasServicio, emailcobranza, embarcar, estatus, fechaVencimiento, folio, foto, genero, horario, limitedia, limitemensual, localidad, nuevo, numeroexterior, numerointerior, puntos, recomendado, tiendaAsignada, unidaddenegocio, uso, vigenciaInicial)
End If
    End Function
End Class
