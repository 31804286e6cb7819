' Client proxy for a SOAP messaging service with four operations: HelloWorld, SendSMS,
' SendWhatsAppText and SendWhatsAppAttach, each returning a string. Every operation has a blocking
' form that calls Invoke. Its async overloads call InvokeAsync with a cached per-operation
' callback, which wraps the raw InvokeCompletedEventArgs in a typed args object and raises the
' matching Completed event. The constructor reads the endpoint from application settings. The
' shadowed Url and UseDefaultCredentials properties share one flag that decides whether
' credentials enabled automatically for a localhost endpoint are dropped when the URL changes.
Option Strict On
Option Explicit On


Namespace wsMessageDelivery

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DeliverMessageSoap", [Namespace]:="http://RenreNix.SolbeRix.net/")>  _
    Partial Public Class DeliverMessage
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' One completion delegate per operation; each stays Nothing until its operation's first
        ''' async call creates it, and is then reused.
        ''' </summary>
        Private HelloWorldOperationCompleted As System.Threading.SendOrPostCallback

        Private SendSMSOperationCompleted As System.Threading.SendOrPostCallback

        Private SendWhatsAppTextOperationCompleted As System.Threading.SendOrPostCallback

        Private SendWhatsAppAttachOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' False only while UseDefaultCredentials was enabled automatically because the endpoint is
        ''' local; any explicit assignment sets it to true.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        Public Sub New()
            MyBase.New
            ' Assigned through the shadowed Url setter rather than the base property, so the
            ' credential rule there is applied to this first value as well.
            Me.Url = My.MySettings.Default.SQLCloudV24_wsMessageDelivery_DeliverMessage
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Going through the shadowed setter sets the flag to true, so the next line must
                ' run after it to mark these credentials as automatic.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' With a remote starting endpoint the credential value counts as fixed, so later
                ' Url changes never turn it off.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three must hold: the old URL is local, the credentials were never set by the
                ' caller, and the new URL is not local. Example: moving from localhost on port
                ' 5000 to a remote host turns credentials off before the base URL changes. Testing
                ' MyBase.Url after the assignment would test the new URL instead and never fire.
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
                ' Any caller assignment, true or false, pins the value so the Url setter no longer
                ' touches it.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' Raised only for calls started through HelloWorldAsync; a blocking HelloWorld call never
        ''' raises it.
        ''' </summary>
        Public Event HelloWorldCompleted As HelloWorldCompletedEventHandler

        ''' <summary>
        ''' Each Completed event below pairs with one operation's async overloads, and its args
        ''' expose the reply string through Result.
        ''' </summary>
        Public Event SendSMSCompleted As SendSMSCompletedEventHandler

        Public Event SendWhatsAppTextCompleted As SendWhatsAppTextCompletedEventHandler

        Public Event SendWhatsAppAttachCompleted As SendWhatsAppAttachCompletedEventHandler

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://RenreNix.SolbeRix.net/HelloWorld", RequestNamespace:="http://RenreNix.SolbeRix.net/", ResponseNamespace:="http://RenreNix.SolbeRix.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HelloWorld() As String
            ' An empty argument array, since HelloWorld takes no parameters; element 0 of the
            ' reply is its string.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub HelloWorldAsync()
            ' Forwards with userState set to Nothing.
            Me.HelloWorldAsync(Nothing)
        End Sub

        Public Overloads Sub HelloWorldAsync(ByVal userState As Object)
            ' Created lazily and cached in the field, so every async call reuses one delegate.
            If (Me.HelloWorldOperationCompleted Is Nothing) Then
                Me.HelloWorldOperationCompleted = AddressOf Me.OnHelloWorldOperationCompleted
            End If
            ' Returns at once; OnHelloWorldOperationCompleted runs when the reply, an error or a
            ' cancellation arrives.
            Me.InvokeAsync("HelloWorld", New Object(-1) {}, Me.HelloWorldOperationCompleted, userState)
        End Sub

        Private Sub OnHelloWorldOperationCompleted(ByVal arg As Object)
            ' Reads the event's backing field; when no handler is attached, no args object is
            ' built and nothing is raised.
            If (Not (Me.HelloWorldCompletedEvent) Is Nothing) Then
                ' Cast to the InvokeCompletedEventArgs type that InvokeAsync passes to its
                ' callback; its Results, Error, Cancelled and UserState are copied into the typed
                ' args.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent HelloWorldCompleted(Me, New HelloWorldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://RenreNix.SolbeRix.net/SendSMS", RequestNamespace:="http://RenreNix.SolbeRix.net/", ResponseNamespace:="http://RenreNix.SolbeRix.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendSMS(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strTrick As String, ByVal strTo As String, ByVal strMessage As String) As String
            ' Invoke maps this array to SendSMS's parameters by position, so the five strings must
            ' stay in signature order; strTrick is sent as given.
            Dim results() As Object = Me.Invoke("SendSMS", New Object() {strAccount, strAccountKey, strTrick, strTo, strMessage})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub SendSMSAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strTrick As String, ByVal strTo As String, ByVal strMessage As String)
            ' Forwards with userState set to Nothing.
            Me.SendSMSAsync(strAccount, strAccountKey, strTrick, strTo, strMessage, Nothing)
        End Sub

        Public Overloads Sub SendSMSAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strTrick As String, ByVal strTo As String, ByVal strMessage As String, ByVal userState As Object)
            ' Lazy creation of the cached delegate, as for the other operations.
            If (Me.SendSMSOperationCompleted Is Nothing) Then
                Me.SendSMSOperationCompleted = AddressOf Me.OnSendSMSOperationCompleted
            End If
            ' The same five values in the same order as the blocking call, plus the callback and
            ' userState that the completion handler gets back.
            Me.InvokeAsync("SendSMS", New Object() {strAccount, strAccountKey, strTrick, strTo, strMessage}, Me.SendSMSOperationCompleted, userState)
        End Sub

        Private Sub OnSendSMSOperationCompleted(ByVal arg As Object)
            ' Nothing is built or raised unless SendSMSCompleted has a handler.
            If (Not (Me.SendSMSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SendSMSCompleted(Me, New SendSMSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://RenreNix.SolbeRix.net/SendWhatsAppText", RequestNamespace:="http://RenreNix.SolbeRix.net/", ResponseNamespace:="http://RenreNix.SolbeRix.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendWhatsAppText(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strTrick As String, ByVal strTo As String, ByVal strMessage As String) As String
            ' Same argument layout as SendSMS; only the SOAP action and operation name differ.
            Dim results() As Object = Me.Invoke("SendWhatsAppText", New Object() {strAccount, strAccountKey, strTrick, strTo, strMessage})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub SendWhatsAppTextAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strTrick As String, ByVal strTo As String, ByVal strMessage As String)
            ' Forwards with userState set to Nothing.
            Me.SendWhatsAppTextAsync(strAccount, strAccountKey, strTrick, strTo, strMessage, Nothing)
        End Sub

        Public Overloads Sub SendWhatsAppTextAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strTrick As String, ByVal strTo As String, ByVal strMessage As String, ByVal userState As Object)
            If (Me.SendWhatsAppTextOperationCompleted Is Nothing) Then
                Me.SendWhatsAppTextOperationCompleted = AddressOf Me.OnSendWhatsAppTextOperationCompleted
            End If
            ' Returns at once; the result arrives through OnSendWhatsAppTextOperationCompleted.
            Me.InvokeAsync("SendWhatsAppText", New Object() {strAccount, strAccountKey, strTrick, strTo, strMessage}, Me.SendWhatsAppTextOperationCompleted, userState)
        End Sub

        Private Sub OnSendWhatsAppTextOperationCompleted(ByVal arg As Object)
            ' Raises SendWhatsAppTextCompleted only when a handler is attached.
            If (Not (Me.SendWhatsAppTextCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SendWhatsAppTextCompleted(Me, New SendWhatsAppTextCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://RenreNix.SolbeRix.net/SendWhatsAppAttach", RequestNamespace:="http://RenreNix.SolbeRix.net/", ResponseNamespace:="http://RenreNix.SolbeRix.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendWhatsAppAttach(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strTrick As String, ByVal strTo As String, ByVal strMessage As String, ByVal strFileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Data() As Byte) As String
            ' The XmlElement attribute sends Data as base64 text in the XML body, so every 3 bytes
            ' become 4 characters, and a 3000-byte file adds about 4000 characters to the request.
            Dim results() As Object = Me.Invoke("SendWhatsAppAttach", New Object() {strAccount, strAccountKey, strTrick, strTo, strMessage, strFileName, Data})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub SendWhatsAppAttachAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strTrick As String, ByVal strTo As String, ByVal strMessage As String, ByVal strFileName As String, ByVal Data() As Byte)
            ' Forwards with userState set to Nothing.
            Me.SendWhatsAppAttachAsync(strAccount, strAccountKey, strTrick, strTo, strMessage, strFileName, Data, Nothing)
        End Sub

        Public Overloads Sub SendWhatsAppAttachAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strTrick As String, ByVal strTo As String, ByVal strMessage As String, ByVal strFileName As String, ByVal Data() As Byte, ByVal userState As Object)
            If (Me.SendWhatsAppAttachOperationCompleted Is Nothing) Then
                Me.SendWhatsAppAttachOperationCompleted = AddressOf Me.OnSendWhatsAppAttachOperationCompleted
            End If
            ' Data is placed in the array as the seventh value, after strFileName, matching the
            ' blocking method's parameter order.
            Me.InvokeAsync("SendWhatsAppAttach", New Object() {strAccount, strAccountKey, strTrick, strTo, strMessage, strFileName, Data}, Me.SendWhatsAppAttachOperationCompleted, userState)
        End Sub

        Private Sub OnSendWhatsAppAttachOperationCompleted(ByVal arg As Object)
            ' Raises SendWhatsAppAttachCompleted only when a handler is attached.
            If (Not (Me.SendWhatsAppAttachCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SendWhatsAppAttachCompleted(Me, New SendWhatsAppAttachCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending call started with this same userState object, whichever of the
            ' four operations it was.
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' True only for host localhost, in any letter case, on port 1024 or above. For example,
        ''' port 5000 gives true, while a URL without a port falls back to 80 for http and gives
        ''' false. Nothing gives false.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed string makes the Uri constructor throw a UriFormatException
            ' here.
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
    Partial Public Class HelloWorldCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Reply array from the async HelloWorld call; only element 0 is read.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws a TargetInvocationException wrapping the call's error, or
                ' InvalidOperationException if it was cancelled, before results is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SendSMSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Same guard as the other args classes: a failed or cancelled SendSMS call throws
                ' here instead of returning a value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SendWhatsAppTextCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Element 0 is read only after the guard passes, so a handler must check Error or
                ' Cancelled first or catch the exception.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SendWhatsAppAttachCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' The cast succeeds only if element 0 is a String or Nothing; any other type
                ' throws InvalidCastException.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
