''' <summary>
''' Maps one row of the prods table onto public properties and writes it through the single
''' SQLServerTools builder held in sql. Each write method copies its arguments onto the matching
''' properties, resets the builder, starts an insert or update, adds one field per column and
''' returns whatever Exec returns. insertOrUpdate first looks up ARTICULO and then delegates to
''' insert or update, so ARTICULO works as the row key. All three methods share the one builder, so
''' the connection set in the constructor is the one every statement runs against.
''' </summary>
Public Class prods
''' <summary>
''' All statements are built on this one instance; every method calls Reset before starting its own
''' statement, so only one statement is assembled on it at a time.
''' </summary>
Public sql As New SQLCloudV24.SQLServerTools
Public Sub New(ConnectionString As String)
' The connection string given here is what Exec runs against, and insertOrUpdate passes
' sql.ConnectionString to its lookup query.
sql.SetConnection(ConnectionString)
End Sub
Public Property ARTICULO As String
''' <summary>
''' Written to the column COSTO_U, not to a column named COSTO, by every write method.
''' </summary>
Public Property COSTO As Decimal
Public Property BajoCosto As Integer
Public Property Bloqueado As Integer
Public Property C10 As Decimal
Public Property C2 As Decimal
Public Property C3 As Decimal
Public Property C4 As Decimal
Public Property C5 As Decimal
Public Property C6 As Decimal
Public Property C7 As Decimal
Public Property C8 As Decimal
Public Property C9 As Decimal
Public Property DESCRIP As String
Public Property Fraccionario As Integer
Public Property Granel As Integer
Public Property IMAGEN As String
Public Property IMPUESTO As String
Public Property INVENT As Integer
Public Property KIT As Integer
Public Property LINEA As String
Public Property LOTE As Integer
Public Property MARCA As String
Public Property MODIFICAPRECIO As String
Public Property OBSERV As String
Public Property PARAVENTA As Integer
Public Property PRECIO1 As Decimal
Public Property PRECIO10 As Decimal
Public Property PRECIO2 As Decimal
Public Property PRECIO3 As Decimal
Public Property PRECIO4 As Decimal
Public Property PRECIO5 As Decimal
Public Property PRECIO6 As Decimal
Public Property PRECIO7 As Decimal
Public Property PRECIO8 As Decimal
Public Property PRECIO9 As Decimal
Public Property Peso As Decimal
Public Property SERIE As Integer
Public Property U1 As Decimal
Public Property U10 As Decimal
Public Property U2 As Decimal
Public Property U3 As Decimal
Public Property U4 As Decimal
Public Property U5 As Decimal
Public Property U6 As Decimal
Public Property U7 As Decimal
Public Property U8 As Decimal
Public Property U9 As Decimal
Public Property UBICACION As String
Public Property UNIDAD As String
Public Property USUARIO As String
''' <summary>
''' The date and the time of the change are kept apart: USUFECHA is a DateTime while USUHORA is free
''' text, and nothing here keeps the two in step.
''' </summary>
Public Property USUFECHA As DateTime
Public Property USUHORA As String
Public Property fabricante As String
''' <summary>
''' Declared without As, so it is typed Object and whatever the caller passes reaches AddField
''' unconverted.
''' </summary>
Public Property iepslitro
Public Property impuestocloud As String
Public Property sinvolumen As Integer
Public Property Familia As String
''' <summary>
''' Builds and runs an INSERT into prods with one AddField per column, after copying each argument
''' onto the property of the same name so the object mirrors the row it just wrote. The argument
''' order here must match the call in insertOrUpdate, which passes its own parameters positionally.
''' </summary>
Public Function insert(ARTICULO As String, BajoCosto As Integer, Bloqueado As Integer, C10 As Decimal, C2 As Decimal, C3 As Decimal, C4 As Decimal, C5 As Decimal, C6 As Decimal, C7 As Decimal, C8 As Decimal, C9 As Decimal, DESCRIP As String, Fraccionario As Integer, Granel As Integer, IMAGEN As String, IMPUESTO As String, INVENT As Integer, KIT As Integer, LINEA As String, LOTE As Integer, MARCA As String, MODIFICAPRECIO As String, OBSERV As String, PARAVENTA As Integer, PRECIO1 As Decimal, PRECIO10 As Decimal, PRECIO2 As Decimal, PRECIO3 As Decimal, PRECIO4 As Decimal, PRECIO5 As Decimal, PRECIO6 As Decimal, PRECIO7 As Decimal, PRECIO8 As Decimal, PRECIO9 As Decimal, Peso As Decimal, SERIE As Integer, U1 As Decimal, U10 As Decimal, U2 As Decimal, U3 As Decimal, U4 As Decimal, U5 As Decimal, U6 As Decimal, U7 As Decimal, U8 As Decimal, U9 As Decimal, UBICACION As String, UNIDAD As String, USUARIO As String, USUFECHA As DateTime, USUHORA As String, fabricante As String, iepslitro As Object,impuestocloud As String, sinvolumen As Integer, COSTO As Decimal, familia as string) As String
Me.ARTICULO = ARTICULO
Me.BajoCosto = BajoCosto
Me.Bloqueado = Bloqueado
Me.C10 = C10
Me.C2 = C2
Me.C3 = C3
Me.C4 = C4
Me.C5 = C5
Me.C6 = C6
Me.C7 = C7
Me.C8 = C8
Me.C9 = C9
Me.DESCRIP = DESCRIP
Me.Fraccionario = Fraccionario
Me.Granel = Granel
Me.IMAGEN = IMAGEN
Me.IMPUESTO = IMPUESTO
Me.INVENT = INVENT
Me.KIT = KIT
Me.LINEA = LINEA
Me.LOTE = LOTE
Me.MARCA = MARCA
Me.MODIFICAPRECIO = MODIFICAPRECIO
Me.OBSERV = OBSERV
Me.PARAVENTA = PARAVENTA
Me.PRECIO1 = PRECIO1
Me.PRECIO10 = PRECIO10
Me.PRECIO2 = PRECIO2
Me.PRECIO3 = PRECIO3
Me.PRECIO4 = PRECIO4
Me.PRECIO5 = PRECIO5
Me.PRECIO6 = PRECIO6
Me.PRECIO7 = PRECIO7
Me.PRECIO8 = PRECIO8
Me.PRECIO9 = PRECIO9
Me.Peso = Peso
Me.SERIE = SERIE
Me.U1 = U1
Me.U10 = U10
Me.U2 = U2
Me.U3 = U3
Me.U4 = U4
Me.U5 = U5
Me.U6 = U6
Me.U7 = U7
Me.U8 = U8
Me.U9 = U9
Me.UBICACION = UBICACION
Me.UNIDAD = UNIDAD
Me.USUARIO = USUARIO
Me.USUFECHA = USUFECHA
Me.USUHORA = USUHORA
Me.fabricante = fabricante
Me.iepslitro = iepslitro
Me.impuestocloud = impuestocloud
Me.sinvolumen = sinvolumen
Me.COSTO = COSTO
' Set last, so the object reflects the call's values even if the database write that follows
' fails.
Me.Familia=familia

