''' <summary>
''' One short example for each library that no part calls: each is used once for its main purpose against the
''' database of the host's .config, and what it saved is read back and printed. Its rows are keyed EJ-...; a run
''' first deletes those of the run before. Usage: Examples
''' </summary>
Module Examples
    ReadOnly cn As String = ConfigurationManager.AppSettings("ConnectionString")

    Sub Main()
        Db("DELETE FROM pedidos WHERE guid = 'EJ-PED'; DELETE FROM pedpar WHERE puid LIKE 'EJ-%'; DELETE FROM orden WHERE guid = 'EJ-ORD'; DELETE FROM ordpar WHERE guid LIKE 'EJ-%';
            DELETE FROM prods WHERE articulo = 'EJ-A'; DELETE FROM existenciaalmacen WHERE articulo = 'EJ-A'; DELETE FROM movsinv WHERE articulo = 'EJ-A'; DELETE FROM clients WHERE cliente = 'EJ-C';
            DELETE FROM partvta WHERE articulo = 'EJ-A'; DELETE FROM ventas WHERE cliente = 'EJ-C'; DELETE FROM cobranza WHERE cliente = 'EJ-C'; DELETE FROM cobdet WHERE cliente = 'EJ-C'; DELETE FROM fc_prods_atributos WHERE atributo = 'EJ-Color'")

        ' 151_solberix: the product catalogue (prods; lineas, marcas, ... alike).
        Console.WriteLine("151 prods.insertOrUpdate: " & Llama(New solberix.prods(cn), "insertOrUpdate", "ARTICULO", "EJ-A", "DESCRIP", "Cafe de ejemplo", "PRECIO1", 50, "COSTO", 20, "IMPUESTO", "IVA", "INVENT", 1, "UNIDAD", "PZA"))
        Muestra("  leido:", "SELECT articulo, descrip, precio1, costo_u, existencia FROM prods WHERE articulo = 'EJ-A'")

        ' 136_solberix: the customers (clients; cobrad, tipos, vends, zonas alike).
        Console.WriteLine("136 clients.insertOrUpdate: " & Llama(New solberix.clients(cn), "insertOrUpdate", "CLIENTE", "EJ-C", "NOMBRE", "Cliente de ejemplo", "CREDITO", 1000, "DIAS", 30))
        Muestra("  leido:", "SELECT cliente, nombre, credito, dias FROM clients WHERE cliente = 'EJ-C'")

        ' 024_solberix: a sales order with two lines.
        Dim pedido As New solberix.pedidos(cn)
        Console.WriteLine("024 pedidos.insert: " & Llama(pedido, "insert", "CLIENTE", "EJ-C", "ESTADO", "PE", "GUID", "EJ-PED", "IMPORTE", 150, "IMPUESTO", 24, "MONEDA", "MN", "TIPO_CAM", 1, "USUARIO", "SUP"))
        For Each l In {1, 2}
            Console.WriteLine("024 pedpar.insert: " & Llama(New solberix.pedpar(cn), "insert", "pedido", pedido.pedido, "ARTICULO", "EJ-A", "CANTIDAD", l, "PRECIO", 50, "IMPUESTO", 16, "PUID", "EJ-PP" & l))
        Next
        Muestra("  leido:", "SELECT p.pedido, p.cliente, p.importe, l.articulo, l.cantidad, l.precio FROM pedidos p INNER JOIN pedpar l ON l.pedido = p.pedido WHERE p.guid = 'EJ-PED'")

        ' 083_solberix: a purchase order and its line, joined by the order's guid.
        Console.WriteLine("083 orden.insert: " & Llama(New solberix.orden(cn), "insert", "GUID", "EJ-ORD", "PROVEEDOR", "PROV1", "ESTADO", "PE", "IMPORTE", 200, "MONEDA", "MN", "TIPO_CAM", 1, "USUARIO", "SUP"))
        Console.WriteLine("083 ordpar.insert: " & Llama(New solberix.ordpar(cn), "insert", "guid", "EJ-OP1", "guidOrden", "EJ-ORD", "ARTICULO", "EJ-A", "CANTIDAD", 10, "PRECIO", 20, "POR_SURT", 10))
        Muestra("  leido:", "SELECT o.guid, o.proveedor, o.importe, l.articulo, l.cantidad, l.por_surt FROM orden o INNER JOIN ordpar l ON l.guidorden = o.guid WHERE o.guid = 'EJ-ORD'")

        ' 098_part: one stock movement of a transfer into warehouse 1.
        Console.WriteLine("098 inventario.movimiento: " & New inventario(1, "TR", "EJ-TR", 1, cn).movimiento("EJ-A", "", 5, 1, "EJ-MOV"))
        Muestra("  leido:", "SELECT m.articulo, m.ent_sal, m.cantidad, a.existencia, p.existencia FROM (movsinv m INNER JOIN existenciaalmacen a ON a.articulo = m.articulo AND a.almacen = 1) INNER JOIN prods p ON p.articulo = m.articulo WHERE m.articulo = 'EJ-A'")

        ' 115_solberix: a sale and its line.
        Dim venta As New solberix.ventas(cn)
        Console.WriteLine("115 ventas.insert: " & Llama(venta, "insert", "CLIENTE", "EJ-C", "ESTADO", "CO", "TIPO_DOC", "REM", "GUID", "EJ-VTA", "IMPORTE", 100, "IMPUESTO", 16, "TIPO_CAM", 1, "USUARIO", "SUP"))
        Console.WriteLine("115 partvta.insert: " & Llama(New solberix.partvta(cn), "insert", "VENTA", venta.VENTA, "ARTICULO", "EJ-A", "CANTIDAD", 2, "PRECIO", 50, "IMPUESTO", 16, "PUID", "EJ-PV1"))
        Muestra("  leido:", "SELECT v.venta, v.cliente, v.importe, l.articulo, l.cantidad, l.precio FROM ventas v INNER JOIN partvta l ON l.venta = v.venta WHERE v.guid = 'EJ-VTA'")

        ' 146_solberix: a receivable and a payment on it.
        Dim cargo As New solberix.cobranza(cn)
        Console.WriteLine("146 cobranza.insert: " & Llama(cargo, "insert", "CLIENTE", "EJ-C", "ESTADO", "PE", "FECHA_VENC", Today.AddDays(30), "IMPORTE", 116, "SALDO", 116, "TIPO_DOC", "REM", "TIP_CAM", 1, "VENTA", venta.VENTA))
        Console.WriteLine("146 cobdet.insert: " & Llama(New solberix.cobdet(cn), "insert", "CLIENTE", "EJ-C", "COBRANZA", cargo.COBRANZA, "Cargo_ab", "A", "IMPORTE", 50, "TIP_CAM", 1, "concepto", "ABONO", "puid", "EJ-AB1"))
        Muestra("  leido:", "SELECT c.cobranza, c.importe, c.saldo, d.cargo_ab, d.importe FROM cobranza c INNER JOIN cobdet d ON d.cobranza = c.cobranza WHERE c.cliente = 'EJ-C'")

        ' 160_FreeCommerce: the online shop's data access: a product read for the shop and marked as sent, an online
        ' order and its line written, the attributes listed and marked as sent. The product and attribute queries are
        ' the ones the shop keeps in table query (added here when missing).
        Db("INSERT INTO query (query, sqlcol) SELECT 'WcProdsById', 'SELECT articulo, descrip, precio1, existencia, impuesto, costo_u, paraventa FROM prods WHERE articulo = ''Key''' WHERE NOT EXISTS (SELECT * FROM query WHERE query = 'WcProdsById');
            INSERT INTO query (query, sqlcol) SELECT 'WcProdsAtAll', 'SELECT atributo FROM fc_prods_atributos WHERE azure = 0' WHERE NOT EXISTS (SELECT * FROM query WHERE query = 'WcProdsAtAll');
            INSERT INTO fc_prods_atributos (atributo, azure) VALUES ('EJ-Color', 0)")
        Dim fc As New FreeCommerce.sqlServerTools
        fc.SetConnection(cn)
        Dim productos As New ProductosDao(fc)
        Dim p = productos.get_by_id("EJ-A")
        Console.WriteLine("160 ProductosDao.get_by_id: " & String.Join(" | ", p.articulo, p.descripcion, p.precio1, p.existencia))
        productos.UpdateData("EJ-A")
        Muestra("  marcado:", "SELECT articulo, sincwc FROM prods WHERE articulo = 'EJ-A'")
        ' The DAOs write each value as text: the numeric fields get numbers, and their dates (written in the current
        ' culture) are written under the invariant one, whose month/day/year SQL Server reads, as the shop's sync does.
        Dim orden As New VentasBean With {.CLIENTE = "EJ-C", .orden = 9077, .TIPO_DOC = "REM", .ESTADO = "PE", .IMPORTE = 100, .OBSERV = "Pedido en linea", .F_EMISION = Now, .F_VENC = Now, .USUFECHA = Now, .fechacierre = Now,
            .DESCUENTO = 0, .IMPUESTO = 16, .PRECIO = 0, .COSTO = 0, .TIPO_CAM = 1, .DESC1 = 0, .DESC2 = 0, .DESC3 = 0, .DESC4 = 0, .DESC5 = 0, .Pago1 = 0, .Pago2 = 0, .Pago3 = 0, .pago4 = 0,
            .Comision = 0, .interes = 0, .redondeo = 0, .iespecial = 0, .donativo = 0}
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Dim ventas As New VentasDao(fc, orden)
        ventas.InsertData()
        Dim numero As Integer = ventas.ventaActual()
        Dim linea As New VentasPartDao(fc, New VentasPartBean With {.VENTA = numero, .ARTICULO = "EJ-A", .CANTIDAD = 2, .PRECIO = 50, .UsuFecha = Now,
            .COSTO = 0, .DESCUENTO = 0, .IMPUESTO = 16, .PRCANTIDAD = 1, .PrecioBase = 50, .costo_u = 0})
        linea.InsertData()
        Threading.Thread.CurrentThread.CurrentCulture = cultura
        Muestra("160 VentasDao/VentasPartDao, leido:", "SELECT v.venta, v.orden, v.importe, v.sincwc, l.articulo, l.cantidad FROM ventas v INNER JOIN partvta l ON l.venta = v.venta WHERE v.orden = 9077")
        ' atributosDao is internal to its library: made and called by late binding.
        Dim atributos As Object = Activator.CreateInstance(GetType(ProductosDao).Assembly.GetType("FreeCommerceV20.Models.Dao.atributosDao"), fc)
        For Each a In atributos.get_all_At()
            Console.WriteLine("160 atributosDao.get_all_At: " & a.atributo)
            atributos.UpdateData(a.atributo)
        Next
        Muestra("  marcado:", "SELECT atributo, azure FROM fc_prods_atributos WHERE atributo = 'EJ-Color'")

        ' 105_part: a node of a binary tree and its two children.
        Dim raiz As New node With {.index = 1, .value = "raiz", .leftNode = New node With {.index = 2, .value = "izquierdo"}, .rigthNode = New node With {.index = 3, .value = "derecho"}}
        Console.WriteLine("105 node: " & raiz.value & " -> " & raiz.leftNode.value & ", " & raiz.rigthNode.value)
    End Sub

    ' Calls a method with the named values (name, value, ...); the other parameters get an empty value of their type.
    Function Llama(o As Object, metodo As String, ParamArray valores As Object()) As String
        Dim m = o.GetType.GetMethod(metodo), d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For i = 0 To valores.Length - 1 Step 2
            d(valores(i)) = valores(i + 1)
        Next
        Return m.Invoke(o, m.GetParameters.Select(Function(p) If(p.ParameterType Is GetType(Object), If(d.ContainsKey(p.Name), d(p.Name), DBNull.Value),
            Convert.ChangeType(If(d.ContainsKey(p.Name), d(p.Name), If(p.ParameterType Is GetType(Date), Today, If(p.ParameterType Is GetType(String), "", 0))), p.ParameterType))).ToArray)
    End Function

    Function Db(sql As String) As DataTable
        Dim t As New DataTable
        Using da As New SqlDataAdapter(sql, cn)
            da.Fill(t)
        End Using
        Return t
    End Function

    Sub Muestra(titulo As String, sql As String)
        Console.WriteLine(titulo)
        For Each r As DataRow In Db(sql).Rows
            Console.WriteLine("    " & String.Join(" | ", r.ItemArray))
        Next
    End Sub
End Module
