' Holds one named connection: its data and scripts connection strings, a STATUS_ROW value stored
' as an Integer, and the grid row index returned when its row was added.
Imports SQLCloudV24.GlobalFunctions
Imports SQLCloudV24.SQLServerTools
Imports SolbeRix

Public Class connectionData
    Public Property name As String = ""
    Public Property dataConnection As String = ""
    Public Property scriptConnection As String = ""
    Public Property status As Integer
    Public Property Id As Integer
End Class