' Called before CreateInsert so the insert starts from a fresh builder state on the shared
' instance.
sql.Reset()
' Table name only; the column list comes from the AddField calls that follow, in that order.
sql.CreateInsert("prods")
sql.AddField("articulo",ARTICULO)
sql.AddField("bajocosto",BajoCosto)
sql.AddField("bloqueado",Bloqueado)
sql.AddField("c10",C10)
sql.AddField("c2",C2)
sql.AddField("c3",C3)
sql.AddField("c4",C4)
sql.AddField("c5",C5)
sql.AddField("c6",C6)
sql.AddField("c7",C7)
sql.AddField("c8",C8)
sql.AddField("c9",C9)
sql.AddField("descrip",DESCRIP)
sql.AddField("fraccionario",Fraccionario)
sql.AddField("granel",Granel)
sql.AddField("imagen",IMAGEN)
sql.AddField("impuesto",IMPUESTO)
sql.AddField("invent",INVENT)
sql.AddField("kit",KIT)
sql.AddField("linea",LINEA)
sql.AddField("lote",LOTE)
sql.AddField("marca",MARCA)
sql.AddField("modificaprecio",MODIFICAPRECIO)
sql.AddField("observ",OBSERV)
sql.AddField("paraventa",PARAVENTA)
sql.AddField("precio1",PRECIO1)
sql.AddField("precio10",PRECIO10)
sql.AddField("precio2",PRECIO2)
sql.AddField("precio3",PRECIO3)
sql.AddField("precio4",PRECIO4)
sql.AddField("precio5",PRECIO5)
sql.AddField("precio6",PRECIO6)
sql.AddField("precio7",PRECIO7)
sql.AddField("precio8",PRECIO8)
sql.AddField("precio9",PRECIO9)
sql.AddField("peso",Peso)
sql.AddField("serie",SERIE)
sql.AddField("u1",U1)
sql.AddField("u10",U10)
sql.AddField("u2",U2)
sql.AddField("u3",U3)
sql.AddField("u4",U4)
sql.AddField("u5",U5)
sql.AddField("u6",U6)
sql.AddField("u7",U7)
sql.AddField("u8",U8)
sql.AddField("u9",U9)
sql.AddField("ubicacion",UBICACION)
sql.AddField("unidad",UNIDAD)
sql.AddField("usuario",USUARIO)
sql.AddField("usufecha",USUFECHA)
sql.AddField("usuhora",USUHORA)
sql.AddField("fabricante",fabricante)
' Passed through as Object, so its SQL type depends on how AddField treats the runtime value.
sql.AddField("iepslitro",iepslitro)
sql.AddField("impuestocloud",impuestocloud)
sql.AddField("sinvolumen",sinvolumen)
' The property and parameter are named COSTO but the column is COSTO_U; keep this mapping if
' renaming either side.
sql.AddField("COSTO_U",COSTO)
sql.AddField("Familia",familia)

