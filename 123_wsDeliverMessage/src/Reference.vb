' A SOAP client proxy that calls five remote operations over HTTP through SoapHttpClientProtocol.
' Each operation has a blocking call that returns the first element of Invoke's result array, and
' an event-based Async pair. Each Async call creates one SendOrPostCallback per operation on first
' use and hands it to InvokeAsync. That callback wraps the InvokeCompletedEventArgs into the
' operation's own CompletedEventArgs and raises the matching event only when a handler is
' attached. The endpoint comes from application settings at construction, and the shadowed Url and
' UseDefaultCredentials properties together decide when default credentials granted for a local
' endpoint are taken back.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' The binding attribute and the SoapAction strings on each method must agree with the service
''' description, because the server routes requests by them; DebuggerStepThrough makes the debugger
''' step over these members unless a breakpoint is set inside.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="DeliverMessageSoap", [Namespace]:="http://RenreNix.SolbeRix.net/")>  _
Public Class DeliverMessage
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Cached completion callback for TransactionCAsync; it stays Nothing until the first
    ''' asynchronous call, and later calls reuse it instead of building a new delegate each time.
    ''' </summary>
    Private TransactionCOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Cached completion callback for SendWhatsAppCFDIAsync, created on first use like the others.
    ''' </summary>
    Private SendWhatsAppCFDIOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Cached completion callback for SendWhatsAppTextAsync.
    ''' </summary>
    Private SendWhatsAppTextOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Cached completion callback for SendWhatsAppFileAsync.
    ''' </summary>
    Private SendWhatsAppFileOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Cached completion callback for SendWhatsAppTicketAsync.
    ''' </summary>
    Private SendWhatsAppTicketOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' False only while the credential choice was made automatically for a local endpoint; while it
    ''' is False, the Url setter may switch default credentials off again, and once True it never
    ''' does.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    '''<remarks/>
    Public Sub New()
        MyBase.New
        ' The target service is chosen by the application's settings, and this assignment already
        ' runs the shadowed Url setter.
        Me.Url = My.MySettings.Default.wsDeliverMessage_DeliverMessage
        ' A localhost endpoint on port 1024 or higher gets the process's default credentials at
        ' once, while the flag stays False so that a later move to another host can revoke them.
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
            Me.UseDefaultCredentials = true
            Me.useDefaultCredentialsSetExplicitly = false
        Else
            ' For any other endpoint the credential setting counts as decided, so changing Url
            ' later leaves UseDefaultCredentials untouched.
            Me.useDefaultCredentialsSetExplicitly = true
        End If
    End Sub
    
    ''' <summary>
    ''' Shadows the base Url so that moving away from a local endpoint can undo the automatic
    ''' credential choice from the constructor.
    ''' </summary>
    Public Shadows Property Url() As String
        Get
            Return MyBase.Url
        End Get
        Set
            ' All three must hold: the old URL is local, credentials were only set automatically,
            ' and the new URL is not local. Example: localhost port 8080 to a remote host turns
            ' credentials off; localhost 8080 to localhost 9090 leaves them on.
            If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                        AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                ' Writes MyBase directly so the flag stays False; going through
                ' Me.UseDefaultCredentials would mark the choice as explicit.
                MyBase.UseDefaultCredentials = false
            End If
            ' Assigned only after the check, because the check compares the old MyBase.Url with
            ' the new value; swapping the order would compare the new URL with itself.
            MyBase.Url = value
        End Set
    End Property
    
    ''' <summary>
    ''' Shadows the base property so that any assignment, even of the current value, marks the
    ''' choice as explicit and stops the Url setter from overriding it.
    ''' </summary>
    Public Shadows Property UseDefaultCredentials() As Boolean
        Get
            Return MyBase.UseDefaultCredentials
        End Get
        Set
            MyBase.UseDefaultCredentials = value
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property
    
    '''<remarks/>
    Public Event TransactionCCompleted As TransactionCCompletedEventHandler
    
    '''<remarks/>
    Public Event SendWhatsAppCFDICompleted As SendWhatsAppCFDICompletedEventHandler
    
    '''<remarks/>
    Public Event SendWhatsAppTextCompleted As SendWhatsAppTextCompletedEventHandler
    
    '''<remarks/>
    Public Event SendWhatsAppFileCompleted As SendWhatsAppFileCompletedEventHandler
    
    '''<remarks/>
    Public Event SendWhatsAppTicketCompleted As SendWhatsAppTicketCompletedEventHandler
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://RenreNix.SolbeRix.net/TransactionC", RequestNamespace:="http://RenreNix.SolbeRix.net/", ResponseNamespace:="http://RenreNix.SolbeRix.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function TransactionC(ByVal strAccount As String) As Long
        ' Invoke serializes the argument into a wrapped literal SOAP request and blocks until the
        ' reply arrives; a SOAP fault or transport failure comes back as an exception from this
        ' line.
        Dim results() As Object = Me.Invoke("TransactionC", New Object() {strAccount})
        ' The wrapped response yields its single return value at index 0, converted here to Long.
        Return CType(results(0),Long)
    End Function
    
    '''<remarks/>
    Public Overloads Sub TransactionCAsync(ByVal strAccount As String)
        ' Passes Nothing as user state, so the completion event carries no caller token to tell
        ' simultaneous calls apart.
        Me.TransactionCAsync(strAccount, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub TransactionCAsync(ByVal strAccount As String, ByVal userState As Object)
        ' The callback is built once and then reused, so each asynchronous call of this operation
        ' shares the same delegate.
        If (Me.TransactionCOperationCompleted Is Nothing) Then
            Me.TransactionCOperationCompleted = AddressOf Me.OnTransactionCOperationCompleted
        End If
        ' Returns at once; the cached callback runs when the reply or error arrives, on the
        ' synchronization context captured by the call when one exists.
        Me.InvokeAsync("TransactionC", New Object() {strAccount}, Me.TransactionCOperationCompleted, userState)
    End Sub
    
    Private Sub OnTransactionCOperationCompleted(ByVal arg As Object)
        ' Tests the event's backing field, so no args object is built and nothing is raised when
        ' no handler is attached.
        If (Not (Me.TransactionCCompletedEvent) Is Nothing) Then
            ' The arg is always the InvokeCompletedEventArgs that InvokeAsync produces, holding
            ' Results, Error, Cancelled and UserState.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results are passed through unread; reading them is deferred to the Result property,
            ' which checks Error and Cancelled first.
            RaiseEvent TransactionCCompleted(Me, New TransactionCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://RenreNix.SolbeRix.net/SendWhatsAppCFDI", RequestNamespace:="http://RenreNix.SolbeRix.net/", ResponseNamespace:="http://RenreNix.SolbeRix.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SendWhatsAppCFDI(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strRFC As String, ByVal strUUID As String, ByVal strMessage As String) As String
        ' The eight strings are sent in this order as the wrapped request's child elements, so the
        ' array order must match the parameter list.
        Dim results() As Object = Me.Invoke("SendWhatsAppCFDI", New Object() {strAccount, strAccountKey, strAppKey, strTo, strComercio, strRFC, strUUID, strMessage})
        ' The reply value comes back as a String at index 0.
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub SendWhatsAppCFDIAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strRFC As String, ByVal strUUID As String, ByVal strMessage As String)
        ' Delegates with Nothing as user state, exactly as the other single-call overloads do.
        Me.SendWhatsAppCFDIAsync(strAccount, strAccountKey, strAppKey, strTo, strComercio, strRFC, strUUID, strMessage, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub SendWhatsAppCFDIAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strRFC As String, ByVal strUUID As String, ByVal strMessage As String, ByVal userState As Object)
        If (Me.SendWhatsAppCFDIOperationCompleted Is Nothing) Then
            Me.SendWhatsAppCFDIOperationCompleted = AddressOf Me.OnSendWhatsAppCFDIOperationCompleted
        End If
        ' Same argument order as the blocking call; completion goes through
        ' OnSendWhatsAppCFDIOperationCompleted.
        Me.InvokeAsync("SendWhatsAppCFDI", New Object() {strAccount, strAccountKey, strAppKey, strTo, strComercio, strRFC, strUUID, strMessage}, Me.SendWhatsAppCFDIOperationCompleted, userState)
    End Sub
    
    Private Sub OnSendWhatsAppCFDIOperationCompleted(ByVal arg As Object)
        ' Raises SendWhatsAppCFDICompleted only when a handler is attached, with the error and
        ' cancellation flags carried in the args.
        If (Not (Me.SendWhatsAppCFDICompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SendWhatsAppCFDICompleted(Me, New SendWhatsAppCFDICompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://RenreNix.SolbeRix.net/SendWhatsAppText", RequestNamespace:="http://RenreNix.SolbeRix.net/", ResponseNamespace:="http://RenreNix.SolbeRix.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SendWhatsAppText(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strMessage As String) As String
        ' Six strings are sent in declaration order; the reply's first element is the returned
        ' String.
        Dim results() As Object = Me.Invoke("SendWhatsAppText", New Object() {strAccount, strAccountKey, strAppKey, strTo, strComercio, strMessage})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub SendWhatsAppTextAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strMessage As String)
        ' Forwards with Nothing as user state.
        Me.SendWhatsAppTextAsync(strAccount, strAccountKey, strAppKey, strTo, strComercio, strMessage, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub SendWhatsAppTextAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strMessage As String, ByVal userState As Object)
        If (Me.SendWhatsAppTextOperationCompleted Is Nothing) Then
            Me.SendWhatsAppTextOperationCompleted = AddressOf Me.OnSendWhatsAppTextOperationCompleted
        End If
        ' Queues the call and returns; completion goes through
        ' OnSendWhatsAppTextOperationCompleted.
        Me.InvokeAsync("SendWhatsAppText", New Object() {strAccount, strAccountKey, strAppKey, strTo, strComercio, strMessage}, Me.SendWhatsAppTextOperationCompleted, userState)
    End Sub
    
    Private Sub OnSendWhatsAppTextOperationCompleted(ByVal arg As Object)
        ' With no handler attached, the finished call's result and any error are dropped silently.
        If (Not (Me.SendWhatsAppTextCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SendWhatsAppTextCompleted(Me, New SendWhatsAppTextCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://RenreNix.SolbeRix.net/SendWhatsAppFile", RequestNamespace:="http://RenreNix.SolbeRix.net/", ResponseNamespace:="http://RenreNix.SolbeRix.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SendWhatsAppFile(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strTypeFile As String, ByVal strMessage As String, ByVal strFileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Data() As Byte) As String
        ' Nine values are sent in declaration order, with the byte array last.
        Dim results() As Object = Me.Invoke("SendWhatsAppFile", New Object() {strAccount, strAccountKey, strAppKey, strTo, strComercio, strTypeFile, strMessage, strFileName, Data})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub SendWhatsAppFileAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strTypeFile As String, ByVal strMessage As String, ByVal strFileName As String, ByVal Data() As Byte)
        ' Forwards with Nothing as user state.
        Me.SendWhatsAppFileAsync(strAccount, strAccountKey, strAppKey, strTo, strComercio, strTypeFile, strMessage, strFileName, Data, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub SendWhatsAppFileAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strTypeFile As String, ByVal strMessage As String, ByVal strFileName As String, ByVal Data() As Byte, ByVal userState As Object)
        If (Me.SendWhatsAppFileOperationCompleted Is Nothing) Then
            Me.SendWhatsAppFileOperationCompleted = AddressOf Me.OnSendWhatsAppFileOperationCompleted
        End If
        ' Data is passed along with the other arguments and serialized when the request is
        ' written.
        Me.InvokeAsync("SendWhatsAppFile", New Object() {strAccount, strAccountKey, strAppKey, strTo, strComercio, strTypeFile, strMessage, strFileName, Data}, Me.SendWhatsAppFileOperationCompleted, userState)
    End Sub
    
    Private Sub OnSendWhatsAppFileOperationCompleted(ByVal arg As Object)
        ' Raises SendWhatsAppFileCompleted only for attached handlers.
        If (Not (Me.SendWhatsAppFileCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SendWhatsAppFileCompleted(Me, New SendWhatsAppFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://RenreNix.SolbeRix.net/SendWhatsAppTicket", RequestNamespace:="http://RenreNix.SolbeRix.net/", ResponseNamespace:="http://RenreNix.SolbeRix.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SendWhatsAppTicket(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strMessage As String, ByVal strFileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Data() As Byte) As String
        ' Eight values are sent in declaration order; the reply's first element is the returned
        ' String.
        Dim results() As Object = Me.Invoke("SendWhatsAppTicket", New Object() {strAccount, strAccountKey, strAppKey, strTo, strComercio, strMessage, strFileName, Data})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub SendWhatsAppTicketAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strMessage As String, ByVal strFileName As String, ByVal Data() As Byte)
        ' Forwards with Nothing as user state.
        Me.SendWhatsAppTicketAsync(strAccount, strAccountKey, strAppKey, strTo, strComercio, strMessage, strFileName, Data, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub SendWhatsAppTicketAsync(ByVal strAccount As String, ByVal strAccountKey As String, ByVal strAppKey As String, ByVal strTo As String, ByVal strComercio As String, ByVal strMessage As String, ByVal strFileName As String, ByVal Data() As Byte, ByVal userState As Object)
        If (Me.SendWhatsAppTicketOperationCompleted Is Nothing) Then
            Me.SendWhatsAppTicketOperationCompleted = AddressOf Me.OnSendWhatsAppTicketOperationCompleted
        End If
        ' Completion goes through OnSendWhatsAppTicketOperationCompleted.
        Me.InvokeAsync("SendWhatsAppTicket", New Object() {strAccount, strAccountKey, strAppKey, strTo, strComercio, strMessage, strFileName, Data}, Me.SendWhatsAppTicketOperationCompleted, userState)
    End Sub
    
    Private Sub OnSendWhatsAppTicketOperationCompleted(ByVal arg As Object)
        ' Raises SendWhatsAppTicketCompleted only for attached handlers.
        If (Not (Me.SendWhatsAppTicketCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SendWhatsAppTicketCompleted(Me, New SendWhatsAppTicketCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        ' The base cancels the pending asynchronous call registered under the same userState; the
        ' matching Completed event then reports Cancelled, and its Result throws.
        MyBase.CancelAsync(userState)
    End Sub
    
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        ' Nothing and empty strings return False before New Uri is reached.
        If ((url Is Nothing)  _
                    OrElse (url Is String.Empty)) Then
            Return false
        End If
        ' A relative or malformed URL makes New Uri throw UriFormatException here instead of
        ' returning False.
        Dim wsUri As System.Uri = New System.Uri(url)
        If ((wsUri.Port >= 1024)  _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return true
        End If
        Return false
    End Function
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class TransactionCCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Raw Results array from the asynchronous call, read only through Result.
    ''' </summary>
    Private results() As Object
    
    ''' <summary>
    ''' Friend, so only code in this assembly, such as the completion callback, builds these args.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As Long
        Get
            ' Throws TargetInvocationException wrapping the call's error, or
            ' InvalidOperationException when cancelled, before results is touched.
            Me.RaiseExceptionIfNecessary
            ' Index 0 holds the TransactionC return value, converted to Long.
            Return CType(Me.results(0),Long)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SendWhatsAppCFDICompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Results array for SendWhatsAppCFDI, read only through Result.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' Throws on error or cancellation before the String at index 0 is read.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SendWhatsAppTextCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Results array for SendWhatsAppText.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' Throws on error or cancellation before the String at index 0 is read.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SendWhatsAppFileCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Results array for SendWhatsAppFile.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' Throws on error or cancellation before the String at index 0 is read.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SendWhatsAppTicketCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Results array for SendWhatsAppTicket.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' Throws on error or cancellation before the String at index 0 is read.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
Public Delegate Sub TransactionCCompletedEventHandler(ByVal sender As Object, ByVal e As TransactionCCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
Public Delegate Sub SendWhatsAppCFDICompletedEventHandler(ByVal sender As Object, ByVal e As SendWhatsAppCFDICompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
Public Delegate Sub SendWhatsAppTextCompletedEventHandler(ByVal sender As Object, ByVal e As SendWhatsAppTextCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
Public Delegate Sub SendWhatsAppFileCompletedEventHandler(ByVal sender As Object, ByVal e As SendWhatsAppFileCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
Public Delegate Sub SendWhatsAppTicketCompletedEventHandler(ByVal sender As Object, ByVal e As SendWhatsAppTicketCompletedEventArgs)
