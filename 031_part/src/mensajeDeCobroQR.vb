''' <summary>
''' Request bodies Newtonsoft serializes for the two QR calls: tipoDePago plus nested operation
''' fields, with property names written as the JSON keys.
''' </summary>
Public Class mensajeDeCobroQR
    Public Property tipoDePago As Integer
    Public Property datosDeoperacion As DatosDeOperacionQR
End Class
''' <summary>
''' Defaults of "" make unset fields serialize as empty strings, not null.
''' </summary>
Public Class DatosDeOperacionQR
    Public Property numeroCelular As String = ""
    Public Property concepto As String = ""
    Public Property fechaSolicitud As String = ""
    Public Property monto As String = ""
    Public Property tipoDeservicio As String = ""
    Public Property numeroDeReferenciaUno As String = ""
    Public Property numeroDeReferenciaDos As String = ""
    Public Property numeroDeReferenciaTres As String = ""
End Class


Public Class mensajeDeCobroQR22
    Public Property tipoDePago As Integer
    Public Property datosDeoperacion As DatosDeOperacionQR22
End Class
''' <summary>
''' No defaults here, so a field left Nothing is written as JSON null.
''' </summary>
Public Class DatosDeOperacionQR22
    Public Property u_id As String
    Public Property tipoDecuentaBeneficiariaDos As String
    Public Property cuentaBeneficiarioDos As String
    Public Property nombreBeneficiarioDos As String
    Public Property numeroDeReferencia As String
    Public Property monto As String
    Public Property concepto As String
End Class
