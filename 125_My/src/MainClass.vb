''' <summary>
''' Callers set ConnectionString, call Main, then read the usuariologin login result from
''' ReturnValue.
''' </summary>
Public Class MainClass

    Public ConnectionString As String = ""
    Public ReturnValue As String = ""

    Sub New()


    End Sub


    Public Sub Main()

        Dim userLogin As New FenriBexLogin.usuariologin


        ReturnValue = userLogin.login(ConnectionString)

    End Sub


End Class
