''' <summary>124_part: applies the price-list changes that are due to the products, their alternate code and the prices of the three zones.</summary>
Public Class Part124Tests
    Implements IDisposable

    Public Sub New()
        ' Clearing first removes rows left by an earlier run that stopped midway.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every row the tests create carries the P124 prefix across the five tables.
        Db("DELETE FROM prods WHERE articulo LIKE 'P124%'; DELETE FROM clavesadd WHERE clave LIKE 'P124%'; DELETE FROM sucprod WHERE articulo LIKE 'P124%'; " &
           "DELETE FROM mensajesparalanube WHERE guid LIKE 'P124%'; DELETE FROM listasporaplicar WHERE sku LIKE 'P124%'")
    End Sub

    Private Shared Sub Cambio(sku As String, precio As Decimal, clave As Object, fecha As String, Optional aplicado As Object = Nothing)
        ' Each change has precioEspecial one below precioDeVenta and costo 6; a missing clave or
        ' aplicado is stored as NULL, and NULL aplicado means pending. E.g. Cambio("P124A", 10,
        ' ...) gives 10 and 9.
        Db("INSERT INTO listasporaplicar (sku, descripcion, unidad, linea, marca, impuesto, precioDeVenta, precioEspecial, costo, claveinterna, fechaAplicacion, aplicado) VALUES (@p0, @p1, 'PZA', 'L1', 'M1', 'IVA', @p2, @p3, 6, @p4, @p5, @p6)",
           sku, "Nuevo " & sku, precio, precio - 1, If(clave, DBNull.Value), fecha, If(aplicado, DBNull.Value))
    End Sub

    Private Shared Function Filas(sql As String) As String()
        ' Decimals print with "0.##", so 10.00 becomes "10", and NULL prints as an empty field.
        Return Db(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0.##"), v.ToString)))).ToArray
    End Function

    <Fact>
    Public Sub Main_applies_the_due_changes_once_and_leaves_the_later_ones()
        ' P124B already exists with location PASILLO, which the change does not carry.
        Db("INSERT INTO prods (articulo, descrip, precio1, ubicacion) VALUES ('P124B', 'viejo', 5, 'PASILLO')")
        ' A is due today, B is overdue, C is due tomorrow and D is already applied, so only A and
        ' B should be applied.
        Cambio("P124A", 10, "P124-CLA", Now.ToString("yyyyMMdd"))
        Cambio("P124B", 20, Nothing, "20200101")
        Cambio("P124C", 30, Nothing, Now.AddDays(1).ToString("yyyyMMdd"))
        Cambio("P124D", 40, Nothing, "20200101", 1)
        Assert.Equal("", RunScript("124_part"))
        ' A new product gets the defaults; an existing one keeps what the change does not carry.
        Assert.Equal({"P124A|Nuevo P124A|10|9|6|SYS|1", "P124B|Nuevo P124B|20|19|6|PASILLO|"}, Filas("SELECT articulo, descrip, precio1, precio2, costo, ubicacion, paraventa FROM prods WHERE articulo LIKE 'P124%' ORDER BY articulo"))
        ' The change's code is added for P124A with quantity 1.
        Assert.Equal({"P124-CLA|P124A|1"}, Filas("SELECT clave, articulo, cantidad FROM clavesadd WHERE clave LIKE 'P124%'"))
        ' Each applied product gets a row in every zone, with precio1 taken from precioDeVenta and
        ' precio2 from precioEspecial.
        Assert.Equal({"P124A|zona1|10|9", "P124A|zona2|10|9", "P124A|zona3|10|9", "P124B|zona1|20|19", "P124B|zona2|20|19", "P124B|zona3|20|19"}, Filas("SELECT articulo, sucursal, precio1, precio2 FROM sucprod WHERE articulo LIKE 'P124%' ORDER BY articulo, sucursal"))
        ' One message of type sku is queued per applied product.
        Assert.Equal({"sku|P124A", "sku|P124B"}, Filas("SELECT tipo, guid FROM mensajesparalanube WHERE guid LIKE 'P124%' ORDER BY guid"))
        ' C stays pending, and D keeps its earlier 1.
        Assert.Equal({"P124A|1", "P124B|1", "P124C|", "P124D|1"}, Filas("SELECT sku, aplicado FROM listasporaplicar WHERE sku LIKE 'P124%' ORDER BY sku"))
        Assert.Empty(Filas("SELECT articulo FROM prods WHERE articulo IN ('P124C', 'P124D')"))
    End Sub

    <Fact>
    Public Sub An_existing_code_moves_to_the_sku_and_the_zone_prices_above_2_are_reset()
        ' The code already belongs to another article, with quantity 12.
        Db("INSERT INTO clavesadd (clave, articulo, cantidad) VALUES ('P124-CLA', 'P124OTRO', 12)")
        ' An existing zone2 row with precio3 7 and util1 30 shows which fields are reset.
        Db("INSERT INTO sucprod (articulo, sucursal, precio1, precio3, util1) VALUES ('P124A', 'zona2', 1, 7, 30)")
        Cambio("P124A", 10, "P124-CLA", "20200101")
        RunScript("124_part")
        Assert.Equal({"P124-CLA|P124A|1"}, Filas("SELECT clave, articulo, cantidad FROM clavesadd WHERE clave LIKE 'P124%'"))
        ' zona2 gets precio1 10 with precio3 and util1 reset to 0, and zona1 and zona3 are
        ' created.
        Assert.Equal({"zona1|10|0|0", "zona2|10|0|0", "zona3|10|0|0"}, Filas("SELECT sucursal, precio1, precio3, util1 FROM sucprod WHERE articulo = 'P124A' ORDER BY sucursal"))
    End Sub
End Class
