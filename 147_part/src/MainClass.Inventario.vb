' Posts inventory movements to the product and per-warehouse stock tables, and assembles kits on
' demand when an exit would exceed warehouse stock. AfectaInventario is the entry point. For an
' exit of a kit flagged for in-line assembly, it calls ensamblaProducto to consume the components,
' which calls AfectaInventario back with an exit for each non-kit component. realizaEntrada then
' posts the assembled quantity as an entry before the original exit is applied. All SQL is built
' as text, with SqlText quoting article codes and cNull turning column values into trimmed
' strings.
Imports SQLCloudV24

Partial Public Class MainClass
    Inherits Form

    ''' <summary>
    ''' Returns True only when both the product row and its warehouse row exist after the writes;
    ''' returns False when the product is missing or untracked, or when any step throws.
    ''' </summary>
    Public Function AfectaInventario(EntradaSalida As String, Devolucion As Boolean, Precio As Decimal, Costo As Decimal, Articulo As String, Cantidad As Decimal, Movimiento As Integer, TipoOperacion As String, TipoMovimiento As String, NoMovim As String, Fecha As DateTime, IdSalida As Integer, IdEntrada As Integer, ClaveAdd As String, PrCantidad As Decimal, iAlmacen As Integer, Usuario As String, Optional pguid As String = "") As Boolean
        Dim dtProducto As Object, PreviaCantidad As Decimal = 0, PrevioCosto As Decimal = 0, CantidadAct As Decimal
        Dim dtExistenEsta As Object, actAlmacen As Decimal = 0, NuevoCosto As Decimal = 0, PrecioUsar As Decimal = 0
        Dim afectaCosto As Boolean = False
        Dim dtTipoMovi As Object, nuevasExistencias As Decimal
        Try

            afectaCosto = False

            dtProducto = gf.SQLTable("SELECT * FROM prods WHERE articulo = '" & SqlText(Articulo) & "'", ConnectionString)
            If dtProducto.Rows.Count = 0 Or dtProducto Is Nothing Then
                Return False
            End If
            ' A zero invent flag means the article is not stock-tracked, so nothing is written.
            If CInt(Val(cNull(dtProducto.Rows(0).Item("invent").ToString))) = 0 Then
                Return False
            End If

            If CInt(Val(cNull(dtProducto.Rows(0).Item("Kit").ToString))) <> 0 And CInt(Val(cNull(dtProducto.Rows(0).Item("ensambladoenlinea").ToString))) <> 0 Then

                If EntradaSalida = "S" Then

                    dtExistenEsta = gf.SQLTable("SELECT * FROM existenciaalmacen WHERE articulo = '" & SqlText(Articulo) & "' AND almacen = " & iAlmacen, ConnectionString)
                    If dtExistenEsta.Rows.Count > 0 And Not dtExistenEsta Is Nothing Then
                        actAlmacen = Val(cNull(dtExistenEsta.Rows(0).Item("existencia").ToString))
                    Else
                        actAlmacen = 0
                    End If

                    ' Example: stock 2 and an exit of 5 assemble 3. The entry raises stock to 5,
                    ' and the exit below brings it to 0.
                    If actAlmacen < Cantidad Then

                        PrecioUsar = ensamblaProducto(Articulo, Cantidad - actAlmacen, Fecha, iAlmacen, Usuario)
                        ' ensamblaProducto returns the total cost of the batch, so dividing by the
                        ' shortfall gives a unit cost; the shortfall is positive here, so the
                        ' divisor is never zero.
                        PrecioUsar = PrecioUsar / (Cantidad - actAlmacen)
                        ExecSQL("UPDATE prods SET costo = " & PrecioUsar & ", costo_u = " & PrecioUsar & " WHERE articulo = '" & SqlText(Articulo) & "'", ConnectionString, True)
                        ' The recursive call posts an entry, so the kit assembly branch above is
                        ' not entered again.
                        realizaEntrada(Articulo, Cantidad - actAlmacen, PrecioUsar, Fecha, iAlmacen, Usuario)

                    End If

                End If
            End If

            afectaCosto = False

            If EntradaSalida = "E" Then
                ' revisar si el tipo de movimiento entrada afecta costo promedio
                dtTipoMovi = gf.SQLTable("SELECT * FROM tipominv WHERE tipo_movim = '" & SqlText(TipoMovimiento) & "'", ConnectionString)
                If dtTipoMovi.Rows.Count > 0 And Not dtTipoMovi Is Nothing Then
                    ' Only movement types flagged afectacosto recompute the weighted average cost.
                    If CInt(Val(cNull(dtTipoMovi.Rows(0).Item("afectacosto").ToString))) <> 0 Then

                        afectaCosto = True

                        PreviaCantidad = Val(cNull(dtProducto.Rows(0).Item("existencia").ToString))
                        PrevioCosto = Val(cNull(dtProducto.Rows(0).Item("costo").ToString))
                        CantidadAct = Cantidad
                        PrecioUsar = Precio

                        If PreviaCantidad + CantidadAct > 0 Then
                            ' Example: 10 on hand at 5 plus 5 arriving at 8 gives (50 + 40) / 15 =
                            ' 6.
                            NuevoCosto = ((PreviaCantidad * PrevioCosto) + (CantidadAct * PrecioUsar)) / (PreviaCantidad + CantidadAct)
                        Else
                            ' When prior stock is negative enough to make the total zero or less,
                            ' the average has no meaning, so the incoming price is used.
                            NuevoCosto = Precio
                        End If

                        ' Actualizar producto generales
                        ExecSQL("UPDATE prods SET costo_u = " & Precio & ", costo = " & NuevoCosto & " WHERE articulo = '" & SqlText(Articulo) & "'", ConnectionString, True)


                    End If

                End If
            End If

            nuevasExistencias = Cantidad

            If EntradaSalida = "S" Then
                ' Exits are applied as negative quantities, so both stock updates below share one
                ' statement shape.
                nuevasExistencias = nuevasExistencias * -1
            End If

            ExecSQL("UPDATE prods SET existencia = existencia + " & nuevasExistencias & " WHERE articulo = '" & SqlText(Articulo) & "'", ConnectionString, True)

            ' actualizar productos en el almacen
            dtExistenEsta = gf.SQLTable("SELECT * FROM existenciaalmacen WHERE articulo = '" & SqlText(Articulo) & "' AND almacen = " & iAlmacen, ConnectionString)

            If dtExistenEsta.Rows.Count = 0 Or dtExistenEsta Is Nothing Then
                ' With no warehouse row yet, the signed quantity becomes the starting stock, so a
                ' first exit leaves it negative.
                ExecSQL("INSERT INTO existenciaalmacen (almacen, articulo, existencia) VALUES (" & iAlmacen & ", '" & SqlText(Articulo) & "', " & nuevasExistencias & ")", ConnectionString, True)
            Else
                ExecSQL("UPDATE existenciaalmacen SET existencia = existencia + " & nuevasExistencias & " WHERE articulo = '" & SqlText(Articulo) & "' AND almacen = " & iAlmacen, ConnectionString, True)
            End If

            ' Both tables are read again to confirm that the rows exist after the writes.
            dtProducto = gf.SQLTable("SELECT * FROM prods WHERE articulo = '" & SqlText(Articulo) & "'", ConnectionString)
            ' verifica si el producto se encuentra registrado en la tabla productos
            If dtProducto.Rows.Count = 0 Or dtProducto Is Nothing Then
                Return False
            End If

            dtExistenEsta = gf.SQLTable("SELECT * FROM existenciaalmacen WHERE articulo = '" & SqlText(Articulo) & "' AND almacen = " & iAlmacen, ConnectionString)

            If dtExistenEsta.Rows.Count = 0 Or dtExistenEsta Is Nothing Then
                Return False
            End If

            Return True


        Catch ex As Exception
            logErrorFile("Error en función AfectaInventario: " & ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Consumes the components for Cantidad assembled units and returns the summed component cost;
    ''' it returns 0 when the article has no componen row.
    ''' </summary>
    Public Function ensamblaProducto(Articulo As String, Cantidad As Decimal, Fecha As DateTime, iAlmacen As Integer, Usuario As String) As Decimal
        Dim dtComponentes As Object, idTEnsamb As Integer, dtMinimo As Object, nCosto As Decimal
        Try
            nCosto = 0
            dtComponentes = gf.SQLTable("SELECT comppart.componente, prods.costo, prods.kit, comppart.cantidad FROM comppart INNER JOIN prods ON comppart.componente = prods.articulo WHERE comppart.articulo = '" & SqlText(Articulo) & "'", ConnectionString)
            dtMinimo = gf.SQLTable("SELECT minimo FROM componen WHERE articulo = '" & SqlText(Articulo) & "'", ConnectionString)
            If dtMinimo.Rows.Count = 0 Or dtMinimo Is Nothing Then
                Return 0
            End If
            For recsCnt As Integer = 0 To dtComponentes.Rows.Count - 1
                If CInt(Val(cNull(dtComponentes.Rows(recsCnt).Item("kit").ToString))) <> 0 Then
                    ' Kit components go to EnsambleProducto, and the cost it returns is added.
                    nCosto += EnsambleProducto(cNull(dtComponentes.Rows(recsCnt).Item("componente").ToString), Cantidad * (CDec(Val(cNull(dtComponentes.Rows(recsCnt).Item("cantidad").ToString))) / CDec(Val(cNull(dtMinimo.Rows(0).Item("minimo").ToString)))), Fecha, Usuario, 0, "", 1)
                Else
                    ' Example: building 4 units, with a component quantity of 2 per minimo of 1
                    ' and a cost of 3, adds 3 × 4 × 2 = 24.
                    nCosto += CDec(Val(cNull(dtComponentes.Rows(recsCnt).Item("costo").ToString))) * Cantidad * (CDec(Val(cNull(dtComponentes.Rows(recsCnt).Item("cantidad").ToString))) / CDec(Val(cNull(dtMinimo.Rows(0).Item("minimo").ToString))))
                    idTEnsamb = TraeSiguiente("ENSAMBLE")
                    ' Each non-kit component is taken out of the same warehouse under its own
                    ' ENSAMBLE number, with type DE.
                    AfectaInventario("S", False, nCosto, 0, cNull(dtComponentes.Rows(recsCnt).Item("componente").ToString), Cantidad * (CDec(Val(cNull(dtComponentes.Rows(recsCnt).Item("cantidad").ToString))) / CDec(Val(cNull(dtMinimo.Rows(0).Item("minimo").ToString)))), idTEnsamb, "DE", "DE", idTEnsamb, Fecha, 0, 0, "", 1, iAlmacen, Usuario)
                End If
            Next
            Return nCosto
        Catch ex As Exception
            logErrorFile("Error en función ensamblaProducto: " & ex.ToString)
            ' Rethrowing makes the calling AfectaInventario log again and return False.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Posts the assembled quantity as an EN entry at the given unit cost under a fresh ENSAMBLE
    ''' number.
    ''' </summary>
    Public Sub realizaEntrada(cArticulo As String, nCantidad As Decimal, nCosto As Decimal, Fecha As DateTime, iAlmacen As Integer, Usuario As String)
        Dim idTmEntrada

        idTmEntrada = TraeSiguiente("ENSAMBLE")
        AfectaInventario("E", False, nCosto, 0, cArticulo, nCantidad, idTmEntrada, "EN", "EN", idTmEntrada, Fecha, 0, 0, "", 1, iAlmacen, Usuario)
    End Sub

    Public Function cNull(cadena As Object) As String
        Try
            ' A Nothing argument throws here, and the catch turns it into an empty string.
            cNull = cadena.ToString.Trim
        Catch
            cNull = ""
        End Try
    End Function

    Private Function SqlText(valor As String) As String
        ' Doubles single quotes so the value can sit inside a quoted SQL literal.
        Return Replace(valor, "'", "''")
    End Function
End Class
