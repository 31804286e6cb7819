' Starts a SQLCloud session, stores a text value under the key "Variable1", then reads that key
' back and prints both results.
Imports System
Imports SQLCloudV24
Public Class MainClass

    Public Sub Main()

        Dim API1 As New SQLCloud

        API1.StartSQLCloud("YOUR_APP_ID", "YOUR_APP_ID")

        Console.WriteLine("-->" + API1.SetCloudSessionValue("Variable1", "Hola compañeros del curso de FenriBex POS 20"))

        Console.WriteLine(API1.GetCloudSessionValue("Variable1"))

    End Sub

End Class
