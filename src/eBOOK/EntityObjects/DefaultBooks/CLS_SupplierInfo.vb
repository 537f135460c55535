Namespace eBook.EntityObjects.DefaultBooks

    ''' <summary>
    ''' A supplier: a row of the supplier book's header table, under the names of its fields (the
    ''' supplier book has the client book's fields).
    ''' </summary>
    Public Class CLS_SupplierInfo
        Public Property Id As Integer
        Public Property RFC As String
        Public Property CteDes As String
        Public Property Email As String
        Public Property Observacion As String
    End Class

End Namespace
