' Client proxy for the CallGenerateLicence SOAP operation, which sends seven strings and gets one
' string back. The operation can be called blocking, or through CallGenerateLicenceAsync, whose
' completion arrives as the CallGenerateLicenceCompleted event. The constructor takes the endpoint
' from application settings. The shadowed Url and UseDefaultCredentials properties share the
' useDefaultCredentialsSetExplicitly flag. Through it, Windows credentials that were switched on
' automatically for a localhost endpoint are switched off when the URL moves elsewhere, while a
' value the caller set stays as it is.
Option Strict On
Option Explicit On


Namespace wsGenerate

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsGenerateTALVIRIXSoap", [Namespace]:="http://generatelicence.solberix.net/")>  _
    Partial Public Class wsGenerateTALVIRIX
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Completion delegate, left Nothing until the first async call creates it and reused by
        ''' every later call.
        ''' </summary>
        Private CallGenerateLicenceOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' False only while UseDefaultCredentials was turned on automatically for a local URL; true
        ''' once the value counts as the caller's choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.SQLCloudV24_wsGenerate_wsGenerateTALVIRIX
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Cleared after the property setter above set it to true, so these credentials
                ' count as automatic and a later move to a non-local Url can turn them off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A remote starting URL leaves the credential setting fixed, so the Url setter
                ' never changes it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The old URL is tested before it is overwritten. Example: from host localhost on
                ' port 8080, with automatic credentials, to a remote host gives true, true, true,
                ' so the credentials are dropped.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property

        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any explicit assignment, true or false, pins the value so the Url setter stops
                ' adjusting it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        Public Event CallGenerateLicenceCompleted As CallGenerateLicenceCompletedEventHandler

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://generatelicence.solberix.net/CallGenerateLicence", RequestNamespace:="http://generatelicence.solberix.net/", ResponseNamespace:="http://generatelicence.solberix.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CallGenerateLicence(ByVal apiKey As String, ByVal Serie As String, ByVal eMail As String, ByVal hardwareID As String, ByVal Nombre As String, ByVal Empresa As String, ByVal CP As String) As String
            ' Invoke matches the array to this method's parameters by position, so the order must
            ' follow the signature; element 0 of the reply is the returned string.
            Dim results() As Object = Me.Invoke("CallGenerateLicence", New Object() {apiKey, Serie, eMail, hardwareID, Nombre, Empresa, CP})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub CallGenerateLicenceAsync(ByVal apiKey As String, ByVal Serie As String, ByVal eMail As String, ByVal hardwareID As String, ByVal Nombre As String, ByVal Empresa As String, ByVal CP As String)
            Me.CallGenerateLicenceAsync(apiKey, Serie, eMail, hardwareID, Nombre, Empresa, CP, Nothing)
        End Sub

        Public Overloads Sub CallGenerateLicenceAsync(ByVal apiKey As String, ByVal Serie As String, ByVal eMail As String, ByVal hardwareID As String, ByVal Nombre As String, ByVal Empresa As String, ByVal CP As String, ByVal userState As Object)
            If (Me.CallGenerateLicenceOperationCompleted Is Nothing) Then
                ' Built once and cached, so repeated async calls share one delegate instance.
                Me.CallGenerateLicenceOperationCompleted = AddressOf Me.OnCallGenerateLicenceOperationCompleted
            End If
            ' Returns at once; the callback runs when the reply, an error or a cancellation
            ' arrives, carrying userState back unchanged.
            Me.InvokeAsync("CallGenerateLicence", New Object() {apiKey, Serie, eMail, hardwareID, Nombre, Empresa, CP}, Me.CallGenerateLicenceOperationCompleted, userState)
        End Sub

        Private Sub OnCallGenerateLicenceOperationCompleted(ByVal arg As Object)
            ' Reads the event's backing field, so with no handler attached nothing is built or
            ' raised.
            If (Not (Me.CallGenerateLicenceCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CallGenerateLicenceCompleted(Me, New CallGenerateLicenceCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending call that was started with this same userState object.
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' True only for host localhost, in any letter case, on port 1024 or above. For example,
        ''' port 8080 gives true, while a URL with no port uses 80 for http and gives false. Nothing
        ''' gives false.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed string makes the Uri constructor throw here.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CallGenerateLicenceCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Rethrows a failed call's error, or reports cancellation, before element 0 is
                ' read as the returned string.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
