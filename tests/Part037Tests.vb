Imports System.Windows.Forms

''' <summary>037_part: shows the user the program runs as, then one message per group of that user
''' (stubs/AccountManagement answers from this machine's own accounts).</summary>
Public Class Part037Tests
    <Fact>
    Public Sub Main_shows_the_user_then_each_of_its_groups()
        ' The host finds the accounts library beside it in AppPath; this process starts elsewhere.
        Reflection.Assembly.LoadFrom(Path.Combine(AppPath, "System.DirectoryServices.AccountManagement.dll"))
        Dim mensajes As New List(Of String)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       ' Mono's message box draws its text, which it keeps in a field of its own.
                                       mensajes.Add(CStr(w.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(w)).Trim)
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            Assert.Equal("", RunScript("037_part"))
        End Using
        Assert.True(mensajes.Count >= 2)
        Assert.Equal(Environment.UserName, mensajes(0))
        Assert.All(mensajes.Skip(1), Sub(m) Assert.StartsWith(Environment.UserName & " ", m))
    End Sub
End Class
