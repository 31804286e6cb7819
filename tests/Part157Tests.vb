Imports System.Net

''' <summary>157_My: asks the token service named in its JSON parameters for a user's token (the service's stand-in
''' is stubs/CloudServices, /tokens).</summary>
Public Class Part157Tests
    Private Shared ReadOnly Url As String = Ajustes("SQLCloud_net_azurewebsites_cydaro_pos").Replace("pos.asmx", "tokens")

    Private Shared Function Token(password As String) As String
        Return RunScript("157_My", "{""Account"":""P157RFC"",""User"":""P157USER"",""Password"":""" & password & """,""Url"":""" & Url & """}")
    End Function

    <Fact>
    Public Sub A_known_user_gets_a_token_and_a_wrong_password_the_services_refusal()
        Using c As New WebClient
            c.UploadString(Url.Replace("tokens", "admin/users"), "{""usuario"":""P157USER"",""password"":""pw157"",""rfc"":""P157RFC""}")
        End Using
        Assert.Matches("^[0-9a-f]{32}$", Token("pw157"))
        Assert.StartsWith("Error: Usuario o contrase", Token("otra"))
    End Sub
End Class
