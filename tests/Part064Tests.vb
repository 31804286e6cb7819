Imports System.Windows.Forms

''' <summary>064_My: imports customers from a CSV file (clients, their type in tipos) and queues each for the cloud.</summary>
Public Class Part064Tests
    Implements IDisposable

    ''' <summary>
    ''' The CSV is written to the temp folder for each test and deleted by Dispose.
    ''' </summary>
    Private ReadOnly csv As String = Path.Combine(Path.GetTempPath(), "p064clientes.csv")
    ''' <summary>
    ''' The header names the 13 fields that each data line must supply.
    ''' </summary>
    Private Const Encabezado As String = "TiendaAsignada,Folio,Nombre,Genero,VigenciaInicial,FechaVencimiento,LimiteDia,LimiteMensual,Horario,DiasServicio,Estatus,Precio,Tipo"

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The queued cloud messages are deleted first, because they are found through the guid of
        ' the clients rows deleted right after.
        Db("DELETE FROM mensajesparalanube WHERE guid IN (SELECT guid FROM clients WHERE cliente LIKE 'P064%'); DELETE FROM clients WHERE cliente LIKE 'P064%'; DELETE FROM tipos WHERE tipo = 'P064TIPO'")
        File.Delete(csv)
    End Sub

    ' Shows the form as Main does, names the file and presses Aceptar as a user would; the message
    ' of the end is closed. Returns what the form logged and whether Aceptar is enabled again.
    Private Shared Function Importa(archivo As String) As (Log As String, Aceptar As Boolean)
        Dim f As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(Path.Combine(AppPath, "SourceScript", "064_My.dll")).GetType("MainClass"))
        f.ConnectionString = ConnectionString
        ' The result is filled inside the Shown handler and is only meaningful once Main has
        ' returned.
        Dim r As (Log As String, Aceptar As Boolean)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' Every form except the import form is closed, including the
                                   ' message shown at the end of an import.
                                   For Each w In FormasAbiertas().Where(Function(x) x.Name <> "Form1").ToList
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            AddHandler CType(f, Form).Shown, Sub(s, e)
                                                 Dim w = CType(s, Form)
                                                 w.Controls("txtFile").Text = archivo
                                                 CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                 ' The log and Aceptar's state are read right after
                                                 ' the click, so the test expects the import to be
                                                 ' finished within it.
                                                 r = (w.Controls("rtbCode").Text, w.Controls("btnAceptar").Enabled)
                                                 ' Cancelar closes the form, which lets Main return.
                                                 CType(w.Controls("btnCancelar"), Button).PerformClick()
                                             End Sub
            f.Main()
        End Using
        Return r
    End Function

    Private Shared Function Clientes() As String()
        ' Only customers that got a guid are listed, each with its count of queued 'cliente'
        ' messages. The float cast and InvariantCulture make a limit print as 150 or 200.5
        ' whatever the column scale or machine culture.
        Return Db("SELECT c.cliente, c.nombre, c.tipo, CAST(c.limitedia AS float), c.tiendaAsignada, (SELECT COUNT(*) FROM mensajesparalanube m WHERE m.guid = c.guid AND m.mensaje = 'cliente') AS msgs FROM clients c WHERE c.cliente LIKE 'P064%' AND c.guid IS NOT NULL ORDER BY c.cliente").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))).ToArray
    End Function

    <Fact>
    Public Sub Aceptar_imports_each_line_after_the_header_and_queues_the_customer_for_the_cloud()
        ' Each data line has all 13 fields; both use the same type p064tipo.
        File.WriteAllLines(csv, {Encabezado, "T01,p064a,Ana Lopez,F,2026-01-01,2026-12-31,150,3000,08-18,L-V,ACTIVO,2,p064tipo", "T02,p064b,Luis Perez,M,2026-02-01,2026-11-30,200.5,4000,09-17,L-S,ACTIVO,1,p064tipo"})
        Dim r = Importa(csv)
        Assert.True(r.Aceptar)
        ' The folio becomes the upper-cased customer key and the name is upper-cased too. Each
        ' customer has exactly one queued cloud message.
        Assert.Equal({"P064A|ANA LOPEZ|p064tipo|150|T01|1", "P064B|LUIS PEREZ|p064tipo|200.5|T02|1"}, Clientes())
        ' The folio column keeps the text exactly as it was in the file, lower case included.
        Assert.Equal("p064a", Db("SELECT * FROM clients WHERE cliente = 'P064A'").Rows(0)("folio"))
        ' A single tipos row exists for the type the two customers share.
        Assert.Equal(1, Db("SELECT * FROM tipos WHERE tipo = 'P064TIPO'").Rows.Count)
    End Sub

    <Fact>
    Public Sub A_quoted_name_with_a_comma_keeps_the_columns_in_place()
        ' The quoted name holds a comma, so the line has 13 commas but only 13 fields.
        File.WriteAllLines(csv, {Encabezado, "T01,p064a,""Lopez, Ana"",F,2026-01-01,2026-12-31,150,3000,08-18,L-V,ACTIVO,2,p064tipo"})
        Importa(csv)
        Assert.Equal({"P064A|LOPEZ, ANA|p064tipo|150|T01|1"}, Clientes())
    End Sub

    <Fact>
    Public Sub A_second_import_updates_the_customer_in_place_and_queues_it_again()
        File.WriteAllLines(csv, {Encabezado, "T01,p064a,Ana Lopez,F,2026-01-01,2026-12-31,150,3000,08-18,L-V,ACTIVO,2,p064tipo"})
        Importa(csv)
        File.WriteAllLines(csv, {Encabezado, "T09,p064a,Ana Lopez Diaz,F,2026-01-01,2026-12-31,175,3000,08-18,L-V,ACTIVO,2,p064tipo"})
        Importa(csv)
        ' The second import overwrites the store, name and limit of the same row. It adds a second
        ' queued message, so the count goes from 1 to 2.
        Assert.Equal({"P064A|ANA LOPEZ DIAZ|p064tipo|175|T09|2"}, Clientes())
        Assert.Equal(1, Db("SELECT * FROM tipos WHERE tipo = 'P064TIPO'").Rows.Count)
    End Sub

    <Fact>
    Public Sub A_missing_file_is_refused_and_a_short_line_stops_the_import_with_Aceptar_disabled()
        ' No file exists yet, because Dispose deleted it.
        Dim r = Importa(csv)
        Assert.Contains("No existe el archivo indicado", r.Log)
        ' The second line has only 3 fields. The third line is complete but comes after it.
        File.WriteAllLines(csv, {Encabezado, "T01,p064a,Ana Lopez,F,2026-01-01,2026-12-31,150,3000,08-18,L-V,ACTIVO,2,p064tipo", "T02,p064b,Luis Perez", "T03,p064c,Eva Ruiz,F,2026-01-01,2026-12-31,1,1,x,x,ACTIVO,1,p064tipo"})
        r = Importa(csv)
        Assert.False(r.Aceptar)
        ' Only the line before the short one is saved; P064C is never imported.
        Assert.Equal({"P064A|ANA LOPEZ|p064tipo|150|T01|1"}, Clientes())
    End Sub
End Class
