' Keeps the lineas table, keyed by Linea, with a description and the user, date and time values
' passed by the caller. insert and update each copy their arguments into the properties, reset the
' shared sql object and add all five columns before Exec. insertOrUpdate queries for the key first
' and picks between them.
Imports SQLCloudV24
Public Class lineas

    Public sql As New SQLServerTools
    Public Property Descrip As String
    Public Property Linea As String
    Public Property Usuario As String
    Public Property usuFecha As Date
    Public Property usuHora As String

    Public Sub New(ConnectionString As String)
        sql.SetConnection(ConnectionString)
    End Sub

    Public Function insert(Descrip As String, Linea As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Linea = Linea
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora

        sql.Reset()
        sql.CreateInsert("lineas")
        sql.AddField("descrip", Descrip)
        sql.AddField("linea", Linea)
        sql.AddField("usuario", Usuario)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)

        Return sql.Exec()

    End Function

    Public Function update(Descrip As String, Linea As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Linea = Linea
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora

        sql.Reset()
        ' The match is on Linea with its quotes doubled, so L'1 becomes 'L''1'. linea is written
        ' back unchanged, so only descrip and the user fields move.
        sql.CreateUpdate("lineas", "Linea = '" & Replace(Linea, "'", "''") & "'")
        sql.AddField("descrip", Descrip)
        sql.AddField("linea", Linea)
        sql.AddField("usuario", Usuario)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)

        Return sql.Exec()

    End Function

    Public Function insertOrUpdate(Descrip As String, Linea As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Linea = Linea
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora

        sql.Reset()
        ' The query uses the same connection string that the constructor set. Only the row count
        ' matters: zero leads to insert and anything else to update.
        Dim result As DataTable = sql.SQLTable("SELECT Linea FROM lineas WHERE Linea = '" & Replace(Linea, "'", "''") & "'", sql.ConnectionString)
        If result.Rows.Count = 0 Then
            Return insert(Descrip, Linea, Usuario, usuFecha, usuHora)
        Else
            Return update(Descrip, Linea, Usuario, usuFecha, usuHora)
        End If

    End Function

End Class
