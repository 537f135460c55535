Namespace ProductsService

    ''' <summary>
    ''' Handlers of this type receive the outcome of HelloWorldAsync in e when the call completes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub HelloWorldCompletedEventHandler(ByVal sender As Object, ByVal e As HelloWorldCompletedEventArgs)

    ''' <summary>
    ''' Outcome of HelloWorldAsync: Result throws when the call failed (see Error) or was cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class HelloWorldCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Values returned by the web method; element 0 holds the reply text.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only this assembly creates the args; results is read only after the base
        ''' class has confirmed success.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws when the call failed (a TargetInvocationException around Error) or was
                ' cancelled (an InvalidOperationException).
                Me.RaiseExceptionIfNecessary
                ' The String cast passes Nothing through, so an absent reply reads as Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

End Namespace