' The string from Exec is handed back unchanged; this method does not inspect or interpret it.
Return sql.Exec()
End Function
''' <summary>
''' Same field list as insert, but written as an UPDATE whose WHERE clause matches on ARTICULO, so
''' every row with that ARTICULO receives the new values.
''' </summary>
Public Function update(ARTICULO As String, BajoCosto As Integer, Bloqueado As Integer, C10 As Decimal, C2 As Decimal, C3 As Decimal, C4 As Decimal, C5 As Decimal, C6 As Decimal, C7 As Decimal, C8 As Decimal, C9 As Decimal, DESCRIP As String, Fraccionario As Integer, Granel As Integer, IMAGEN As String, IMPUESTO As String, INVENT As Integer, KIT As Integer, LINEA As String, LOTE As Integer, MARCA As String, MODIFICAPRECIO As String, OBSERV As String, PARAVENTA As Integer, PRECIO1 As Decimal, PRECIO10 As Decimal, PRECIO2 As Decimal, PRECIO3 As Decimal, PRECIO4 As Decimal, PRECIO5 As Decimal, PRECIO6 As Decimal, PRECIO7 As Decimal, PRECIO8 As Decimal, PRECIO9 As Decimal, Peso As Decimal, SERIE As Integer, U1 As Decimal, U10 As Decimal, U2 As Decimal, U3 As Decimal, U4 As Decimal, U5 As Decimal, U6 As Decimal, U7 As Decimal, U8 As Decimal, U9 As Decimal, UBICACION As String, UNIDAD As String, USUARIO As String, USUFECHA As DateTime, USUHORA As String, fabricante As String, iepslitro As Object, impuestocloud As String, sinvolumen As Integer, COSTO As Decimal, familia as string) As String
Me.ARTICULO = ARTICULO
Me.BajoCosto = BajoCosto
Me.Bloqueado = Bloqueado
Me.C10 = C10
Me.C2 = C2
Me.C3 = C3
Me.C4 = C4
Me.C5 = C5
Me.C6 = C6
Me.C7 = C7
Me.C8 = C8
Me.C9 = C9
Me.DESCRIP = DESCRIP
Me.Fraccionario = Fraccionario
Me.Granel = Granel
Me.IMAGEN = IMAGEN
Me.IMPUESTO = IMPUESTO
Me.INVENT = INVENT
Me.KIT = KIT
Me.LINEA = LINEA
Me.LOTE = LOTE
Me.MARCA = MARCA
Me.MODIFICAPRECIO = MODIFICAPRECIO
Me.OBSERV = OBSERV
Me.PARAVENTA = PARAVENTA
Me.PRECIO1 = PRECIO1
Me.PRECIO10 = PRECIO10
Me.PRECIO2 = PRECIO2
Me.PRECIO3 = PRECIO3
Me.PRECIO4 = PRECIO4
Me.PRECIO5 = PRECIO5
Me.PRECIO6 = PRECIO6
Me.PRECIO7 = PRECIO7
Me.PRECIO8 = PRECIO8
Me.PRECIO9 = PRECIO9
Me.Peso = Peso
Me.SERIE = SERIE
Me.U1 = U1
Me.U10 = U10
Me.U2 = U2
Me.U3 = U3
Me.U4 = U4
Me.U5 = U5
Me.U6 = U6
Me.U7 = U7
Me.U8 = U8
Me.U9 = U9
Me.UBICACION = UBICACION
Me.UNIDAD = UNIDAD
Me.USUARIO = USUARIO
Me.USUFECHA = USUFECHA
Me.USUHORA = USUHORA
Me.fabricante = fabricante
Me.iepslitro = iepslitro
Me.impuestocloud = impuestocloud
Me.sinvolumen = sinvolumen
Me.COSTO = COSTO
' Properties are refreshed here too, matching insert, so callers see the same object state
' whichever path ran.
Me.Familia = familia

