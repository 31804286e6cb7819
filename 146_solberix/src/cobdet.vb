' Maps one row of the cobdet table onto properties and writes it through one SQLServerTools
' builder that the object keeps for its whole life. Each write method first copies every argument
' onto the matching property, so the object mirrors the last row it tried to write. It then resets
' the builder, adds the same 25 column values and runs the statement. insertOrUpdate looks the row
' up by id and hands off to insert or update with the same arguments. Because the builder is a
' single shared field, one statement is built at a time per object.
Imports SQLCloudV24

Public Class cobdet
    ''' <summary>
    ''' Holds the connection set in the constructor and the statement being built; every write
    ''' method calls Reset on it before adding fields, so values left from an earlier statement are
    ''' not carried into the next one.
    ''' </summary>
    Public sql As New SQLServerTools
    Property ABONO As Integer
    Property CLIENTE As String
    Property COBRADOR As String
    Property COBRANZA As Integer
    Property CONTAB As Integer
    Property Cargo_ab As String
    Property FECHA As Date
    Property IMPORTE As Decimal
    Property MONEDA As String
    Property NO_REFEREN As String
    Property OBSERV As String
    Property TIPO_DOC As String
    Property TIP_CAM As Decimal
    Property USUARIO As String
    Property USUFECHA As Date
    Property USUHORA As String
    Property VENTA As Integer
    Property concepto As String
    Property folio As String
    Property id As Integer
    Property puid As String
    Property serie As String
    Property serieDocumento As String
    Property statusazure As String
    Property uuid As String
    Property verificadoazure As Integer

    ''' <summary>
    ''' The connection string given here is also what insertOrUpdate reads back through
    ''' sql.ConnectionString for its existence check.
    ''' </summary>
    Sub New(ConnectionString As String)

        sql.SetConnection(ConnectionString)

    End Sub
    ''' <summary>
    ''' The id argument is stored on the object but never added as a column, so the database
    ''' supplies the key; the result string from SQLExec_id is returned as is, after the new key has
    ''' been read from it on success.
    ''' </summary>
    Function insert(ABONO As Integer, CLIENTE As String, COBRADOR As String, COBRANZA As Integer, CONTAB As Integer, Cargo_ab As String, FECHA As Date, IMPORTE As Decimal, MONEDA As String, NO_REFEREN As String, OBSERV As String, TIPO_DOC As String, TIP_CAM As Decimal, USUARIO As String, USUFECHA As Date, USUHORA As String, VENTA As Integer, concepto As String, folio As String, id As Integer, puid As String, serie As String, serieDocumento As String, statusazure As String, uuid As String, verificadoazure As Integer) As String
        Me.ABONO = ABONO
        Me.CLIENTE = CLIENTE
        Me.COBRADOR = COBRADOR
        Me.COBRANZA = COBRANZA
        Me.CONTAB = CONTAB
        Me.Cargo_ab = Cargo_ab
        Me.FECHA = FECHA
        Me.IMPORTE = IMPORTE
        Me.MONEDA = MONEDA
        Me.NO_REFEREN = NO_REFEREN
        Me.OBSERV = OBSERV
        Me.TIPO_DOC = TIPO_DOC
        Me.TIP_CAM = TIP_CAM
        Me.USUARIO = USUARIO
        Me.USUFECHA = USUFECHA
        Me.USUHORA = USUHORA
        Me.VENTA = VENTA
        Me.concepto = concepto
        Me.folio = folio
        Me.id = id
        Me.puid = puid
        Me.serie = serie
        Me.serieDocumento = serieDocumento
        Me.statusazure = statusazure
        Me.uuid = uuid
        Me.verificadoazure = verificadoazure
        ' The property copies above run before the statement is built, so the object holds the new
        ' values even when the insert later fails.
        sql.Reset()
        sql.CreateInsert("cobdet")
        sql.AddField("abono", ABONO)
        sql.AddField("cliente", CLIENTE)
        sql.AddField("cobrador", COBRADOR)
        sql.AddField("cobranza", COBRANZA)
        sql.AddField("contab", CONTAB)
        sql.AddField("cargo_ab", Cargo_ab)
        sql.AddField("fecha", FECHA)
        ' Both Decimal amounts, IMPORTE here and TIP_CAM below, are converted with CDbl and passed
        ' to the builder as Double.
        sql.AddField("importe", CDbl(IMPORTE))
        sql.AddField("moneda", MONEDA)
        sql.AddField("no_referen", NO_REFEREN)
        sql.AddField("observ", OBSERV)
        sql.AddField("tipo_doc", TIPO_DOC)
        sql.AddField("tip_cam", CDbl(TIP_CAM))
        sql.AddField("usuario", USUARIO)
        sql.AddField("usufecha", USUFECHA)
        sql.AddField("usuhora", USUHORA)
        sql.AddField("venta", VENTA)
        sql.AddField("concepto", concepto)
        sql.AddField("folio", folio)
        sql.AddField("puid", puid)
        sql.AddField("serie", serie)
        sql.AddField("seriedocumento", serieDocumento)
        sql.AddField("statusazure", statusazure)
        sql.AddField("uuid", uuid)
        sql.AddField("verificadoazure", verificadoazure)
        sql.CreateQuery()
        ' SQLExec_id returns a status string rather than throwing on a database result, and the
        ' caller gets that string back.
        Dim res = sql.SQLExec_id(sql.SQL)
        ' On success the text after the "Ok." prefix is the new key: a result of "Ok.57" sets id
        ' to 57. Any other result leaves id at the value passed in.
        If res.Substring(0, 3) = "Ok." Then
            Me.id = Convert.ToInt32(res.Substring(3))
        End If
        Return res

    End Function
    ''' <summary>
    ''' Writes the same 25 columns as insert to the row whose id matches; id itself is only used in
    ''' the filter, never changed, and the result of sql.Exec is returned unchanged.
    ''' </summary>
    Function update(ABONO As Integer, CLIENTE As String, COBRADOR As String, COBRANZA As Integer, CONTAB As Integer, Cargo_ab As String, FECHA As Date, IMPORTE As Decimal, MONEDA As String, NO_REFEREN As String, OBSERV As String, TIPO_DOC As String, TIP_CAM As Decimal, USUARIO As String, USUFECHA As Date, USUHORA As String, VENTA As Integer, concepto As String, folio As String, id As Integer, puid As String, serie As String, serieDocumento As String, statusazure As String, uuid As String, verificadoazure As Integer) As String
        Me.ABONO = ABONO
        Me.CLIENTE = CLIENTE
        Me.COBRADOR = COBRADOR
        Me.COBRANZA = COBRANZA
        Me.CONTAB = CONTAB
        Me.Cargo_ab = Cargo_ab
        Me.FECHA = FECHA
        Me.IMPORTE = IMPORTE
        Me.MONEDA = MONEDA
        Me.NO_REFEREN = NO_REFEREN
        Me.OBSERV = OBSERV
        Me.TIPO_DOC = TIPO_DOC
        Me.TIP_CAM = TIP_CAM
        Me.USUARIO = USUARIO
        Me.USUFECHA = USUFECHA
        Me.USUHORA = USUHORA
        Me.VENTA = VENTA
        Me.concepto = concepto
        Me.folio = folio
        Me.id = id
        Me.puid = puid
        Me.serie = serie
        Me.serieDocumento = serieDocumento
        Me.statusazure = statusazure
        Me.uuid = uuid
        Me.verificadoazure = verificadoazure
        sql.Reset()
        ' The filter is built by joining text, so id 12 gives the condition "id = 12".
        sql.CreateUpdate("cobdet", "id = " & id)
        sql.AddField("abono", ABONO)
        sql.AddField("cliente", CLIENTE)
        sql.AddField("cobrador", COBRADOR)
        sql.AddField("cobranza", COBRANZA)
        sql.AddField("contab", CONTAB)
        sql.AddField("cargo_ab", Cargo_ab)
        sql.AddField("fecha", FECHA)
        sql.AddField("importe", CDbl(IMPORTE))
        sql.AddField("moneda", MONEDA)
        sql.AddField("no_referen", NO_REFEREN)
        sql.AddField("observ", OBSERV)
        sql.AddField("tipo_doc", TIPO_DOC)
        sql.AddField("tip_cam", CDbl(TIP_CAM))
        sql.AddField("usuario", USUARIO)
        sql.AddField("usufecha", USUFECHA)
        sql.AddField("usuhora", USUHORA)
        sql.AddField("venta", VENTA)
        sql.AddField("concepto", concepto)
        sql.AddField("folio", folio)
        sql.AddField("puid", puid)
        sql.AddField("serie", serie)
        sql.AddField("seriedocumento", serieDocumento)
        sql.AddField("statusazure", statusazure)
        sql.AddField("uuid", uuid)
        sql.AddField("verificadoazure", verificadoazure)
        Return sql.Exec

    End Function
    ''' <summary>
    ''' Chooses between insert and update by whether a row with this id already exists, and returns
    ''' the chosen method's result string.
    ''' </summary>
    Function insertOrUpdate(ABONO As Integer, CLIENTE As String, COBRADOR As String, COBRANZA As Integer, CONTAB As Integer, Cargo_ab As String, FECHA As Date, IMPORTE As Decimal, MONEDA As String, NO_REFEREN As String, OBSERV As String, TIPO_DOC As String, TIP_CAM As Decimal, USUARIO As String, USUFECHA As Date, USUHORA As String, VENTA As Integer, concepto As String, folio As String, id As Integer, puid As String, serie As String, serieDocumento As String, statusazure As String, uuid As String, verificadoazure As Integer) As String
        Me.ABONO = ABONO
        Me.CLIENTE = CLIENTE
        Me.COBRADOR = COBRADOR
        Me.COBRANZA = COBRANZA
        Me.CONTAB = CONTAB
        Me.Cargo_ab = Cargo_ab
        Me.FECHA = FECHA
        Me.IMPORTE = IMPORTE
        Me.MONEDA = MONEDA
        Me.NO_REFEREN = NO_REFEREN
        Me.OBSERV = OBSERV
        Me.TIPO_DOC = TIPO_DOC
        Me.TIP_CAM = TIP_CAM
        Me.USUARIO = USUARIO
        Me.USUFECHA = USUFECHA
        Me.USUHORA = USUHORA
        Me.VENTA = VENTA
        Me.concepto = concepto
        Me.folio = folio
        Me.id = id
        Me.puid = puid
        Me.serie = serie
        Me.serieDocumento = serieDocumento
        Me.statusazure = statusazure
        Me.uuid = uuid
        Me.verificadoazure = verificadoazure
        sql.Reset()
        ' Only the row count and the first row's id column are read from this lookup; the second
        ' selected column is not used.
        Dim dt = sql.SQLTable("SELECT id,id FROM cobdet WHERE id = " & id, sql.ConnectionString)
        If dt.Rows.Count = 0 Then
            ' With no match, the caller's id reaches insert, which does not write it, so the new
            ' row's key comes from the database and replaces id on the object.
            Return insert(ABONO, CLIENTE, COBRADOR, COBRANZA, CONTAB, Cargo_ab, FECHA, IMPORTE, MONEDA, NO_REFEREN, OBSERV, TIPO_DOC, TIP_CAM, USUARIO, USUFECHA, USUHORA, VENTA, concepto, folio, id, puid, serie, serieDocumento, statusazure, uuid, verificadoazure)
        Else
            ' With a match, the id read back from the table is passed on; it is the row that the
            ' lookup found for the requested id.
            Return update(ABONO, CLIENTE, COBRADOR, COBRANZA, CONTAB, Cargo_ab, FECHA, IMPORTE, MONEDA, NO_REFEREN, OBSERV, TIPO_DOC, TIP_CAM, USUARIO, USUFECHA, USUHORA, VENTA, concepto, folio, CInt(dt.Rows(0)("id")), puid, serie, serieDocumento, statusazure, uuid, verificadoazure)
        End If

    End Function
End Class
