' Writes rows of the clavesadd table, keyed by Clave, through one SQLServerTools object that is
' opened with the connection string given to the constructor. Each of insert, update and
' insertOrUpdate first copies its arguments into the public properties, so after a call they hold
' the last values sent. insert and update then build a statement on the shared sql object and
' return what Exec returns. insertOrUpdate looks up the key first and hands off to insert or
' update, which each build their own statement.
Imports SQLCloudV24
Public Class clavesadd

    ''' <summary>
    ''' Every call on this instance reuses this object, so each method calls Reset before it starts
    ''' a new statement on it.
    ''' </summary>
    Public sql As New SQLServerTools
    Public Property Articulo As String
    Public Property Cantidad As Decimal
    Public Property Clave As String
    Public Property Dato1 As String
    Public Property Dato2 As String
    Public Property Unidad As String
    Public Property Usuario As String
    Public Property imagen As String
    Public Property usuFecha As Date
    Public Property usuHora As String

    Public Sub New(ConnectionString As String)
        sql.SetConnection(ConnectionString)
    End Sub

    Public Function insert(Articulo As String, Cantidad As Decimal, Clave As String, Dato1 As String, Dato2 As String, Unidad As String, Usuario As String, imagen As String, usuFecha As Date, usuHora As String) As String
        Me.Articulo = Articulo
        Me.Cantidad = Cantidad
        Me.Clave = Clave
        Me.Dato1 = Dato1
        Me.Dato2 = Dato2
        Me.Unidad = Unidad
        Me.Usuario = Usuario
        Me.imagen = imagen
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora

        sql.Reset()
        sql.CreateInsert("clavesadd")
        sql.AddField("articulo", Articulo)
        ' CDbl passes the Decimal quantity as a Double, so 2.5 arrives as 2.5, but digits beyond
        ' Double precision can be lost.
        sql.AddField("cantidad", CDbl(Cantidad))
        sql.AddField("clave", Clave)
        sql.AddField("dato1", Dato1)
        sql.AddField("dato2", Dato2)
        sql.AddField("unidad", Unidad)
        sql.AddField("usuario", Usuario)
        sql.AddField("imagen", imagen)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)

        Return sql.Exec()

    End Function

    Public Function update(Articulo As String, Cantidad As Decimal, Clave As String, Dato1 As String, Dato2 As String, Unidad As String, Usuario As String, imagen As String, usuFecha As Date, usuHora As String) As String
        Me.Articulo = Articulo
        Me.Cantidad = Cantidad
        Me.Clave = Clave
        Me.Dato1 = Dato1
        Me.Dato2 = Dato2
        Me.Unidad = Unidad
        Me.Usuario = Usuario
        Me.imagen = imagen
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora

        sql.Reset()
        ' The key goes into the WHERE text between single quotes with each quote doubled, so a
        ' Clave of O'B becomes 'O''B'. The clave column is set again to the same value, so the key
        ' itself never changes here.
        sql.CreateUpdate("clavesadd", "Clave = '" & Replace(Clave, "'", "''") & "'")
        sql.AddField("articulo", Articulo)
        sql.AddField("cantidad", CDbl(Cantidad))
        sql.AddField("clave", Clave)
        sql.AddField("dato1", Dato1)
        sql.AddField("dato2", Dato2)
        sql.AddField("unidad", Unidad)
        sql.AddField("usuario", Usuario)
        sql.AddField("imagen", imagen)
        sql.AddField("usufecha", usuFecha)
        sql.AddField("usuhora", usuHora)

        Return sql.Exec()

    End Function

    Public Function insertOrUpdate(Articulo As String, Cantidad As Decimal, Clave As String, Dato1 As String, Dato2 As String, Unidad As String, Usuario As String, imagen As String, usuFecha As Date, usuHora As String) As String
        Me.Articulo = Articulo
        Me.Cantidad = Cantidad
        Me.Clave = Clave
        Me.Dato1 = Dato1
        Me.Dato2 = Dato2
        Me.Unidad = Unidad
        Me.Usuario = Usuario
        Me.imagen = imagen
        Me.usuFecha = usuFecha
        Me.usuHora = usuHora

        sql.Reset()
        Dim result As DataTable = sql.SQLTable("SELECT Clave FROM clavesadd WHERE Clave = '" & Replace(Clave, "'", "''") & "'", sql.ConnectionString)
        ' If no row has this Clave, the call inserts. One or more matches go to update, which
        ' changes every row that matches the key.
        If result.Rows.Count = 0 Then
            Return insert(Articulo, Cantidad, Clave, Dato1, Dato2, Unidad, Usuario, imagen, usuFecha, usuHora)
        Else
            Return update(Articulo, Cantidad, Clave, Dato1, Dato2, Unidad, Usuario, imagen, usuFecha, usuHora)
        End If

    End Function

End Class
