' Inserts or updates rows of the fabricantes table, keyed by fabricante. Each method stores its
' arguments in the public properties, builds a statement on the shared sql object and returns
' Exec's result.
Imports SQLCloudV24
Public Class fabricantes

    Public sql As New SQLServerTools
    Public Property fabricante As String
    Public Property nombre As String

    Public Sub New(ConnectionString As String)
        sql.SetConnection(ConnectionString)
    End Sub

    Public Function insert(fabricante As String, nombre As String) As String
        Me.fabricante = fabricante
        Me.nombre = nombre

        sql.Reset()
        sql.CreateInsert("fabricantes")
        sql.AddField("fabricante", fabricante)
        sql.AddField("nombre", nombre)

        Return sql.Exec()

    End Function

    Public Function update(fabricante As String, nombre As String) As String
        Me.fabricante = fabricante
        Me.nombre = nombre

        sql.Reset()
        ' Quotes in the key are doubled before it goes between single quotes in the WHERE text.
        ' Since the key is written back unchanged, nombre is the only column whose value can
        ' change.
        sql.CreateUpdate("fabricantes", "fabricante = '" & Replace(fabricante, "'", "''") & "'")
        sql.AddField("fabricante", fabricante)
        sql.AddField("nombre", nombre)

        Return sql.Exec()

    End Function

    Public Function insertOrUpdate(fabricante As String, nombre As String) As String
        Me.fabricante = fabricante
        Me.nombre = nombre

        sql.Reset()
        Dim result As DataTable = sql.SQLTable("SELECT fabricante FROM fabricantes WHERE fabricante = '" & Replace(fabricante, "'", "''") & "'", sql.ConnectionString)
        ' A match count of zero chooses insert, and any match chooses update.
        If result.Rows.Count = 0 Then
            Return insert(fabricante, nombre)
        Else
            Return update(fabricante, nombre)
        End If

    End Function

End Class