' Resets the shared builder so the update starts from a fresh state on the shared instance.
sql.Reset()
' The key is embedded as a quoted literal with each single quote doubled, e.g. AB'C becomes
' 'AB''C', so a quote in the code cannot end the literal early.
sql.CreateUpdate("prods", "ARTICULO = " & "'" & Replace(ARTICULO, "'", "''") & "'")
' ARTICULO appears both in the WHERE clause and as a SET value, with the same value in both, so
' the key itself is rewritten to what it already was.
sql.AddField("articulo",ARTICULO)
sql.AddField("bajocosto",BajoCosto)
sql.AddField("bloqueado",Bloqueado)
sql.AddField("c10",C10)
sql.AddField("c2",C2)
sql.AddField("c3",C3)
sql.AddField("c4",C4)
sql.AddField("c5",C5)
sql.AddField("c6",C6)
sql.AddField("c7",C7)
sql.AddField("c8",C8)
sql.AddField("c9",C9)
sql.AddField("descrip",DESCRIP)
sql.AddField("fraccionario",Fraccionario)
sql.AddField("granel",Granel)
sql.AddField("imagen",IMAGEN)
sql.AddField("impuesto",IMPUESTO)
sql.AddField("invent",INVENT)
sql.AddField("kit",KIT)
sql.AddField("linea",LINEA)
sql.AddField("lote",LOTE)
sql.AddField("marca",MARCA)
sql.AddField("modificaprecio",MODIFICAPRECIO)
sql.AddField("observ",OBSERV)
sql.AddField("paraventa",PARAVENTA)
sql.AddField("precio1",PRECIO1)
sql.AddField("precio10",PRECIO10)
sql.AddField("precio2",PRECIO2)
sql.AddField("precio3",PRECIO3)
sql.AddField("precio4",PRECIO4)
sql.AddField("precio5",PRECIO5)
sql.AddField("precio6",PRECIO6)
sql.AddField("precio7",PRECIO7)
sql.AddField("precio8",PRECIO8)
sql.AddField("precio9",PRECIO9)
sql.AddField("peso",Peso)
sql.AddField("serie",SERIE)
sql.AddField("u1",U1)
sql.AddField("u10",U10)
sql.AddField("u2",U2)
sql.AddField("u3",U3)
sql.AddField("u4",U4)
sql.AddField("u5",U5)
sql.AddField("u6",U6)
sql.AddField("u7",U7)
sql.AddField("u8",U8)
sql.AddField("u9",U9)
sql.AddField("ubicacion",UBICACION)
sql.AddField("unidad",UNIDAD)
sql.AddField("usuario",USUARIO)
sql.AddField("usufecha",USUFECHA)
sql.AddField("usuhora",USUHORA)
sql.AddField("fabricante",fabricante)
sql.AddField("iepslitro",iepslitro)
sql.AddField("impuestocloud",impuestocloud)
sql.AddField("sinvolumen",sinvolumen)
' Same COSTO to COSTO_U mapping as in insert.
sql.AddField("COSTO_U",COSTO)
sql.AddField("Familia",familia)
' Returns Exec's result as is, the same way insert does.
Return sql.Exec()
End Function
''' <summary>
''' Decides between insert and update by checking whether a prods row with this ARTICULO already
''' exists, then forwards every argument unchanged to the chosen method.
''' </summary>
Public Function insertOrUpdate(ARTICULO As String, BajoCosto As Integer, Bloqueado As Integer, C10 As Decimal, C2 As Decimal, C3 As Decimal, C4 As Decimal, C5 As Decimal, C6 As Decimal, C7 As Decimal, C8 As Decimal, C9 As Decimal, DESCRIP As String, Fraccionario As Integer, Granel As Integer, IMAGEN As String, IMPUESTO As String, INVENT As Integer, KIT As Integer, LINEA As String, LOTE As Integer, MARCA As String, MODIFICAPRECIO As String, OBSERV As String, PARAVENTA As Integer, PRECIO1 As Decimal, PRECIO10 As Decimal, PRECIO2 As Decimal, PRECIO3 As Decimal, PRECIO4 As Decimal, PRECIO5 As Decimal, PRECIO6 As Decimal, PRECIO7 As Decimal, PRECIO8 As Decimal, PRECIO9 As Decimal, Peso As Decimal, SERIE As Integer, U1 As Decimal, U10 As Decimal, U2 As Decimal, U3 As Decimal, U4 As Decimal, U5 As Decimal, U6 As Decimal, U7 As Decimal, U8 As Decimal, U9 As Decimal, UBICACION As String, UNIDAD As String, USUARIO As String, USUFECHA As DateTime, USUHORA As String, fabricante As String, iepslitro As Object,impuestocloud As String, sinvolumen As Integer, COSTO As Decimal, familia as string) As String
Me.ARTICULO = ARTICULO
Me.BajoCosto = BajoCosto
Me.Bloqueado = Bloqueado
Me.C10 = C10
Me.C2 = C2
Me.C3 = C3
Me.C4 = C4
Me.C5 = C5
Me.C6 = C6
Me.C7 = C7
Me.C8 = C8
Me.C9 = C9
Me.DESCRIP = DESCRIP
Me.Fraccionario = Fraccionario
Me.Granel = Granel
Me.IMAGEN = IMAGEN
Me.IMPUESTO = IMPUESTO
Me.INVENT = INVENT
Me.KIT = KIT
Me.LINEA = LINEA
Me.LOTE = LOTE
Me.MARCA = MARCA
Me.MODIFICAPRECIO = MODIFICAPRECIO
Me.OBSERV = OBSERV
Me.PARAVENTA = PARAVENTA
Me.PRECIO1 = PRECIO1
Me.PRECIO10 = PRECIO10
Me.PRECIO2 = PRECIO2
Me.PRECIO3 = PRECIO3
Me.PRECIO4 = PRECIO4
Me.PRECIO5 = PRECIO5
Me.PRECIO6 = PRECIO6
Me.PRECIO7 = PRECIO7
Me.PRECIO8 = PRECIO8
Me.PRECIO9 = PRECIO9
Me.Peso = Peso
Me.SERIE = SERIE
Me.U1 = U1
Me.U10 = U10
Me.U2 = U2
Me.U3 = U3
Me.U4 = U4
Me.U5 = U5
Me.U6 = U6
Me.U7 = U7
Me.U8 = U8
Me.U9 = U9
Me.UBICACION = UBICACION
Me.UNIDAD = UNIDAD
Me.USUARIO = USUARIO
Me.USUFECHA = USUFECHA
Me.USUHORA = USUHORA
Me.fabricante = fabricante
Me.iepslitro = iepslitro
Me.impuestocloud = impuestocloud
Me.sinvolumen = sinvolumen
Me.COSTO = COSTO
' Copying here is repeated by insert or update, which assign the same values again.
Me.Familia = familia

