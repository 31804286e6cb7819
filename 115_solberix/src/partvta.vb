''' <summary>
''' Writes one row of the partvta table through a SQLCloudV24.SQLServerTools helper, either as a new
''' row or as new values for the row whose PUID matches. Each of the three write methods first
''' copies its 29 arguments into the matching properties, then builds a statement on the shared sql
''' object one field at a time and returns the string that Exec gives back. insertOrUpdate first
''' runs a SELECT on PUID, then hands the same arguments to insert when no row comes back and to
''' update otherwise. The connection string given to the constructor is set on sql once and serves
''' every later call.
''' </summary>
Public Class partvta

    ''' <summary>
    ''' Every statement this class builds, and the lookup in insertOrUpdate, goes through this one
    ''' instance, so its builder state is shared between the methods.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools
    ''' <summary>
    ''' The connection string has to be set here, before any write method runs, because none of the
    ''' methods set it again.
    ''' </summary>
    Sub New(ConnectionString As String)
        sql.SetConnection(ConnectionString)
    End Sub
    ''' <summary>
    ''' These 29 properties mirror the table's columns and keep the values from the most recent
    ''' insert, update or insertOrUpdate call, because each of those calls overwrites all of them.
    ''' </summary>
    Public Property ALMACEN As Integer
    Public Property ARTICULO As String
    Public Property CANTIDAD As Decimal
    Public Property COSTO As Decimal
    Public Property Caja As String
    Public Property Clave As String
    Public Property DESCUENTO As Decimal
    Public Property GUID As String
    Public Property IMPUESTO As Decimal
    Public Property Invent As Integer
    Public Property LISTA As Integer
    Public Property NO_REFEREN As Integer
    Public Property OBSERV As String
    Public Property PARTIDA As Integer
    Public Property PRCANTIDAD As Decimal
    Public Property PRDESCRIP As String
    Public Property PRECIO As Decimal
    Public Property PUID As String
    Public Property PrecioBase As Decimal
    Public Property TIPO_DOC As String
    Public Property UsuFecha As Date
    Public Property UsuHora As String
    Public Property Usuario As String
    Public Property VENTA As Integer
    Public Property costo_u As Decimal
    Public Property iespecial As Decimal
    Public Property importeServicio As Decimal
    Public Property kit As Integer
    Public Property serieDocumento As String
    ''' <summary>
    ''' Adds a new partvta row built from all 29 arguments and returns whatever string Exec returns;
    ''' nothing here checks whether the PUID is already present, so that choice is left to
    ''' insertOrUpdate.
    ''' </summary>
    Function insert(ALMACEN As Integer, ARTICULO As String, CANTIDAD As Decimal, COSTO As Decimal, Caja As String, Clave As String,
                    DESCUENTO As Decimal, GUID As String, IMPUESTO As Decimal, Invent As Integer, LISTA As Integer, NO_REFEREN As Integer,
                    OBSERV As String, PARTIDA As Integer, PRCANTIDAD As Decimal, PRDESCRIP As String, PRECIO As Decimal, PUID As String,
                    PrecioBase As Decimal, TIPO_DOC As String, UsuFecha As Date, UsuHora As String, Usuario As String, VENTA As Integer,
                    costo_u As Decimal, iespecial As Decimal, importeServicio As Decimal, kit As Integer, serieDocumento As String) As String


        ' The arguments are copied into the properties before the statement is built, so after the
        ' call the object shows exactly what was sent.
        Me.ALMACEN = ALMACEN
        Me.ARTICULO = ARTICULO
        Me.CANTIDAD = CANTIDAD
        Me.COSTO = COSTO
        Me.Caja = Caja
        Me.Clave = Clave
        Me.DESCUENTO = DESCUENTO
        Me.GUID = GUID
        Me.IMPUESTO = IMPUESTO
        Me.Invent = Invent
        Me.LISTA = LISTA
        Me.NO_REFEREN = NO_REFEREN
        Me.OBSERV = OBSERV
        Me.PARTIDA = PARTIDA
        Me.PRCANTIDAD = PRCANTIDAD
        Me.PRDESCRIP = PRDESCRIP
        Me.PRECIO = PRECIO
        Me.PUID = PUID
        Me.PrecioBase = PrecioBase
        Me.TIPO_DOC = TIPO_DOC
        Me.UsuFecha = UsuFecha
        Me.UsuHora = UsuHora
        Me.Usuario = Usuario
        Me.VENTA = VENTA
        Me.costo_u = costo_u
        Me.iespecial = iespecial
        Me.importeServicio = importeServicio
        Me.kit = kit
        Me.serieDocumento = serieDocumento

        ' Reset comes before CreateInsert because the same sql object may still hold a statement
        ' from an earlier call or from the lookup in insertOrUpdate.
        sql.Reset()
        sql.CreateInsert("partvta")
        sql.AddField("almacen", ALMACEN)
        sql.AddField("articulo", ARTICULO)
        ' Decimal columns are passed to AddField as Double through CDbl, while integers, strings
        ' and the date go in unchanged. A value such as 0.1 therefore travels as the nearest
        ' Double, not as an exact decimal.
        sql.AddField("cantidad", CDbl(CANTIDAD))
        sql.AddField("costo", CDbl(COSTO))
        sql.AddField("caja", Caja)
        sql.AddField("clave", Clave)
        sql.AddField("descuento", CDbl(DESCUENTO))
        sql.AddField("guid", GUID)
        sql.AddField("impuesto", CDbl(IMPUESTO))
        sql.AddField("invent", Invent)
        sql.AddField("lista", LISTA)
        sql.AddField("no_referen", NO_REFEREN)
        sql.AddField("observ", OBSERV)
        sql.AddField("partida", PARTIDA)
        sql.AddField("prcantidad", CDbl(PRCANTIDAD))
        sql.AddField("prdescrip", PRDESCRIP)
        sql.AddField("precio", CDbl(PRECIO))
        sql.AddField("puid", PUID)
        sql.AddField("preciobase", CDbl(PrecioBase))
        sql.AddField("tipo_doc", TIPO_DOC)
        sql.AddField("usufecha", UsuFecha)
        sql.AddField("usuhora", UsuHora)
        sql.AddField("usuario", Usuario)
        sql.AddField("venta", VENTA)
        sql.AddField("costo_u", CDbl(costo_u))
        sql.AddField("iespecial", CDbl(iespecial))
        sql.AddField("importeservicio", CDbl(importeServicio))
        sql.AddField("kit", kit)
        sql.AddField("seriedocumento", serieDocumento)
        ' The result of Exec is passed straight back to the caller without being inspected here.
        Return sql.Exec()
    End Function


    ''' <summary>
    ''' Writes all 29 columns to the existing row chosen by PUID and returns the string from Exec;
    ''' if no row has that PUID, the WHERE clause matches nothing.
    ''' </summary>
    Function update(ALMACEN As Integer, ARTICULO As String, CANTIDAD As Decimal, COSTO As Decimal, Caja As String, Clave As String,
                    DESCUENTO As Decimal, GUID As String, IMPUESTO As Decimal, Invent As Integer, LISTA As Integer, NO_REFEREN As Integer,
                    OBSERV As String, PARTIDA As Integer, PRCANTIDAD As Decimal, PRDESCRIP As String, PRECIO As Decimal, PUID As String,
                    PrecioBase As Decimal, TIPO_DOC As String, UsuFecha As Date, UsuHora As String, Usuario As String, VENTA As Integer,
                    costo_u As Decimal, iespecial As Decimal, importeServicio As Decimal, kit As Integer, serieDocumento As String) As String


        Me.ALMACEN = ALMACEN
        Me.ARTICULO = ARTICULO
        Me.CANTIDAD = CANTIDAD
        Me.COSTO = COSTO
        Me.Caja = Caja
        Me.Clave = Clave
        Me.DESCUENTO = DESCUENTO
        Me.GUID = GUID
        Me.IMPUESTO = IMPUESTO
        Me.Invent = Invent
        Me.LISTA = LISTA
        Me.NO_REFEREN = NO_REFEREN
        Me.OBSERV = OBSERV
        Me.PARTIDA = PARTIDA
        Me.PRCANTIDAD = PRCANTIDAD
        Me.PRDESCRIP = PRDESCRIP
        Me.PRECIO = PRECIO
        Me.PUID = PUID
        Me.PrecioBase = PrecioBase
        Me.TIPO_DOC = TIPO_DOC
        Me.UsuFecha = UsuFecha
        Me.UsuHora = UsuHora
        Me.Usuario = Usuario
        Me.VENTA = VENTA
        Me.costo_u = costo_u
        Me.iespecial = iespecial
        Me.importeServicio = importeServicio
        Me.kit = kit
        Me.serieDocumento = serieDocumento

        sql.Reset()
        ' The WHERE text is built by hand, and Replace doubles each single quote so the PUID stays
        ' one SQL string literal. For example, a PUID of ab'c becomes PUID = 'ab''c'.
        sql.CreateUpdate("partvta", "PUID = '" & Replace(PUID, "'", "''") & "'")
        sql.AddField("almacen", ALMACEN)
        sql.AddField("articulo", ARTICULO)
        sql.AddField("cantidad", CDbl(CANTIDAD))
        sql.AddField("costo", CDbl(COSTO))
        sql.AddField("caja", Caja)
        sql.AddField("clave", Clave)
        sql.AddField("descuento", CDbl(DESCUENTO))
        sql.AddField("guid", GUID)
        sql.AddField("impuesto", CDbl(IMPUESTO))
        sql.AddField("invent", Invent)
        sql.AddField("lista", LISTA)
        sql.AddField("no_referen", NO_REFEREN)
        sql.AddField("observ", OBSERV)
        sql.AddField("partida", PARTIDA)
        sql.AddField("prcantidad", CDbl(PRCANTIDAD))
        sql.AddField("prdescrip", PRDESCRIP)
        sql.AddField("precio", CDbl(PRECIO))
        ' The puid column is set to the same value the WHERE clause matches on, so the row keeps
        ' its key after the update.
        sql.AddField("puid", PUID)
        sql.AddField("preciobase", CDbl(PrecioBase))
        sql.AddField("tipo_doc", TIPO_DOC)
        sql.AddField("usufecha", UsuFecha)
        sql.AddField("usuhora", UsuHora)
        sql.AddField("usuario", Usuario)
        sql.AddField("venta", VENTA)
        sql.AddField("costo_u", CDbl(costo_u))
        sql.AddField("iespecial", CDbl(iespecial))
        sql.AddField("importeservicio", CDbl(importeServicio))
        sql.AddField("kit", kit)
        sql.AddField("seriedocumento", serieDocumento)
        Return sql.Exec()
    End Function

    ''' <summary>
    ''' Chooses between insert and update by first checking whether a row with this PUID exists,
    ''' then passes the same 29 arguments through unchanged and returns that method's result.
    ''' </summary>
    Function insertOrUpdate(ALMACEN As Integer, ARTICULO As String, CANTIDAD As Decimal, COSTO As Decimal, Caja As String, Clave As String,
                    DESCUENTO As Decimal, GUID As String, IMPUESTO As Decimal, Invent As Integer, LISTA As Integer, NO_REFEREN As Integer,
                    OBSERV As String, PARTIDA As Integer, PRCANTIDAD As Decimal, PRDESCRIP As String, PRECIO As Decimal, PUID As String,
                    PrecioBase As Decimal, TIPO_DOC As String, UsuFecha As Date, UsuHora As String, Usuario As String, VENTA As Integer,
                    costo_u As Decimal, iespecial As Decimal, importeServicio As Decimal, kit As Integer, serieDocumento As String) As String


        ' These assignments repeat what insert or update will do again, so the properties hold the
        ' same values whichever branch is taken.
        Me.ALMACEN = ALMACEN
        Me.ARTICULO = ARTICULO
        Me.CANTIDAD = CANTIDAD
        Me.COSTO = COSTO
        Me.Caja = Caja
        Me.Clave = Clave
        Me.DESCUENTO = DESCUENTO
        Me.GUID = GUID
        Me.IMPUESTO = IMPUESTO
        Me.Invent = Invent
        Me.LISTA = LISTA
        Me.NO_REFEREN = NO_REFEREN
        Me.OBSERV = OBSERV
        Me.PARTIDA = PARTIDA
        Me.PRCANTIDAD = PRCANTIDAD
        Me.PRDESCRIP = PRDESCRIP
        Me.PRECIO = PRECIO
        Me.PUID = PUID
        Me.PrecioBase = PrecioBase
        Me.TIPO_DOC = TIPO_DOC
        Me.UsuFecha = UsuFecha
        Me.UsuHora = UsuHora
        Me.Usuario = Usuario
        Me.VENTA = VENTA
        Me.costo_u = costo_u
        Me.iespecial = iespecial
        Me.importeServicio = importeServicio
        Me.kit = kit
        Me.serieDocumento = serieDocumento

        ' This Reset comes before the lookup, and the branch that follows calls Reset again before
        ' building its own statement.
        sql.Reset()

        ' Only the PUID column is selected, because the row count is all the decision needs. The
        ' query reuses the connection string already set on sql, and the PUID has its quotes
        ' doubled just as in update.
        Dim dt As DataTable = sql.SQLTable("SELECT PUID FROM partvta WHERE PUID = '" & Replace(PUID, "'", "''") & "'", sql.ConnectionString())

        ' Zero rows means the PUID is new, so the row is inserted. One or more rows sends the call
        ' to update, which writes to every row matching that PUID.
        If dt.Rows.Count = 0 Then
            Return Me.insert(ALMACEN, ARTICULO, CANTIDAD, COSTO, Caja, Clave, DESCUENTO, GUID, IMPUESTO, Invent, LISTA, NO_REFEREN, OBSERV, PARTIDA, PRCANTIDAD, PRDESCRIP, PRECIO, PUID, PrecioBase, TIPO_DOC, UsuFecha, UsuHora, Usuario, VENTA, costo_u, iespecial, importeServicio, kit, serieDocumento)
        Else
            Return Me.update(ALMACEN, ARTICULO, CANTIDAD, COSTO, Caja, Clave, DESCUENTO, GUID, IMPUESTO, Invent, LISTA, NO_REFEREN, OBSERV, PARTIDA, PRCANTIDAD, PRDESCRIP, PRECIO, PUID, PrecioBase, TIPO_DOC, UsuFecha, UsuHora, Usuario, VENTA, costo_u, iespecial, importeServicio, kit, serieDocumento)
        End If

    End Function


End Class
