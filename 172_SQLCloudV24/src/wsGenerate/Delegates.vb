Namespace wsGenerate
    ''' <summary>
    ''' Handler shape for the completion event of the web method CallGenerateLicence.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>  _
    Public Delegate Sub CallGenerateLicenceCompletedEventHandler(ByVal sender As Object, ByVal e As CallGenerateLicenceCompletedEventArgs)
End Namespace
