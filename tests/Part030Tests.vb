''' <summary>030_part: sends the pending stock movements (kardex) and the stock to the cloud. Run from the start
''' it stops at the cloud sign-in, which holds the whole upload: the movements stay pending.</summary>
Public Class Part030Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        Db("INSERT INTO movsinv (consec, guid, articulo, cantidad, f_movim, tipo_movim) VALUES (93001, 'P030-M1', 'P030A', 2, '2026-12-15', 'TK')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM movsinv WHERE guid LIKE 'P030%'; DELETE FROM cfd_datos WHERE usuarioAzure = 'P030USER'")
    End Sub

    Private Shared Function Log() As String
        Dim f = Path.Combine(AppPath, "Temp", "LogMovsinv" & Now.ToString("yyyyMMdd") & ".txt")
        Return If(File.Exists(f), File.ReadAllText(f), "")
    End Function

    <Fact>
    Public Sub Main_stops_at_the_cloud_sign_in_and_leaves_the_movements_pending()
        Db("INSERT INTO cfd_datos (usuarioAzure, passwordazure, iddispositivo, rfcAzure) VALUES ('P030USER', 'pw', 'dev30', 'P030')")
        Dim antes = Log().Length
        Assert.Equal("", RunScript("030_part"))
        Assert.Contains("Error en servicio: ", Log().Substring(antes))
        Assert.True(IsDBNull(Db("SELECT statusazure2 FROM movsinv WHERE guid = 'P030-M1'").Rows(0)(0)))
    End Sub
End Class
