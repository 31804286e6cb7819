' Writes rows of the ubicacion table, keyed by Ubicacion, with a description plus the user, date
' and time given by the caller. Parameters come in the order Ubicacion, UsuHora, Usuario,
' Usufecha, descrip, which differs from lineas and marcas, so callers must follow this signature.
' Each method stores its arguments in the properties, then builds on the shared sql object after
' Reset. insertOrUpdate checks the key and forwards the call.
Imports SQLCloudV24
Public Class ubicacion

    Public sql As New SQLServerTools
    Public Property Ubicacion As String
    Public Property UsuHora As String
    Public Property Usuario As String
    Public Property Usufecha As Date
    Public Property descrip As String

    Public Sub New(ConnectionString As String)
        sql.SetConnection(ConnectionString)
    End Sub

    Public Function insert(Ubicacion As String, UsuHora As String, Usuario As String, Usufecha As Date, descrip As String) As String
        Me.Ubicacion = Ubicacion
        Me.UsuHora = UsuHora
        Me.Usuario = Usuario
        Me.Usufecha = Usufecha
        Me.descrip = descrip

        sql.Reset()
        sql.CreateInsert("ubicacion")
        sql.AddField("ubicacion", Ubicacion)
        sql.AddField("usuhora", UsuHora)
        sql.AddField("usuario", Usuario)
        sql.AddField("usufecha", Usufecha)
        sql.AddField("descrip", descrip)

        Return sql.Exec()

    End Function

    Public Function update(Ubicacion As String, UsuHora As String, Usuario As String, Usufecha As Date, descrip As String) As String
        Me.Ubicacion = Ubicacion
        Me.UsuHora = UsuHora
        Me.Usuario = Usuario
        Me.Usufecha = Usufecha
        Me.descrip = descrip

        sql.Reset()
        ' The key's quotes are doubled inside the WHERE literal. ubicacion is rewritten with the
        ' same value, so only the other four columns change.
        sql.CreateUpdate("ubicacion", "Ubicacion = '" & Replace(Ubicacion, "'", "''") & "'")
        sql.AddField("ubicacion", Ubicacion)
        sql.AddField("usuhora", UsuHora)
        sql.AddField("usuario", Usuario)
        sql.AddField("usufecha", Usufecha)
        sql.AddField("descrip", descrip)

        Return sql.Exec()

    End Function

    Public Function insertOrUpdate(Ubicacion As String, UsuHora As String, Usuario As String, Usufecha As Date, descrip As String) As String
        Me.Ubicacion = Ubicacion
        Me.UsuHora = UsuHora
        Me.Usuario = Usuario
        Me.Usufecha = Usufecha
        Me.descrip = descrip

        sql.Reset()
        Dim result As DataTable = sql.SQLTable("SELECT Ubicacion FROM ubicacion WHERE Ubicacion = '" & Replace(Ubicacion, "'", "''") & "'", sql.ConnectionString)
        ' If no row has this Ubicacion, the call inserts; any existing row leads to update.
        If result.Rows.Count = 0 Then
            Return insert(Ubicacion, UsuHora, Usuario, Usufecha, descrip)
        Else
            Return update(Ubicacion, UsuHora, Usuario, Usufecha, descrip)
        End If

    End Function

End Class
