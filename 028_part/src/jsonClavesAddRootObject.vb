' Plain data shapes: Root pairs observ text with a list of clavesadd records, each holding strings
' plus Decimal Cantidad and Precio.
Imports Newtonsoft

Public Class Root
    Public Property observ As String
    ''' <summary>
    ''' Starts as Nothing unless assigned, so check it before iterating.
    ''' </summary>
    Public Property cClavesAdd As List(Of clavesadd)
End Class

Public Class clavesadd
    Public Property Clave As String
    Public Property Dato1 As String
    Public Property Dato2 As String
    Public Property Usuario As String
    ''' <summary>
    ''' Date and time are kept as strings, so no format is checked here.
    ''' </summary>
    Public Property UsuFecha As String
    Public Property UsuHora As String
    Public Property Articulo As String
    ''' <summary>
    ''' Defaults to 0 when never set.
    ''' </summary>
    Public Property Cantidad As Decimal
    Public Property Unidad As String
    Public Property Libre As String
    Public Property Exportado As String
    Public Property Precio As Decimal
    Public Property Imagen As String
End Class
