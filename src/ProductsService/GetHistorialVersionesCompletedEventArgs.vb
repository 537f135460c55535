Namespace ProductsService

    ''' <summary>
    ''' Handlers of this type receive the outcome of GetHistorialVersionesAsync in e when the call
    ''' completes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub GetHistorialVersionesCompletedEventHandler(ByVal sender As Object, ByVal e As GetHistorialVersionesCompletedEventArgs)

    ''' <summary>
    ''' Outcome of GetHistorialVersionesAsync: Result throws when the call failed (see Error) or was cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class GetHistorialVersionesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Values returned by the web method; only element 0 is read, and it holds the bulletin
        ''' array.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only this assembly can build the args; results may be Nothing when exception
        ''' is set or cancelled is True, because Result checks those first.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As CLS_VersionBoletinInfo()
            Get
                ' Throws a TargetInvocationException wrapping Error when the call failed, or an
                ' InvalidOperationException when it was cancelled, so results(0) is read only
                ' after success.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element comes back as Nothing; any other type of element makes CType
                ' throw an InvalidCastException.
                Return CType(Me.results(0),CLS_VersionBoletinInfo())
            End Get
        End Property
    End Class

End Namespace
