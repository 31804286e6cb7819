Option Strict On
Option Explicit On

Namespace net.solberix.mydata

    ''' <summary>
    ''' Client of the SQLiteWeb.asmx web service (SQL on the SQLite database of an account).
    ''' Callers set Url to the account's server; the setting is only the starting value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SQLiteWebSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class SQLiteWeb
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The base constructor sets up the SOAP client first; only then is Url read from the
        ''' settings, and a caller may replace it before any call.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.SQLCloud_net_solberix_mydata_SQLiteWeb
        End Sub

        ''' <summary>
        ''' Document/literal wrapped: the request body is one SelectSQL element in the tempuri
        ''' namespace holding rfc, usuario, password and sql as child elements, and the first
        ''' argument becomes the SOAPAction header.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SelectSQL", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SelectSQL(ByVal rfc As String, ByVal usuario As String, ByVal password As String, ByVal sql As String) As SQLiteResult
            ' Invoke pairs the array with the method's parameters by position, so the values must
            ' keep the signature's order; element 0 of the answer is the return value.
            Dim results() As Object = Me.Invoke("SelectSQL", New Object() {rfc, usuario, password, sql})
            ' Option Strict On needs the explicit conversion; a missing answer element yields
            ' Nothing rather than an exception.
            Return CType(results(0),SQLiteResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ExecSQL", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ExecSQL(ByVal rfc As String, ByVal usuario As String, ByVal password As String, ByVal sql As String) As SQLiteResult
            ' No login state is kept between calls, so the three identifying values travel with
            ' every request.
            Dim results() As Object = Me.Invoke("ExecSQL", New Object() {rfc, usuario, password, sql})
            Return CType(results(0),SQLiteResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ExecSQL_ID", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ExecSQL_ID(ByVal rfc As String, ByVal usuario As String, ByVal password As String, ByVal sql As String) As SQLiteResult
            Dim results() As Object = Me.Invoke("ExecSQL_ID", New Object() {rfc, usuario, password, sql})
            Return CType(results(0),SQLiteResult)
        End Function
    End Class

    ''' <summary>
    ''' Answer of every SQLiteWeb operation: IsOk, the rows of a SELECT, the error text and the
    ''' rowid of the last INSERT.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class SQLiteResult
        Public Property IsOk As Boolean
        ''' <summary>
        ''' DataTable implements IXmlSerializable, so the answer carries its own schema and the
        ''' columns are rebuilt from it without a fixed class.
        ''' </summary>
        Public Property Table As System.Data.DataTable
        Public Property LastError As String
        ''' <summary>
        ''' When the element is absent, LastID stays at 0.
        ''' </summary>
        Public Property LastID As Long
    End Class
End Namespace
