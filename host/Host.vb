Imports System.Configuration

''' <summary>
''' The host's part, in its shortest form: the point-of-sale program creates the script engine and
''' runs a script from the database. Usage: host SCRIPT ["?Name=Value?Name2=Value2"]
''' </summary>
Module Host
    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("Uso: host SCRIPT [""?Nombre=Valor?Nombre2=Valor2""]")
            Return 2
        End If
        Dim s = ConfigurationManager.AppSettings
        Dim appPath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
        Dim tools As New SQLCloudV24.SQLCloudTools
        Dim result As String = tools.RunFromDatabase(args(0), s("ConnectionString"), If(args.Length > 1, args(1), ""), s("Uid"), s("Estacion"), appPath, Nothing, s("scriptsConnectionString"))
        Console.WriteLine(result)
        Return If(result.ToLower.Contains("error"), 1, 0)
    End Function
End Module