' This Reset is followed by another one inside insert or update, so the lookup does not disturb
' the statement they build.
sql.Reset()
' The lookup quotes the key the same way as update's WHERE clause, doubling single quotes, so both
' match the same rows.
Dim dta As DataTable = sql.SQLTable("SELECT ARTICULO FROM prods WHERE ARTICULO = " & "'" & Replace(ARTICULO, "'", "''") & "'", sql.ConnectionString)
' Zero rows means the article is new and goes to insert; one row or more goes to update, which
' rewrites every matching row.
If dta.Rows.Count = 0 Then
' Arguments are passed positionally in the exact order of insert's signature; a reordered
' parameter list there would silently shift values into the wrong columns.
Return insert(ARTICULO, BajoCosto, Bloqueado, C10, C2, C3, C4, C5, C6, C7, C8, C9, DESCRIP, Fraccionario, Granel, IMAGEN, IMPUESTO, INVENT, KIT, LINEA, LOTE, MARCA, MODIFICAPRECIO, OBSERV, PARAVENTA, PRECIO1, PRECIO10, PRECIO2, PRECIO3, PRECIO4, PRECIO5, PRECIO6, PRECIO7, PRECIO8, PRECIO9, Peso, SERIE, U1, U10, U2, U3, U4, U5, U6, U7, U8, U9, UBICACION, UNIDAD, USUARIO, USUFECHA, USUHORA, fabricante, iepslitro,  impuestocloud , sinvolumen, COSTO, familia)
Else
' Same positional call as the insert branch; its result is returned directly, so callers cannot
' tell from the return alone which path ran.
Return update(ARTICULO, BajoCosto, Bloqueado, C10, C2, C3, C4, C5, C6, C7, C8, C9, DESCRIP, Fraccionario, Granel, IMAGEN, IMPUESTO, INVENT, KIT, LINEA, LOTE, MARCA, MODIFICAPRECIO, OBSERV, PARAVENTA, PRECIO1, PRECIO10, PRECIO2, PRECIO3, PRECIO4, PRECIO5, PRECIO6, PRECIO7, PRECIO8, PRECIO9, Peso, SERIE, U1, U10, U2, U3, U4, U5, U6, U7, U8, U9, UBICACION, UNIDAD, USUARIO, USUFECHA, USUHORA, fabricante, iepslitro,  impuestocloud , sinvolumen, COSTO, familia)
End If
End Function
End Class
