Namespace ProductsService

    ''' <summary>
    ''' Uses the plain AsyncCompletedEventArgs, because the operation returns no value and so has no
    ''' Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub RegisterProductVersionCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

End Namespace
