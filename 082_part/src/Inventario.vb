' Applies one inventory movement to the database: the caller fills the public properties and calls
' AfectaInventario, which returns "Ok." or text starting with "Error:" instead of throwing. A
' movement is refused when movsinv already holds the same article and guid. It is skipped for
' products whose invent flag is zero. Otherwise it updates the product's stock and cost in prods
' and the warehouse row in existenciaalmacen, inserts a movsinv record and registers the article
' in articulosServicio. For in-line assembled kits, an exit larger than warehouse stock first runs
' ensamblaProducto and realizaEntrada, which apply nested movements through new Inventario
' instances on the same connection string. Option Strict Off lets Object column values be compared
' and divided directly.
Option Strict Off

Imports SQLCloudV24

Public Class Inventario
    ''' <summary>
    ''' Only "S" negates the quantity and allows assembly, and only "E" can enable costing; any
    ''' other value does neither.
    ''' </summary>
    Public Property EntradaSalida As String = ""
    ''' <summary>
    ''' Positive amount; the sign written to stock and movsinv comes from EntradaSalida.
    ''' </summary>
    Public Property nCantidad As Decimal = 0
    ''' <summary>
    ''' On costed entries this is the incoming unit cost used in the weighted average and stored as
    ''' costo_u; on every movement it is stored as precio_vta.
    ''' </summary>
    Public Property nPrecio As Decimal = 0
    Public Property nAlmacen As Integer = 0
    Public Property cArticulo As String = ""

    Public Property nMovimiento As Integer = 0
    Public Property TipoMovim As String = ""
    Public Property NoMovim As Integer = 0
    Public Property FechaMov As Date
    Public Property Hora As String = ""

    Public Property TipoOperacion As String = ""
    Public Property id_entrada As Integer = 0
    Public Property cClaveAdd As String = ""
    Public Property Donativo As Integer = 0

    Public Property PrCantidad As Decimal = 0

    ''' <summary>
    ''' Duplicate key: a second call with the same article and guid is rejected before anything is
    ''' written.
    ''' </summary>
    Public Property guid As String = ""
    Public Property id_salida As Integer = 0

    Public Property uid As String = ""
    Public Property usuhora As String = ""

    Public Property usufecha As Date
    ''' <summary>
    ''' Overwritten inside AfectaInventario from tipominv, so a value set by the caller has no
    ''' effect.
    ''' </summary>
    Public Property AfectaCosto As Boolean = False

    ''' <summary>
    ''' Shared query and insert builder; every insert in this class calls Reset, CreateInsert,
    ''' AddField and Exec in that order.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools
    Public gf As New SQLCloudV24.GlobalFunctions

    ''' <summary>
    ''' Nested instances are built from sql.ConnectionString, so assembly movements reach the same
    ''' database.
    ''' </summary>
    Public Sub New(sConnection As String)
        'servicio de ventas
        sql.SetConnection(sConnection)
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: duplicate check, product lookup, optional assembly, cost, total
    ''' stock, warehouse stock, re-read, movsinv insert. The insert depends on the values written by
    ''' the earlier steps.
    ''' </summary>
    Public Function AfectaInventario() As String
        Try

            Dim nCostoAnterior As Decimal = 0
            Dim nCostoEnsamble As Decimal = 0
            Dim nExistenciaAnterior As Decimal = 0
            Dim nCostoCompra As Decimal = 0
            Dim nCantidadEntra As Decimal = 0
            Dim nPrecioEntra As Decimal = 0
            Dim nCantidadActualiza As Decimal = 0
            Dim nCostoPromedioNuevo As Decimal = 0

            '0. Buscamos si ya se afecto inventario a partir de GUID, y si es asi no lo volvemos a hacer
            Dim dtProducto As DataTable = sql.SQLTable("SELECT * FROM movsinv WHERE articulo = '" & SqlTexto(Me.cArticulo) & "' AND guid = '" & SqlTexto(Me.guid) & "'")
            ' A row already exists for this article and guid, so the movement was applied earlier;
            ' nothing is updated.
            If dtProducto.Rows.Count > 0 Then
                Console.WriteLine(dtProducto.Rows(0).Item("GUID"))

                Return "Error: Este movimiento ya afecto inventario (guid): " & Me.guid
            End If

            '1. Obtenemos las caracteristicas del producto a modificar inventario
            Dim dtArticulo As DataTable = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & SqlTexto(Me.cArticulo) & "'")
            If dtArticulo.Rows.Count = 0 Then
                Return "Error: El producto que esta instentando afectar al inventario no existe: " & cArticulo
            End If
            Dim dtProd As DataRow = dtArticulo.Rows(0)

            '1.1 Si es NO invent no se afecta el inventario
            If gf.Val2(dtProd("invent")) = 0 Then Return "Ok."

            '2. Ensamble automatico en caso que no haya suficiente inventario para la salida
            If (gf.Val2(dtProd("Kit")) <> 0) And (gf.Val2(dtProd("ensambladoenlinea")) <> 0) Then
                If Me.EntradaSalida = "S" Then

                    '2.1 Obtenemos la existencia del almacen
                    Dim dt As DataTable = sql.SQLTable("SELECT * FROM existenciaalmacen WHERE articulo = '" & SqlTexto(cArticulo) & "' AND almacen = " & Me.nAlmacen)

                    ' With no warehouse row the previous stock stays 0, so the whole requested
                    ' quantity gets assembled.
                    If dt.Rows.Count > 0 Then
                        ' Example: stock 3 and an exit of 10 assemble 7 units. If ensamblaProducto
                        ' returns a total cost of 140, the unit cost is 20. That 20 is written to
                        ' costo and costo_u, and an entry of 7 at 20 follows. The shortfall is
                        ' positive inside this branch, so the division cannot be by zero.
                        nExistenciaAnterior = gf.Val2(dt.Rows(0)("existencia"))
                    End If

                    '2.2 Calculamos la cantidad que nos falta para surtir, el almacen no tiene suficiente
                    If nExistenciaAnterior < Me.nCantidad Then
                        'Ensamblamos la cantidad faltante
                        nCostoEnsamble = ensamblaProducto(cArticulo, Me.nCantidad - nExistenciaAnterior)

                        'Costo unitario del ensamble
                        nCostoEnsamble = nCostoEnsamble / (Me.nCantidad - nExistenciaAnterior)

                        '2.3 Actualizamos el costo con el ensamble:
                        sql.SQLExec("UPDATE prods SET costo = " & FormatoDecimal(nCostoEnsamble) & ", costo_u = " & FormatoDecimal(nCostoEnsamble) & " WHERE articulo = '" & SqlTexto(Me.cArticulo) & "'")

                        '2.4 Hacemos la entrada a inventario
                        realizaEntrada(Me.cArticulo, Me.nCantidad - nExistenciaAnterior, Me.nAlmacen, nCostoEnsamble)
                    End If
                End If
            End If

            ' Reset on every call; only an entry whose tipominv row has a nonzero afectacosto
            ' turns costing on, and a missing tipominv row leaves it off.
            Me.AfectaCosto = False
            '3. Hacemos el calculo del costo promedio si aplica:
            If Me.EntradaSalida = "E" Then
                Dim dt As DataTable = sql.SQLTable("SELECT * FROM tipominv WHERE tipo_movim = '" & SqlTexto(Me.TipoMovim) & "'")
                If dt.Rows.Count > 0 Then
                    If gf.Val2(dt.Rows(0)("afectacosto")) <> 0 Then
                        Me.AfectaCosto = True
                    Else
                        Me.AfectaCosto = False
                    End If
                End If
            End If

            ' Weighted average from the product row read in step 1. Example: 10 units at 5 plus an
            ' entry of 5 at 8 gives (50 + 40) / 15 = 6. Assembly only runs on exits, so that row
            ' is not stale here.
            If Me.AfectaCosto Then
                nExistenciaAnterior = gf.Val2(dtProd("existencia"))
                nCostoAnterior = gf.Val2(dtProd("costo"))

                nCantidadEntra = Me.nCantidad
                nPrecioEntra = Me.nPrecio

                ' When stock plus entry is zero or negative (for example -5 + 5), the new cost is
                ' the entry price, which avoids a division by zero.
                If nExistenciaAnterior + nCantidadEntra > 0 Then
                    nCostoPromedioNuevo = ((nExistenciaAnterior * nCostoAnterior) + (nCantidadEntra * nPrecioEntra)) / (nExistenciaAnterior + nCantidadEntra)
                Else
                    nCostoPromedioNuevo = nPrecioEntra
                End If

                'Actualizamos el costo de la tabla de productos
                sql.SQLExec("UPDATE prods SET costo_u = " & FormatoDecimal(Me.nPrecio) & ", costo = " & FormatoDecimal(nCostoPromedioNuevo) & " WHERE articulo = '" & SqlTexto(Me.cArticulo) & "'")
            End If

            '4. Actualizaciones de TABLA PROD (Inventario)
            nCantidadActualiza = Me.nCantidad
            ' The signed quantity is reused for the warehouse update and for cantidad and
            ' por_costea in movsinv.
            If Me.EntradaSalida = "S" Then
                nCantidadActualiza = nCantidadActualiza * -1
            End If
            sql.SQLExec("UPDATE prods SET existencia = existencia + " & FormatoDecimal(nCantidadActualiza) & " WHERE articulo = '" & SqlTexto(Me.cArticulo) & "'")

            '5. Actualizamos la existencia del almacen
            Dim dt1 As DataTable = sql.SQLTable("SELECT * FROM existenciaalmacen WHERE articulo = '" & SqlTexto(Me.cArticulo) & "' AND almacen = " & Me.nAlmacen)

            'Si no hay registro en el almacen lo creamos
            If dt1.Rows.Count = 0 Then
                ' A missing warehouse row is created holding the signed quantity, so an exit from
                ' an empty warehouse starts it negative.
                sql.Reset()
                sql.CreateInsert("existenciaalmacen")
                sql.AddField("almacen", Me.nAlmacen)
                sql.AddField("articulo", Me.cArticulo)
                sql.AddField("existencia", nCantidadActualiza)
                sql.Exec()
            Else
                sql.SQLExec("UPDATE existenciaalmacen SET existencia = existencia + " & FormatoDecimal(nCantidadActualiza) & " WHERE articulo = '" & SqlTexto(Me.cArticulo) & "' AND almacen = " & Me.nAlmacen)
            End If


            '6. Traemos todo el producto
            Dim dtPo As DataTable = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & SqlTexto(Me.cArticulo) & "'")

            ' Read again after the updates so existencia, Costo and Costo_u in the movsinv record
            ' show the post-movement values.
            If dtPo.Rows.Count = 0 Then
                Return "Error: El producto que esta instentando afectar al inventario no existe: " & cArticulo
            End If
            Dim dtPro As DataRow = dtPo.Rows(0)

            '6.1 Traemos la existencia del almacen
            Dim ta As DataTable = sql.SQLTable("SELECT * FROM existenciaalmacen WHERE articulo = '" & SqlTexto(Me.cArticulo) & "' AND almacen = " & Me.nAlmacen)

            'Si no hay datos manda error
            If ta.Rows.Count = 0 Then
                Return "Error: El producto que esta instentando en el almacen para afectar al inventario no existe: " & cArticulo
            End If

            sql.Reset()

            '7. Insertamos el movimiento
            sql.CreateInsert("movsinv")

            ' Filled from Costo_u, the last unit cost written in step 2.3 or 3, not from the
            ' averaged costo column.
            sql.AddField("costopromedio", dtPro("Costo_u"))
            ' Warehouse stock after this movement's update.
            sql.AddField("exist_alm", ta.Rows(0)("existencia"))

            '7. Agregamos todos los campos que no requieren procesamiento
            sql.AddField("movimiento", Me.nMovimiento)
            sql.AddField("ent_sal", Me.EntradaSalida)
            sql.AddField("tipo_movim", Me.TipoMovim)
            sql.AddField("no_referen", gf.Val2(Me.NoMovim))
            sql.AddField("articulo", Me.cArticulo)
            sql.AddField("almacen", Me.nAlmacen)
            sql.AddField("f_movim", Me.FechaMov)
            sql.AddField("hora", Me.Hora)
            sql.AddField("cantidad", nCantidadActualiza)

            sql.AddField("cerrado", 0)

            sql.AddField("Usuario", Me.uid)
            sql.AddField("usufecha", Me.usufecha)
            sql.AddField("precio_vta", Me.nPrecio)
            sql.AddField("usuhora", Me.usuhora)
            sql.AddField("por_costea", nCantidadActualiza)

            sql.AddField("operacion", Me.TipoOperacion)
            sql.AddField("id_entrada", Me.id_entrada)
            sql.AddField("id_salida", Me.id_salida)
            sql.AddField("claveadd", Me.cClaveAdd)
            sql.AddField("Donativo", Me.Donativo)
            sql.AddField("PrCantidad", Me.PrCantidad)
            sql.AddField("reordena", 0)

            ' Written as 1 for every movement; the costo field set below is what depends on
            ' AfectaCosto.
            sql.AddField("afectacosto", 1)
            sql.AddField("existencia", dtPro("existencia"))

            '8. Guardamos el guid
            sql.AddField("guid", Me.guid)

            '9 Guardar el costo unitario cuando afecta costo, si no el costo del producto
            If Me.AfectaCosto Then
                ' Costed entries store their own unit price; other movements store the product's
                ' average cost after the update.
                sql.AddField("costo", Me.nPrecio)
            Else
                sql.AddField("costo", dtPro("Costo"))
            End If

            sql.Exec()

            '10. Registramos el articulo para el servicio
            GuardaElArticulo(Me.cArticulo)

            ' Only the tables read in steps 0, 1 and 5 are cleared here.
            dtProducto.Clear()
            dtProducto.Dispose()
            dtProducto = Nothing

            dtArticulo.Clear()
            dtArticulo.Dispose()
            dtArticulo = Nothing

            dt1.Clear()
            dt1.Dispose()
            dt1 = Nothing

            Return "Ok."

        Catch ex As Exception
            ' Updates already executed before the exception are not undone in this method; the
            ' caller only gets the text.
            Return "Error: " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Adds the article to articulosServicio once; a lookup before the insert prevents duplicate
    ''' rows. Errors are only printed, so the movement still reports success.
    ''' </summary>
    Private Sub GuardaElArticulo(sElArticulo As Object)
        Try

            Dim dtD As DataTable = sql.SQLTable("SELECT articulo FROM articulosServicio WHERE articulo = '" & SqlTexto(sElArticulo) & "'")
            If dtD.Rows.Count = 0 Then

                sql.SQLExec("INSERT INTO articulosServicio (articulo) VALUES ('" & SqlTexto(sElArticulo) & "')")

            End If

            dtD.Clear()
            dtD.Dispose()
            dtD = Nothing

        Catch ex As Exception
            Console.WriteLine("Error al guardar el articulo: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the total cost of the components consumed to build nCantidad kits and issues an exit
    ''' movement for each leaf component. Per-component quantity is nCantidad * comppart.cantidad /
    ''' minimo. Example: minimo 2, component cantidad 4, building 3 gives 6 units out. At cost 10
    ''' the contribution is 60; with a clavesadd package of 12 it is 10 / 12 * 6 = 5.
    ''' </summary>
    Private Function ensamblaProducto(ByVal cArticulo As String, ByVal nCantidad As Decimal) As Decimal
        Try
            Dim nCostoArticulo As Decimal = 0
            ' One instance is reused for every leaf component; each iteration overwrites all the
            ' properties it sets before calling AfectaInventario.
            Dim oInv As New Inventario(sql.ConnectionString)
            Dim nMovimiento As Integer = 0
            Dim nCostoCompPadre As Decimal = 0
            Dim cArticuloActual As String = ""
            Dim nCostoCompo As Decimal = 0
            Dim cClaveAdd As String = ""
            Dim nPrCant As Decimal = 1
            Dim nCantCompoPadre As Decimal = 1

            Dim dtComp As DataTable
            Dim dtCantidad As DataTable
            Dim dr As DataRow

            dtComp = sql.SQLTable("SELECT comppart.componente, comppart.almacen, prods.costo, prods.kit, " &
                            "prods.ensambladoenlinea, comppart.cantidad " &
                            "FROM comppart INNER JOIN " &
                            "prods ON " &
                            "comppart.componente = prods.articulo " &
                            "WHERE comppart.articulo = '" & SqlTexto(cArticulo) & "'")

            'La cantidad se toma del minimo del padre
            dtCantidad = sql.SQLTable("SELECT  CASE WHEN minimo = 0 THEN 1 ELSE minimo END As 'minimo' " &
                            " FROM componen WHERE articulo = '" & SqlTexto(cArticulo) & "'")

            ' Without components or a componen row, no movements are made and cost 0 is returned;
            ' the caller then writes unit cost 0.
            If dtComp.Rows.Count = 0 Or dtCantidad.Rows.Count = 0 Then
                Return 0
            End If

            ' The query already maps 0 to 1; this check keeps the divisor at 1 unless the value
            ' read is positive.
            If gf.Val2(dtCantidad.Rows(0)("minimo")) > 0 Then
                nCantCompoPadre = gf.Val2(dtCantidad.Rows(0)("minimo"))
            End If

            '1. Empezamos el recorrido de todos los componentes
            For Each dr In dtComp.Rows

                'Verificamos si el componente a ensamblar a su vez es un kit, recursividad
                If dr("kit") <> 0 And gf.Val2(dr("ensambladoenlinea")) <> 0 Then
                    'Si el componente tiene una opcion elegida en la venta, usamos esa
                    cArticuloActual = cNull(dr("componente"))
                    ' If the sale chose an option for this component (matched on original and this
                    ' instance's id_salida), the chosen article replaces it.
                    Dim trs As DataTable = sql.SQLTable("SELECT partvtaopciones.articulo, prods.descrip FROM partvtaopciones INNER JOIN prods ON " &
                                                    "partvtaopciones.articulo = prods.articulo WHERE partvtaopciones.original = '" & SqlTexto(cNull(dr("componente"))) &
                                                    "' AND id_salida = " & id_salida)

                    If trs.Rows.Count > 0 Then
                        cArticuloActual = cNull(trs.Rows(0).Item("articulo"))
                    End If

                    ' Nested kits are not moved themselves; the recursion consumes their own
                    ' components using their own minimo, and their cost is added here.
                    nCostoArticulo += ensamblaProducto(cArticuloActual, nCantidad * (dr("cantidad") / nCantCompoPadre))

                    trs = Nothing

                Else
                    'Aqui calculamos el costo de el componente
                    'Averiguar si tiene opciones que se lleve el costo de esa opcion
                    nCostoCompo = 0
                    cArticuloActual = cNull(dr("componente"))

                    Dim dtOpcion As DataTable = sql.SQLTable("SELECT partvtaopciones.articulo, prods.descrip FROM partvtaopciones INNER JOIN prods ON " &
                                        "partvtaopciones.articulo = prods.articulo WHERE partvtaopciones.original = '" & SqlTexto(cNull(dr("componente"))) &
                                        "' AND id_salida = " & id_salida)

                    If dtOpcion.Rows.Count > 0 Then
                        cArticuloActual = cNull(dtOpcion.Rows(0).Item("articulo"))
                    End If

                    Dim tcv As DataTable = sql.SQLTable("SELECT costo FROM prods WHERE articulo = '" & SqlTexto(cArticuloActual) & "'")

                    Dim dtCV As DataTable = sql.SQLTable("SELECT * FROM clavesadd WHERE articulo = '" & SqlTexto(cArticuloActual) & "' AND cantidad > 1")

                    ' A component whose cost is not positive adds nothing to the cost but still
                    ' gets its exit movement below.
                    If gf.Val2(tcv.Rows(0).Item("costo")) > 0 Then
                        If dtCV.Rows.Count > 0 Then
                            ' With a package size above 1, cost is taken per unit of the package,
                            ' so cost 24 with package 12 gives 2 per unit.
                            nCostoCompo = Math.Abs(((tcv.Rows(0).Item("costo") / gf.Val2(dtCV.Rows(0).Item("cantidad"))) * nCantidad) * (gf.Val2(dr("cantidad")) / nCantCompoPadre))
                        Else
                            nCostoCompo = Math.Abs((tcv.Rows(0).Item("costo") * nCantidad) * (gf.Val2(dr("cantidad")) / nCantCompoPadre))
                        End If
                    Else
                        nCostoCompo = 0
                    End If

                    'Acumulamos el costo del componente
                    nCostoArticulo += nCostoCompo

                    ' One ENSAMBLE consecutive is shared by all leaf exits at this recursion
                    ' level; each recursive call draws its own, and realizaEntrada takes another.
                    If nMovimiento = 0 Then
                        nMovimiento = Me.TraeSiguiente("ENSAMBLE")
                    End If

                    cClaveAdd = ""
                    nPrCant = 1
                    ' Reuses dtCantidad; PrCantidad becomes the number of packages. Example: 6
                    ' units with package 12 gives 0.5, and without a package it stays 1.
                    dtCantidad = sql.SQLTable("SELECT * FROM clavesadd WHERE cantidad > 1 AND articulo = '" & SqlTexto(cArticuloActual) & "'")

                    If dtCantidad.Rows.Count > 0 Then
                        cClaveAdd = cNull(dtCantidad.Rows(0).Item("clave"))
                        nPrCant = nCantidad * (dr("cantidad") / nCantCompoPadre) / dtCantidad.Rows(0)("cantidad")
                    End If

                    'Movimiento de salida
                    oInv.EntradaSalida = "S"
                    ' Same quantity expression used for the cost above, so cost and stock stay in
                    ' step.
                    oInv.nCantidad = nCantidad * (dr("cantidad") / nCantCompoPadre)
                    oInv.nPrecio = nCostoCompo

                    ' A component warehouse of 0 falls back to the warehouse of the kit being
                    ' moved.
                    If gf.Val2(dr("almacen")) = 0 Then
                        oInv.nAlmacen = nAlmacen
                    Else
                        oInv.nAlmacen = gf.Val2(dr("almacen"))
                    End If

                    oInv.cArticulo = cArticuloActual
                    oInv.nMovimiento = nMovimiento
                    oInv.TipoMovim = "DE"
                    oInv.NoMovim = nMovimiento
                    oInv.FechaMov = FechaMov
                    oInv.Hora = Hora

                    oInv.TipoOperacion = "DE"
                    oInv.id_entrada = 0 'Id_ENTRADA
                    oInv.id_salida = 0
                    oInv.cClaveAdd = "" & cClaveAdd
                    oInv.Donativo = 0
                    oInv.PrCantidad = nPrCant 'Pr_CANT

                    ' A fresh guid per exit keeps the duplicate check from rejecting repeated
                    ' exits of the same component.
                    oInv.guid = System.Guid.NewGuid().ToString().ToUpper()

                    oInv.uid = uid
                    oInv.usuhora = Now.ToString("HH:mm:ss")
                    oInv.usufecha = Now.Date

                    ' The result is only printed; a failed component exit neither stops the loop
                    ' nor changes the returned cost.
                    Console.WriteLine(oInv.AfectaInventario())

                    If cClaveAdd <> "" Then
                        ' Package stock drops by the package count computed above, separately from
                        ' the unit movement.
                        sql.SQLExec("UPDATE clavesadd SET existencia = existencia - " & gf.Val2(nPrCant) &
                                      " WHERE clave = '" & SqlTexto(cClaveAdd) & "'")
                    End If

                    tcv = Nothing
                    dtCantidad = Nothing
                    dtCV = Nothing
                    dtOpcion = Nothing
                End If

            Next

            '2. Liberamos todos los objetos
            dtComp = Nothing
            dtCantidad = Nothing

            Return nCostoArticulo

        Catch ex As Exception
            ' On an exception the cost is 0, but component exits already applied stay in place.
            Console.WriteLine("Error al ensamblar el articulo: " & cArticulo & " -> " & ex.ToString)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns trimmed text, or an empty string when ToString throws, as it does for Nothing.
    ''' </summary>
    Private Function cNull(dato As Object) As String
        Try

            Return dato.ToString.Trim

        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Function SqlTexto(valor As Object) As String
        ' Doubles single quotes for SQL literals; concatenating with "" turns Nothing into an
        ' empty string.
        Return Replace("" & valor, "'", "''")
    End Function

    ''' <summary>
    ''' Uses en-US formatting, so the decimal separator in SQL text is a period even where the
    ''' current culture uses a comma.
    ''' </summary>
    Private Function FormatoDecimal(s As Decimal) As String
        Dim nDefaultProvider As System.IFormatProvider
        nDefaultProvider = New Globalization.CultureInfo("en-US")
        Return String.Format(nDefaultProvider, "{0}", s)
    End Function


    ''' <summary>
    ''' Posts the assembled kits as an "EN" entry priced at the assembly unit cost; whether that
    ''' entry recalculates the average depends on the "EN" row in tipominv. Its result text is
    ''' discarded.
    ''' </summary>
    Private Sub realizaEntrada(ByVal cArticulo As String, ByVal nCantidad As Decimal, ByVal nAlmacen As Integer, ByVal nCosto As Decimal)
        'Entrada a inventario del producto ensamblado

        Dim IngresoaInventario As New Inventario(sql.ConnectionString)

        Dim nMovimiento As Integer
        ' Takes its own ENSAMBLE number, separate from the one used for the component exits.
        nMovimiento = Me.TraeSiguiente("ENSAMBLE")

        IngresoaInventario.EntradaSalida = "E"

        IngresoaInventario.nCantidad = nCantidad
        IngresoaInventario.nPrecio = nCosto
        IngresoaInventario.nAlmacen = nAlmacen
        IngresoaInventario.cArticulo = cArticulo
        IngresoaInventario.nMovimiento = nMovimiento
        IngresoaInventario.TipoMovim = "EN"
        IngresoaInventario.NoMovim = nMovimiento
        IngresoaInventario.FechaMov = FechaMov
        IngresoaInventario.Hora = Hora

        IngresoaInventario.TipoOperacion = "EN"
        IngresoaInventario.id_entrada = 0
        IngresoaInventario.cClaveAdd = ""
        IngresoaInventario.Donativo = 0
        IngresoaInventario.PrCantidad = 1
        IngresoaInventario.guid = System.Guid.NewGuid().ToString().ToUpper()
        IngresoaInventario.id_salida = 0

        IngresoaInventario.uid = uid
        IngresoaInventario.usuhora = Date.Now.ToString("HH:mm:ss")
        ' Stores the current date and time here, while assembly exits store only Now.Date.
        IngresoaInventario.usufecha = Date.Now

        IngresoaInventario.AfectaInventario()
    End Sub

    ''' <summary>
    ''' Increments and returns the counter stored under sDato; the first use inserts 1. Example:
    ''' stored 41 becomes 42, which is written back and returned. On any error it returns 0.
    ''' </summary>
    Private Function TraeSiguiente(ByVal sDato As String) As Integer
        Dim nConsecutivo As Integer = 0
        Try

            Dim dtSig As DataTable

            dtSig = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" & sDato & "'")
            If dtSig.Rows.Count > 0 Then
                nConsecutivo = dtSig.Rows(0).Item("consec") + 1
                sql.SQLExec("UPDATE consec SET consec = " & nConsecutivo & " WHERE dato = '" & sDato & "'")
                Return nConsecutivo
            Else
                sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" & sDato & "')")
                Return 1
            End If

        Catch ex As Exception
            'Si falla regresamos 0
            Return 0
        End Try
    End Function

End Class
