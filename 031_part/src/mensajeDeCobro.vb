''' <summary>
''' Type 22 request body that mensajeDeCobro serializes to JSON.
''' </summary>
Public Class mensajeDeCobro
    Public Property tipoDePago As Integer
    Public Property datosDeoperacion As DatosDeOperacion
End Class
