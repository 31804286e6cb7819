Imports System.Windows.Forms

''' <summary>002_part: imports a zipped log of products into prods; exports finished REM sales as a zipped log.</summary>
Public Class Part002Tests
    Implements IDisposable
    Private Const Guid As String = "A0A0A0A0-0000-4000-8000-000000090202"

    Public Sub New()
        ' Rows left by an interrupted earlier run are removed first, so the inserts below don't
        ' find duplicates.
        Dispose()
        ' The seed is one device record, one product, one finished REM sale and one line of it.
        ' The doubled quotes store the observ as Cafe 'molido', and the export test expects it
        ' back without the apostrophes.
        Db("INSERT INTO cfd_datos (rfcAzure, iddispositivo, latitud, longitud) VALUES ('XAXX010101002', 'DISP-2', '19.43', '-99.13');" &
           "INSERT INTO prods (articulo, descrip, costo, costo_u, unidad, impuesto) VALUES ('P002-V', 'Vendido', 50, 60, 'PZA', 'IVA');" &
           "INSERT INTO ventas (venta, guid, tipo_doc, estado, cliente, vend, f_emision, f_venc, usufecha, usuhora, seriedocumento, no_referen, estacion, sucursal, importe, impuesto, concepto1) VALUES (90202, @p0, 'REM', 'CO', 'MOSTR', 'V01', '2025-03-04', '2025-04-03', '2025-03-04', '12:30:00', 'R', '778', 'CAJA1', 'MATRIZ', 100, 16, 'EFECTIVO');" &
           "INSERT INTO partvta (id_salida, venta, articulo, puid, observ, precio, cantidad, usufecha, usuhora, descuento, clave, prdescrip, prcantidad, impuesto) VALUES (1, 90202, 'P002-V', 'p1', 'Cafe ''molido''', 116, 2, '2025-03-04', '12:30:00', 0, 'p002-v', 'cafe', 2, 16)", Guid)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The LIKE prefix also removes P002-A, which the import test writes into prods.
        Db("DELETE FROM prods WHERE articulo LIKE 'P002-%'; DELETE FROM ventas WHERE venta = 90202; DELETE FROM partvta WHERE venta = 90202; DELETE FROM cfd_datos WHERE rfcAzure = 'XAXX010101002'")
    End Sub

    ' Shows the form as Main does, lets act drive it, closes each message box it raises (keeping its text), then the form.
    Private Shared Function Run(act As Action(Of Form)) As List(Of String)
        ' f is typed Object, so the script's fields and Main are reached by late binding, without
        ' a reference to its type.
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "002_part.dll")).GetType("MainClass"))
        f.GlobalFunctions = New GlobalFunctions
        f.SQLBuilder = New SQLiteBuilder
        f.ConnectionString = ConnectionString
        f.AppPath = AppPath
        Dim avisos As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread's message loop. It therefore keeps running
        ' while a modal message box blocks the code that opened it, and each tick closes every box
        ' it finds.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each m In FormasAbiertas().Where(Function(x) x.GetType.Name = "MessageBoxForm").ToList
                                       ' The box's text lives in a non-public field, so it is read
                                       ' by reflection before the box is closed.
                                       avisos.Add(CStr(m.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(m)))
                                       m.Close()
                                   Next
                               End Sub
            ' act runs inside Shown, within Main's message loop. The timer starts just before act,
            ' so any box that act's clicks open gets closed, and act can go on past it.
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 t.Start()
                                                 act(CType(s, Form))
                                                 ' Closing the form once act returns lets f.Main()
                                                 ' return.
                                                 CType(s, Form).Close()
                                             End Sub
            Try
                f.Main()
            Finally
                ' The form is disposed even when Main throws.
                CType(f, Form).Dispose()
            End Try
        End Using
        Return avisos
    End Function

    Private Shared Sub Clic(w As Form, texto As String)
        ' Buttons are found by their caption, not their name. First throws if no control carries
        ' that text.
        CType(w.Controls.Cast(Of Control).First(Function(c) c.Text = texto), Button).PerformClick()
    End Sub

    ' A log as the cloud writes it: the skus and zones tables with their schemas, zipped under a name "bitacora...".
    Private Shared Function Bitacora(nombre As String) As String
        Dim dir = Path.Combine(Path.GetTempPath, "p002"), zip = Path.Combine(dir, nombre & ".zip")
        Directory.CreateDirectory(dir)
        For Each f In Directory.GetFiles(Path.GetTempPath, "*.xml").Where(Function(x) Path.GetFileName(x).Contains("P002"))
            File.Delete(f)
        Next
        Dim skus As New DataTable("skus"), zonas As New DataTable("zonas")
        For Each c In {"sku", "descripcion", "unidad", "costoultimo", "precio1", "precio2", "precio3", "timestamp"}
            skus.Columns.Add(c)
        Next
        skus.Rows.Add("P002-A", "CAFE O'RO", "PZA", "80.5", "116", "110.5", "100", "2025-01-02T10:00:00")
        zonas.Columns.Add("zona")
        zonas.Rows.Add("NORTE")
        ' The old zip is removed before ZipManager opens the name, so each log starts without
        ' earlier entries.
        File.Delete(zip)
        Dim z = New GlobalFunctions().ZipManager(zip)
        For Each t In {skus, zonas}
            ' The {0} slot gives two files per table. For skus, "schema" gives
            ' bitacoraskusschemaP002.xml and "" gives bitacoraskusP002.xml.
            Dim n = Path.Combine(dir, "bitacora" & t.TableName & "{0}P002.xml")
            t.WriteXmlSchema(String.Format(n, "schema"))
            t.WriteXml(String.Format(n, ""))
            z.AddFile(String.Format(n, "schema"), "")
            z.AddFile(String.Format(n, ""), "")
        Next
        z.Save(zip)
        Return zip
    End Function

    <Fact>
    Public Sub Iniciar_importacion_writes_each_sku_of_the_log_into_prods()
        ' The zip's name starts with "bitacora", which the next test shows the import needs.
        Dim zip = Bitacora("bitacoraP002")
        Dim avisos = Run(Sub(w)
                             w.Controls("txtBitacora").Text = zip
                             Clic(w, "Iniciar importación")
                         End Sub)
        Assert.Equal({"Importación de bitacora terminado"}, avisos)
        Dim p = Db("SELECT descrip, unidad, linea, SSTime, costo_u, precio1, precio2, precio3, paraventa FROM prods WHERE articulo = 'P002-A'").Rows(0)
        ' linea SYS and paraventa are not in the log, so the import fills them. SSTime holds the
        ' row's timestamp as written.
        Assert.Equal({"CAFE O'RO", "PZA", "SYS", "2025-01-02T10:00:00"}, {p(0), p(1), p(2), p(3)})
        ' costo_u comes from costoultimo and precio1 to precio3 from the columns of the same name.
        ' Every value was written as text, since all skus columns are left untyped.
        Assert.Equal({80.5D, 116D, 110.5D, 100D, 1D}, {CDec(p(4)), CDec(p(5)), CDec(p(6)), CDec(p(7)), CDec(p(8))})
    End Sub

    <Fact>
    Public Sub Iniciar_importacion_without_a_file_or_with_a_zip_not_named_bitacora_imports_nothing()
        ' The content is the same as a good log and only the zip's name lacks "bitacora", so the
        ' refusal comes from the name alone.
        Dim otro = Bitacora("registroP002")
        Dim avisos = Run(Sub(w)
                             ' The first click, with the box empty, gives the first message. The
                             ' second click, with the wrongly named zip, gives the second.
                             Clic(w, "Iniciar importación")
                             w.Controls("txtBitacora").Text = otro
                             Clic(w, "Iniciar importación")
                         End Sub)
        Assert.Equal({"Debe de indicar el archivo de bitacora a Importar", "El archivo de bitacora no fue extraido correctamente"}, avisos)
        Assert.Equal(0, Db("SELECT articulo FROM prods WHERE articulo = 'P002-A'").Rows.Count)
    End Sub

    <Fact>
    Public Sub Descargar_informacion_zips_each_pending_sale_into_Bitacoras_and_marks_it()
        ' The folder's files are listed beforehand, so the new zip is the only file in the
        ' difference taken below.
        Dim antes = Directory.GetFiles(Path.Combine(AppPath, "Bitacoras"))
        Assert.Equal(AppPath & "/Bitacoras/", Abierto(Sub() Run(Sub(w) Clic(w, "Descargar información"))))
        ' statusazure "Ok." is the mark the export leaves on a sale it has written.
        Assert.Equal("Ok.", Db("SELECT statusazure FROM ventas WHERE venta = 90202").Rows(0)(0))
        ' Single throws unless exactly one new file appeared.
        Dim zip = Directory.GetFiles(Path.Combine(AppPath, "Bitacoras")).Except(antes).Single()
        Dim xml As New MemoryStream
        Using z = Ionic.Zip.ZipFile.Read(zip)
            z(Guid & ".xml").Extract(xml)
        End Using
        File.Delete(zip)
        Dim texto = Text.Encoding.UTF8.GetString(xml.ToArray)
        ' total 116.00 is importe 100 plus impuesto 16, written with two decimals. costoPromedio
        ' 50.0000 is prods.costo of P002-V with four. descripcion is the line's observ without its
        ' apostrophes.
        For Each s In {"GUID='" & Guid & "'", "venta='90202'", "total='116.00'", "usufecha='2025-03-04'", "usuhora='12:30:00'", "sku='P002-V'", "descripcion='Cafe molido'", "costoPromedio='50.0000'", "nombreImpuesto='IVA'"}
            Assert.Contains(s, texto)
        Next
    End Sub
End Class
