Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A journal-policy configuration (table PolicyConfig): its code and the book that holds its
    ''' documents. A negative Id marks it deleted.
    ''' </summary>
    Public Class CLS_PolicyConfigInfo
        Public Property Id As Integer
        Public Property Code As String
        Public Property Libro As String
        Public Property Descripcion As String
    End Class

End Namespace
