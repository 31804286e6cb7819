' Writes records of the vends table, keyed by the Vend column, through one SQLServerTools helper
' created and connected in the constructor. Each public method copies all eight arguments into the
' properties, resets the helper, adds one field per column in a fixed order and returns the string
' from Exec. insertOrUpdate reads the table first and passes the same arguments to insert or
' update, so both paths write identical field lists.
Imports SQLCloudV24
Public Class vends
    Public sql As SQLServerTools
    Public Property Activo As Integer 
    Public Property Comision As Decimal 
    Public Property Nombre As String 
    Public Property Usuario As String 
    Public Property Vend As String 
    Public Property foraneo As Integer 
    Public Property usuFecha As Date 
    Public Property usuHora As String 

    Public Sub New(ConnectionString As String)
        sql = New SQLServerTools
        sql.SetConnection(ConnectionString)
    End Sub
    Public Function insert(Activo As Integer, Comision As Decimal, Nombre As String, Usuario As String, Vend As String, foraneo As Integer, usuFecha As Date, usuHora As String) As String
        Me.Activo = Activo
        Me.Comision = Comision
        Me.Nombre = Nombre
        Me.Usuario = Usuario
        Me.Vend = Vend
        Me.foraneo = foraneo
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora 
        sql.Reset() 
        sql.CreateInsert("vends")
        ' Activo and foraneo are passed as the Integers given; the code puts no range on them.
        sql.AddField("activo", Activo)
        ' CDbl turns the Decimal Comision into a Double before it is sent, e.g. 12.5D goes as
        ' 12.5.
        sql.AddField("comision", CDbl(Comision))
        sql.AddField("nombre", Nombre)
        sql.AddField("usuario", Usuario)
        sql.AddField("vend", Vend)
        sql.AddField("foraneo", foraneo)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)
        Return sql.Exec()
    End Function
    Public Function update(Activo As Integer, Comision As Decimal, Nombre As String, Usuario As String, Vend As String, foraneo As Integer, usuFecha As Date, usuHora As String) As String
        Me.Activo = Activo
        Me.Comision = Comision
        Me.Nombre = Nombre
        Me.Usuario = Usuario
        Me.Vend = Vend
        Me.foraneo = foraneo
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora
        sql.Reset()
        ' The filter reuses the new Vend, so this changes only rows already holding that key.
        ' Quotes are doubled so a value such as D'Leon stays one literal.
        sql.CreateUpdate("vends", "Vend = '" & Replace(Vend, "'", "''") & "'")
        sql.AddField("activo", Activo)
        sql.AddField("comision", CDbl(Comision))
        sql.AddField("nombre", Nombre)
        sql.AddField("usuario", Usuario)
        sql.AddField("vend", Vend)
        sql.AddField("foraneo", foraneo)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)
        Return sql.Exec()
    End Function
    Public Function insertOrUpdate(Activo As Integer, Comision As Decimal, Nombre As String, Usuario As String, Vend As String, foraneo As Integer, usuFecha As Date, usuHora As String) As String
        Me.Activo = Activo
        Me.Comision = Comision
        Me.Nombre = Nombre
        Me.Usuario = Usuario
        Me.Vend = Vend
        Me.foraneo = foraneo
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora
        sql.Reset()
        Dim dt As DataTable = sql.SQLTable("SELECT Vend FROM vends WHERE Vend = '" & Replace(Vend, "'", "''") & "'", sql.ConnectionString)
        ' Zero rows from the lookup means the key is new. Otherwise update rewrites the matching
        ' rows.
        If dt.Rows.Count = 0 Then
            Return insert(Activo, Comision, Nombre, Usuario, Vend, foraneo, usuFecha, usuHora)
        Else
            Return update(Activo, Comision, Nombre, Usuario, Vend, foraneo, usuFecha, usuHora)
        End If
    End Function
End Class
