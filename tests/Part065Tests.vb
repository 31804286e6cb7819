''' <summary>065_part: downloads the account's orders from the cloud into xmlpedidos (stops at the licence
''' check here) and imports every order file found there into pedidos and pedpar.</summary>
Public Class Part065Tests
    Implements IDisposable

    ''' <summary>
    ''' Order files are read from xmlpedidos under AppPath. The script moves them into subfolders
    ''' from there.
    ''' </summary>
    Private ReadOnly Carpeta As String = Path.Combine(AppPath, "xmlpedidos")

    Public Sub New()
        Dispose()
        Directory.CreateDirectory(Carpeta)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM pedidos WHERE account = 'P065RFC'; DELETE FROM pedpar WHERE guid LIKE 'P065%'; DELETE FROM clients WHERE cliente LIKE 'P065%'; DELETE FROM prods WHERE articulo LIKE 'P065%'")
        If Directory.Exists(Carpeta) Then
            ' The search covers subfolders, so files already moved into procesados or conerror are
            ' removed too.
            For Each f In Directory.GetFiles(Carpeta, "p065*.xml", SearchOption.AllDirectories)
                File.Delete(f)
            Next
        End If
    End Sub

    Private Sub Pedido(archivo As String, guid As String, cantidad As Integer)
        ' The order has one line whose quantity varies (price 100, 10% discount, 16% tax) and one
        ' fixed line (50, taxed 16% and 8%). fechaEmision 2026-12-14 names the processed folder
        ' 20261214.
        File.WriteAllText(Path.Combine(Carpeta, archivo), "<pedido RFC=""P065RFC"" GUID=""" & guid & """ fechaEmision=""2026-12-14"" cliente=""P065CLI"" nombreCliente=""Cliente 65"" vendedor=""V1"" observaciones="""" tipodecambio=""1"" moneda=""MN"" usufecha=""2026-12-14"" usuario=""WEB"" usuhora=""10:30:00""><partidas>" &
            "<partida sku=""P065A"" descripcion=""Cafe"" cantidad=""" & cantidad & """ precio=""100"" descuento=""10"" sku2=""P065A"" cantidad2=""1"" descripcion2=""Cafe""><impuestos><impuesto porcentajeImpuesto=""16""/></impuestos></partida>" &
            "<partida sku=""P065B"" descripcion=""Azucar"" cantidad=""1"" precio=""50"" descuento=""0"" sku2=""P065B"" cantidad2=""1"" descripcion2=""Azucar"" PUID=""P065-PUID""><impuestos><impuesto porcentajeImpuesto=""16""/><impuesto porcentajeImpuesto=""8""/></impuestos></partida></partidas></pedido>")
    End Sub

    Private Shared Function Pedidos() As String()
        ' Each order gives its amount, tax, state, customer and number of pedpar lines with the
        ' same guid and order number.
        Return Db("SELECT CAST(p.importe AS float), CAST(p.impuesto AS float), p.estado, p.cliente, (SELECT COUNT(*) FROM pedpar d WHERE d.guid = p.guid AND d.pedido = p.pedido) AS lineas FROM pedidos p WHERE p.account = 'P065RFC' ORDER BY p.guid").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))).ToArray
    End Function

    <Fact>
    Public Sub Main_stops_at_the_cloud_check_then_imports_the_order_files_and_files_them_by_date()
        ' The log file is named with today's date, and only the text appended during this run is
        ' checked.
        Dim log = Path.Combine(AppPath, "Temp", "importaPedidos" & Now.ToString("yyyyMMdd") & ".txt")
        Dim antes As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        ' The account row lets the script reach the cloud check. The run is then expected to go on
        ' and import the local files.
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure) VALUES ('P065USER', 'pw065')")
        Pedido("p065-1.xml", "P065-G1", 2)
        Try
            RunScript("065_part")
        Finally
            Db("DELETE FROM cfd_datos WHERE usuarioAzure = 'P065USER'")
        End Try
        Assert.Contains("No se autorizo el acceso a la nube", File.ReadAllText(log).Substring(antes))
        ' 2 x 100 less 10% = 180 taxed 16%, and 50 taxed 16% + 8%.
        Assert.Equal({"230|40.8|PE|P065CLI|2"}, Pedidos())
        ' The missing customer is created with the name taken from nombreCliente.
        Assert.Equal("Cliente 65", Db("SELECT nombre FROM clients WHERE cliente = 'P065CLI'").Rows(0)(0))
        ' Both SKUs of the order are added to prods.
        Assert.Equal(2, Db("SELECT * FROM prods WHERE articulo LIKE 'P065%'").Rows.Count)
        ' The processed file is moved into procesados under the order's issue date as yyyyMMdd.
        Assert.True(File.Exists(Path.Combine(Carpeta, "procesados", "20261214", "p065-1.xml")))
        Assert.False(File.Exists(Path.Combine(Carpeta, "p065-1.xml")))
    End Sub

    <Fact>
    Public Sub A_resent_order_replaces_its_lines_while_pending_and_is_left_alone_once_in_progress()
        Pedido("p065-1.xml", "P065-G1", 2)
        RunScript("065_part")
        Pedido("p065-1.xml", "P065-G1", 3)
        RunScript("065_part")
        ' With 3 units: 3 × 100 less 10% = 270, plus 50, gives 320. Tax is 270 × 16% = 43.2 plus
        ' 50 × 24% = 12, giving 55.2. Still 2 lines, so the lines were replaced, not appended.
        Assert.Equal({"320|55.2|PE|P065CLI|2"}, Pedidos())
        ' Any state other than PE marks the order as in progress.
        Db("UPDATE pedidos SET estado = 'SU' WHERE account = 'P065RFC'")
        Pedido("p065-1.xml", "P065-G1", 5)
        RunScript("065_part")
        ' The resend with 5 units changes nothing once the order is SU.
        Assert.Equal({"320|55.2|SU|P065CLI|2"}, Pedidos())
        ' The ignored file is still moved out of the folder.
        Assert.False(File.Exists(Path.Combine(Carpeta, "p065-1.xml")))
    End Sub

    <Fact>
    Public Sub A_new_order_takes_the_next_order_number_and_keeps_it_when_resent()
        Pedido("p065-1.xml", "P065-G1", 2)
        RunScript("065_part")
        ' The no_ped counter is read after the order was first created.
        Dim numero = CInt(Db("SELECT consec FROM consec WHERE dato = 'no_ped'").Rows(0)(0))
        Pedido("p065-1.xml", "P065-G1", 3)
        RunScript("065_part")
        ' The resent order still has the number it took from the counter, so a resend does not
        ' consume a new one.
        Assert.Equal(numero, CInt(Db("SELECT no_ped FROM pedidos WHERE account = 'P065RFC'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub A_file_that_is_not_an_order_goes_to_conerror_and_writes_nothing()
        ' The file is cut off and its date is not in the ISO form the other orders use.
        File.WriteAllText(Path.Combine(Carpeta, "p065-2.xml"), "<pedido RFC=""P065RFC"" GUID=""P065-G2"" fechaEmision=""14/12/2026""")
        RunScript("065_part")
        Assert.True(File.Exists(Path.Combine(Carpeta, "conerror", "p065-2.xml")))
        Assert.Empty(Pedidos())
    End Sub
End Class
