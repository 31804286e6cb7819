' Applies one stock movement for a SKU in one warehouse and records it. The product row is looked
' up, and the call stops with a Spanish message when the SKU is unknown or the movement id was
' already logged. Kits can be broken down into their components through nested instances. The code
' then updates the product total, inserts or updates the warehouse stock row, and appends a row to
' movsinv. Each write on the shared SQLServerTools builder follows the same order: Reset,
' CreateUpdate or CreateInsert, AddField calls, then Exec. Callers treat the exact string "Ok." as
' success.
Imports System.Data
Imports SQLCloudV24
Public Class inventario
    Public ConnectionString As String
    Public sql As New SQLServerTools
    Public rProds As DataRow = Nothing
    Public almacen, folio As Integer
    Public tipoMovmiento As String
    Public guid As String
    Public puid As String
    Public gf As New GlobalFunctions
    ''' <summary>
    ''' The connection string goes to the SQL helper and is also kept for the SQLTable calls, which
    ''' take it explicitly.
    ''' </summary>
    Sub New(ByVal almacen As Integer, tipoMovmiento As String, guid As String, folio As Integer, ConnectionString As String)

        sql.SetConnection(ConnectionString)
        Me.ConnectionString = ConnectionString
        Me.almacen = almacen
        Me.tipoMovmiento = tipoMovmiento
        Me.guid = guid
        Me.folio = folio
    End Sub
    ''' <summary>
    ''' cantidad is signed, with positive meaning an entry and negative an exit. puid becomes
    ''' movsinv.guid and is the duplicate key checked below. sku2 and cantidad2 are stored only as
    ''' claveadd and prcantidad.
    ''' </summary>
    Function movimiento(ByVal sku As String, sku2 As String, ByVal cantidad As Decimal, cantidad2 As Decimal, puid As String) As String
        ' Only the first matching row is kept, and its existencia read here is the base for the
        ' new total.
        Dim rProds As DataTable = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & Replace(sku, "'", "''") & "'", ConnectionString)
        Me.rProds = Nothing
        If rProds.Rows.Count > 0 Then
            Me.rProds = rProds.Rows(0)
        End If
        If Me.rProds Is Nothing Then
            Return "No existe el SKU indicado"
        End If
        ' When this puid already exists in movsinv nothing is written, so replaying a movement
        ' returns a message instead of changing stock twice.
        Dim rMovs = sql.SQLTable("SELECT guid FROM movsinv WHERE guid = '" & Replace(puid, "'", "''") & "'", ConnectionString)
        If rMovs.Rows.Count > 0 Then
            Return "El movimiento de inventario ya fue aplicado: " & guid & "-" & puid
        End If

        ' For a kit, each component moves by cantidad times its per-kit quantity, and then the kit
        ' itself moves by -cantidad. For example, with cantidad 2 and a component quantity of 3,
        ' the component moves 6. The first result other than "Ok." returns, and component moves
        ' already applied remain.
        If Me.gf.Val2(Me.rProds("kit")) = 1 And gf.Val2("ensambladoenlinea") = 1 Then
            Dim subs As DataTable = sql.SQLTable("SELECT * FROM clavesadd WHERE ariculo = '" & Replace(sku, "'", "''") & "'", ConnectionString)
            For Each r As DataRow In subs.Rows
                Dim iClaveAdd As New inventario(Me.almacen, "DE", Me.puid, Me.folio, ConnectionString)
                Dim res = iClaveAdd.movimiento(r("claveadd"), "", cantidad * r("cantidad"), 1, System.Guid.NewGuid().ToString.ToUpper)
                If res <> "Ok." Then Return res
            Next
            Dim iAnt As New inventario(Me.almacen, "DE", Me.puid, Me.folio, ConnectionString)
            Dim resAnt = iAnt.movimiento(sku, sku2, cantidad * -1, 1, System.Guid.NewGuid().ToString.ToUpper)
            If resAnt <> "Ok." Then Return resAnt
        End If

        ' New total is the stored existencia plus cantidad, for example 10 + (-3) = 7.
        sql.Reset()
        sql.CreateUpdate("prods", "articulo = '" & Replace(sku, "'", "''") & "'")
        sql.AddField("existencia", Me.rProds("existencia") + cantidad)
        sql.Exec()

        Dim rAlmacen As DataTable = sql.SQLTable("SELECT * FROM existenciaalmacen WHERE articulo = '" & Replace(sku, "'", "''") & "' AND almacen = " & Me.almacen, Me.ConnectionString)
        ' Nothing on a Decimal is zero, so a newly inserted warehouse row logs exist_alm as 0.
        Dim exist_alm As Decimal = Nothing

        sql.Reset()
        If rAlmacen.Rows.Count = 0 Then
            sql.CreateInsert("existenciaalmacen")
            Me.sql.AddField("existencia", cantidad)
            exist_alm = Nothing
        Else
            sql.CreateUpdate("existenciaalmacen", "articulo = '" & Replace(sku, "'", "''") & "' AND almacen = " & Me.almacen)
            Me.sql.AddField("existencia", rAlmacen.Rows(0)("existencia") + cantidad)
            exist_alm = rAlmacen.Rows(0)("existencia") + cantidad
        End If

        ' Both the insert and the update branches get articulo and almacen. In the update they are
        ' rewritten with the same key values.
        Me.sql.AddField("articulo", sku)
        Me.sql.AddField("almacen", Me.almacen)
        sql.Exec()
        Me.sql.Reset()

        Me.sql.CreateInsert("movsinv")
        Me.sql.AddField("articulo", sku)
        Me.sql.AddField("guid", puid)
        Me.sql.AddField("puid", "")
        Me.sql.AddField("almacen", Me.almacen)
        Me.sql.AddField("f_movim", Now)
        Me.sql.AddField("usufecha", Now.ToString("yyyyMMdd"))
        Me.sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
        Me.sql.AddField("usuario", "Traspasos")
        Me.sql.AddField("costopromedio", Me.rProds("costo_u"))
        Me.sql.AddField("costo", Me.rProds("costo"))
        Me.sql.AddField("exist_alm", exist_alm)
        Me.sql.AddField("movimiento", Me.folio)
        ' Zero counts as an exit "S".
        If cantidad > 0 Then
            Me.sql.AddField("ent_sal", "E")
        Else
            Me.sql.AddField("ent_sal", "S")
        End If
        Me.sql.AddField("tipo_movim", Me.tipoMovmiento)
        Me.sql.AddField("no_referen", Me.folio)
        Me.sql.AddField("hora", Now.ToString("HH:mm:ss"))
        Me.sql.AddField("cantidad", cantidad)
        Me.sql.AddField("cerrado", 0)
        Me.sql.AddField("precio_vta", 0)
        Me.sql.AddField("por_costea", 0)
        Me.sql.AddField("operacion", tipoMovmiento)
        Me.sql.AddField("id_entrada", 0)
        Me.sql.AddField("id_salida", 0)
        Me.sql.AddField("claveadd", sku2)
        Me.sql.AddField("donativo", 0)
        Me.sql.AddField("prcantidad", cantidad2)
        Me.sql.AddField("reordena", 0)
        Me.sql.AddField("afectacosto", 1)
        sql.AddField("existencia", Me.rProds("existencia") + cantidad)
        ' Exec's result is only printed, and "Ok." is returned whatever it was.
        Console.WriteLine("3.-" & Me.sql.Exec())
        Return "Ok."
    End Function
End Class
