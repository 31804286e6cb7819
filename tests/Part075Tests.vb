Imports System.Windows.Forms

''' <summary>075_My: the set-up of the online-shop sync's intervals (FreeCommerce.Operacion.ConfigTiempo, 160's library),
''' saved in fc_Tiempos with Actualizacion = 0 for the sync service (017) to apply.</summary>
Public Class Part075Tests
    Implements IDisposable

    Public Sub New()
        ' The host finds FreeCommerce.dll beside it in AppPath; this process starts elsewhere.
        Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "FreeCommerce.dll"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The tests own every row of fc_Tiempos, so the whole table is cleared.
        Db("DELETE FROM fc_Tiempos")
    End Sub

    Private Shared Function Tiempos() As String()
        ' The columns come in a fixed order joined with |, so 0|5 M|2 H|No|1 D reads as
        ' Actualizacion, prods, existencias, notas, ventas.
        Return Db("SELECT Actualizacion, prods, existencias, notas, ventas FROM fc_Tiempos").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub Main_shows_the_intervals_saved_and_saves_the_ones_chosen_as_not_yet_read()
        ' Actualizacion starts at 1, so the 0 expected below shows the save reset it for the sync
        ' service.
        Db("DELETE FROM fc_Tiempos; INSERT INTO fc_Tiempos (Actualizacion, prods, existencias, notas, ventas) VALUES (1, '5 M', 'No', 'No', '1 D')")
        Dim mostrado As String = ""
        Assert.Equal("", RunDriving("075_My", "", "frmTiempos", Sub(w)
                                                                   mostrado = w.Controls("cmbprods").Text
                                                                   w.Controls("cmbexistencias").Text = "2 H"
                                                                   CType(w.Controls("btnAceptar"), Button).PerformClick()
                                                               End Sub))
        Assert.Equal("5 M", mostrado)
        ' Only existencias changed, from No to 2 H; the other intervals kept what was shown, and
        ' Actualizacion went from 1 to 0.
        Assert.Equal({"0|5 M|2 H|No|1 D"}, Tiempos())
    End Sub

    <Fact>
    Public Sub With_no_intervals_yet_Aceptar_adds_the_row_and_Cancelar_saves_nothing()
        Db("DELETE FROM fc_Tiempos")
        ' Cancelar on an empty table must leave it empty.
        RunDriving("075_My", "", "frmTiempos", Sub(w) CType(w.Controls("btnCancelar"), Button).PerformClick())
        Assert.Empty(Tiempos())
        RunDriving("075_My", "", "frmTiempos", Sub(w)
                                                  w.Controls("cmbventas").Text = "30 M"
                                                  CType(w.Controls("btnAceptar"), Button).PerformClick()
                                              End Sub)
        ' The intervals that were not chosen are saved as No.
        Assert.Equal({"0|No|No|No|30 M"}, Tiempos())
    End Sub
End Class
