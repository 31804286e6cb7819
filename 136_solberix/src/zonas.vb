' Writes records of the zonas table, keyed by the Zona column, through the SQLServerTools helper
' the constructor connects. The three methods share one pattern: copy the arguments into the
' properties, reset the helper, build one statement and return Exec's string. insertOrUpdate
' chooses between insert and update by first querying for the key.
Imports SQLCloudV24
Public Class zonas
    Public sql As SQLServerTools
    Public Property Descrip As String 
    Public Property Usuario As String 
    Public Property Zona As String 
    Public Property usuFecha As Date 
    Public Property usuHora As String 

    Public Sub New(ConnectionString As String)
        sql = New SQLServerTools
        sql.SetConnection(ConnectionString)
    End Sub
    Public Function insert(Descrip As String, Usuario As String, Zona As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Usuario = Usuario
        Me.Zona = Zona
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora 
        sql.Reset() 
        sql.CreateInsert("zonas")
        sql.AddField("descrip", Descrip)
        sql.AddField("usuario", Usuario)
        sql.AddField("zona", Zona)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)
        Return sql.Exec()
    End Function
    Public Function update(Descrip As String, Usuario As String, Zona As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Usuario = Usuario
        Me.Zona = Zona
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora
        sql.Reset()
        ' The WHERE takes the same Zona the caller passes, so update can change a row's other
        ' columns but never its zone code.
        sql.CreateUpdate("zonas", "Zona = '" & Replace(Zona, "'", "''") & "'")
        sql.AddField("descrip", Descrip)
        sql.AddField("usuario", Usuario)
        sql.AddField("zona", Zona)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)
        Return sql.Exec()
    End Function
    Public Function insertOrUpdate(Descrip As String, Usuario As String, Zona As String, usuFecha As Date, usuHora As String) As String
        Me.Descrip = Descrip
        Me.Usuario = Usuario
        Me.Zona = Zona
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora
        sql.Reset()
        ' Quotes in Zona are doubled here as in update, so the lookup and the update match the
        ' same rows. No rows leads to insert.
        Dim dt As DataTable = sql.SQLTable("SELECT Zona FROM zonas WHERE Zona = '" & Replace(Zona, "'", "''") & "'", sql.ConnectionString)
        If dt.Rows.Count = 0 Then
            Return insert(Descrip, Usuario, Zona, usuFecha, usuHora)
        Else
            Return update(Descrip, Usuario, Zona, usuFecha, usuHora)
        End If
    End Function
End Class
