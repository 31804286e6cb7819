''' <summary>"Salidas NTS": the printed stock issue of a transfer (layout Salidas.mrt), run by name as 147 runs it
''' behind its licence check.</summary>
Public Class SalidasNTSTests
    Implements IDisposable

    ''' <summary>
    ''' The test reads the printed text back from this file, which is named after the Impresora
    ''' argument passed to the script; Dispose deletes it, so a file left by an earlier run cannot
    ''' satisfy the asserts.
    ''' </summary>
    Private ReadOnly Impreso As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print", "PSNPRN.txt")

    Public Sub New()
        ' Dispose runs first to clear rows left by an interrupted earlier run, so the inserts
        ' below do not collide with keys already present.
        Dispose()
        Db("INSERT INTO salidas (salida, tipo_doc, estado, sucursal, esparasucursal, almacen) VALUES (93147, 'TRA', 'CO', 'PSNDEST', 1, 1);
            INSERT INTO salpart (salida, partida, articulo, cantidad, precio, prDescrip) VALUES (93147, 1, 'PSNA', 2, 116, 'PZA');
            INSERT INTO prods (articulo, descrip) VALUES ('PSNA', 'PSN Agua'); INSERT INTO sucursal (sucursal, descrip) VALUES ('PSNDEST', 'Sucursal destino')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM salidas WHERE salida = 93147; DELETE FROM salpart WHERE salida = 93147; DELETE FROM prods WHERE articulo = 'PSNA'; DELETE FROM sucursal WHERE sucursal = 'PSNDEST'")
        File.Delete(Impreso)
    End Sub

    <Fact>
    Public Sub The_transfer_is_printed_with_its_lines_and_destination_on_the_stations_printer()
        ' PorPantalla=0 sends the report to the printer named by Impresora instead of the screen,
        ' and IdDocumento picks the transfer 93147 inserted by the constructor.
        RunScript("Salidas NTS", "?Empresa=Mi Empresa?Usuario=SUP?Nombre=Traspasos ?Estacion=CAJA1?PorPantalla=0?Impresora=PSNPRN?IdDocumento=93147")
        Dim texto = File.ReadAllText(Impreso)
        Assert.StartsWith("Salidas", texto)
        Assert.Contains("Nombre: Traspasos", texto)
        ' Partida, item, the description joined from prods, and quantity 2, separated by " | ";
        ' the destination on the next line is joined from sucursal.
        Assert.Contains("1 | PSNA | PSN Agua | 2", texto)
        Assert.Contains("PSNDEST | Sucursal destino", texto)
    End Sub
End Class
