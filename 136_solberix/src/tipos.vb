' Writes records of the tipos table, keyed by the Tipo column, through the SQLServerTools helper
' the constructor connects. insert, update and insertOrUpdate each store their arguments in the
' properties, reset the helper, build one statement and return Exec's string. insertOrUpdate
' decides between the other two by looking Tipo up first.
Imports SQLCloudV24
Public Class tipos
    Public sql As SQLServerTools
    Public Property Descrip As String 
    Public Property Tipo As String 
    Public Property Usuario As String 
    Public Property usuFecha As Date 
    Public Property usuHora As String 

    Public Sub New(ConnectionString As String)
        sql = New SQLServerTools
        sql.SetConnection(ConnectionString)
    End Sub
    Public Function insert(Descrip As String, Tipo As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Tipo = Tipo
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora 
        sql.Reset() 
        sql.CreateInsert("tipos")
        sql.AddField("descrip", Descrip)
        sql.AddField("tipo", Tipo)
        sql.AddField("usuario", Usuario)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)
        Return sql.Exec()
    End Function
    Public Function update(Descrip As String, Tipo As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Tipo = Tipo
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora
        sql.Reset()
        ' Only rows whose Tipo equals the argument change, so Tipo itself cannot be renamed; the
        ' tipo field below just writes that same value back.
        sql.CreateUpdate("tipos", "Tipo = '" & Replace(Tipo, "'", "''") & "'")
        sql.AddField("descrip", Descrip)
        sql.AddField("tipo", Tipo)
        sql.AddField("usuario", Usuario)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)
        Return sql.Exec()
    End Function
    Public Function insertOrUpdate(Descrip As String, Tipo As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Tipo = Tipo
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora
        sql.Reset()
        ' The lookup runs on the connection string held by the helper. An empty result routes to
        ' insert, and any match routes to update.
        Dim dt As DataTable = sql.SQLTable("SELECT Tipo FROM tipos WHERE Tipo = '" & Replace(Tipo, "'", "''") & "'", sql.ConnectionString)
        If dt.Rows.Count = 0 Then
            Return insert(Descrip, Tipo, Usuario, usuFecha, usuHora)
        Else
            Return update(Descrip, Tipo, Usuario, usuFecha, usuHora)
        End If
    End Function
End Class
