Option Strict On
Option Explicit On

Namespace net.azurewebsites.cydaro

    ''' <summary>
    ''' Client of the pos.asmx web service, with the operations this library calls. The service
    ''' namespace is "http://tempuri.org/"; the endpoint comes from the application settings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="posSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class pos
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Each instance reads the setting when it is built, so changing the setting later affects
        ''' only instances created afterwards; Url can still be set per instance.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.SQLCloud_net_azurewebsites_cydaro_pos
        End Sub

        ''' <summary>
        ''' Usuario and password go as plain child elements of the SOAP body, and the service's
        ''' string answer is returned unparsed, so any meaning of its text is left to the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/validaUsuarioCydaRo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function validaUsuarioCydaRo(ByVal usuario As String, ByVal password As String) As String
            Dim results() As Object = Me.Invoke("validaUsuarioCydaRo", New Object() {usuario, password})
            ' An empty answer element gives an empty string and a missing one gives Nothing, so
            ' callers comparing the result should allow for both.
            Return CType(results(0),String)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/obtenerDispositivo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function obtenerDispositivo(ByVal rfc As String, ByVal id As String) As String
            ' rfc and id are sent exactly as passed, with no trimming or case change, unlike the
            ' keys of pedidoazure and pagos.
            Dim results() As Object = Me.Invoke("obtenerDispositivo", New Object() {rfc, id})
            Return CType(results(0),String)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/insertaDispositivos", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function insertaDispositivos(ByVal rfc As String, ByVal Concentrador As String, ByVal Nombre As String, ByVal Tipo As String, ByVal almacen As String, ByVal Descuento As String, ByVal SQlString As String) As String
            ' Invoke pairs these seven values with the parameters by position, so a parameter
            ' added or reordered in the signature must be mirrored in this array.
            Dim results() As Object = Me.Invoke("insertaDispositivos", New Object() {rfc, Concentrador, Nombre, Tipo, almacen, Descuento, SQlString})
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' The base64Binary attribute sends data as base64 text, about a third larger: 3 bytes
        ''' become 4 characters, so a 300 KB file travels as about 400 KB.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/insertarBytes", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function insertarBytes(ByVal container As String, ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal data() As Byte) As String
            ' container and fileName are passed on unchanged, and nothing here checks them.
            Dim results() As Object = Me.Invoke("insertarBytes", New Object() {container, fileName, data})
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
