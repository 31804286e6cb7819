Imports System.Windows.Forms

''' <summary>038_part: re-prints the tickets of each day of a range as PDF files, under
''' C:/Tickets/&lt;day&gt;/&lt;branch&gt;/ (a folder "C:" of the working directory here), with the ticket layout
''' mrt/Ticket2.mrt. It runs as the host does, from out/, where the outside program C:\AngelSQLNet\AngelSQL\DB.exe
''' (stubs/DB) notes what it is asked in C:/AngelSQLNet/AngelSQL/DB.log.</summary>
Public Class Part038Tests
    Implements IDisposable

    Private ReadOnly hoy As String = Today.ToString("yyyyMMdd")
    ''' <summary>
    ''' On this platform C: is an ordinary folder name, so the script's C:/Tickets lands under
    ''' AppPath once Run makes that the working directory.
    ''' </summary>
    Private ReadOnly carpeta As String = Path.Combine(AppPath, "C:", "Tickets", hoy)
    ''' <summary>
    ''' The outside program appends one line here for each request it gets, which the single-branch
    ''' test counts.
    ''' </summary>
    Private ReadOnly pedidos As String = Path.Combine(AppPath, "C:", "AngelSQLNet", "AngelSQL", "DB.log")

    Public Sub New()
        ' Leftover rows, PDFs or a request log from an interrupted run are cleared first; the
        ' sales then cover branch S38 itself, old code 338 that ClaveSucursales maps to S38, and
        ' code 399, which is neither a branch nor mapped.
        Dispose()
        ' The sale's day is written as the script compares it, yyyyMMdd.
        Db("INSERT INTO sucursal (sucursal, descrip, direccion) VALUES ('S38', 'Centro 38', 'Calle 38');
            INSERT INTO ClaveSucursales (sucursal, SucursalNueva) VALUES ('338', 'S38');
            SET IDENTITY_INSERT ventas ON; INSERT INTO ventas (venta, f_emision, sucursal, estacion, no_referen, cliente, estado) VALUES (93801, @p0, 'S38', 'CAJA1', '5', 'SYS', 'CO');
            SET IDENTITY_INSERT ventas ON; INSERT INTO ventas (venta, f_emision, sucursal, estacion, no_referen, cliente, estado) VALUES (93802, @p0, '338', 'CAJA2', '6', 'SYS', 'CO');
            SET IDENTITY_INSERT ventas ON; INSERT INTO ventas (venta, f_emision, sucursal, estacion, no_referen, cliente, estado) VALUES (93803, @p0, '399', 'CAJA3', '7', 'SYS', 'CO');
            INSERT INTO partvta (venta, articulo, cantidad, precio, preciobase, descuento, impuesto, costo, partida, almacen, lista, prcantidad, devolucion, devconf, id_entrada, invent, costo_u, donativo, estado) VALUES (93801, 'P038A', 2, 50, 60, 0, 16, 10, 1, 1, 1, 1, 0, 0, 0, 1, 10, 0, 'CO')", hoy)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM sucursal WHERE sucursal = 'S38'; DELETE FROM ClaveSucursales WHERE SucursalNueva = 'S38'; DELETE FROM ventas WHERE venta BETWEEN 93801 AND 93803; DELETE FROM partvta WHERE venta = 93801")
        If Directory.Exists(Path.Combine(carpeta, "S38")) Then Directory.Delete(Path.Combine(carpeta, "S38"), True)
        File.Delete(pedidos)
    End Sub

    ' Shows the form as Main does; drive works it, then it is closed. Gives the form's progress text.
    Private Shared Function Run(drive As Action(Of Form)) As String
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "038_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        ' The scripts connection points at the same database as the data.
        f.scriptsConnectionString = ConnectionString
        f.AppPath = AppPath
        Dim texto As String = ""
        ' The progress text is read before the form closes, and it is the value Run returns.
        AddHandler CType(f, Form).Shown, Sub(s, e)
                                             drive(CType(s, Form))
                                             texto = CType(s, Form).Controls("TextBox1").Text
                                             CType(s, Form).Close()
                                         End Sub
        Dim antes = Environment.CurrentDirectory
        ' The script writes to relative paths, so the working directory is AppPath during Main and
        ' is restored in the Finally even if Main throws.
        Environment.CurrentDirectory = AppPath
        Try
            f.Main()
        Finally
            Environment.CurrentDirectory = antes
        End Try
        Return texto
    End Function

    Private Shared Sub Inicia(w As Form, sucursal As String)
        ' The combo text is set to an item exactly as listed, either code,name or (Todas las
        ' sucursales).
        w.Controls("ComboBox1").Text = sucursal
        CType(w.Controls("buttonIniciar"), Button).PerformClick()
    End Sub

    Private Function Pdf(sucursal As String, nombre As String) As String
        Return Path.Combine(carpeta, sucursal, nombre)
    End Function

    <Fact>
    Public Sub Main_offers_each_branch_as_code_and_name()
        Dim opciones As String() = Nothing
        ' Each item is read as a string; Cast fails if the combo holds items of another type.
        Run(Sub(w) opciones = CType(w.Controls("ComboBox1"), ComboBox).Items.Cast(Of String).ToArray)
        Assert.Contains("S38,Centro 38", opciones)
    End Sub

    <Fact>
    Public Sub All_branches_prints_each_sale_of_the_day_under_its_branch_old_codes_under_the_new_one()
        Dim texto = Run(Sub(w) Inicia(w, "(Todas las sucursales)"))
        Assert.Contains("Proceso terminado", texto)
        Dim ticket = File.ReadAllText(Pdf("S38", "S38-CAJA1-5.pdf"))
        Assert.StartsWith("%PDF", ticket)
        Assert.Contains("S38 Centro 38", ticket)
        ' The only line of sale 93801 is 2 units at price 50, which gives the 100.00 shown.
        Assert.Contains("nImporteOrigen: $ 100.00", ticket)
        ' Sale 93802, under old code 338, is filed under S38, its new code.
        Assert.True(File.Exists(Pdf("S38", "S38-CAJA2-6.pdf")))
        ' Code 399 has no branch row and no mapping, so no folder is made for it.
        Assert.False(Directory.Exists(Path.Combine(carpeta, "399")))
    End Sub

    <Fact>
    Public Sub One_branch_is_refreshed_by_the_outside_program_under_each_code_then_printed()
        Dim texto = Run(Sub(w) Inicia(w, "S38,Centro 38"))
        Assert.Contains("Proceso terminado", texto)
        Dim pedido = File.ReadAllLines(pedidos)
        Assert.Equal(2, pedido.Length)
        Assert.StartsWith("SCRIPT FILE ", pedido(0))
        ' The outside program gets the day as yyyy-MM-dd, while the sales rows hold it as
        ' yyyyMMdd.
        Assert.Contains("""fechaInicial"":""" & Today.ToString("yyyy-MM-dd") & """", pedido(0))
        Assert.Contains("areadenegocio = S38", pedido(0))
        ' A second request follows for old code 338, which maps to S38, giving the two lines
        ' checked above.
        Assert.Contains("areadenegocio = 338", pedido(1))
        Assert.True(File.Exists(Pdf("S38", "S38-CAJA1-5.pdf")))
        Assert.True(File.Exists(Pdf("S38", "S38-CAJA2-6.pdf")))
    End Sub

    <Fact>
    Public Sub A_single_day_is_printed_when_the_start_picker_holds_a_later_hour()
        Run(Sub(w)
                ' The start is 23:00 and the end 01:00 of the same day; the test expects that
                ' day's tickets anyway, so the hours must not empty the range.
                CType(w.Controls("dtpFechaInicial"), DateTimePicker).Value = Today.AddHours(23)
                CType(w.Controls("dtpFechaFinal"), DateTimePicker).Value = Today.AddHours(1)
                Inicia(w, "(Todas las sucursales)")
            End Sub)
        Assert.True(File.Exists(Pdf("S38", "S38-CAJA1-5.pdf")))
    End Sub

    <Fact>
    Public Sub A_ticket_already_printed_is_left_as_it_is()
        Directory.CreateDirectory(Path.GetDirectoryName(Pdf("S38", "S38-CAJA1-5.pdf")))
        ' A file that is not a PDF stands at the ticket's path; the run must leave it as it is.
        File.WriteAllText(Pdf("S38", "S38-CAJA1-5.pdf"), "ya impreso")
        Run(Sub(w) Inicia(w, "(Todas las sucursales)"))
        Assert.Equal("ya impreso", File.ReadAllText(Pdf("S38", "S38-CAJA1-5.pdf")))
    End Sub
End Class
