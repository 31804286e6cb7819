' Maintains the marcas table, keyed by Marca. Each method copies its arguments into the public
' properties, resets the shared sql object, adds the columns descrip, marca, usuario, usufecha and
' usuhora, and returns Exec's string result. insertOrUpdate runs a SELECT on the key and forwards
' the call to insert or update.
Imports SQLCloudV24
Public Class marcas

    Public sql As New SQLServerTools
    Public Property Descrip As String
    Public Property Marca As String
    Public Property Usuario As String
    Public Property usuFecha As Date
    Public Property usuHora As String

    Public Sub New(ConnectionString As String)
        sql.SetConnection(ConnectionString)
    End Sub

    Public Function insert(Descrip As String, Marca As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Marca = Marca
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora

        sql.Reset()
        sql.CreateInsert("marcas")
        sql.AddField("descrip", Descrip)
        sql.AddField("marca", Marca)
        sql.AddField("usuario", Usuario)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)

        Return sql.Exec()

    End Function

    Public Function update(Descrip As String, Marca As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Marca = Marca
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora

        sql.Reset()
        ' Doubling single quotes keeps a Marca such as A'B inside its literal as 'A''B'. Because
        ' marca is also set to the key, the update never changes the row's key.
        sql.CreateUpdate("marcas", "Marca = '" & Replace(Marca, "'", "''") & "'")
        sql.AddField("descrip", Descrip)
        sql.AddField("marca", Marca)
        sql.AddField("usuario", Usuario)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)

        Return sql.Exec()

    End Function

    Public Function insertOrUpdate(Descrip As String, Marca As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Marca = Marca
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora

        sql.Reset()
        Dim result As DataTable = sql.SQLTable("SELECT Marca FROM marcas WHERE Marca = '" & Replace(Marca, "'", "''") & "'", sql.ConnectionString)
        ' Zero rows found sends the call to insert; otherwise it goes to update.
        If result.Rows.Count = 0 Then
            Return insert(Descrip, Marca, Usuario, usuFecha, usuHora)
        Else
            Return update(Descrip, Marca, Usuario, usuFecha, usuHora)
        End If

    End Function

End Class
