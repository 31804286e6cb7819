Imports System.Windows.Forms

''' <summary>049_part: imports price-list changes from a CSV file into listasporaplicar.</summary>
Public Class Part049Tests
    Implements IDisposable

    ''' <summary>
    ''' A fixed file name, so Dispose can remove it whether or not a test wrote it.
    ''' </summary>
    Private ReadOnly Csv As String = Path.Combine(Path.GetTempPath(), "P049.csv")
    ''' <summary>
    ''' Fifteen columns. The import test's lines follow this order, and the short-line test depends
    ''' on a line having fewer fields.
    ''' </summary>
    Private Const Encabezado As String = "sku,claveinterna,descripcion,unidad,linea,marca,precioDeVenta,PrecioEspecial,costo,impuesto,fechaAplicacion,bloqueado,zona1,zona2,zona3"

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM listasporaplicar WHERE sku LIKE 'P049%'")
        ' File.Delete does not throw when the file is absent, so the constructor can call this
        ' before any CSV exists.
        File.Delete(Csv)
    End Sub

    ' Shows the form as Main does; drive works it once it is on screen (the message box that ends an
    ' import is closed as a user would), then it is closed. Returns what the form logged.
    Private Shared Function Run(drive As Action(Of Form)) As String
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "049_part.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        Dim bitacora As String = ""
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' The form itself is excluded; the timer closes only the
                                   ' message box an import ends with, or any other window.
                                   For Each w In FormasAbiertas().Where(Function(x) x IsNot f).ToList
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 drive(CType(s, Form))
                                                 ' The log text is read before Close, since the form
                                                 ' is disposed once Main returns.
                                                 bitacora = CType(s, Form).Controls("rtbCode").Text
                                                 CType(s, Form).Close()
                                             End Sub
            f.Main()
        End Using
        CType(f, Form).Dispose()
        Return bitacora
    End Function

    Private Sub Importa(ParamArray lineas As String())
        ' The header always comes first, so the CSV lines supplied by the caller are the data
        ' rows.
        File.WriteAllLines(Csv, {Encabezado}.Concat(lineas))
        Run(Sub(w)
                w.Controls("txtFile").Text = Csv
                CType(w.Controls("btnAceptar"), Button).PerformClick()
            End Sub)
    End Sub

    Private Shared Function Importados() As String()
        ' Each row becomes fields joined by "|". Prices come back with four decimal places, as the
        ' expected strings show.
        Return Db("SELECT sku, claveinterna, descripcion, precioDeVenta, fechaAplicacion, bloqueado, zona3 FROM listasporaplicar WHERE sku LIKE 'P049%' ORDER BY sku").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) CStr(v)))).ToArray
    End Function

    <Fact>
    Public Sub Aceptar_imports_each_line_after_the_header_with_texts_in_capitals()
        ' Worked values: " x1 " becomes X1 (trimmed and upper-cased), "Coca Cola 600" becomes COCA
        ' COLA 600, 18.5 is stored as 18.5000, and zona3 20 as 20.0000.
        Importa("p049-a, x1 ,Coca Cola 600,pza,refrescos,coca,18.5,17,12.25,IVA16,20261220,N,18,19,20", "p049-b,x2,Agua 1L,pza,aguas,ciel,12,11,7,IVA16,20261221,S,12,12.5,13")
        Assert.Equal({"P049-A|X1|COCA COLA 600|18.5000|20261220|N|20.0000", "P049-B|X2|AGUA 1L|12.0000|20261221|S|13.0000"}, Importados())
    End Sub

    <Fact>
    Public Sub A_missing_file_imports_nothing_and_a_short_line_stops_the_import_there()
        Dim bitacora = Run(Sub(w)
                               ' A file that does not exist is logged in rtbCode and nothing is
                               ' imported.
                               w.Controls("txtFile").Text = Path.Combine(Path.GetTempPath(), "P049-no-existe.csv")
                               CType(w.Controls("btnAceptar"), Button).PerformClick()
                           End Sub)
        Assert.Contains("No existe el archivo indicado", bitacora)
        ' The middle line has only three fields, so the import stops there. p049-c is never
        ' imported although it is complete, while p049-a stays.
        Importa("p049-a,x1,Uno,pza,l,m,1,1,1,IVA16,20261220,N,1,1,1", "p049-b,x2,Corto", "p049-c,x3,Tres,pza,l,m,1,1,1,IVA16,20261220,N,1,1,1")
        Assert.Equal({"P049-A|X1|UNO|1.0000|20261220|N|1.0000"}, Importados())
    End Sub
End Class
