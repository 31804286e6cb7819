Namespace wsMessageDelivery
    ''' <summary>
    ''' Handler for completion of HelloWorld; the four handlers here share the shape (sender, e).
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>  _
    Public Delegate Sub HelloWorldCompletedEventHandler(ByVal sender As Object, ByVal e As HelloWorldCompletedEventArgs)

    ''' <summary>
    ''' Handler for completion of SendSMS, whose outcome arrives in e.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>  _
    Public Delegate Sub SendSMSCompletedEventHandler(ByVal sender As Object, ByVal e As SendSMSCompletedEventArgs)

    ''' <summary>
    ''' Handler for completion of SendWhatsAppText, whose outcome arrives in e.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>  _
    Public Delegate Sub SendWhatsAppTextCompletedEventHandler(ByVal sender As Object, ByVal e As SendWhatsAppTextCompletedEventArgs)

    ''' <summary>
    ''' Handler for completion of SendWhatsAppAttach, same shape as the text one.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>  _
    Public Delegate Sub SendWhatsAppAttachCompletedEventHandler(ByVal sender As Object, ByVal e As SendWhatsAppAttachCompletedEventArgs)
End Namespace
