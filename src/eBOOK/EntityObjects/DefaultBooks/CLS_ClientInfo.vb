Namespace eBOOK.EntityObjects.DefaultBooks

    ''' <summary>
    ''' A client: a row of the client book's header table (eClient), under the names of its fields.
    ''' </summary>
    Public Class CLS_ClientInfo
        Public Property Id As Integer
        Public Property CtaCliente As String
        Public Property RFC As String
        Public Property CteDes As String
        Public Property Email As String
        Public Property Observacion As String
    End Class

End Namespace
