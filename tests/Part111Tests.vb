''' <summary>111_part: moves the scripts' reference to the earlier engine library from {app}\sqlcloud\ to {app}\sqlcloudv20\.</summary>
Public Class Part111Tests
    Implements IDisposable

    Public Sub New()
        Dispose()
        Db("INSERT INTO formatosdelta (formato, codigo, referencias) VALUES ('P111A', '', '{app}\sqlcloud\sqlcloudv20.dll;{app}\otra.dll');
            INSERT INTO formatosdelta (formato, codigo, referencias) VALUES ('P111B', '', '{app}\SQLCloud\SQLCloudV20.dll')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db("DELETE FROM formatosdelta WHERE formato LIKE 'P111%'")
    End Sub

    <Fact>
    Public Sub Main_moves_the_old_library_path_and_leaves_other_spellings_and_references()
        RunScript("111_part")
        ' The match is case-sensitive: the second row keeps its spelling.
        Assert.Equal({"{app}\sqlcloudv20\sqlcloudv20.dll;{app}\otra.dll", "{app}\SQLCloud\SQLCloudV20.dll"},
                     Db("SELECT referencias FROM formatosdelta WHERE formato LIKE 'P111%' ORDER BY formato").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
    End Sub
End Class
