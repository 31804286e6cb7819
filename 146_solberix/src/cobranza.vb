' Keeps one collection record in public properties and writes it to the cobranza table through a
' single SQLServerTools builder set up by the constructor. Each write method first copies every
' argument into the matching property, then resets the builder, adds one field per column and runs
' the statement, returning the result string. insert leaves the key column out and reads the new
' key from the reply, update targets the row whose COBRANZA equals the given number, and
' insertOrUpdate looks that number up first to choose between the two. All methods share the one
' builder, so its state belongs to whichever call is running.
Imports SQLCloudV24
Public Class cobranza
	''' <summary>
	''' Shared by insert, update and insertOrUpdate; the constructor creates it and gives it the
	''' connection string, so every write uses the same connection settings.
	''' </summary>
	Public sql As SQLServerTools

	Public Property CLIENTE As String
	Public Property COBRADOR As String
	''' <summary>
	''' Row key. After a successful insert it holds the key read back from the database, not the
	''' value that was passed in.
	''' </summary>
	Public Property COBRANZA As Integer
	Public Property CONTAB As Integer
	Public Property ESTADO As String
	Public Property FECHA As Date
	Public Property FECHA_VENC As Date
	Public Property IMPORTE As Decimal
	Public Property Leyenda As String
	Public Property MONEDA As String
	Public Property NO_REFEREN As Integer
	Public Property OBSERV As String
	Public Property SALDO As Decimal
	Public Property TIPO_DOC As String
	Public Property TIP_CAM As Decimal
	Public Property USUARIO As String
	Public Property USUFECHA As Date
	Public Property USUHORA As String
	Public Property VENTA As Integer
	Public Property folio As String
	Public Property serie As String
	Public Property serieDocumento As String
	Public Property statusazure As String
	Public Property uuid As String
	Public Property verificadoazure As Integer

	''' <summary>
	''' Must run before any write method, because every method uses sql without checking it.
	''' </summary>
	Public Sub New(ConnectionString As String)
		sql = New SQLServerTools
		sql.SetConnection(ConnectionString)
	End Sub
	''' <summary>
	''' Stores every argument in the properties, then builds and runs an INSERT and returns the
	''' reply string unchanged. The COBRANZA argument only sets the property and is not written as a
	''' column.
	''' </summary>
	Public Function insert(CLIENTE As String, COBRADOR As String, COBRANZA As Integer, CONTAB As Integer, ESTADO As String, FECHA As Date, FECHA_VENC As Date, IMPORTE As Decimal, Leyenda As String, MONEDA As String, NO_REFEREN As Integer, OBSERV As String, SALDO As Decimal, TIPO_DOC As String, TIP_CAM As Decimal, USUARIO As String, USUFECHA As Date, USUHORA As String, VENTA As Integer, folio As String, serie As String, serieDocumento As String, statusazure As String, uuid As String, verificadoazure As Integer) As String
		Me.CLIENTE = CLIENTE
		Me.COBRADOR = COBRADOR
		Me.COBRANZA = COBRANZA
		Me.CONTAB = CONTAB
		Me.ESTADO = ESTADO
		Me.FECHA = FECHA
		Me.FECHA_VENC = FECHA_VENC
		Me.IMPORTE = IMPORTE
		Me.Leyenda = Leyenda
		Me.MONEDA = MONEDA
		Me.NO_REFEREN = NO_REFEREN
		Me.OBSERV = OBSERV
		Me.SALDO = SALDO
		Me.TIPO_DOC = TIPO_DOC
		Me.TIP_CAM = TIP_CAM
		Me.USUARIO = USUARIO
		Me.USUFECHA = USUFECHA
		Me.USUHORA = USUHORA
		Me.VENTA = VENTA
		Me.folio = folio
		Me.serie = serie
		Me.serieDocumento = serieDocumento
		Me.statusazure = statusazure
		Me.uuid = uuid
		Me.verificadoazure = verificadoazure

		' Clears the builder, which may still hold fields from an earlier call on this instance,
		' so the new statement starts empty.
		sql.Reset()
		' The key column is not among the fields added here; the new key comes from the reply
		' parsed below.
		sql.CreateInsert("cobranza")
		sql.AddField("cliente",CLIENTE)
		sql.AddField("cobrador",COBRADOR)
		sql.AddField("contab",CONTAB)
		sql.AddField("estado",ESTADO)
		sql.AddField("fecha",FECHA)
		sql.AddField("fecha_venc",FECHA_VENC)
		' The Decimal amounts importe, saldo and tip_cam are converted with CDbl before being
		' added, so a value with more significant digits than a Double holds is rounded.
		sql.AddField("importe",CDbl(IMPORTE))
		sql.AddField("leyenda",Leyenda)
		sql.AddField("moneda",MONEDA)
		sql.AddField("no_referen",NO_REFEREN)
		sql.AddField("observ",OBSERV)
		sql.AddField("saldo",CDbl(SALDO))
		sql.AddField("tipo_doc",TIPO_DOC)
		sql.AddField("tip_cam",CDbl(TIP_CAM))
		sql.AddField("usuario",USUARIO)
		sql.AddField("usufecha",USUFECHA)
		sql.AddField("usuhora",USUHORA)
		sql.AddField("venta",VENTA)
		sql.AddField("folio",folio)
		sql.AddField("serie",serie)
		sql.AddField("seriedocumento",serieDocumento)
		sql.AddField("statusazure",statusazure)
		sql.AddField("uuid",uuid)
		sql.AddField("verificadoazure",verificadoazure)
		sql.CreateQuery()
		Dim value As String = sql.SQLExec_id(sql.SQL())
		' Only a reply starting with "Ok." counts as success, and the text after those three
		' characters is parsed as the key. For example, "Ok.57" sets COBRANZA to 57. Any other
		' reply is returned as it is, and COBRANZA keeps the argument value.
		If value.Substring(0, 3) = "Ok." Then
			Me.COBRANZA = Convert.ToInt32(value.Substring(3))
		End If
		Return value
	End Function
	''' <summary>
	''' Overwrites every listed column of the row matched by COBRANZA. For example, 57 builds the
	''' condition "COBRANZA = 57".
	''' </summary>
	Public Function update(CLIENTE As String, COBRADOR As String, COBRANZA As Integer, CONTAB As Integer, ESTADO As String, FECHA As Date, FECHA_VENC As Date, IMPORTE As Decimal, Leyenda As String, MONEDA As String, NO_REFEREN As Integer, OBSERV As String, SALDO As Decimal, TIPO_DOC As String, TIP_CAM As Decimal, USUARIO As String, USUFECHA As Date, USUHORA As String, VENTA As Integer, folio As String, serie As String, serieDocumento As String, statusazure As String, uuid As String, verificadoazure As Integer) As String
		Me.CLIENTE = CLIENTE
		Me.COBRADOR = COBRADOR
		Me.COBRANZA = COBRANZA
		Me.CONTAB = CONTAB
		Me.ESTADO = ESTADO
		Me.FECHA = FECHA
		Me.FECHA_VENC = FECHA_VENC
		Me.IMPORTE = IMPORTE
		Me.Leyenda = Leyenda
		Me.MONEDA = MONEDA
		Me.NO_REFEREN = NO_REFEREN
		Me.OBSERV = OBSERV
		Me.SALDO = SALDO
		Me.TIPO_DOC = TIPO_DOC
		Me.TIP_CAM = TIP_CAM
		Me.USUARIO = USUARIO
		Me.USUFECHA = USUFECHA
		Me.USUHORA = USUHORA
		Me.VENTA = VENTA
		Me.folio = folio
		Me.serie = serie
		Me.serieDocumento = serieDocumento
		Me.statusazure = statusazure
		Me.uuid = uuid
		Me.verificadoazure = verificadoazure

		sql.Reset()
		sql.CreateUpdate("cobranza","COBRANZA = " & COBRANZA)
		sql.AddField("cliente",CLIENTE)
		sql.AddField("cobrador",COBRADOR)
		sql.AddField("contab",CONTAB)
		sql.AddField("estado",ESTADO)
		sql.AddField("fecha",FECHA)
		sql.AddField("fecha_venc",FECHA_VENC)
		sql.AddField("importe",CDbl(IMPORTE))
		sql.AddField("leyenda",Leyenda)
		sql.AddField("moneda",MONEDA)
		sql.AddField("no_referen",NO_REFEREN)
		sql.AddField("observ",OBSERV)
		sql.AddField("saldo",CDbl(SALDO))
		sql.AddField("tipo_doc",TIPO_DOC)
		sql.AddField("tip_cam",CDbl(TIP_CAM))
		sql.AddField("usuario",USUARIO)
		sql.AddField("usufecha",USUFECHA)
		sql.AddField("usuhora",USUHORA)
		sql.AddField("venta",VENTA)
		sql.AddField("folio",folio)
		sql.AddField("serie",serie)
		sql.AddField("seriedocumento",serieDocumento)
		sql.AddField("statusazure",statusazure)
		sql.AddField("uuid",uuid)
		sql.AddField("verificadoazure",verificadoazure)
		' The Exec result is returned directly; unlike insert, no reply text is parsed and
		' COBRANZA is not changed.
		Return sql.Exec()
	End Function
	''' <summary>
	''' Picks insert or update by checking whether a row with the given COBRANZA already exists, and
	''' returns whichever result string that call produces.
	''' </summary>
	Public Function insertOrUpdate(CLIENTE As String, COBRADOR As String, COBRANZA As Integer, CONTAB As Integer, ESTADO As String, FECHA As Date, FECHA_VENC As Date, IMPORTE As Decimal, Leyenda As String, MONEDA As String, NO_REFEREN As Integer, OBSERV As String, SALDO As Decimal, TIPO_DOC As String, TIP_CAM As Decimal, USUARIO As String, USUFECHA As Date, USUHORA As String, VENTA As Integer, folio As String, serie As String, serieDocumento As String, statusazure As String, uuid As String, verificadoazure As Integer) As String
		Me.CLIENTE = CLIENTE
		Me.COBRADOR = COBRADOR
		Me.COBRANZA = COBRANZA
		Me.CONTAB = CONTAB
		Me.ESTADO = ESTADO
		Me.FECHA = FECHA
		Me.FECHA_VENC = FECHA_VENC
		Me.IMPORTE = IMPORTE
		Me.Leyenda = Leyenda
		Me.MONEDA = MONEDA
		Me.NO_REFEREN = NO_REFEREN
		Me.OBSERV = OBSERV
		Me.SALDO = SALDO
		Me.TIPO_DOC = TIPO_DOC
		Me.TIP_CAM = TIP_CAM
		Me.USUARIO = USUARIO
		Me.USUFECHA = USUFECHA
		Me.USUHORA = USUHORA
		Me.VENTA = VENTA
		Me.folio = folio
		Me.serie = serie
		Me.serieDocumento = serieDocumento
		Me.statusazure = statusazure
		Me.uuid = uuid
		Me.verificadoazure = verificadoazure

		sql.Reset()
		' The key number is joined into the query text; a lookup of 57 runs "SELECT
		' COBRANZA,COBRANZA FROM cobranza WHERE COBRANZA = 57".
		Dim d as datatable = sql.SQLTable("SELECT COBRANZA,COBRANZA FROM cobranza WHERE COBRANZA = " & COBRANZA,sql.ConnectionString())
		' No match means a new row. insert then ignores the passed key and takes the one from the
		' reply.
		If d.Rows.Count = 0 Then
			 Return insert(CLIENTE,COBRADOR,COBRANZA,CONTAB,ESTADO,FECHA,FECHA_VENC,IMPORTE,Leyenda,MONEDA,NO_REFEREN,OBSERV,SALDO,TIPO_DOC,TIP_CAM,USUARIO,USUFECHA,USUHORA,VENTA,folio, serie, serieDocumento, statusazure, uuid, verificadoazure)
		Else
			 ' A matching row exists, so it is updated using the key read from the first returned
			 ' row. That key equals the argument because the lookup filtered on it.
			 Return update(CLIENTE,COBRADOR,CInt(d.Rows(0)("COBRANZA")),CONTAB,ESTADO,FECHA,FECHA_VENC,IMPORTE,Leyenda,MONEDA,NO_REFEREN,OBSERV,SALDO,TIPO_DOC,TIP_CAM,USUARIO,USUFECHA,USUHORA,VENTA,folio, serie, serieDocumento, statusazure, uuid, verificadoazure)
		End If
	End Function
End Class
