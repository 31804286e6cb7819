Imports System.Configuration

''' <summary>What the tests share: the program's folder (AppPath), its database and a way to reach it.</summary>
Public Module Common
    Public ReadOnly AppPath As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "out"))
    Public ReadOnly ConnectionString As String = ConfigurationManager.AppSettings("ConnectionString")

    ''' <summary>The program's settings (SQLCloudV24.My.MySettings) as the tests' .config gives them. Inside xunit's
    ''' AppDomain Mono's settings provider does not read that file, so they are handed on to My.Settings too.</summary>
    Public ReadOnly Ajustes As Dictionary(Of String, String) = LeeAjustes()

    Private Function LeeAjustes() As Dictionary(Of String, String)
        Dim d = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile).Descendants("SQLCloudV24.My.MySettings").Elements("setting").ToDictionary(Function(e) e.@name, Function(e) e.<value>.Value)
        Dim s = CType(GetType(SQLCloud).Assembly.GetType("SQLCloudV24.My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        For Each a In d
            s(a.Key) = a.Value
        Next
        Return d
    End Function


    ''' <summary>Runs SQL with its values as parameters (@p0, @p1, ...) and returns what it reads.</summary>
    Public Function Db(sql As String, ParamArray values As Object()) As DataTable
        Dim t As New DataTable
        Using cn As New SqlConnection(ConnectionString), da As New SqlDataAdapter(sql, cn)
            For i = 0 To values.Length - 1
                da.SelectCommand.Parameters.AddWithValue("@p" & i, values(i))
            Next
            da.Fill(t)
        End Using
        Return t
    End Function

    ''' <summary>Runs a script by name as the host does.</summary>
    Public Function RunScript(name As String, Optional parameters As String = "") As String
        Return New SQLCloudTools().RunFromDatabase(name, ConnectionString, parameters, "SUP", "CAJA1", AppPath, Nothing, ConnectionString)
    End Function
End Module
