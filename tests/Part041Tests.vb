Imports System.Windows.Forms

''' <summary>041_part: starts the LOGIN script and hands back what it answers.</summary>
Public Class Part041Tests
    ' Runs a script as the host does; a form LOGIN shows is closed as a user would.
    Private Shared Function Run(name As String) As String
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w In FormasAbiertas().ToList
                                       w.Close()
                                   Next
                               End Sub
            t.Start()
            Return RunScript(name)
        End Using
    End Function

    <Fact>
    Public Sub Main_returns_what_the_LOGIN_script_answers()
        Assert.Equal(Run("LOGIN"), Run("041_part"))
    End Sub
End Class
