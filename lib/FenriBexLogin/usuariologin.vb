Imports SQLCloudV24

''' <summary>
''' The program's user login. It runs the login script LOGIN by name, from the database it is handed
''' and the program's folder, and answers what LOGIN answers: "Ok.>>USER>>AREA>>STATION" for a user
''' who signed in, "ABORTAR" or "" otherwise.
''' </summary>
Public Class usuariologin
    Public Function login(ConnectionString As String) As String
        Return New SQLCloudTools().RunFromDatabase("LOGIN", ConnectionString, "", "", "", IO.Path.GetDirectoryName(GetType(usuariologin).Assembly.Location), Nothing, ConnectionString)
    End Function
End Class
