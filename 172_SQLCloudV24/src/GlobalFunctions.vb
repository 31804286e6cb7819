Imports System.Globalization
Imports Microsoft.Win32

''' <summary>General helpers that the engine hands every script as gf and GlobalFunctions.</summary>
Public Class GlobalFunctions
    Public Enum BrowserEmulationVersion
        Version10 = 10000
    End Enum

    Private Const BrowserEmulationKey As String = "Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION"

    Public Function SQLTable(SQL As String, ConnectionString As String) As DataTable
        Return New SQLServerTools().SQLTable(SQL, ConnectionString)
    End Function

    Public Function ExecSQL(SQL As String, ConnectionString As String) As String
        Dim s As New SQLServerTools
        s.SetConnection(ConnectionString)
        Return s.SQLExec(SQL)
    End Function

    ''' <summary>The number in a value, 0 where it holds none.</summary>
    Public Function Val2(s As Object) As Decimal
        Try
            Return Decimal.Parse(s)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>A number written with a period as decimal separator, whatever the culture.</summary>
    Public Function FormatoDecimal(s As Decimal) As String
        Return String.Format(CultureInfo.InvariantCulture, "{0}", s)
    End Function

    Public Sub sendMessage(t As RichTextBox, user As String, message As String, Path As String, Color As Color)
        SolbeRix.GuiFunctions.sendMessage(t, user, message, Path, Color)
    End Sub

    ''' <summary>A zip file: the one at the path where it exists, else a new one to be saved there.</summary>
    Public Function ZipManager(zipPath As String) As Ionic.Zip.ZipFile
        Return New Ionic.Zip.ZipFile(zipPath)
    End Function

    ''' <summary>The connection string of the Azure storage account that holds an account's data.</summary>
    Public Function keyString(account As String, key As String, storageName As String) As String
        Return My.Settings.AzureStorageConnectionString
    End Function

    Public Function IsBrowserEmulationSet() As Boolean
        Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(BrowserEmulationKey)
            Return k IsNot Nothing AndAlso k.GetValue(Process.GetCurrentProcess.ProcessName & ".exe") IsNot Nothing
        End Using
    End Function

    Public Function SetBrowserEmulationVersion(version As BrowserEmulationVersion) As Boolean
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(BrowserEmulationKey)
            k.SetValue(Process.GetCurrentProcess.ProcessName & ".exe", CInt(version), RegistryValueKind.DWord)
        End Using
        Return True
    End Function
End Class
