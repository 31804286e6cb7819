' Writes records of the cobrad table, keyed by the Cobrador column, through the SQLServerTools
' helper the constructor creates and connects. Each of insert, update and insertOrUpdate copies
' its arguments into the matching properties, so the object holds the last values sent. Each then
' resets the helper, builds one statement and returns the string from Exec. insertOrUpdate looks
' the key up first and hands the same arguments to insert or update.
Imports SQLCloudV24
Public Class cobrad
    Public sql As SQLServerTools
    Public Property Cobrador As String 
    Public Property Comision As Decimal 
    Public Property Nombre As String 
    Public Property Usuario As String 
    Public Property usuFecha As Date 
    Public Property usuHora As String 

    Public Sub New(ConnectionString As String)
        sql = New SQLServerTools
        sql.SetConnection(ConnectionString)
    End Sub
    Public Function insert(Cobrador As String, Comision As Decimal, Nombre As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Cobrador = Cobrador
        Me.Comision = Comision
        Me.Nombre = Nombre
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora 
        sql.Reset() 
        sql.CreateInsert("cobrad")
        sql.AddField("cobrador", Cobrador)
        ' Comision is sent as a Double, converted from the Decimal argument with CDbl.
        sql.AddField("comision", CDbl(Comision))
        sql.AddField("nombre", Nombre)
        sql.AddField("usuario", Usuario)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)
        Return sql.Exec()
    End Function
    Public Function update(Cobrador As String, Comision As Decimal, Nombre As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Cobrador = Cobrador
        Me.Comision = Comision
        Me.Nombre = Nombre
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora
        sql.Reset()
        ' The filter uses the passed Cobrador, so update only touches a row whose key already
        ' equals it and a key cannot be renamed here. Doubling quotes keeps the value one string
        ' literal, e.g. O'Brien becomes 'O''Brien'.
        sql.CreateUpdate("cobrad", "Cobrador = '" & Replace(Cobrador, "'", "''") & "'")
        sql.AddField("cobrador", Cobrador)
        sql.AddField("comision", CDbl(Comision))
        sql.AddField("nombre", Nombre)
        sql.AddField("usuario", Usuario)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)
        Return sql.Exec()
    End Function
    Public Function insertOrUpdate(Cobrador As String, Comision As Decimal, Nombre As String, Usuario As String, usuFecha As Date, usuHora As String) As String
        Me.Cobrador = Cobrador
        Me.Comision = Comision
        Me.Nombre = Nombre
        Me.Usuario = Usuario
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora
        sql.Reset()
        Dim dt As DataTable = sql.SQLTable("SELECT Cobrador FROM cobrad WHERE Cobrador = '" & Replace(Cobrador, "'", "''") & "'", sql.ConnectionString)
        ' No matching row means the key is new and goes to insert. One or more matches send it to
        ' update, which rewrites every row with that key.
        If dt.Rows.Count = 0 Then
            Return insert(Cobrador, Comision, Nombre, Usuario, usuFecha, usuHora)
        Else
            Return update(Cobrador, Comision, Nombre, Usuario, usuFecha, usuHora)
        End If
    End Function
End Class
